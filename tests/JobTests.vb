Imports System.Data
Imports Xunit

''' <summary>
''' The jobs that every class of the library offers, run against the local MariaDB. Each class's
''' tests inherit these and say which class they run through; the calls are late bound, as Option
''' Strict Off allows, so one body serves MySqlConnection, OdbcConnection and OleDbConnection.
''' </summary>
Public MustInherit Class JobTests
    Protected MustOverride Function NewDb() As Object

    ' The account and database that the connection's session runs as.
    Protected Shared Function Who(ByVal db As Object, ByVal cnn As Object) As String
        Dim table As DataTable = db.List("SELECT CONCAT(CURRENT_USER(), ' ', DATABASE())", cnn)
        Return table.Rows(0).Field(Of String)(0)
    End Function

    ' A connection from appSettings whose session holds a table items of three rows.
    Private Shared Function OpenWithItems(ByVal db As Object) As Object
        Dim cnn = db.EstablishConnection()
        db.sqlExecute("CREATE OR REPLACE TEMPORARY TABLE items (id INT, name VARCHAR(20), price INT)", cnn)
        db.sqlExecute("INSERT INTO items VALUES (1, 'tea', 1), (2, 'cake', 1), (3, 'bun', 1)", cnn)
        Return cnn
    End Function

    <Fact>
    Public Sub OpensTheDatabaseNamedInAppSettings()
        Dim db = NewDb()
        Dim cnn = db.EstablishConnection()
        Assert.Equal("POSAdmin@localhost POS", Who(db, cnn))
        cnn.Close()
    End Sub

    <Fact>
    Public Sub OpensANamedServerAsPOSAdminOrTheGivenAccount()
        Dim db = NewDb()
        Dim cnn = db.EstablishConnection("localhost", "POS")
        Assert.Equal("POSAdmin@localhost POS", Who(db, cnn))
        cnn.Close()
        cnn = db.EstablishConnection("localhost", "POS", "POSClerk", "clerk")
        Assert.Equal("POSClerk@localhost POS", Who(db, cnn))
        cnn.Close()
    End Sub

    <Fact>
    Public Sub ListReturnsTheRowsOfAQuery()
        Dim db = NewDb()
        Dim cnn = OpenWithItems(db)
        Dim table As DataTable = db.List("SELECT id, name FROM items ORDER BY id", cnn)
        Assert.Equal(3, table.Rows.Count)
        Assert.Equal(1, table.Rows(0).Field(Of Integer)("id"))
        Assert.Equal("cake", table.Rows(1).Field(Of String)("name"))
        cnn.Close()
    End Sub

    <Fact>
    Public Sub SqlExecuteReturnsTheRowsAnUpdateTouched()
        Dim db = NewDb()
        Dim cnn = OpenWithItems(db)
        Assert.Equal(2, CInt(db.sqlExecute("UPDATE items SET price = 2 WHERE id < 3", cnn)))
        cnn.Close()
    End Sub

    <Fact>
    Public Sub RunsInsideTheCallersTransaction()
        Dim db = NewDb()
        Dim cnn = db.EstablishConnection()
        db.sqlExecute("CREATE OR REPLACE TEMPORARY TABLE items (id INT) ENGINE=InnoDB", cnn)
        Dim tx = cnn.BeginTransaction()
        Assert.Equal(1, CInt(db.sqlExecute("INSERT INTO items VALUES (1)", cnn, tx)))
        Assert.Equal(1, CInt(db.List("SELECT id FROM items", cnn, tx).Rows.Count))
        tx.Commit()
        tx = cnn.BeginTransaction()
        db.sqlExecute("INSERT INTO items VALUES (2)", cnn, tx)
        Assert.Equal(2, CInt(db.List("SELECT id FROM items", cnn, tx).Rows.Count))
        tx.Rollback()
        Dim table As DataTable = db.List("SELECT id FROM items", cnn)
        Assert.Equal(1, table.Rows.Count)
        Assert.Equal(1, table.Rows(0).Field(Of Integer)("id"))
        cnn.Close()
    End Sub
End Class
