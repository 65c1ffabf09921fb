Imports System.Globalization

Namespace Frmプリント範囲

    ''' <summary>
    ''' プリント範囲画面: 画面定義の項目（店舗・日付・年月日）とラジオボタン（集計単位）を入力させ、
    ''' ファンクションキーを Frmプリント範囲_Out で業務側へ渡す。F3 中止と Shift+F1 担当者はここで処理する。
    ''' </summary>
    Public Class mFrmプリント範囲
        Inherits Form

#Region "構造体"
        ''' <summary>
        ''' Each element holds one command string in mstrConnand; the array gudtCommandData is sized
        ''' and filled outside this class.
        ''' </summary>
        Public Structure Command項目
            Public mstrConnand As String
        End Structure

        ''' <summary>
        ''' Describes one group box with up to eight buttons: mintFlag 1 shows the box, mstrGbxNm is
        ''' its caption, and Location/Size give its bounds. Each button has a visibility flag, a
        ''' position and a caption. Only button 1 carries an initial check state (mblnchkNm1_Chk).
        ''' The same layout is used for the radio groups in gudtラジオボックス項目Data.
        ''' </summary>
        Public Structure チェックボックス項目
            Public mintFlag As Integer
            Public mstrGbxNm As String
            Public mintLocationX As Integer
            Public mintLocationY As Integer
            Public mintSizeWidth As Integer
            Public mintSizeHeight As Integer
            Public mblnchkNm1Flag As Boolean
            Public mintchkNm1_X As Integer
            Public mintchkNm1_Y As Integer
            Public mstrchkNm1 As String
            Public mblnchkNm1_Chk As Boolean
            Public mblnchkNm2Flag As Boolean
            Public mintchkNm2_X As Integer
            Public mintchkNm2_Y As Integer
            Public mstrchkNm2 As String
            Public mblnchkNm3Flag As Boolean
            Public mintchkNm3_X As Integer
            Public mintchkNm3_Y As Integer
            Public mstrchkNm3 As String
            Public mblnchkNm4Flag As Boolean
            Public mintchkNm4_X As Integer
            Public mintchkNm4_Y As Integer
            Public mstrchkNm4 As String
            Public mblnchkNm5Flag As Boolean
            Public mintchkNm5_X As Integer
            Public mintchkNm5_Y As Integer
            Public mstrchkNm5 As String
            Public mblnchkNm6Flag As Boolean
            Public mintchkNm6_X As Integer
            Public mintchkNm6_Y As Integer
            Public mstrchkNm6 As String
            Public mblnchkNm7Flag As Boolean
            Public mintchkNm7_X As Integer
            Public mintchkNm7_Y As Integer
            Public mstrchkNm7 As String
            Public mblnchkNm8Flag As Boolean
            Public mintchkNm8_X As Integer
            Public mintchkNm8_Y As Integer
            Public mstrchkNm8 As String
        End Structure

        ''' <summary>
        ''' Defines one input item. mintFlag 1 means it is shown, and mintPosX/mintPosY place the
        ''' From box. mintToTxtFlag 1 adds a To box, and mintNnsMaxByte sets both the maximum length
        ''' and the width. For the shop item, mlngInitFrom/mlngInitTo are both the starting values
        ''' and the range that fnc入力誤り accepts.
        ''' </summary>
        Public Structure 項目
            Public mstrName As String
            Public mintFlag As Integer
            Public mintKey As Integer
            Public mintPosX As Integer
            Public mintPosY As Integer
            Public mintIndex As Integer
            Public mintTabStop As Integer
            Public mintHome As Integer
            Public mintOrder As Integer
            Public mintNoteFlag As Integer
            Public mstrNoteContents As String
            Public mintToTxtFlag As Integer
            Public mstrInitFrom As String
            Public mstrInitTo As String
            Public mlngInitFrom As Long
            Public mlngInitTo As Long
            Public mintNnsMaxByte As Integer
            Public mintCopyFlag As Integer
            Public mstrMemo1 As String
            Public mstrMemo2 As String
        End Structure
