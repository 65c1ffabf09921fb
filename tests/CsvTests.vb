''' <summary>
''' Drives the print-range screen through F8 to its CSV output and checks the written files, the
''' collected messages and the settings saved afterwards. Each test first writes the settings with
''' Settings and fills the tables with Rows for 2026/12/02. It then hands Run a list of steps, and
''' each step waits until its form or dialog is in front before acting. Message boxes are read into
''' Messages and closed. The class shares the MT0527 collection with the entry tests, so xUnit never
''' runs the two at once over the same database and settings files.
''' </summary>
<Collection("MT0527")>
Public Class CsvTests
    <Fact>
    Public Sub F8_writes_the_CSV_by_store_and_by_date()
        Settings("XmlCSV_WRITE_Last", "1", "XmlCSV_WRITE_PATHLast", "/tmp")
        Rows(20261202)
        Dim dir2 As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        Dim csv1 As String = Path.GetTempFileName() & ".csv", csv2 As String = dir2 & "/by_date.CSV"
        Dim folder As String = ""
        ' The first F8 writes by store to csv1. Checking rbn1_2 makes the second F8 write by date
        ' to csv2. The footer message is read before F1 ends the program.
        Run(Dates(), Key(Keys.F8), Save(csv1),
            [On](Of Frmプリント範囲.mFrmプリント範囲)(Sub(f) f.rbn1_2.Checked = True), Key(Keys.F8),
            Save(csv2), [On](Of Frmプリント範囲.mFrmプリント範囲)(Sub(f) folder = f.CntFP.mcntFPstrMsg), Key(Keys.F1))
        ' Only three of the five URTZM rows come out; those with voucher 101 and 102 don't appear.
        ' Amounts keep their thousands separators unquoted, so 1280 and 1000 take four
        ' comma-separated fields.
        Assert.Equal({"ＰＯＳ売変操作確認表(MT0527)", "",
                      "集計単位,店舗ｺｰﾄﾞ,店舗,日付,Reg,伝票番号,担当者ｺｰﾄﾞ,担当者,JAN,商品名,マスタ売価,POS登録売価,",
                      "店舗別,1,本店,20261201,1,90,1,山田,4900000000099," & Msg(87) & ",100,80,",
                      "店舗別,1,本店,20261202,1,100,1,山田,4900000000011,りんご,198,150,",
                      "店舗別,2,駅前店,20261202,2,200,7,佐藤,4900000000028,みかん,1,280,1,000,"}, File.ReadAllLines(csv1))
        ' Skip(2) drops the two lines above the column header.
        Assert.Equal({"集計単位,日付,店舗ｺｰﾄﾞ,店舗,Reg,伝票番号,担当者ｺｰﾄﾞ,担当者,JAN,商品名,マスタ売価,POS登録売価,",
                      "日付別,20261201,1,本店,1,90,1,山田,4900000000099," & Msg(87) & ",100,80,",
                      "日付別,20261202,1,本店,1,100,1,山田,4900000000011,りんご,198,150,",
                      "日付別,20261202,2,駅前店,2,200,7,佐藤,4900000000028,みかん,1,280,1,000,"}, File.ReadAllLines(csv2).Skip(2))
        Assert.Equal(Msg(27), folder)
        Assert.Equal(dir2, Prog.Cfg().Xml初期設定.XmlCSV_WRITE_PATHLast)
    End Sub

    <Fact>
    Public Sub The_store_lock_reads_the_product_names_of_the_locked_store()
        Settings()
        Rows(20261202)
        Exec("INSERT INTO SNAMEM VALUES (1, 999, 40, '固定シェルフ', 2)")
        Exec("INSERT INTO SYOHNM VALUES (1, 2, 4900000000011, 'りんご駅前')")
        Dim csv As String = Path.GetTempFileName() & ".csv"
        Run(Dates(), Key(Keys.F8), Save(csv), Key(Keys.F1))
        ' Skip(4) passes the title, the blank line, the header and the 20261201 row, and field 9
        ' is the product name. Store 1's りんご therefore reads as the locked store 2's りんご駅前.
        Assert.Equal({"りんご駅前", "みかん"}, File.ReadAllLines(csv).Skip(4).Select(Function(l) l.Split(","c)(9)))
    End Sub

    <Fact>
    Public Sub No_rows_show_message_15_and_a_cancelled_dialog_message_21()
        Settings()
        Rows(20261202)
        Dim panel As String = ""
        Dim csv As String = Path.GetTempFileName() & ".csv"
        File.Delete(csv)
        ' The November range finds no rows and shows message 15. The December range then reaches
        ' the save dialog, and cancelling it puts message 21 on the panel and writes no file.
        Run(Dates("2026/11/01", "2026/11/30"), Key(Keys.F8),
            Dates(), Key(Keys.F8), Save(Nothing), [On](Of Frmプリント範囲.mFrmプリント範囲)(Sub(f) panel = f.CntFP.mcntFPstrMsg), Key(Keys.F1))
        Assert.Equal({Msg(15)}, Messages)
        Assert.Equal(Msg(21), panel)
        Assert.False(File.Exists(csv))
    End Sub

    <Fact>
    Public Sub The_stop_button_of_the_aggregation_stops_it()
        Settings()
        Rows(20261202)
        ' The press is queued with F8, so that it comes while the form aggregates (Mono fires no timer there).
        Run(Dates(), [On](Of Frmプリント範囲.mFrmプリント範囲)(Sub(f)
                                                               f.BeginInvoke(New MethodInvoker(Sub() Application.OpenForms.OfType(Of mFrm集計中)().First().btnCancel.PerformClick()))
                                                               Press(f, Keys.F8)
                                                           End Sub), Key(Keys.F1))
        ' The stopped aggregation still ends with message 15, after the stop notice.
        Assert.Equal({"処理中断が宣言されました.", Msg(15)}, Messages)
    End Sub
End Class
