Imports System.IO
Imports Xunit

' The page's uses through the started site, on db/sample-data.sql.
Public Class ReportPageTests

    ''' <summary>
    ''' The fields select a daily report of 5 March 2026, using the field names as the page spells
    ''' them.
    ''' </summary>
    Private Const strOneDay As String = "ReportType=optDaily;cboDailDay=5;cboDailyMonth=3;cboDailyYear=2026"

    ''' <summary>
    ''' Joined field lists are split on ";" into the "name=value" pairs Post expects.
    ''' </summary>
    Private Shared Function Fields(ByVal strFields As String) As String()
        Return strFields.Split(";"c)
    End Function

    <Fact>
    Public Sub PageOpensWithLabelsAndCombos()
        Dim strHtml As String = New Browser().Html
        Assert.Contains("<span id=""lblHeader"">OC./ Ent. Report</span>", strHtml)
        Assert.Contains("value=""Generate Report""", strHtml)
        ' The expected options come from the sample data: shop 3 is preselected after the All
        ' entry.
        Assert.Matches("<option value=""0"">---- All Shop ----</option>\s*<option selected=""selected"" value=""3"">Siam Square</option>\s*<option value=""7"">Silom</option>\s*</select>", strHtml)
        Assert.Matches("<option value=""0"">---- All ----</option>\s*<option selected=""selected"" value=""1\|1"">Officer Check</option>", strHtml)
        Assert.Matches("<option selected=""selected"" value=""" & Date.Today.Month & """>" & Date.Today.ToString("MMMM", Globalization.CultureInfo.GetCultureInfo("en-US")), strHtml)
        Assert.Contains("<div id=""errorMsg""></div>", strHtml)
    End Sub

    <Fact>
    Public Sub AccessIsDeniedOutsideTestMode()
        ' The relative path climbs from the test output folder to the site's Web.config.
        Dim strConfig As String = Path.Combine(AppContext.BaseDirectory, "../../../../src/Web.config")
        Dim strText As String = File.ReadAllText(strConfig)
        Try
            ' Setting ForTestData to 0 should make the page deny access. The sleep gives the site
            ' time to restart on the changed config.
            File.WriteAllText(strConfig, strText.Replace("""ForTestData"" value=""1""", """ForTestData"" value=""0"""))
            Threading.Thread.Sleep(2000)
            Dim strHtml As String = New Browser().Html
            Assert.Contains("<div id=""errorMsg"">Access Denied</div>", strHtml)
            Assert.DoesNotContain("cboShop", strHtml)
        Finally
            ' The original config is always restored and given time to reload, so later tests see
            ' test mode again.
            File.WriteAllText(strConfig, strText)
            Threading.Thread.Sleep(2000)
        End Try
    End Sub

    <Fact>
    Public Sub DailyReportOfOneShopAndGroup()
        Dim strHtml As String = New Browser().Generate(Fields(strOneDay & ";cboShop=3;cboOCEntGroup=1|1"))
        Assert.Contains("<div id=""HeaderResult"" align=""center"">OC./ Ent. Report of Siam Square (Officer Check)(05 March 2026)</div>", strHtml)
        Assert.Matches("Report created \d\d \w+ \d{4} \d\d:\d\d:\d\d</div>", strHtml)
        ' The daily format shows only 12:10, and the amount sits in the OC. cell for the Officer
        ' Check group.
        Assert.Contains("<td>12:10</td><td>R3-0001</td><td>Siam Square</td><td>Officer Check</td><td align=""right"">150.00</td><td align=""right""></td>", strHtml)
        Assert.DoesNotContain("R3-0002", strHtml)
        Assert.DoesNotContain("R7-0001", strHtml)
        ' With one OC. row, the totals are 150.00 and 0.00.
        Assert.Contains("Total</td><td align=""right"">150.00</td><td align=""right"">0.00</td>", strHtml)
    End Sub

    <Fact>
    Public Sub MonthlyReportOfAllShopsAndGroupsKeepsToTheMonth()
        Dim strHtml As String = New Browser().Generate(Fields("ReportType=optMonthly;cboMonthlyMonth=3;cboMonthlyYear=2026;cboShop=0;cboOCEntGroup=0"))
        Assert.Contains("OC./ Ent. Report of All Shop (March 2026)", strHtml)
        ' Rows of both shops interleave by time. A sale at 23:45 on 31 March still falls before
        ' the month's exclusive end.
        Assert.Matches("R3-0001[\s\S]*R7-0001[\s\S]*R3-0002[\s\S]*R7-0002[\s\S]*<td>31/03/2026 23:45</td><td>R3-0003</td>", strHtml)
        Assert.Contains("<td>Guest Entertain</td><td align=""right""></td><td align=""right"">420.50</td>", strHtml)
        Assert.DoesNotContain("R7-0003", strHtml)
        Assert.DoesNotContain("R9-0001", strHtml)
        ' The totals add every OC. and Ent. amount of the month across both shops.
        Assert.Contains("Total</td><td align=""right"">549.00</td><td align=""right"">1,670.50</td>", strHtml)
    End Sub

    <Fact>
    Public Sub DateRangeIncludesItsEndDay()
        Dim strHtml As String = New Browser().Generate(Fields("ReportType=optDateRange;cboShop=7;cboOCEntGroup=0;cboRangeStartDay=5;cboRangeStartMonth=3;cboRangeStartYear=2026;cboRangeEndDay=12;cboRangeEndMonth=3;cboRangeEndYear=2026"))
        Assert.Contains("OC./ Ent. Report of Silom (05 March 2026-12 March 2026)", strHtml)
        ' A sale at 20:15 on the end day shows that the range covers the whole of 12 March.
        Assert.Matches("R7-0001[\s\S]*<td>12/03/2026 20:15</td><td>R7-0002</td>", strHtml)
        Assert.DoesNotContain("R3-0001", strHtml)
    End Sub

    <Fact>
    Public Sub QueryStringChoosesDatesAndShops()
        ' Dates and shops come from the query string; only the group is posted.
        Dim strHtml As String = New Browser("?fromDate=2026-03-05&toDate=2026-03-12&shopId=3,7").Generate("cboOCEntGroup=0")
        Assert.Contains("(05 March 2026-12 March 2026)", strHtml)
        Assert.Matches("R3-0001[\s\S]*R7-0001[\s\S]*R3-0002", strHtml)
        ' The test expects R7-0002 absent for this query-string range.
        Assert.DoesNotContain("R7-0002", strHtml)
    End Sub

    <Fact>
    Public Sub BadDateOrShopIsRefused()
        ' 31 February does not exist, so the page must refuse it and show no result.
        Dim strHtml As String = New Browser().Generate(Fields("ReportType=optDaily;cboDailDay=31;cboDailyMonth=2;cboDailyYear=2026"))
        Assert.Contains("<div id=""errorMsg"">Invalid Select Date</div>", strHtml)
        Assert.Contains("<div id=""ResultData""></div>", strHtml)
        ' The non-numeric shop "x" in the query string must be refused in the same way.
        strHtml = New Browser("?shopId=3,x").Generate(Fields(strOneDay))
        Assert.Contains("<div id=""errorMsg"">Invalid Select Shop</div>", strHtml)
        Assert.Contains("<div id=""ResultData""></div>", strHtml)
    End Sub

    <Fact>
    Public Sub ExportSendsTheLastReportAsExcel()
        Dim objPage As New Browser()
        objPage.Generate(Fields(strOneDay & ";cboShop=0;cboOCEntGroup=0"))
        ' The export is raised as a postback whose event target is the export control, using the
        ' state left by the generated report.
        Dim objResponse = objPage.Post("__EVENTTARGET=cmdExportData")
        Assert.Equal("application/vnd.ms-excel", objResponse.Content.Headers.ContentType.MediaType)
        Assert.Equal("utf-8", objResponse.Content.Headers.ContentType.CharSet.ToLower())
        ' The file name carries a date and a time as digits, as the pattern shows.
        Assert.Matches("attachment; filename=OCEntReport\d{8}_\d{6}\.xls", objResponse.Content.Headers.ContentDisposition.ToString())
        Assert.Contains("OC./ Ent. Report of All Shop (05 March 2026)", objPage.Html)
        Assert.Contains("Report created ", objPage.Html)
        Assert.Matches("R3-0001[\s\S]*R7-0001[\s\S]*R3-0002", objPage.Html)
        ' The download holds only the report, not the page's form.
        Assert.DoesNotContain("cboShop", objPage.Html)
    End Sub

End Class
