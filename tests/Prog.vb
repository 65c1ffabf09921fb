Imports System.Data.OracleClient
Imports System.Reflection

''' <summary>
''' Starts MT0527 as its Main does, on the test's thread, with the settings and rows a test gives,
''' and drives it through steps that a timer runs once each is ready. Message boxes are read and closed.
''' </summary>
Friend Module Prog
    Public ReadOnly Dir As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly mstrIni As String = File.ReadAllText(Dir & "/../../../../src/INI/初期設定.xml", Text.Encoding.GetEncoding("Shift_JIS"))

    Friend Class [Step]
        Public Ready As Func(Of Boolean)
        Public Act As Action
    End Class

    ''' <summary>Writes the settings file from the shipped one with the given elements changed.</summary>
    Public Sub Settings(ParamArray pairs() As String)
        Dim s As String = mstrIni
        For i As Integer = 0 To pairs.Length - 1 Step 2
            s = Text.RegularExpressions.Regex.Replace(s, "<" & pairs(i) & ">.*</" & pairs(i) & ">", "<" & pairs(i) & ">" & pairs(i + 1) & "</" & pairs(i) & ">")
        Next
        File.WriteAllText(Dir & "/INI/初期設定.xml", s, Text.Encoding.GetEncoding("Shift_JIS"))
        File.Delete(Dir & "/INI/MT0527_POS売変操作確認表.xml")
    End Sub

    Public Function Cfg() As clsCommDB.mclsCommDB
        Dim db As New clsCommDB.mclsCommDB With {.mstrPATH = Dir}
        db.pfc共通開始(Nothing)
        Return db
    End Function

    ''' <summary>Runs SQL on the program's database, the values as :p1, :p2 …</summary>
    Public Sub Exec(ByVal sql As String, ParamArray values() As Object)
        Dim db As clsCommDB.mclsCommDB = Cfg()
        db.pfcDBOpen()
        Dim cmd As New OracleCommand(sql, db.mcnnMate)
        For i As Integer = 0 To values.Length - 1
            cmd.Parameters.Add(New OracleParameter("p" & (i + 1), values(i)))
        Next
        cmd.ExecuteNonQuery()
        db.mcnnMate.Close()
    End Sub

    ''' <summary>Masters and URTZM rows of company 1: stores 1 本店 and 2 駅前店, staff 1 and 7, three price-changed lines on the date.</summary>
    Public Sub Rows(ByVal d As Integer)
        For Each t As String In {"URTZM", "TENPOM", "TANTOM", "SYOHNM", "SNAMEM"}
            Exec("DELETE FROM " & t)
        Next
        Exec("INSERT INTO TENPOM VALUES (1, 1, '本店')")
        Exec("INSERT INTO TENPOM VALUES (1, 2, '駅前店')")
        Exec("INSERT INTO TANTOM VALUES (1, 1, '山田')")
        Exec("INSERT INTO TANTOM VALUES (1, 7, '佐藤')")
        Exec("INSERT INTO SYOHNM VALUES (1, 1, 4900000000011, 'りんご')")
        Exec("INSERT INTO SYOHNM VALUES (1, 2, 4900000000028, 'みかん')")
        Dim sql As String = "INSERT INTO URTZM VALUES (1, :p1, :p2, :p3, :p4, 1, :p5, :p6, :p7, :p8, :p9, 0, :p10)"
        Exec(sql, 2, d, 2, 200, 7, 4900000000028L, 1000, 1280, 1, 1)
        Exec(sql, 1, d, 1, 100, 1, 4900000000011L, 150, 198, 1, 1)
        Exec(sql, 1, d - 1, 1, 90, 1, 4900000000099L, 80, 100, 2, 1)
        Exec(sql, 1, d, 1, 101, 1, 4900000000011L, 150, 198, 3, 1)
        Exec(sql, 1, d, 1, 102, 1, 4900000000011L, 150, 198, 1, 0)
    End Sub

    Public Function [When](ByVal ready As Func(Of Boolean), ByVal act As Action) As [Step]
        Return New [Step] With {.Ready = ready, .Act = act}
    End Function

    ''' <summary>Once the form of type T is the one in front, act on it.</summary>
    Public Function [On](Of T As Form)(ByVal act As Action(Of T)) As [Step]
        Return [When](Function() TypeOf Top() Is T, Sub() act(CType(Top(), T)))
    End Function

    ''' <summary>The date range typed into the print-range screen.</summary>
    Public Function Dates(Optional ByVal datFrom As String = "2026/12/01", Optional ByVal datTo As String = "2026/12/02") As [Step]
        Return [On](Of Frmプリント範囲.mFrmプリント範囲)(Sub(f)
                                                       f.txt日付From.Text = datFrom : f.txt日付To.Text = datTo
                                                   End Sub)
    End Function

    ''' <summary>A key pressed on the print-range screen.</summary>
    Public Function Key(ByVal k As Keys) As [Step]
        Return [On](Of Frmプリント範囲.mFrmプリント範囲)(Sub(f) Press(f, k))
    End Function

    Public Sub Press(ByVal f As Form, ByVal k As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {New KeyEventArgs(k)})
    End Sub

    ''' <summary>The save dialog answered with a file name, or cancelled with Nothing.</summary>
    Public Function Save(ByVal name As String) As [Step]
        Return [When](Function() Top() IsNot Nothing AndAlso Top().GetType().Name = "DialogForm", Sub() Dialog(Top(), name))
    End Function

    Private Sub Dialog(ByVal f As Form, ByVal name As String)
        If name Is Nothing Then
            f.CancelButton.PerformClick()
        Else
            Dim cbo As Control = All(f).OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown)
            cbo.Text = name
            f.AcceptButton.PerformClick()
        End If
    End Sub

    Public Function All(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(All(x)))
    End Function

    Public Function Top() As Form
        Dim forms As Form() = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToArray()
        Return If(forms.Length = 0, Nothing, forms(forms.Length - 1))
    End Function

    ''' <summary>Starts the program as Main does and runs the steps; a step left over fails the test.</summary>
    Public Sub Run(ParamArray steps() As [Step])
        gobjCommDB = New clsCommDB.mclsCommDB
        gobjTenpo = New clsTENPO.mclsTENPO
        gobjBumon = New clsBUMON.mclsBUMON
        gobjSystm = New clsSYSTM.mclsSYSTM
        gobjSyohn = New clsSYOHN.mclsSYOHN
        gobjTanto = New clsTANTO.mclsTANTO
        gobjSNAME = New clsSNAME.mclsSNAME
        gFrmプリント範囲 = New Frmプリント範囲.mFrmプリント範囲
        gdtbSname = New DataTable
        Messages.Clear()
        Dim i As Integer = 0
        Dim watch As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        Dim current As Timer = Nothing
        Dim poll As Action = Nothing
        ' Mono ticks no timer inside its own tick: an action runs in the tick that saw it ready,
        ' and a fresh timer goes on polling while it runs.
        poll = Sub()
                   Dim t As New Timer With {.Interval = 1}
                   current = t
                   AddHandler t.Tick, Sub()
                                          Dim f As Form = Top()
                                          If watch.Elapsed.TotalSeconds > 30 Then
                                              If f IsNot Nothing Then f.Close()
                                          ElseIf f IsNot Nothing AndAlso f.GetType().Name = "MessageBoxForm" Then
                                              Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                                              f.Close()
                                          ElseIf i < steps.Length AndAlso steps(i).Ready() Then
                                              t.Stop()
                                              i += 1
                                              poll()
                                              steps(i - 1).Act()
                                          End If
                                      End Sub
                   t.Start()
               End Sub
        poll()
        mFrmMT0527.Main()
        current.Stop()
        Assert.Equal(steps.Length, i)
    End Sub

    Public Function Msg(ByVal no As Integer) As String
        Dim db As clsCommDB.mclsCommDB = Cfg()
        db.pfcDBOpen()
        db.FncGET_MSG(no, no)
        db.mcnnMate.Close()
        Return db.mstrMsg_1
    End Function
End Module
