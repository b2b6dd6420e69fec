' Stand-in for System.Data.OleDb off Windows. That package's calls work on Windows only, and
' neither SQL Server nor its SQLNCLI provider runs here, so each class below wraps its MySql.Data
' counterpart and hands every call on to it: the local MariaDB stands in for SQL Server. Only the
' members that CDBMSSQL and its callers use are here.
Imports System.Data
Imports System.Data.Common
Imports MySql.Data.MySqlClient

Public Class OleDbConnection
    Friend ReadOnly Connection As MySqlConnection

    ' The Provider key names the OLE DB provider, which MySql.Data does not know; the rest of the
    ' string is handed on as it is.
    Public Sub New(ByVal connectionString As String)
        Dim builder As New DbConnectionStringBuilder()
        builder.ConnectionString = connectionString
        builder.Remove("Provider")
        Connection = New MySqlConnection(builder.ConnectionString)
    End Sub

    Public Sub Open()
        Connection.Open()
    End Sub

    Public Sub Close()
        Connection.Close()
    End Sub

    Public Function BeginTransaction() As OleDbTransaction
        Return New OleDbTransaction(Connection.BeginTransaction())
    End Function
End Class

Public Class OleDbTransaction
    Friend ReadOnly Transaction As MySqlTransaction

    Friend Sub New(ByVal transaction As MySqlTransaction)
        Me.Transaction = transaction
    End Sub

    Public Sub Commit()
        Transaction.Commit()
    End Sub

    Public Sub Rollback()
        Transaction.Rollback()
    End Sub
End Class

Public Class OleDbCommand
    Friend ReadOnly Command As MySqlCommand

    Public Sub New(ByVal query As String, ByVal connection As OleDbConnection)
        Command = New MySqlCommand(query, connection.Connection)
    End Sub

    Public Sub New(ByVal query As String, ByVal connection As OleDbConnection, ByVal transaction As OleDbTransaction)
        Command = New MySqlCommand(query, connection.Connection, transaction.Transaction)
    End Sub

    Public Function ExecuteNonQuery() As Integer
        Return Command.ExecuteNonQuery()
    End Function
End Class

Public Class OleDbDataAdapter
    Private ReadOnly Adapter As MySqlDataAdapter

    Public Sub New(ByVal query As String, ByVal connection As OleDbConnection)
        Adapter = New MySqlDataAdapter(query, connection.Connection)
    End Sub

    Public Sub New(ByVal command As OleDbCommand)
        Adapter = New MySqlDataAdapter(command.Command)
    End Sub

    Public Function Fill(ByVal dataTable As DataTable) As Integer
        Return Adapter.Fill(dataTable)
    End Function
End Class
