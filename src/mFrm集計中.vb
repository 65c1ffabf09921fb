Imports System.Windows.Forms
Imports System.Data.OracleClient

''' <summary>
''' Runs each command in order over one connection and stores table i in glstDT(i). DialogResult is
''' set to OK only after every command has returned a table; a failed open, a Nothing table or an
''' exception gives Abort, and the 中止 button Cancel. An empty list still opens the connection and ends with OK.
''' </summary>
Public Class mFrm集計中

#Region "定数宣言"


#End Region

#Region "変数宣言"
    Private gstrIniオラクル As String = ""          '接続文字列
    Private gstrPGMID As String = ""                '自身のプログラムID
    Private gobjCommDB As clsCommDB.mclsCommDB = Nothing    '共通クラス
    Private glstCmd As List(Of OracleCommand) = Nothing
    Public glstDT As List(Of DataTable) = Nothing
    Private gblnCancel As Boolean = False
#End Region

#Region "Propertyの定義"

#End Region

#Region "Functionの定義"

#End Region

#Region "SubRoutineの定義"
    Public Sub New(ByVal objCommDB As clsCommDB.mclsCommDB, ByVal strIniオラクル As String _
            , ByVal strPGMID As String, ByVal lstCmd As List(Of OracleCommand))

        gobjCommDB = objCommDB
        gstrIniオラクル = strIniオラクル
        gstrPGMID = strPGMID
        glstCmd = lstCmd

        'DataTableのリスト作成
        glstDT = New List(Of DataTable)
        Dim cmd As OracleCommand
        ' One Nothing slot per command, so each result can be stored by its position.
        For Each cmd In glstCmd
            glstDT.Add(Nothing)
        Next

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    Private Sub mFrm集計中_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim dba As mclsDbDataAccess = Nothing
        Dim cmd As OracleCommand

        pbrsyori.Maximum = glstCmd.Count
        Try
            dba = New mclsDbDataAccess(gobjCommDB, gstrIniオラクル, gstrPGMID)
            If dba.pfcOpen() = False Then
                '接続失敗時処理中止
                Me.DialogResult = Windows.Forms.DialogResult.Abort
                Me.Close()
                Return
            End If

            pbrsyori.Value = 0
            Application.DoEvents()

            For Each cmd In glstCmd
                ' The progress value doubles as the list index, which keeps each table beside its
                ' command.
                glstDT(pbrsyori.Value) = dba.pfcGetTbl(cmd)
                If glstDT(pbrsyori.Value) Is Nothing Then
                    Me.DialogResult = Windows.Forms.DialogResult.Abort
                    Me.Close()
                    Return
                End If
                pbrsyori.Value = pbrsyori.Value + 1
                Application.DoEvents()
                ' 中止 closed the form: stop here, so that it ends with Cancel.
                If gblnCancel Then Return
            Next

        Catch excpt As Exception
            gobjCommDB.psbログ出力ERR("データベース例外エラー," & gstrPGMID, "", Nothing)
            '処理中断
            Me.DialogResult = Windows.Forms.DialogResult.Abort
            Me.Close()

            Exit Sub

        Finally
            ' Runs on every exit, including the early Returns and the Catch.
            If Not dba Is Nothing Then
                dba.pfcClose()
            End If

        End Try

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()


    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        MsgBox("処理中断が宣言されました.")
        gobjCommDB.psbログ出力("ユーザーキャンセルされました。")
        gblnCancel = True
        Me.Close()
    End Sub
#End Region

End Class
