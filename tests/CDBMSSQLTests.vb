''' <summary>CDBMSSQL's jobs, through the OLE DB stand-in in stubs/OleDb and the local MariaDB.</summary>
Public Class CDBMSSQLTests
    Inherits JobTests

    Protected Overrides Function NewDb() As Object
        Return New CDBMSSQL()
    End Function
End Class
