Imports System.Data
Imports CLDBUtility

''' <summary>
''' Opens a connection from App.config through each of the library's three classes, writes a few
''' rows inside a transaction that it commits, reads them back and prints them, then drops the
''' table and closes the connection.
''' </summary>
Module Program
    Sub Main()
        Show("CDBMySqlClient", New CDBMySqlClient())
        Show("CDBMyODBC", New CDBMyODBC())
        Show("CDBMSSQL", New CDBMSSQL())
    End Sub

    ' The three classes offer the same calls on their own connection types, so one late-bound body
    ' (Option Strict Off) serves them all.
    Private Sub Show(ByVal name As String, ByVal db As Object)
        Dim cnn = db.EstablishConnection()
        db.sqlExecute("CREATE TABLE example_items (id INT PRIMARY KEY, name VARCHAR(20), price DECIMAL(6,2))", cnn)
        Dim tx = cnn.BeginTransaction()
        Dim added = db.sqlExecute("INSERT INTO example_items VALUES (1, 'Coffee', 2.50), (2, 'Tea', 1.80), (3, 'Muffin', 3.20)", cnn, tx)
        tx.Commit()
        Console.WriteLine(name & ": " & added & " rows added")
        Dim items As DataTable = db.List("SELECT id, name, price FROM example_items ORDER BY id", cnn)
        For Each row As DataRow In items.Rows
            Console.WriteLine("  " & row("id") & " " & row("name") & " " & row("price"))
        Next
        db.sqlExecute("DROP TABLE example_items", cnn)
        cnn.Close()
    End Sub
End Module
