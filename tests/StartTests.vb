''' <summary>
''' Tests startup of the print range screen and its Shift_JIS definition file. The first test checks
''' default field values, the enabled function keys, and that F1 saves the staff, level and CSV path
''' settings. The second test edits the saved file to show that a later start reads it. It then
''' writes broken XML, after which the run shows only message 90.
''' </summary>
<Collection("MT0527")>
Public Class StartTests
    Private ReadOnly mstrDef As String = Dir & "/INI/MT0527_POS売変操作確認表.xml"

    <Fact>
    Public Sub Start_shows_the_print_range_screen_and_F1_saves_the_settings()
        ' Staff "3" comes back zero-padded as "00003", both in header name 8 and in the saved
        ' config.
        Settings("Xml担当者", "3", "XmlCSV_WRITE_PATHLast", "/var/tmp", "Xml担当Level", "4")
        Dim names() As String = Nothing
        Dim fkeys As New List(Of Integer)
        Run([On](Of Frmプリント範囲.mFrmプリント範囲)(
            Sub(f)
                ' The names array is cloned so it can still be checked after the form has closed.
                names = CType(f.CntHP.mcntHP_NAME.Clone(), String())
                ' Collects every key number from 1 to 24 whose Fkey flag is set.
                fkeys.AddRange(Enumerable.Range(1, 24).Where(Function(k) f.Fkey(k)))
                Assert.Equal({"0", "99999", Format(Now, "yyyy/MM/dd"), Format(Now, "yyyy/MM/dd")}, {f.txt店舗From.Text, f.txt店舗To.Text, f.txt日付From.Text, f.txt日付To.Text})
                Assert.True(f.rbn1_1.Checked)
                Assert.Equal("MT0527ＰＯＳ売変操作確認表", f.Text)
                Assert.Equal({"年月日４*: ", "年月日５*: "}, {f.gudt項目Data(C_年月日４).mstrName, f.gudt項目Data(C_年月日５).mstrName})
            End Sub), Key(Keys.F1))
        Assert.Equal("ＰＯＳ売変操作確認表", names(0).Trim)
        Assert.Equal("00003", names(8))
        Assert.Equal({1, 3, 5, 6, 7, 8, 13, 17}, fkeys)
        Dim cfg As clsCommDB.mclsCommDB = Prog.Cfg()
        Assert.Equal({"00003", "4", "/var/tmp"}, {cfg.Xml初期設定.Xml担当者, cfg.Xml初期設定.Xml担当Level, cfg.Xml初期設定.XmlCSV_WRITE_PATHLast})
        Assert.Contains("集計単位", File.ReadAllText(mstrDef, Text.Encoding.GetEncoding("Shift_JIS")))
    End Sub

    <Fact>
    Public Sub The_screen_definition_file_is_read_when_present_and_message_90_ends_the_program_when_broken()
        Settings()
        Run(Key(Keys.F1))
        Dim sjis As Text.Encoding = Text.Encoding.GetEncoding("Shift_JIS")
        ' The title text is replaced in the saved file, so the title seen on the next start must
        ' come from the file.
        File.WriteAllText(mstrDef, File.ReadAllText(mstrDef, sjis).Replace("ＰＯＳ売変操作確認表", "売変確認"), sjis)
        Dim title As String = ""
        Run([On](Of Frmプリント範囲.mFrmプリント範囲)(Sub(f) title = f.CntHP.mcntHP_NAME(0).Trim), Key(Keys.F1))
        Assert.Equal("売変確認", title)

        ' The XML is cut off unclosed, and Run with no steps just starts the program.
        File.WriteAllText(mstrDef, "<XmlData><Xml名称>", sjis)
        Run()
        Assert.Equal({Msg(90)}, Messages)
    End Sub
End Class
