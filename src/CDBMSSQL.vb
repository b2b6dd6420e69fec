' Wraps OLE DB access to a SQL Server database through the SQLNCLI provider. The constructor
' builds a default connection string from the DBServer and DBName app settings and stores it in
' the ConnectionString property. The EstablishConnection overloads open and return a connection,
' and List and sqlExecute run text against a connection the caller supplies, optionally inside a
' transaction from that connection. The class holds no connection itself, so the caller owns and
' closes every connection it gets back.
Imports System.Data
Imports System.Data.OleDb
Public Class CDBMSSQL
    Private _ConnectionString As String

    Public Sub New()
        ' A missing app setting concatenates as an empty string under VB's & operator, so
        ' construction succeeds and any problem only surfaces when a connection is opened.
        ConnectionString = "Provider=SQLNCLI;Server=" & System.Configuration.ConfigurationSettings.AppSettings("DBServer") & ";Database=" & System.Configuration.ConfigurationSettings.AppSettings("DBName") & ";Uid=POSAdmin;Pwd=<password> ;Connect Timeout=60000;default command timeout=60000;"
    End Sub

    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal Value As String)
            _ConnectionString = Value
        End Set
    End Property

    ''' <summary>
    ''' Opens with whatever ConnectionString holds at call time, so setting the property beforehand
    ''' redirects this overload.
    ''' </summary>
    Public Function EstablishConnection() As OleDbConnection
        Dim cnn As New OleDbConnection(ConnectionString)
        cnn.Open()
        Return cnn
    End Function

    ''' <summary>
    ''' An empty or Nothing DBServer compares equal to "" in VB, so it falls back to the
    ''' ConnectionString property and DBName is ignored. Otherwise the local ConnectionString
    ''' shadows the property, which stays unchanged.
    ''' </summary>
    Public Function EstablishConnection(ByVal DBServer As String, ByVal DBName As String) As OleDbConnection
        Dim cnn As OleDbConnection
        If DBServer = "" Then
            cnn = New OleDbConnection(ConnectionString)
        Else
            Dim ConnectionString As String = "Provider=SQLNCLI;Server=" & DBServer & ";DATABASE=" & DBName & ";Uid=POSAdmin;PASSWORD=<password>;Connect Timeout=60000;default command timeout=60000;"
            cnn = New OleDbConnection(ConnectionString)
        End If
        cnn.Open()
        Return cnn
    End Function

    Public Function EstablishConnection(ByVal DBServer As String, ByVal DBName As String, ByVal Username As String, ByVal Password As String) As OleDbConnection
        Dim cnn As OleDbConnection

        If DBServer = "" Then
            cnn = New OleDbConnection(ConnectionString)
        Else
            Dim ConnectionString As String = "Provider=SQLNCLI;Server=" & DBServer & ";DATABASE=" & DBName & ";UID=" & Username & ";PASSWORD=" & Password & ";Connect Timeout=60000;default command timeout=60000;"
            cnn = New OleDbConnection(ConnectionString)
        End If
        cnn.Open()
        Return cnn
    End Function

    Public Function List(ByVal query As String, ByVal objCnn As OleDbConnection) As DataTable
        Dim dtblListing As New DataTable
        Dim da As New OleDbDataAdapter(query, objCnn)

        da.Fill(dtblListing)
        Return dtblListing
    End Function

    ''' <summary>
    ''' The command is bound to the transaction so the read sees its uncommitted changes; the
    ''' transaction must belong to objCnn.
    ''' </summary>
    Public Function List(ByVal query As String, ByVal objCnn As OleDbConnection, ByVal objTransaction As OleDbTransaction) As DataTable
        Dim dtblListing As New DataTable
        Dim objCommand As New OleDbCommand(query, objCnn, objTransaction)
        Dim da As New OleDbDataAdapter(objCommand)

        da.Fill(dtblListing)
        Return dtblListing
    End Function

    ''' <summary>
    ''' ExecuteNonQuery reports -1 for statements that affect no rows, such as DDL, and the check
    ''' clamps that to 0. An UPDATE touching 3 rows returns 3, and a CREATE TABLE returns 0.
    ''' </summary>
    Public Function sqlExecute(ByVal query As String, ByVal cnn As OleDbConnection) As Integer
        Dim noOfRows As Integer
        Dim myCommand As New OleDbCommand(query, cnn)
        noOfRows = myCommand.ExecuteNonQuery()

        If noOfRows > 0 Then
            Return noOfRows
        Else
            Return 0
        End If
    End Function

    Public Function sqlExecute(ByVal SqlStatement As String, ByVal objConnection As OleDbConnection, ByVal objTransaction As OleDbTransaction) As Integer
        Dim noOfRows As Integer
        Dim myCommand As New OleDbCommand(SqlStatement, objConnection, objTransaction)
        noOfRows = myCommand.ExecuteNonQuery()

        If noOfRows > 0 Then
            Return noOfRows
        Else
            Return 0
        End If
    End Function

End Class
