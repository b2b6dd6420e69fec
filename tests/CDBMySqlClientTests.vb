Imports MySql.Data.MySqlClient
Imports Xunit

''' <summary>
''' Runs every inherited job through CDBMySqlClient and adds two checks of its own.
''' </summary>
Public Class CDBMySqlClientTests
    Inherits JobTests

    Protected Overrides Function NewDb() As Object
        Return New CDBMySqlClient()
    End Function

    <Fact>
    Public Sub AnEmptyServerUsesTheConnectionStringPropertyAndAWrongPasswordThrows()
        Dim db As New CDBMySqlClient()
        db.ConnectionString = "Server=localhost;Database=information_schema;Uid=POSClerk;Pwd=clerk"
        ' An empty or Nothing server takes the whole ConnectionString property, so the session
        ' runs as POSClerk on information_schema even when POSAdmin is passed.
        For Each cnn In {db.EstablishConnection("", "POS"), db.EstablishConnection(Nothing, "POS", "POSAdmin", "<password>")}
            Assert.Equal("POSClerk@localhost information_schema", Who(db, cnn))
            cnn.Close()
        Next
        ' A named server uses the given account, so the bad password reaches MariaDB and fails
        ' there.
        Assert.Throws(Of MySqlException)(Function() db.EstablishConnection("localhost", "POS", "POSClerk", "wrong"))
    End Sub

    <Fact>
    Public Sub AQueryThatMatchesNothingGivesAnEmptyTableAndDdlCountsNoRows()
        Dim db As New CDBMySqlClient()
        Dim cnn = db.EstablishConnection()
        ' CREATE and DROP report zero rows affected.
        Assert.Equal(0, db.sqlExecute("CREATE OR REPLACE TEMPORARY TABLE items (id INT)", cnn))
        Dim table = db.List("SELECT id FROM items", cnn)
        Assert.Equal(0, table.Rows.Count)
        ' An empty result still carries the query's column schema.
        Assert.Equal("id", table.Columns(0).ColumnName)
        Assert.Equal(0, db.sqlExecute("DROP TEMPORARY TABLE items", cnn))
        cnn.Close()
    End Sub
End Class
