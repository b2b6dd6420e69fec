''' <summary>
''' CDBMyODBC's jobs, through stubs/odbc/libodbc.so.2, unixODBC and the MariaDB ODBC driver.
''' </summary>
Public Class CDBMyODBCTests
    Inherits JobTests

    Protected Overrides Function NewDb() As Object
        Return New CDBMyODBC()
    End Function
End Class
