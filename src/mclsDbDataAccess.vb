Imports System.Data.OracleClient

''' <summary>
''' 集計用のＤＢアクセス: 自分の接続を開き、コマンドを実行して結果の DataTable を返す。失敗は共通クラスでログに残す。
''' </summary>
Public Class mclsDbDataAccess

    Private mobjCommDB As clsCommDB.mclsCommDB
    Private mstrPGMID As String
    ''' <summary>
    ''' Each instance has one connection. pfcOpen must succeed before pfcGetTbl, which attaches each
    ''' command to that connection, and pfcClose ends it.
    ''' </summary>
    Private mcnn As OracleConnection

    Public Sub New(ByVal objCommDB As clsCommDB.mclsCommDB, ByVal strIniオラクル As String, ByVal strPGMID As String)
        mobjCommDB = objCommDB
        mstrPGMID = strPGMID
        mcnn = New OracleConnection(strIniオラクル)
    End Sub

    Public Function pfcOpen() As Boolean
        Try
            mcnn.Open()
            Return True
        Catch ex As Exception
            mobjCommDB.psbログ出力ERR(mstrPGMID, "データベース接続エラー", ex)
            Return False
        End Try
    End Function

    Public Function pfcGetTbl(ByVal cmd As OracleCommand) As DataTable
        Dim dtb As New DataTable
        Try
            cmd.Connection = mcnn
            Using rdr As IDataReader = cmd.ExecuteReader()
                ' All rows are read into the table before Using disposes the reader, and Using
                ' also disposes it when reading fails.
                dtb.Load(rdr)
            End Using
            Return dtb
        Catch ex As Exception
            mobjCommDB.psbログ出力ERR(mstrPGMID, "データ取得エラー", ex)
            ' A failure gives Nothing after logging, while a query with no rows gives an empty
            ' table, so callers can tell the two apart.
            Return Nothing
        End Try
    End Function

    Public Sub pfcClose()
        mcnn.Close()
    End Sub

End Class
