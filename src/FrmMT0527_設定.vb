Imports System.Windows.Forms
Imports System.Drawing

''' <summary>
''' 設定: 帳票のプリンターを選ぶ（インストール済みから選ぶか入力）。ＯＫで gstrPrinterNm、ヘッダー 11 と
''' 画面定義ファイルの Xmlプリンター を書き換える。キャンセルは何も変えない。
''' </summary>
Public Class FrmMT0527_設定
    Inherits Form

    ''' <summary>
    ''' The combo box stays editable, so a name not found among the installed printers can be typed.
    ''' </summary>
    Public WithEvents cboPrinter As New ComboBox With {.Location = New Point(20, 40), .Width = 320}
    Public WithEvents btnOK As New Button With {.Text = "ＯＫ", .Location = New Point(150, 80), .DialogResult = DialogResult.OK}
    Public WithEvents btnCancel As New Button With {.Text = "キャンセル", .Location = New Point(250, 80), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = gstrPGMID & " 設定"
        ClientSize = New Size(360, 120)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        Controls.Add(New Label With {.Text = "プリンター", .Location = New Point(20, 14), .AutoSize = True})
        Controls.AddRange(New Control() {cboPrinter, btnOK, btnCancel})
        AcceptButton = btnOK
        CancelButton = btnCancel
        For Each strName As String In Drawing.Printing.PrinterSettings.InstalledPrinters
            cboPrinter.Items.Add(strName)
        Next
        ' The current printer name is shown even when it is not in the installed list.
        cboPrinter.Text = gstrPrinterNm
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Dim strFile As String = gstrAPL_PATH & gFrmプリント範囲.mstr画面定義_File
        Dim sjis As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(mFrmMT0527.XmlData))
        Dim udtXml As mFrmMT0527.XmlData

        ' The global name and header slot 11 change before the file is read. If reading or writing
        ' the file throws, the in-memory name has already changed.
        gstrPrinterNm = cboPrinter.Text.Trim
        gFrmプリント範囲.CntHP.mcntHP_NAME(11) = gstrPrinterNm
        gFrmプリント範囲.CntHP.mcntHP_Disp()

        ' The whole definition is read and written back, so every other field is kept as it was
        ' deserialized. The dialog then closes through the button's DialogResult.
        Using sr As New IO.StreamReader(strFile, sjis)
            udtXml = CType(serializer.Deserialize(sr), mFrmMT0527.XmlData)
        End Using
        udtXml.Xmlプリンター = gstrPrinterNm
        Using sw As New IO.StreamWriter(strFile, False, sjis)
            serializer.Serialize(sw, udtXml)
        End Using
    End Sub

End Class
