' Replacement of System.Data.OracleClient (Oracle's server can't be had here).
' Every call is handed on to Npgsql and the local PostgreSQL that stubs/OracleClient/start-db.sh starts.
Imports System.Data.Common
Imports Npgsql
Imports NpgsqlTypes

Namespace System.Data.OracleClient

    Public Class OracleConnection
        Implements IDisposable

        Friend mcnn As NpgsqlConnection
        Private mstrConnect As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        ''' <summary>Oracle form "Data Source=host:port/service;User Id=..;Password=.." mapped onto Npgsql's keys.</summary>
        Public Property ConnectionString As String
            Get
                Return mstrConnect
            End Get
            Set(ByVal value As String)
                mstrConnect = value
                Dim ora As New DbConnectionStringBuilder With {.ConnectionString = value}
                Dim pg As New NpgsqlConnectionStringBuilder
                Dim src As String = CStr(ora("Data Source"))
                Dim hostPort As String = src.Split("/"c)(0)
                pg.Database = If(src.Contains("/"), src.Split("/"c)(1), "")
                pg.Host = hostPort.Split(":"c)(0)
                If hostPort.Contains(":") Then pg.Port = CInt(hostPort.Split(":"c)(1))
                pg.Username = CStr(ora("User Id"))
                If ora.ContainsKey("Password") Then pg.Password = CStr(ora("Password"))
                mcnn = New NpgsqlConnection(pg.ConnectionString)
            End Set
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                If mcnn Is Nothing Then Return ConnectionState.Closed
                Return mcnn.State
            End Get
        End Property

        Public Sub Open()
            mcnn.Open()
        End Sub

        Public Sub Close()
            If mcnn IsNot Nothing Then mcnn.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If mcnn IsNot Nothing Then mcnn.Dispose()
        End Sub
    End Class

    Public Class OracleParameter
        Public Property ParameterName As String
        Public Property Value As Object

        Public Sub New(ByVal name As String, ByVal value As Object)
            ParameterName = name
            Me.Value = value
        End Sub
    End Class

    Public Class OracleParameterCollection
        Inherits List(Of OracleParameter)
    End Class

    Public Class OracleCommand
        Implements IDisposable

        Public Property CommandText As String
        Public Property Connection As OracleConnection
        Public ReadOnly Property Parameters As New OracleParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String)
            CommandText = cmdText
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OracleConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        ''' <summary>:name parameters go as untyped values, so the server types them as Oracle does; "" goes as NULL.</summary>
        Private Function fncPgCommand() As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(CommandText, Connection.mcnn)
            For Each p As OracleParameter In Parameters
                Dim v As Object = p.Value
                If v Is Nothing OrElse TypeOf v Is DBNull OrElse v.ToString() = "" Then
                    v = DBNull.Value
                Else
                    v = Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
                End If
                cmd.Parameters.Add(New NpgsqlParameter(p.ParameterName.TrimStart(":"c), NpgsqlDbType.Unknown) With {.Value = v})
            Next
            Return cmd
        End Function

        Public Function ExecuteReader() As IDataReader
            Return fncPgCommand().ExecuteReader()
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd As NpgsqlCommand = fncPgCommand()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>
        ''' Disposing does nothing in this stub, unlike System.Data.OracleClient, where disposing an
        ''' OracleCommand releases its resources.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
