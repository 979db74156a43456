Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

' Talks to the started site as a browser does: one session, the form posted back with its fields.
Public Class Browser

    ''' <summary>
    ''' The cookie container carries the session cookie from the first GET through every later post.
    ''' </summary>
    Private ReadOnly objClient As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
    Private ReadOnly strUrl As String
    Public Html As String

    Public Sub New(Optional ByVal strQuery As String = "")
        ' SITE_URL overrides the local default, and an optional query string is appended to the
        ' page address.
        strUrl = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080") & "/Reports/report_OCEnt_rensavio.aspx" & strQuery
        Html = objClient.GetStringAsync(strUrl).Result
    End Sub

    ' Posts the form with its hidden fields, selected options and checked option, changed by "name=value" pairs.
    Public Function Post(ByVal ParamArray arrField() As String) As HttpResponseMessage
        Dim dicForm As New Dictionary(Of String, String)
        ' The pattern expects the attribute order name, id, value as hidden fields are rendered.
        ' Values are HTML-decoded because encoded state fields may contain entities.
        For Each objMatch As Match In Regex.Matches(Html, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            dicForm(objMatch.Groups(1).Value) = WebUtility.HtmlDecode(objMatch.Groups(2).Value)
        Next
        ' The tempered token stops at </select>, so a select without a selected option cannot take
        ' one from the next select.
        For Each objMatch As Match In Regex.Matches(Html, "<select name=""(\w+)""[^>]*>(?:(?!</select>)[\s\S])*?<option selected=""selected"" value=""([^""]*)""")
            dicForm(objMatch.Groups(1).Value) = objMatch.Groups(2).Value
        Next
        ' The checked ReportType radio is posted, and a field given later can override it.
        dicForm("ReportType") = Regex.Match(Html, "name=""ReportType"" value=""(\w+)"" checked").Groups(1).Value
        For Each strField As String In arrField
            ' Splitting at the first "=" keeps any later ones in the value, so "a=b=c" sets a to
            ' "b=c".
            dicForm(strField.Split("="c)(0)) = strField.Substring(strField.IndexOf("="c) + 1)
        Next
        Dim objResponse As HttpResponseMessage = objClient.PostAsync(strUrl, New FormUrlEncodedContent(dicForm)).Result
        ' Html is replaced by the response, so the next Post starts from the new page's state.
        Html = objResponse.Content.ReadAsStringAsync().Result
        Return objResponse
    End Function

    ' Clicks "Generate Report".
    Public Function Generate(ByVal ParamArray arrField() As String) As String
        ' Adding the button's name and value makes the server treat the post as a click on it.
        Post(arrField.Append("cmdDisplayReport=Generate Report").ToArray())
        Return Html
    End Function

End Class