#End Region

        ''' <summary>
        ''' The Got, Lost and Txtchg events carry the Tag code of the text box, Out carries the key
        ''' number 1 to 24, and Rbn1Chg carries 1 or 2 for the radio button that became checked.
        ''' </summary>
        Public Event Frmプリント範囲_ShownGo()
        Public Event Frmプリント範囲_Disp_New_Go()
        Public Event Frmプリント範囲_Out(ByVal e As Integer)
        Public Event Frmプリント範囲_Lost(ByVal e As Integer)
        Public Event Frmプリント範囲_Got(ByVal e As Integer)
        Public Event Frmプリント範囲_Txtchg(ByVal e As Integer)
        Public Event Frmプリント範囲_Rbn1Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Rbn2Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Rbn3Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Chk1Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Chk2chg(ByVal e As Integer)

        Public mstr画面定義_File As String = ""
        ''' <summary>
        ''' These arrays are read from index 1 and must be filled before the form loads, because
        ''' Load reads gudt項目Data(1), (3) and (20) and gudtラジオボックス項目Data(1) directly.
        ''' </summary>
        Public gudtCommandData() As Command項目
        Public gudtチェックボックス項目Data() As チェックボックス項目
        Public gudtラジオボックス項目Data() As チェックボックス項目
        Public gudt項目Data() As 項目

        ''' <summary>使えるキー 1～24</summary>
        Public Fkey(24) As Boolean
        ''' <summary>
        ''' Set to True by F3 in sub中止. Nothing in this class sets it back to False.
        ''' </summary>
        Public mblnChk_Cancel As Boolean
        Public gblnSNAME_Home_get As Boolean
        ''' <summary>キーを渡す前の入力チェックで誤りがあれば True</summary>
        Public mblnERR_On As Boolean
        ''' <summary>
        ''' Starts as the configured staff code at Load and is replaced when Shift+F1 finds a valid
        ''' code.
        ''' </summary>
        Public glngIni担当者 As Long
        Public mcnnMate As OracleConnection
        Public gobjCommDB As clsCommDB.mclsCommDB

        Public CntHP As New cntHeadPanel.cntHeadPanel
        ''' <summary>
        ''' Declared WithEvents so that clicks on the panel's key buttons reach subKey through
        ''' CntFP_cntFP_Click.
        ''' </summary>
        Public WithEvents CntFP As New cntFkeyPanel.cntFkeyPanel
        ' Tag: 業務側へ渡すコード C_店舗F, C_店舗T, C_日付F, C_日付T, C_年月日F
        Public txt店舗From As New NnsTextBox.NnsTextBox With {.Tag = 1}
        Public txt店舗To As New NnsTextBox.NnsTextBox With {.Tag = 2}
        Public txt日付From As New NnsTextBox.NnsTextBox With {.Tag = 5}
        Public txt日付To As New NnsTextBox.NnsTextBox With {.Tag = 6}
        Public txt年月日From As New NnsTextBox.NnsTextBox With {.Tag = 39}
        Public WithEvents rbn1_1 As New RadioButton
        Public WithEvents rbn1_2 As New RadioButton
        ''' <summary>
        ''' Both radio buttons sit in this one box, so checking one unchecks the other.
        ''' </summary>
        Private ReadOnly mgbx1 As New GroupBox

        ''' <summary>
        ''' KeyPreview lets the form's KeyDown see function keys even while a text box has focus.
        ''' Every text box starts hidden. sub項目配置 later shows only the ones whose definition flag is
        ''' 1. Each handler passes the box's Tag, so the handler can tell which field changed.
        ''' </summary>
        Public Sub New()
            ClientSize = New Size(1000, 600)
            KeyPreview = True
            StartPosition = FormStartPosition.CenterScreen
            For Each txt As NnsTextBox.NnsTextBox In New NnsTextBox.NnsTextBox() {txt店舗From, txt店舗To, txt日付From, txt日付To, txt年月日From}
                txt.Visible = False
                AddHandler txt.GotFocus, Sub(s, e) RaiseEvent Frmプリント範囲_Got(CInt(CType(s, Control).Tag))
                AddHandler txt.LostFocus, Sub(s, e) RaiseEvent Frmプリント範囲_Lost(CInt(CType(s, Control).Tag))
                AddHandler txt.TextChanged, Sub(s, e) RaiseEvent Frmプリント範囲_Txtchg(CInt(CType(s, Control).Tag))
                Controls.Add(txt)
            Next
            mgbx1.Controls.AddRange(New Control() {rbn1_1, rbn1_2})
            mgbx1.Visible = False
            Controls.Add(mgbx1)
            Controls.Add(CntHP)
            Controls.Add(CntFP)
        End Sub

        Private Sub mFrmプリント範囲_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            ' CLng throws if the configured staff value is not numeric.
            glngIni担当者 = CLng(gobjCommDB.Xml初期設定.Xml担当者)
            sub項目配置(1, txt店舗From, txt店舗To)
            sub項目配置(3, txt日付From, txt日付To)
            ' Item 20 has no To box, so Nothing is passed and sub項目配置 stops after the From box.
            sub項目配置(20, txt年月日From, Nothing)
            With gudtラジオボックス項目Data(1)
                ' When the flag is not 1, the group box stays hidden. sub初期値 still sets the check
                ' state of both buttons.
                If .mintFlag = 1 Then
                    mgbx1.Visible = True
                    mgbx1.Text = .mstrGbxNm.Trim
                    mgbx1.SetBounds(.mintLocationX, .mintLocationY, .mintSizeWidth, .mintSizeHeight)
                    rbn1_1.Text = .mstrchkNm1 : rbn1_1.Visible = .mblnchkNm1Flag : rbn1_1.Location = New Point(.mintchkNm1_X, .mintchkNm1_Y)
                    rbn1_2.Text = .mstrchkNm2 : rbn1_2.Visible = .mblnchkNm2Flag : rbn1_2.Location = New Point(.mintchkNm2_X, .mintchkNm2_Y)
                End If
            End With
            ' Shop values and radio state are set here. Dates are left for the Shown handler on
            ' the business side to fill.
            sub初期値()
        End Sub

        Private Sub mFrmプリント範囲_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
            ' Raised only after the form is visible, so the business side can set dates and focus
            ' on a displayed screen.
            RaiseEvent Frmプリント範囲_ShownGo()
        End Sub

        ''' <summary>項目 intI の見出し・From・（～・To）を定義の位置に出す。</summary>
        Private Sub sub項目配置(ByVal intI As Integer, ByVal txtFrom As TextBox, ByVal txtTo As TextBox)
            ' Example: with mintPosX 300 and mintNnsMaxByte 5, the right-aligned label spans x 170
            ' to 295. The From box is 20 + 5 × 9 = 65 wide, from 300 to 365. "～" sits at 373, and
            ' the To box starts at 401 with the same width. Each call adds new labels to Controls.
            Dim udt As 項目 = gudt項目Data(intI)
            If udt.mintFlag <> 1 Then Return
            Controls.Add(New Label With {.Text = udt.mstrName.Trim, .Location = New Point(udt.mintPosX - 130, udt.mintPosY + 3), .Size = New Size(125, 20), .TextAlign = ContentAlignment.TopRight})
            txtFrom.Visible = True
            txtFrom.SetBounds(udt.mintPosX, udt.mintPosY, 20 + udt.mintNnsMaxByte * 9, 22)
            txtFrom.MaxLength = udt.mintNnsMaxByte
            If txtTo Is Nothing OrElse udt.mintToTxtFlag <> 1 Then Return
            Controls.Add(New Label With {.Text = "～", .Location = New Point(txtFrom.Right + 8, udt.mintPosY + 3), .AutoSize = True})
            txtTo.Visible = True
            txtTo.SetBounds(txtFrom.Right + 36, udt.mintPosY, txtFrom.Width, 22)
            txtTo.MaxLength = udt.mintNnsMaxByte
        End Sub

        ''' <summary>店舗と集計単位を開始時の値に戻す（日付は ShownGo で業務側が入れる）。</summary>
        Private Sub sub初期値()
            ' A shop value of 99999 means no fixed shop, so the definition's range is offered. Any
            ' other value locks both boxes to that single shop. CInt throws on a non-numeric
            ' setting.
            Dim intShori As Integer = CInt(gobjCommDB.Xml初期設定.Xml処理店舗)
            If intShori <> 99999 Then
                txt店舗From.Text = CStr(intShori) : txt店舗To.Text = CStr(intShori)
                txt店舗From.Enabled = False : txt店舗To.Enabled = False
            Else
                txt店舗From.Text = CStr(gudt項目Data(1).mlngInitFrom)
                txt店舗To.Text = CStr(gudt項目Data(1).mlngInitTo)
            End If
            rbn1_1.Checked = gudtラジオボックス項目Data(1).mblnchkNm1_Chk
            ' rbn1_2 is set explicitly to the opposite of rbn1_1, so exactly one button ends up
            ' checked even when the stored flag is False.
            rbn1_2.Checked = Not rbn1_1.Checked
        End Sub

        Private Sub rbn1_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbn1_1.CheckedChanged, rbn1_2.CheckedChanged
            ' CheckedChanged fires for both the button losing its check and the one gaining it.
            ' Filtering on Checked raises the event once per change, with the new choice.
            If CType(sender, RadioButton).Checked Then RaiseEvent Frmプリント範囲_Rbn1Chg(If(sender Is rbn1_1, 1, 2))
        End Sub

        ''' <summary>
        ''' Copies the allowed keys into the panel and redraws it. Call this after changing Fkey so
        ''' the enabled buttons match what subKey accepts.
        ''' </summary>
        Public Sub subFkey_Function()
            For intI As Integer = 1 To 24
                CntFP.mcntFPintF_FUNC(intI) = Fkey(intI)
            Next
            CntFP.cntsubFP_Disp(1)
        End Sub

        Private Sub mFrmプリント範囲_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
            ' Keys outside F1 to F12 pass through untouched. Handled stops a function key from
            ' also reaching the focused control.
            If e.KeyCode < Keys.F1 OrElse e.KeyCode > Keys.F12 Then Return
            e.Handled = True
            ' Maps F1–F12 to 1–12, and adds 12 when Shift is held. For example, Shift+F1 gives 0 +
            ' 1 + 12 = 13.
            subKey(e.KeyCode - Keys.F1 + 1 + If(e.Shift, 12, 0))
        End Sub

        Private Sub CntFP_cntFP_Click(ByVal intKey As Integer) Handles CntFP.cntFP_Click
            subKey(intKey)
        End Sub

        Private Sub subKey(ByVal intKey As Integer)
            ' Both keyboard presses and panel clicks arrive here. A key whose Fkey entry is False
            ' is ignored.
            If Not Fkey(intKey) Then Return
            Select Case intKey
                Case 3
                    sub中止()
                Case 13
                    sub担当者()
                ' Validation runs before every other key, and Out is raised even when it fails.
                ' The Out handler must check mblnERR_On itself.
                Case Else
                    mblnERR_On = fnc入力誤り()
                    RaiseEvent Frmプリント範囲_Out(intKey)
            End Select
        End Sub

        ''' <summary>表示中の店舗は範囲内の整数で From ≦ To、日付は yyyy/MM/dd の実在日で From ≦ To。</summary>
        Private Function fnc入力誤り() As Boolean
            ' Hidden boxes are skipped, and txt年月日From is not checked.
            Dim lngFrom, lngTo As Long
            Dim datFrom, datTo As Date
            If txt店舗From.Visible Then
                With gudt項目Data(1)
                    ' NumberStyles.None rejects signs, spaces and separators, so "-1" or " 10"
                    ' count as errors. With a range of 1 to 999, "0" and "1000" fail.
                    If Not Long.TryParse(txt店舗From.Text, NumberStyles.None, Nothing, lngFrom) OrElse lngFrom < .mlngInitFrom OrElse lngFrom > .mlngInitTo Then Return True
                    ' The To shop has no separate lower-bound check because From ≦ To already
                    ' covers it. For example, From "10" with To "5" fails on lngFrom > lngTo.
                    If txt店舗To.Visible AndAlso (Not Long.TryParse(txt店舗To.Text, NumberStyles.None, Nothing, lngTo) OrElse lngTo > .mlngInitTo OrElse lngFrom > lngTo) Then Return True
                End With
            End If
            If txt日付From.Visible Then
                ' The format must match exactly, so a month or day written without its leading
                ' zero fails.
                If Not Date.TryParseExact(txt日付From.Text, "yyyy/MM/dd", CultureInfo.InvariantCulture, DateTimeStyles.None, datFrom) Then Return True
                If txt日付To.Visible AndAlso (Not Date.TryParseExact(txt日付To.Text, "yyyy/MM/dd", CultureInfo.InvariantCulture, DateTimeStyles.None, datTo) OrElse datFrom > datTo) Then Return True
            End If
            Return False
        End Function

        ''' <summary>F3 中止: 入力を開始時の値に戻す。</summary>
        Private Sub sub中止()
            ' Resets shop and radio state before raising the events. Changing the radio check here
            ' can itself raise Rbn1Chg.
            mblnChk_Cancel = True
            sub初期値()
            ' ShownGo lets the business side refill the dates, then Disp_New_Go follows.
            RaiseEvent Frmプリント範囲_ShownGo()
            RaiseEvent Frmプリント範囲_Disp_New_Go()
        End Sub

        ''' <summary>Shift+F1 担当者: 担当者マスタにあるコードを今の担当者にする。</summary>
        Private Sub sub担当者()
            Using frm As New cls共通.mFrmPassWord
                ' Cancelling the dialog leaves the current staff code unchanged.
                If frm.ShowDialog(Me) <> DialogResult.OK Then Return
                Dim objTanto As New clsTANTO.mclsTANTO With {.mcnnMate = mcnnMate, .mobjcommDB = gobjCommDB, .mintKAISYA = CInt(gobjCommDB.Xml初期設定.Xml会社)}
                ' The code is looked up in TANTOM for the configured company. Non-numeric input
                ' skips the lookup and goes straight to the message branch.
                If Long.TryParse(frm.txtPassWord.Text, objTanto.mlngCD) AndAlso objTanto.fncTANTO_Check() Then
                    glngIni担当者 = objTanto.mlngCD
                    ' Header slot 8 shows the code zero-padded to five digits, for example 42
                    ' becomes "00042".
                    CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
                    CntHP.mcntHP_Disp()
                ElseIf gobjCommDB.FncGET_MSG(91, 91) Then
                    CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
                    CntFP.cntsubFP_Disp(5)
                End If
            End Using
        End Sub

        Public Function fncTenpo_Nm_Get(ByVal intCd As Integer) As String
            Return fnc名称("TENPOM", intCd)
        End Function

        Public Function fncBumon_Nm_Get(ByVal intCd As Integer) As String
            Return fnc名称("BUMONM", intCd)
        End Function

        ''' <summary>店舗マスタ・部門マスタの名前（設定の会社）。無ければ ""。</summary>
        Private Function fnc名称(ByVal strTable As String, ByVal intCd As Integer) As String
            ' The table name comes only from the two fixed literals passed by the callers above.
            ' The company and code go in as bind parameters. Only the first row's NM is used.
            Dim dtb As DataTable = clsCommDB.fncSelect(mcnnMate, "SELECT NM FROM " & strTable & " WHERE KAISYA = :p1 AND CD = :p2", CInt(gobjCommDB.Xml初期設定.Xml会社), intCd)
            If dtb.Rows.Count = 0 Then Return ""
            Return dtb.Rows(0)("NM").ToString()
        End Function

    End Class

End Namespace
