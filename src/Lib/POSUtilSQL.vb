Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace POSDBSQLFront

    Public Class POSUtilSQL

        ' The culture string of a language, such as en-US.
        Public Shared Function GetCultureStringFromLanguage(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal langID As Integer) As String
            ' The language row is looked up by LangID.
            Dim objCmd As New MySqlCommand("SELECT CultureString FROM Languages WHERE LangID = @LangID", objCnn)
            objCmd.Parameters.AddWithValue("@LangID", langID)
            ' ExecuteScalar gives Nothing when no row matches, and CStr turns that into Nothing
            ' rather than throwing.
            Return CStr(objCmd.ExecuteScalar())
        End Function

        ' The database server's current time.
        Public Shared Function GetServerCurrentDateTime(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection) As Date
            ' The time comes from the database clock, not the web server's, so it lines up with
            ' stored sale times.
            Return CDate(New MySqlCommand("SELECT NOW()", objCnn).ExecuteScalar())
        End Function

    End Class

End Namespace
