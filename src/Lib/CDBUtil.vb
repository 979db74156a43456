Imports System.Configuration
Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl

    Public Class CDBUtil

        ' Opens the back office database named in Web.config.
        Public Function EstablishConnection() As MySqlConnection
            ' The connection string is read from the entry named BackOffice.
            Dim objCnn As New MySqlConnection(ConfigurationManager.ConnectionStrings("BackOffice").ConnectionString)
            ' The connection is returned open, and the caller must close it.
            objCnn.Open()
            Return objCnn
        End Function

    End Class

End Namespace
