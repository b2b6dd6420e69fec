' Provides the same connection, query and update helpers as the OLE DB class, but over ODBC,
' returning OdbcConnection objects and taking OdbcTransaction for transactional calls. The
' constructor builds a default connection string from the DBServer, DBName and Port app settings.
' The EstablishConnection overloads open either that string or one built from their arguments.
' List fills a DataTable, while sqlExecute returns a row count that is never negative. Each query
' method works on an open connection passed in by the caller, who is responsible for closing it.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.Odbc
Public Class CDBMyODBC
    Private _ConnectionString As String

    Public Sub New()
        ' The Port setting is spliced in as well; a missing key leaves nothing after Port=.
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

    Public Function EstablishConnection() As OdbcConnection
        Dim cnn As New OdbcConnection(ConnectionString)
        cnn.Open()
        Return cnn
    End Function


    ''' <summary>
    ''' An empty or Nothing DBServer uses the ConnectionString property and ignores DBName.
    ''' Otherwise a local string shadows the property, and Port is still read from the app settings.
    ''' </summary>
    Public Function EstablishConnection(ByVal DBServer As String, ByVal DBName As String) As OdbcConnection
        Dim cnn As OdbcConnection

        If DBServer = "" Then
            cnn = New OdbcConnection(ConnectionString)
        Else
            Dim ConnectionString As String = "Server=" & DBServer & ";DATABASE=" & DBName & ";Uid=POSAdmin;PASSWORD=<password>;Port=" & System.Configuration.ConfigurationSettings.AppSettings("Port") & ";Connect Timeout=60000;default command timeout=60000;"
            cnn = New OdbcConnection(ConnectionString)
        End If
        cnn.Open()
        Return cnn
    End Function

    ''' <summary>
    ''' With a non-empty DBServer, all four arguments go into the string. With an empty one, DBName,
    ''' Username and Password are all ignored in favour of the property.
    ''' </summary>
    Public Function EstablishConnection(ByVal DBServer As String, ByVal DBName As String, ByVal Username As String, ByVal Password As String) As OdbcConnection
        Dim cnn As OdbcConnection

        If DBServer = "" Then
            cnn = New OdbcConnection(ConnectionString)
        Else
            Dim ConnectionString As String = "Server=" & DBServer & ";DATABASE=" & DBName & ";UID=" & Username & ";PASSWORD=" & Password & ";Port=" & System.Configuration.ConfigurationSettings.AppSettings("Port") & ";Connect Timeout=60000;default command timeout=60000;"
            cnn = New OdbcConnection(ConnectionString)
        End If
        cnn.Open()
        Return cnn
    End Function

    ''' <summary>
    ''' Fill loads every returned row into a new DataTable; an empty result yields a table with
    ''' columns but no rows.
    ''' </summary>
    Public Function List(ByVal query As String, ByVal objCnn As OdbcConnection) As DataTable
        Dim dtblListing As New DataTable
        Dim da As New OdbcDataAdapter(query, objCnn)

        da.Fill(dtblListing)
        Return dtblListing
    End Function

    Public Function List(ByVal query As String, ByVal objCnn As OdbcConnection, ByVal objTransaction As OdbcTransaction) As DataTable
        Dim dtblListing As New DataTable
        Dim objCommand As New OdbcCommand(query, objCnn, objTransaction)
        Dim da As New OdbcDataAdapter(objCommand)

        da.Fill(dtblListing)
        Return dtblListing
    End Function

    Public Function sqlExecute(ByVal query As String, ByVal cnn As OdbcConnection) As Integer
        Dim noOfRows As Integer
        Dim myCommand As New OdbcCommand(query, cnn)
        noOfRows = myCommand.ExecuteNonQuery()

        If noOfRows > 0 Then
            Return noOfRows
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Uses the same -1 to 0 clamp as the two-argument form. The change only becomes permanent once
    ''' the caller commits objTransaction.
    ''' </summary>
    Public Function sqlExecute(ByVal SqlStatement As String, ByVal objConnection As OdbcConnection, ByVal objTransaction As OdbcTransaction) As Integer
        Dim noOfRows As Integer
        Dim myCommand As New OdbcCommand(SqlStatement, objConnection, objTransaction)

        noOfRows = myCommand.ExecuteNonQuery()

        If noOfRows > 0 Then
            Return noOfRows
        Else
            Return 0
        End If
    End Function
End Class
