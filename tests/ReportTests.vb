Imports System.Text.RegularExpressions

<Collection("MT0527")>
Public Class ReportTests
    ''' <summary>
    ''' Runs of spaces stand between columns and either line ending is accepted, so the one pattern
    ''' matches the 2026/12/02 detail line in both the viewer text and the pdftotext output.
    ''' </summary>
    Private Shared ReadOnly Detail As New Regex("2026/12/02 +1 +100 +1 +山田 +4900000000011 +りんご +198 +150\r?\n")

    ''' <summary>The file the report stand-in prints to for this printer.</summary>
    Private Shared Function PrintFile(ByVal printer As String) As String
        ' The file is named after the printer in the temp folder, so a test can delete it first
        ' and then take its existence as a sign of a new print.
        Return Path.Combine(Path.GetTempPath(), printer & ".txt")
    End Function

    Private Shared Function Printout(ByVal printer As String) As String
        ' File.ReadAllText throws if the file is missing, so a print that never happened fails the
        ' test here.
        Return File.ReadAllText(PrintFile(printer))
    End Function

    <Fact>
    Public Sub F5_shows_the_report_by_store()
        Settings()
        Rows(20261202)
        Dim text As String = ""
        ' The viewer text is copied inside the step because the form is closed straight after,
        ' before F1 is sent.
        Run(Dates(), Key(Keys.F5), [On](Of mFrmRptPrint)(Sub(f)
                                                             text = All(f).OfType(Of DataDynamics.ActiveReports.Viewer)().First().Text
                                                             f.Close()
                                                         End Sub), Key(Keys.F1))
        Assert.Contains("ＰＯＳ売変操作確認表", text)
        ' The range header shows the default store range 0 to 99999 and the dates 2026/12/01 to
        ' 2026/12/02.
        Assert.Matches("店舗: +0 +～ 99999 +処理日: +2026/12/01 ～ 2026/12/02 +集計単位\s+店舗別", text)
        Assert.Contains("店舗：1 本店", text)
        Assert.Contains("店舗：2 駅前店", text)
        Assert.Matches("日付 +Reg +伝票番号 +担当者ｺｰﾄﾞ +担当者 +JAN +商品名 +マスタ売価 *POS登録売価", text)
        Assert.Matches(Detail, text)
        ' Going by the header columns, 100 is the master price and 80 is the POS price for the
        ' 12/01 row, whose product name is Msg(87).
        Assert.Matches("2026/12/01 +1 +90 +1 +山田 +4900000000099 +" & Msg(87) & " +100 +80", text)
    End Sub

    <Fact>
    Public Sub F6_prints_to_the_settings_printer_with_the_next_print_number()
        ' The print number starts at 998, so the first F6 prints 999 and the second prints 1,
        ' which is also the saved value.
        Settings("XmlPrintNo", "998", "Xmlプリンター", "PRN_MT0527")
        Rows(20261202)
        Dim first As String = ""
        ' Deleting first means the File.Exists check below can only become true from this run's
        ' print.
        File.Delete(PrintFile("PRN_MT0527"))
        ' rbn1_2 selects grouping by date. The When step copies the first printout once it exists
        ' and the print range screen is on top again, before the second F6 prints.
        Run(Dates(), [On](Of Frmプリント範囲.mFrmプリント範囲)(Sub(f) f.rbn1_2.Checked = True), Key(Keys.F6),
            [When](Function() File.Exists(PrintFile("PRN_MT0527")) AndAlso TypeOf Top() Is Frmプリント範囲.mFrmプリント範囲, Sub() first = Printout("PRN_MT0527")),
            Key(Keys.F6), Key(Keys.F1))
        Assert.Contains("印刷No：999", first)
        Assert.Matches("集計単位\s+日付別", first)
        Assert.Contains("日付：2026/12/01", first)
        Assert.Matches("2 駅前店 +2 +200 +7 +佐藤 +4900000000028 +みかん +1,280 +1,000", first)
        ' The trailing space limits the match to print number 1 exactly, not 10 or above.
        Assert.Contains("印刷No：1 ", Printout("PRN_MT0527"))
        Assert.Equal("1", Prog.Cfg().Xml初期設定.XmlPrintNo)
    End Sub

    <Fact>
    Public Sub F7_writes_the_report_as_a_PDF()
        ' A new random folder means the PDF checked below can only come from this run.
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        Settings("XmlPDF_PATH", folder)
        Rows(20261202)
        Run(Dates(), Key(Keys.F7), Key(Keys.F1))
        Dim pdf As String = folder & "/ＰＯＳ売変操作確認表_MT0527.PDF"
        ' With "-" as the output, pdftotext writes to standard output. The -layout option keeps
        ' the column spacing that Detail needs.
        Dim p As Process = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Standard output is read to the end before WaitForExit, so a full pipe buffer cannot
        ' stall the child process.
        Dim text As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Assert.Contains("ＰＯＳ売変操作確認表", text)
        Assert.Contains("店舗：2 駅前店", text)
        Assert.Matches(Detail, text)
    End Sub

    <Fact>
    Public Sub Total_page_numbering_runs_the_page_number_through_the_report()
        Settings("XmlTotalPage", "1", "Xmlプリンター", "PRN_MT0527")
        Rows(20261202)
        For n As Integer = 1 To 40
            ' The 40 extra rows, with :p1 values 1001 to 1040, make the report run to two pages.
            Exec("INSERT INTO URTZM VALUES (1, 1, 20261202, 1, :p1, 1, 1, 4900000000011, 150, 198, 1, 0, 1)", 1000 + n)
        Next
        Run(Dates(), Key(Keys.F6), Key(Keys.F1))
        ' vbFormFeed(0) is the single form-feed character, so two parts means exactly one page
        ' break.
        Dim pages As String() = Printout("PRN_MT0527").Split(vbFormFeed(0))
        Assert.Equal(2, pages.Length)
        Assert.Matches("\s1 +頁", pages(0).Split(CChar(vbLf))(0))
        Assert.Matches("\s2 +頁", pages(1).Split(CChar(vbLf))(0))
        Assert.DoesNotContain("頁／", pages(0))

        ' Without XmlTotalPage, the first page header shows the total as "1 頁／2 頁".
        Settings("Xmlプリンター", "PRN_MT0527")
        Run(Dates(), Key(Keys.F6), Key(Keys.F1))
        Assert.Matches("1 +頁／2 +頁", Printout("PRN_MT0527").Split(vbFormFeed(0))(0))
    End Sub

    <Fact>
    Public Sub Shift_F5_chooses_the_report_printer()
        Settings()
        Rows(20261202)
        Dim header As String = ""
        ' Builds a step that types a printer name into the settings form and then presses OK or
        ' Cancel.
        Dim printer As Func(Of String, Boolean, [Step]) = Function(name, ok) [On](Of FrmMT0527_設定)(Sub(f)
                                                                                                         f.cboPrinter.Text = name
                                                                                                         If ok Then f.btnOK.PerformClick() Else f.btnCancel.PerformClick()
                                                                                                     End Sub)
        File.Delete(PrintFile("PRN_SETTEI"))
        ' The second Shift+F5 picks another printer but cancels, so F6 must still print to
        ' PRN_SETTEI.
        Run(Key(Keys.F5 Or Keys.Shift), printer("PRN_SETTEI", True), Key(Keys.F5 Or Keys.Shift), printer("PRN_OTHER", False),
            Dates(), Key(Keys.F6), Key(Keys.F1))
        Assert.Contains("印刷No", Printout("PRN_SETTEI"))
        ' A new run shows the chosen printer in header name 11, so the choice outlives the program
        ' run.
        Run([On](Of Frmプリント範囲.mFrmプリント範囲)(Sub(f) header = f.CntHP.mcntHP_NAME(11)), Key(Keys.F1))
        Assert.Equal("PRN_SETTEI", header)
    End Sub
End Class
