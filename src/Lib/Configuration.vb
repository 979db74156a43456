Imports System.IO
Imports System.Text
Imports System.Web
Imports POSBackOfficeReport

Namespace BackOfficeClass.Configuration

    Public Class CPreferences

        ' The texts of one page of Language01.xml in the site root; intTextID -1 (the only use) gives all of them.
        Public Function GetLangData(ByVal intPage As Integer, ByVal intOption As Integer, ByVal intTextID As Integer, ByVal objRequest As HttpRequest) As DataTable
            Return BackOfficeReport.GetLanguageDataTable(objRequest.PhysicalApplicationPath, "Language01.xml", intPage, 1)
        End Function

    End Class

    Public Class FormatClass
        Public FullDateTimeFormat As String = "dd MMMM yyyy HH:mm:ss"
    End Class

    Public Class UtilityFunction

        ' The folder that holds Language01.xml: the site root.
        Public Function GetLangPath(ByVal strPhysicalPath As String) As String
            Return strPhysicalPath
        End Function

        ' Replaces the response with an Excel download of the HTML, with the stylesheet's rules when it can be read.
        Public Sub ExportData(ByVal strHtml As String, ByVal strFileName As String, ByVal strStyleSheetPath As String, ByVal strCharset As String, ByVal intOption As Integer)
            Dim strStyle As String = ""
            If File.Exists(strStyleSheetPath) Then strStyle = File.ReadAllText(strStyleSheetPath)
            Dim objResponse As HttpResponse = HttpContext.Current.Response
            objResponse.Clear()
            objResponse.ContentType = "application/vnd.ms-excel"
            objResponse.Charset = strCharset
            objResponse.ContentEncoding = Encoding.GetEncoding(strCharset)
            objResponse.AddHeader("Content-Disposition", "attachment; filename=" & strFileName)
            objResponse.Write("<html><head><meta http-equiv=""Content-Type"" content=""text/html; charset=" & strCharset & """><style>" & _
                              strStyle & "</style></head><body>" & strHtml & "</body></html>")
            objResponse.End()
        End Sub

    End Class

End Namespace
