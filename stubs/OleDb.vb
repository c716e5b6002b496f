' Stand-in for the Jet 4.0 OLE DB provider, which exists only on Windows: the program's
' System.Data.OleDb classes, with only the members that frmEntrada calls. The Data Source of the
' connection string is opened as a SQLite database through Mono.Data.Sqlite, and the form's own
' SELECT text runs on it. Compiled into the program only where the OS is not Windows_NT.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Friend ReadOnly Conexion As SqliteConnection

        Public Sub New(ByVal connectionString As String)
            Dim jet As New Common.DbConnectionStringBuilder()
            jet.ConnectionString = connectionString
            ' As Jet does, Open fails when the database file does not exist.
            Dim sqlite As New SqliteConnectionStringBuilder()
            sqlite.DataSource = jet("Data Source")
            sqlite.FailIfMissing = True
            Conexion = New SqliteConnection(sqlite.ConnectionString)
        End Sub

        Public Sub Open()
            Conexion.Open()
        End Sub

        Public Sub Close()
            Conexion.Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Inherits Common.DbDataAdapter

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            CType(Me, IDbDataAdapter).SelectCommand = New SqliteCommand(selectCommandText, selectConnection.Conexion)
        End Sub
    End Class

    ' The form builds one but never asks it for update commands, so it holds nothing.
    Public Class OleDbCommandBuilder
        Public Sub New(ByVal adapter As OleDbDataAdapter)
        End Sub
    End Class

End Namespace
