' Supplies the connection, query and update helpers for MySQL through the MySql.Data client, with
' the same member set as the OLE DB and ODBC classes but using MySql types. A default connection
' string is built from the DBServer, DBName and Port app settings and kept in ConnectionString.
' EstablishConnection returns an already opened MySqlConnection that the caller must close. List
' and sqlExecute need that connection passed back in, plus a MySqlTransaction from it when the
' work must be grouped.
Imports System.Data
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Public Class CDBMySqlClient
    Private _ConnectionString As String

    Public Sub New()
        ' Missing DBServer, DBName or Port settings become empty values rather than errors here;
        ' failure shows only in Open.
        ConnectionString = "Server=" & System.Configuration.ConfigurationSettings.AppSettings("DBServer") & ";Database=" & System.Configuration.ConfigurationSettings.AppSettings("DBName") & ";Uid=POSAdmin;Pwd=<password>;Port=" & System.Configuration.ConfigurationSettings.AppSettings("Port") & ";Connect Timeout=60000;default command timeout=60000;"
    End Sub

    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal Value As String)
            _ConnectionString = Value
        End Set
    End Property

    Public Function EstablishConnection() As MySqlConnection
        Dim cnn As New MySqlConnection(ConnectionString)
        cnn.Open()
        Return cnn
    End Function

    ''' <summary>
    ''' Empty or Nothing DBServer selects the property string and ignores DBName. Otherwise the
    ''' local ConnectionString shadows the property without changing it.
    ''' </summary>
    Public Function EstablishConnection(ByVal DBServer As String, ByVal DBName As String) As MySqlConnection
        Dim cnn As MySqlConnection
        If DBServer = "" Then
            cnn = New MySqlConnection(ConnectionString)
        Else
            Dim ConnectionString As String = "Server=" & DBServer & ";DATABASE=" & DBName & ";Uid=POSAdmin;PASSWORD=<password>;Port=" & System.Configuration.ConfigurationSettings.AppSettings("Port") & ";Connect Timeout=60000;default command timeout=60000;"
            cnn = New MySqlConnection(ConnectionString)
        End If

        cnn.Open()
        Return cnn
    End Function

    ''' <summary>
    ''' Same fallback rule as the two-argument overload; the supplied Username and Password only
    ''' take effect when DBServer is non-empty.
    ''' </summary>
    Public Function EstablishConnection(ByVal DBServer As String, ByVal DBName As String, ByVal Username As String, ByVal Password As String) As MySqlConnection
        Dim cnn As MySqlConnection
        If DBServer = "" Then
            cnn = New MySqlConnection(ConnectionString)
        Else
            Dim ConnectionString As String = "Server=" & DBServer & ";DATABASE=" & DBName & ";UID=" & Username & ";PASSWORD=" & Password & ";Port=" & System.Configuration.ConfigurationSettings.AppSettings("Port") & ";Connect Timeout=60000;default command timeout=60000;"
            cnn = New MySqlConnection(ConnectionString)
        End If

        cnn.Open()
        Return cnn
    End Function

    ''' <summary>
    ''' The adapter runs the query and loads all rows into a fresh DataTable, which is returned even
    ''' when it is empty.
    ''' </summary>
    Public Function List(ByVal query As String, ByVal objCnn As MySqlConnection) As DataTable
        Dim dtblListing As New DataTable
        Dim da As New MySqlDataAdapter(query, objCnn)

        da.Fill(dtblListing)
        Return dtblListing
    End Function

    ''' <summary>
    ''' Binding the command to objTransaction lets the read see uncommitted changes made earlier in
    ''' the same transaction.
    ''' </summary>
    Public Function List(ByVal query As String, ByVal objCnn As MySqlConnection, ByVal objTransaction As MySqlTransaction) As DataTable
        Dim dtblListing As New DataTable
        Dim objCommand As New MySqlCommand(query, objCnn, objTransaction)
        Dim da As New MySqlDataAdapter(objCommand)

        da.Fill(dtblListing)
        Return dtblListing
    End Function

    ''' <summary>
    ''' ExecuteNonQuery can return -1 when no row count applies, and that is clamped to 0. A DELETE
    ''' removing 5 rows returns 5, and a statement with no row count returns 0.
    ''' </summary>
    Public Function sqlExecute(ByVal query As String, ByVal cnn As MySqlConnection) As Integer
        Dim noOfRows As Integer
        Dim myCommand As New MySqlCommand(query, cnn)
        noOfRows = myCommand.ExecuteNonQuery()

        If noOfRows > 0 Then
            Return noOfRows
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' The statement joins objTransaction, so its changes are undone if the caller rolls back
    ''' instead of committing.
    ''' </summary>
    Public Function sqlExecute(ByVal SqlStatement As String, ByVal objConnection As MySqlConnection, ByVal objTransaction As MySqlTransaction) As Integer
        Dim noOfRows As Integer
        Dim myCommand As New MySqlCommand(SqlStatement, objConnection, objTransaction)
        noOfRows = myCommand.ExecuteNonQuery()

        If noOfRows > 0 Then
            Return noOfRows
        Else
            Return 0
        End If
    End Function
End Class
