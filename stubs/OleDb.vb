' Stand-in for System.Data.OleDb, whose Access engine (Jet/ACE) does not exist here and which Mono does not
' implement: only what Form1 calls, handed on to Mono.Data.Sqlite. The Access file named by Data Source is
' opened as an SQLite file, its drive's root taken from the environment variable DRIVE_C.
Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable
        Friend ReadOnly Connection As Mono.Data.Sqlite.SqliteConnection

        Public Sub New(connectionString As String)
            Dim builder As New Common.DbConnectionStringBuilder() With {.ConnectionString = connectionString}
            Dim path As String = CStr(builder("Data Source")).Substring(2).Replace("\", "/")
            Connection = New Mono.Data.Sqlite.SqliteConnection(
                "Data Source=" & Environment.GetEnvironmentVariable("DRIVE_C") & path & ";FailIfMissing=True")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Connection.Dispose()
        End Sub
    End Class

    Public Class OleDbCommand
        Implements IDisposable
        Friend ReadOnly Command As Mono.Data.Sqlite.SqliteCommand

        Public Sub New(sql As String, connection As OleDbConnection)
            Command = New Mono.Data.Sqlite.SqliteCommand(sql, connection.Connection)
        End Sub

        Public ReadOnly Property Parameters As Mono.Data.Sqlite.SqliteParameterCollection
            Get
                Return Command.Parameters
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            Command.Dispose()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Inherits Common.DbDataAdapter

        Public Sub New(command As OleDbCommand)
            SelectCommand = command.Command
        End Sub

        Public Sub New(sql As String, connectionString As String)
            Me.New(New OleDbCommand(sql, New OleDbConnection(connectionString)))
        End Sub
    End Class
End Namespace
