''' <summary>
''' Checks how the print-range screen handles its own input: range errors on the function keys, the
''' F3 reset, the Shift+F1 staff change and a store range fixed by the settings. The tests are built
''' from the same Prog steps as the CSV tests. Check steps read the entry fields, the header name
''' and the footer message once the screen is back in front after the key they follow.
''' </summary>
<Collection("MT0527")>
Public Class EntryTests
    ''' <summary>
    ''' Fills both store fields and both date fields in one step, so a following key sees all four
    ''' values together.
    ''' </summary>
    Private Shared Function Enter(ByVal strFrom As String, ByVal strTo As String, ByVal datFrom As String, ByVal datTo As String) As [Step]
        Return [On](Of Frmプリント範囲.mFrmプリント範囲)(Sub(f)
                                                       f.txt店舗From.Text = strFrom : f.txt店舗To.Text = strTo
                                                       f.txt日付From.Text = datFrom : f.txt日付To.Text = datTo
                                                   End Sub)
    End Function

    Private Shared Function Check(ByVal act As Action(Of Frmプリント範囲.mFrmプリント範囲)) As [Step]
        Return [On](Of Frmプリント範囲.mFrmプリント範囲)(act)
    End Function

    <Fact>
    Public Sub A_bad_store_or_date_range_shows_message_17_and_runs_nothing()
        Settings()
        Dim panel As New List(Of String)
        Dim watch As Action(Of Frmプリント範囲.mFrmプリント範囲) = Sub(f) panel.Add(f.CntFP.mcntFPstrMsg)
        ' Each key meets a different bad entry: store From above To, the non-date 2026/02/30, date
        ' From after To, and a six-digit store To. Every one should leave message 17 in the footer
        ' and raise no message box.
        Run(Enter("5", "3", "2026/12/01", "2026/12/01"), Key(Keys.F8), Check(watch),
            Enter("1", "2", "2026/02/30", "2026/03/01"), Key(Keys.F5), Check(watch),
            Enter("1", "2", "2026/12/02", "2026/12/01"), Key(Keys.F6), Check(watch),
            Enter("1", "123456", "2026/12/01", "2026/12/01"), Key(Keys.F7), Check(watch),
            Key(Keys.F1))
        Assert.Equal(Enumerable.Repeat(Msg(17), 4), panel)
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub F3_puts_the_entry_back_to_its_start_values()
        Settings()
        Dim values As String() = Nothing
        Run(Enter("5", "3", "2026/01/01", "2026/01/02"), Check(Sub(f) f.rbn1_2.Checked = True), Key(Keys.F3),
            Check(Sub(f) values = {f.txt店舗From.Text, f.txt店舗To.Text, f.txt日付From.Text, f.txt日付To.Text, CStr(f.rbn1_1.Checked)}),
            Key(Keys.F1))
        ' F3 sets the stores back to 0 and 99999, both dates to today and the first radio button,
        ' whatever was typed before.
        Assert.Equal({"0", "99999", Format(Now, "yyyy/MM/dd"), Format(Now, "yyyy/MM/dd"), "True"}, values)
    End Sub

    <Fact>
    Public Sub Shift_F1_makes_a_known_staff_code_the_current_staff_and_refuses_an_unknown_one()
        Settings()
        Rows(20261202)
        Dim shown As New List(Of String)
        Dim code As Func(Of String, [Step]) = Function(c) [On](Of cls共通.mFrmPassWord)(Sub(p)
                                                                                          p.txtPassWord.Text = c
                                                                                          p.btnOK.PerformClick()
                                                                                      End Sub)
        ' The unknown code 99 leaves the current staff at 00001 and shows message 91. The known
        ' code 7 becomes 00007, padded to five digits, and is written to the settings.
        Run(Key(Keys.F1 Or Keys.Shift), code("99"), Check(Sub(f) shown.AddRange({f.CntHP.mcntHP_NAME(8), f.CntFP.mcntFPstrMsg})),
            Key(Keys.F1 Or Keys.Shift), code("7"), Check(Sub(f) shown.Add(f.CntHP.mcntHP_NAME(8))),
            Key(Keys.F1))
        Assert.Equal({"00001", Msg(91), "00007"}, shown)
        Assert.Equal("00007", Prog.Cfg().Xml初期設定.Xml担当者)
    End Sub

    <Fact>
    Public Sub A_processing_store_fixes_the_store_range()
        ' Xml処理店舗 set to 2 should put 2 in both store fields and disable them.
        Settings("Xml処理店舗", "2")
        Rows(20261202)
        Dim csv As String = Path.GetTempFileName() & ".csv"
        Dim state As Object() = Nothing
        Run(Check(Sub(f) state = {f.txt店舗From.Text, f.txt店舗To.Text, f.txt店舗From.Enabled, f.txt店舗To.Enabled}),
            Enter("2", "2", "2026/12/01", "2026/12/02"), Key(Keys.F8), Save(csv), Key(Keys.F1))
        Assert.Equal(New Object() {"2", "2", False, False}, state)
        ' Skip(3) leaves only the data lines, and only store 2's line is there.
        Assert.Equal({"店舗別,2,駅前店,20261202,2,200,7,佐藤,4900000000028,みかん,1,280,1,000,"}, File.ReadAllLines(csv).Skip(3))
    End Sub
End Class
