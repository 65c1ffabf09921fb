Imports System.Windows.Forms
Imports DataDynamics.ActiveReports

''' <summary>
''' 帳票出力: gintPrintType 1 プレビュー表示、2 即印字（帳票のプリンター、無ければ設定のプリンター）、3 ＰＤＦ書出し。
''' 帳票は gDBTableM が揃った後、画面の Load で作る。プレビューは Esc で閉じる。
''' </summary>
Public Class mFrmRptPrint
    Inherits Form

    ''' <summary>
    ''' The viewer fills the form; its document is set only after the report has run in Load.
    ''' </summary>
    Private mViewer As New Viewer With {.Dock = DockStyle.Fill}
    Private mRpt As RptMT0527_Out

    Public Sub New()
        Text = gstrPGMID & " " & gHeaderTitle
        Size = New Drawing.Size(1000, 700)
        StartPosition = FormStartPosition.CenterScreen
        KeyPreview = True
        Controls.Add(mViewer)
    End Sub

    Private Sub mFrmRptPrint_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then Close()
    End Sub

    Private Sub mFrmRptPrint_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' gcntFP is one shared panel: adding it here takes it off any form that held it before.
        ' FormClosed removes it again so that it doesn't stay a child of this form.
        gcntFP.Dock = DockStyle.Bottom
        Controls.Add(gcntFP)
        ' Counts 1 to 999 and wraps: 998 gives 999, and 999 gives 1.
        gobjCommDB.mintPrintSEQ_999 = gobjCommDB.mintPrintSEQ_999 Mod 999 + 1
        mRpt = New RptMT0527_Out
        mRpt.Run()
        mViewer.Document = mRpt.Document
    End Sub

    Private Sub mFrmRptPrint_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        ' Print type 1 does nothing here and leaves the preview open. Types 2 and 3 set
        ' DialogResult, which closes a form shown with ShowDialog.
        Select Case gintPrintType
            Case 2
                mRpt.Document.Print(If(gstrPrinterNm = "", gstrIniプリンター, gstrPrinterNm))
                DialogResult = DialogResult.OK
            Case 3
                If My.Application.CommandLineArgs.Count = 0 Then
                    Call New Export.Pdf.PdfExport().Export(mRpt.Document, gobjCommDB.mstrCSV_Write_File_Name)
                Else
                    Call New Export.Pdf.PdfExport().Export(mRpt.Document, gstrIniPDF_PATH & "\" & Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF")
                End If
                DialogResult = DialogResult.OK
        End Select
    End Sub

    Private Sub mFrmRptPrint_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        Controls.Remove(gcntFP)
    End Sub

End Class
