Imports System.Data
Imports Xunit

''' <summary>
''' The jobs that every class of the library offers, run against the local MariaDB. Each class's
''' tests inherit these and say which class they run through; the calls are late bound, as Option
''' Strict Off allows, so one body serves MySqlConnection, OdbcConnection and OleDbConnection.
''' </summary>
Public MustInherit Class JobTests
    Protected MustOverride Function NewDb() As Object

    <Fact>
    Public Sub OpensTheDatabaseNamedInAppSettings()
        Dim db = NewDb()
        Dim cnn = db.EstablishConnection()
        Dim table As DataTable = db.List("SELECT DATABASE()", cnn)
        Assert.Equal("POS", table.Rows(0).Field(Of String)(0))
        cnn.Close()
    End Sub

    <Fact>
    Public Sub OpensANamedServerAsPOSAdminOrTheGivenAccount()
        Dim db = NewDb()
        Dim cnn = db.EstablishConnection("localhost", "POS")
        Dim table As DataTable = db.List("SELECT CONCAT(CURRENT_USER(), ' ', DATABASE())", cnn)
        Assert.Equal("POSAdmin@localhost POS", table.Rows(0).Field(Of String)(0))
        cnn.Close()
        cnn = db.EstablishConnection("localhost", "POS", "POSClerk", "clerk")
        table = db.List("SELECT CONCAT(CURRENT_USER(), ' ', DATABASE())", cnn)
        Assert.Equal("POSClerk@localhost POS", table.Rows(0).Field(Of String)(0))
        cnn.Close()
    End Sub

    <Fact>
    Public Sub ListReturnsTheRowsOfAQuery()
        Dim db = NewDb()
        Dim cnn = db.EstablishConnection()
        db.sqlExecute("CREATE OR REPLACE TEMPORARY TABLE items (id INT, name VARCHAR(20))", cnn)
        db.sqlExecute("INSERT INTO items VALUES (1, 'tea'), (2, 'cake')", cnn)
        Dim table As DataTable = db.List("SELECT id, name FROM items ORDER BY id", cnn)
        Assert.Equal(2, table.Rows.Count)
        Assert.Equal(1, table.Rows(0).Field(Of Integer)("id"))
        Assert.Equal("cake", table.Rows(1).Field(Of String)("name"))
        cnn.Close()
    End Sub

    <Fact>
    Public Sub SqlExecuteReturnsTheRowsAnUpdateTouched()
        Dim db = NewDb()
        Dim cnn = db.EstablishConnection()
        db.sqlExecute("CREATE OR REPLACE TEMPORARY TABLE items (id INT, price INT)", cnn)
        db.sqlExecute("INSERT INTO items VALUES (1, 1), (2, 1), (3, 1)", cnn)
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
