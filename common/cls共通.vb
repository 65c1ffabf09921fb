Namespace cls共通

    ''' <summary>日付管理: 週開始曜日、期首、締日</summary>
    Public Class mCls日付管理
        Public mint週開始 As Integer
        Public mint期首 As Integer
        Public mint締日 As Integer
    End Class

    ''' <summary>担当者コードの入力（ＯＫ／キャンセル）</summary>
    Public Class mFrmPassWord
        Inherits Form

        ''' <summary>
        ''' Masks what is typed. The caller reads Text after ShowDialog returns OK.
        ''' </summary>
        Public WithEvents txtPassWord As New TextBox With {.Location = New Point(20, 40), .Width = 200, .UseSystemPasswordChar = True}
        ''' <summary>
        ''' Setting DialogResult on the buttons closes ShowDialog with that result, without a click
        ''' handler.
        ''' </summary>
        Public WithEvents btnOK As New Button With {.Text = "ＯＫ", .Location = New Point(20, 80), .DialogResult = DialogResult.OK}
        Public WithEvents btnCancel As New Button With {.Text = "キャンセル", .Location = New Point(130, 80), .DialogResult = DialogResult.Cancel}

        Public Sub New()
            Text = "担当者"
            ClientSize = New Size(250, 120)
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            Controls.Add(New Label With {.Text = "担当者コードを入力してください。", .Location = New Point(20, 12), .AutoSize = True})
            Controls.AddRange(New Control() {txtPassWord, btnOK, btnCancel})
            ' Enter acts as OK and Esc acts as Cancel.
            AcceptButton = btnOK
            CancelButton = btnCancel
        End Sub
    End Class

End Namespace

Namespace NnsTextBox
    ''' <summary>入力ボックス</summary>
    Public Class NnsTextBox
        Inherits TextBox
    End Class
End Namespace

Namespace cntHeadPanel
    ''' <summary>画面上部のヘッダー: 0 タイトル、1～11 システム名・バージョン・店舗・端末・担当者・プリンター</summary>
    Public Class cntHeadPanel
        Inherits Panel

        ''' <summary>
        ''' Twelve slots, 0 to 11. Callers fill them and then call mcntHP_Disp. Frmプリント範囲 writes the
        ''' staff code to slot 8, and the settings form writes the printer to slot 11.
        ''' </summary>
        Public mcntHP_NAME(11) As String
        Private ReadOnly mlblTitle As New Label With {.Dock = DockStyle.Top, .Height = 30, .Font = New Font(FontFamily.GenericSansSerif, 14, FontStyle.Bold)}
        Private ReadOnly mlblInfo As New Label With {.Dock = DockStyle.Fill}

        Public Sub New()
            Dock = DockStyle.Top
            Height = 52
            ' mlblInfo is added before mlblTitle so that the title docks to the top and the info
            ' label fills the space left below it.
            Controls.Add(mlblInfo)
            Controls.Add(mlblTitle)
        End Sub

        Public Sub mcntHP_Init()
            For intI As Integer = 0 To 11
                mcntHP_NAME(intI) = ""
            Next
        End Sub

        Public Sub mcntHP_Disp()
            mlblTitle.Text = mcntHP_NAME(0)
            ' Joins slots 1 to 11 with two spaces. Empty slots still produce their separators.
            mlblInfo.Text = String.Join("  ", mcntHP_NAME, 1, 11)
        End Sub
    End Class
End Namespace

Namespace cntFkeyPanel
    ''' <summary>ファンクションキー表示: 上段 F1～F12、下段 Shift+F1～F12 (13～24)、メッセージとプログレスバー</summary>
    Public Class cntFkeyPanel
        Inherits Panel

        ''' <summary>
        ''' Index 0 is never displayed. The key arrays are used from 1 to 24.
        ''' </summary>
        Public mcntFPintF_FUNC(24) As Boolean
        Public mcntFPstrL_NAME(24) As String
        Public mcntFPstrB_NAME(24) As String
        Public mcntFPcolBColor(24) As Color
        Public mcntFPcolFColor(24) As Color
        Public mcntFPstrMsg As String = ""
        ''' <summary>(0) 最大値 (1) 現在値</summary>
        Public mcntFPintPbar(1) As Integer

        ''' <summary>キーのボタンが押された（1～24）</summary>
        Public Event cntFP_Click(ByVal intKey As Integer)

        Private ReadOnly mbtnKey(24) As Button
        Private ReadOnly mlblMsg As New Label With {.Location = New Point(4, 2), .Size = New Size(700, 20)}
        Private ReadOnly mpbr As New ProgressBar With {.Location = New Point(710, 2), .Size = New Size(280, 18)}

        Public Sub New()
            Dock = DockStyle.Bottom
            Height = 112
            Controls.Add(mlblMsg)
            Controls.Add(mpbr)
            For intI As Integer = 1 To 24
                ' Key n goes in column (n − 1) Mod 12 and row (n − 1) \ 12. For example, key 13 is
                ' at column 0, row 1, which is location (4, 68).
                mbtnKey(intI) = New Button With {.Tag = intI, .Size = New Size(80, 40),
                    .Location = New Point(4 + ((intI - 1) Mod 12) * 82, 24 + ((intI - 1) \ 12) * 44)}
                ' The Tag carries the key number, so a single lambda serves all 24 buttons.
                AddHandler mbtnKey(intI).Click, Sub(s, e) RaiseEvent cntFP_Click(CInt(CType(s, Button).Tag))
                Controls.Add(mbtnKey(intI))
            Next
            ' After Init every bottom name is "", so mode 1 starts with all buttons hidden and
            ' disabled.
            mcntFP_Init()
            cntsubFP_Disp(1)
        End Sub

        Public Sub mcntFP_Init()
            For intI As Integer = 0 To 24
                mcntFPintF_FUNC(intI) = False
                mcntFPstrL_NAME(intI) = ""
                mcntFPstrB_NAME(intI) = ""
                mcntFPcolBColor(intI) = SystemColors.Control
                mcntFPcolFColor(intI) = SystemColors.ControlText
            Next
            mcntFPstrMsg = ""
        End Sub

        ''' <summary>1 キーの表示, 5 メッセージ, 6 プログレスバー</summary>
        Public Sub cntsubFP_Disp(ByVal intMode As Integer)
            Select Case intMode
                Case 1
                    For intI As Integer = 1 To 24
                        With mbtnKey(intI)
                            .Text = mcntFPstrL_NAME(intI) & vbCrLf & mcntFPstrB_NAME(intI)
                            ' A button appears only when its bottom name is non-empty, and it is
                            ' clickable only when its FUNC flag is True.
                            .Visible = mcntFPstrB_NAME(intI) <> ""
                            .Enabled = mcntFPintF_FUNC(intI)
                            .BackColor = mcntFPcolBColor(intI)
                            .ForeColor = mcntFPcolFColor(intI)
                        End With
                    Next
                Case 5
                    mlblMsg.Text = mcntFPstrMsg
                Case 6
                    ' The maximum is kept at 1 or more, and the value is clamped into range. For
                    ' example, (0) = 0 and (1) = 5 gives a maximum of 1 and a value of 1.
                    mpbr.Maximum = Math.Max(mcntFPintPbar(0), 1)
                    mpbr.Value = Math.Min(Math.Max(mcntFPintPbar(1), 0), mpbr.Maximum)
            End Select
            ' Any other mode only refreshes the panel.
            Refresh()
        End Sub
    End Class
End Namespace
