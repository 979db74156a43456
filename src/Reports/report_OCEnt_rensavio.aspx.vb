' Builds an OC./Ent. report for selected shops, OC./Ent. groups and a date period, and exports it
' to Excel. Page_Load checks access, opens the MySQL connection, resolves the display culture and
' language tables, and on the first request fills the labels and the date, shop and group combos.
' cmdDisplayReport_Click turns the selections, or the fromDate/toDate/shopId query values, into a
' date span, a comma-separated shop ID list and parallel group ID/column arrays. It then renders
' the HTML through BackOfficeReport.Rensavio_OCEntReport and keeps a wrapped copy in
' Session("ReportResult"). cmdExportData_Click exports only that session copy, so it shows
' whatever the last Generate click in the session produced. Page_Unload closes the connection
' field on every request.
Imports Microsoft.VisualBasic
Imports System

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Globalization
Imports System.Configuration

Imports System.IO

Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports POSDBSQLFront
Imports POSBackOfficeReport
Imports BackOfficeSettingSQL
Imports BackOfficeClass.Configuration


Partial Class Reports_report_OCEnt_rensavio
    Inherits System.Web.UI.Page




    ' Language Setting
    Dim objDB As New CDBUtil
    ''' <summary>
    ''' Replaced by the connection from EstablishConnection in Page_Load; every method here that
    ''' queries the database reads this field.
    ''' </summary>
    Dim objCnn As New MySqlConnection

    ''' <summary>
    ''' invc is the invariant culture used for the export file name; displayInvc formats the dates
    ''' shown in the report header and footer.
    ''' </summary>
    Dim invc As CultureInfo
    Dim displayInvc As CultureInfo
    Dim strCultureString As String

    Dim langID As Integer

    Dim getProp As New CPreferences
    Dim getInfo As New CCategory

    Dim Util As New UtilityFunction

    ''' <summary>
    ''' dtLangDefault holds shared texts (row 2 supplies the "created" caption); dtLangData holds
    ''' this report's texts, looked up by ID in the column named by strLangColumnName.
    ''' </summary>
    Dim dtLangDefault As DataTable
    Dim dtLangData As DataTable
    ''' <summary>
    ''' Default only; SetLangaugeDataTable overwrites it from Session("LangID") on each load.
    ''' </summary>
    Dim strLangColumnName As String = "Lang2"

    Dim FormatObject As New FormatClass

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Access needs both an authenticated user and the Report_OCEnt_Rensavio session flag, but
        ' the ForTestData setting of "1" grants access on its own.
        If (User.Identity.IsAuthenticated And Session("Report_OCEnt_Rensavio")) Or ConfigurationManager.AppSettings("ForTestData") = "1" Then

            Try
                ' Under the test setting the staff role is forced to 1, and that role later scopes
                ' both the shop list and the report query.
                If ConfigurationManager.AppSettings("ForTestData") = 1 Then Session("StaffRole") = 1

                ' LangID defaults to 1 here so the CInt below and the culture lookup always have a
                ' value.
                If Session("LangID") Is Nothing Then
                    Session("LangID") = 1
                End If

                objCnn = objDB.EstablishConnection

                langID = CInt(Session("LangID"))

                ' To display date correctly by Language
                strCultureString = POSUtilSQL.GetCultureStringFromLanguage(objDB, objCnn, langID)

                displayInvc = New CultureInfo(strCultureString)
                invc = CultureInfo.InvariantCulture

                ' Both language tables must be loaded before the combos are built and before
                ' cmdDisplayReport_Click, which runs after Page_Load and reads them.
                dtLangDefault = getProp.GetLangData(999, 2, -1, Request)
                SetLangaugeDataTable()

                ' Combos and labels are filled only on the first request; on postback they keep
                ' their items and selections from the posted page state.
                If Page.IsPostBack = False Then

                    SetTextInLabel()
                    InitialDateCombo()
                    LoadShopAndOCEntGroupIntoCombo()
                    Me.HeaderResult.InnerHtml = ""
                    Me.CreateReportDate.InnerHtml = ""


                End If
            Catch ex As Exception
                ' The full exception text, stack trace included, is written into the page.
                Me.errorMsg.InnerHtml = ex.ToString
            End Try
        Else
            Me.showPage.Visible = False
            Me.errorMsg.InnerHtml = "Access Denied"
        End If
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload

        objCnn.Close()

    End Sub


    ''' <summary>
    ''' Daily mode uses day/month/year, monthly mode only month/year, and range mode a start and an
    ''' end triple.
    ''' </summary>
    Private Sub InitialDateCombo()
        BackOfficeSettingWebUtil.SetDisplayDayCombo(cboDailDay, dtLangDefault, langID, strCultureString)
        BackOfficeSettingWebUtil.SetDisplayMonthCombo(cboDailyMonth, dtLangDefault, langID, strCultureString)
        BackOfficeSettingWebUtil.SetDisplayYearCombo(cboDailyYear, dtLangDefault, langID, strCultureString)
        BackOfficeSettingWebUtil.SetDisplayMonthCombo(cboMonthlyMonth, dtLangDefault, langID, strCultureString)
        BackOfficeSettingWebUtil.SetDisplayYearCombo(cboMonthlyYear, dtLangDefault, langID, strCultureString)

        BackOfficeSettingWebUtil.SetDisplayDayCombo(cboRangeStartDay, dtLangDefault, langID, strCultureString)
        BackOfficeSettingWebUtil.SetDisplayMonthCombo(cboRangeStartMonth, dtLangDefault, langID, strCultureString)
        BackOfficeSettingWebUtil.SetDisplayYearCombo(cboRangeStartYear, dtLangDefault, langID, strCultureString)
        BackOfficeSettingWebUtil.SetDisplayDayCombo(cboRangeEndDay, dtLangDefault, langID, strCultureString)
        BackOfficeSettingWebUtil.SetDisplayMonthCombo(cboRangeEndMonth, dtLangDefault, langID, strCultureString)
        BackOfficeSettingWebUtil.SetDisplayYearCombo(cboRangeEndYear, dtLangDefault, langID, strCultureString)


    End Sub


    ''' <summary>
    ''' Loads entries for page 205 from Language01.xml; a LangID of 2, for example, selects column
    ''' "lang2".
    ''' </summary>
    Private Sub SetLangaugeDataTable()

        Dim strPath As String = Request.PhysicalApplicationPath
        Dim strFileName As String = "Language01.xml"
        Dim intPage As Integer = 205

        If Session("LangID") Is Nothing Then
            Session("LangID") = 1
        End If
        strLangColumnName = "lang" & Session("LangID").ToString
        dtLangData = BackOfficeReport.GetLanguageDataTable(strPath, strFileName, intPage, 1)

    End Sub

    ''' <summary>
    ''' Text IDs 1 to 3 come from dtLangData, with the English strings as fallbacks.
    ''' </summary>
    Private Sub SetTextInLabel()

        lblHeader.Text = BackOfficeReport.GetLanguageText(dtLangData, 1, strLangColumnName, "OC./ Ent. Report")

        cmdDisplayReport.Text = BackOfficeReport.GetLanguageText(dtLangData, 2, strLangColumnName, "Generate Report")

        cmdExportData.Text = BackOfficeReport.GetLanguageText(dtLangData, 3, strLangColumnName, "Export To Excel")

    End Sub

    Private Sub LoadShopAndOCEntGroupIntoCombo()

        Dim dtData As DataTable
        Dim li As ListItem
        Dim i As Integer


        cboShop.Items.Clear()
        ' The shops visible to the current staff role; their IDs later form the report's shop
        ' list.
        dtData = getInfo.GetProductLevelAccess(-999, CInt(Session("StaffRole")), objCnn)


        If dtData.Rows.Count > 0 Then

            ' The "All Shop" entry (value 0) exists only when there are two or more shops, so
            ' index 1 preselects the first real shop; with one shop, index 0 is that shop.
            If dtData.Rows.Count > 1 Then
                li = New ListItem
                li.Text = "---- All Shop ----"
                li.Value = 0
                cboShop.Items.Add(li)
            End If

            For i = 0 To dtData.Rows.Count - 1

                li = New ListItem
                li.Text = dtData.Rows(i).Item("ProductLevelName")
                li.Value = dtData.Rows(i).Item("ProductLevelID")
                cboShop.Items.Add(li)

            Next

            If dtData.Rows.Count > 1 Then
                cboShop.SelectedIndex = 1
            Else
                cboShop.SelectedIndex = 0
            End If

        End If

        cboOCEntGroup.Items.Clear()

        dtData = ReportShareSQL.Rensavio_ListOCEntGroup(objDB, objCnn)

        ' The group combo always starts with "All" (value 0), so index 0 means all groups in
        ' cmdDisplayReport_Click.
        li = New ListItem
        li.Text = "---- All ----"
        li.Value = 0
        cboOCEntGroup.Items.Add(li)
        For i = 0 To dtData.Rows.Count - 1

            li = New ListItem
            li.Text = dtData.Rows(i).Item("GroupName")
            ' Each value packs two fields as "GroupID|ColumnType", for example "5|2", which
            ' cmdDisplayReport_Click splits back apart.
            li.Value = dtData.Rows(i).Item("GroupID") & "|" & dtData.Rows(i).Item("ColumnType")
            cboOCEntGroup.Items.Add(li)

        Next

        If dtData.Rows.Count > 0 Then
            cboOCEntGroup.SelectedIndex = 1
        Else
            cboOCEntGroup.SelectedIndex = 0
        End If


        ' Without any shop the report cannot be requested.
        If cboShop.Items.Count = 0 Then
            Me.cmdDisplayReport.Enabled = False
        Else
            Me.cmdDisplayReport.Enabled = True

        End If

    End Sub


    Protected Sub cmdDisplayReport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDisplayReport.Click

        Session("ReportResult") = ""
        ' Text ID 7 starts the header; the fallback string is used when the language table lacks
        ' it.
        Dim strHeader As String = BackOfficeReport.GetLanguageText(dtLangData, 7, strLangColumnName, "รายงาน OC./ Ent. ของ")
        ' Value 0 is the "All Shop" entry; with a single shop the value is that shop's ID and its
        ' name is used.
        If cboShop.SelectedValue = 0 Then
            strHeader &= " All Shop "
        Else
            strHeader &= " " & cboShop.SelectedItem.Text & " "
        End If


        If cboOCEntGroup.SelectedIndex <> 0 Then
            strHeader &= "(" & cboOCEntGroup.SelectedItem.Text & ")"
        End If

        Dim dtDateBegin As Date
        Dim dtDateEnd As Date


        Dim strShopID As String
        Dim i As Integer

        ' Query-string dates take precedence over the radio buttons, and toDate is passed
        ' unchanged, without the extra day that range mode adds.
        If Not Request.QueryString("fromDate") Is Nothing And Not Request.QueryString("todate") Is Nothing Then

            Try
                dtDateBegin = Request.QueryString("fromdate")
                dtDateEnd = Request.QueryString("toDate")
            Catch ex As Exception
                Me.errorMsg.InnerHtml = "Invalid Select Date"
                Exit Sub
            End Try

            strHeader &= "(" & dtDateBegin.ToString("dd MMMM yyyy", displayInvc) & "-" & dtDateEnd.ToString("dd MMMM yyyy", displayInvc) & ")"

        ElseIf optDaily.Checked Then

            Try
                ' New Date throws on impossible combinations such as day 31 in a 30-day month; the
                ' catch reports it and stops.
                dtDateBegin = New Date(cboDailyYear.SelectedValue, cboDailyMonth.SelectedValue, cboDailDay.SelectedValue)

            Catch ex As Exception
                cboDailDay.Focus()
                Me.errorMsg.InnerHtml = "Invalid Select Date"
                Exit Sub
            End Try
            strHeader &= "(" & dtDateBegin.ToString("dd MMMM yyyy", displayInvc) & ")"
            ' The end is the following day: a daily pick of 5 March passes 5 March and 6 March.
            dtDateEnd = dtDateBegin.AddDays(1)

        ElseIf optMonthly.Checked Then
            Try
                dtDateBegin = New Date(cboMonthlyYear.SelectedValue, cboMonthlyMonth.SelectedValue, 1)
            Catch ex As Exception
                cboMonthlyMonth.Focus()
                Me.errorMsg.InnerHtml = "Invalid Select Date"
                Exit Sub
            End Try

            ' A monthly pick of March passes 1 March and 1 April.
            dtDateEnd = dtDateBegin.AddMonths(1)
            strHeader &= "(" & dtDateBegin.ToString("MMMM yyyy", displayInvc) & ")"

        Else

            Try
                dtDateBegin = New Date(cboRangeStartYear.SelectedValue, cboRangeStartMonth.SelectedValue, cboRangeStartDay.SelectedValue)
            Catch ex As Exception
                cboRangeStartDay.Focus()
                Me.errorMsg.InnerHtml = "Invalid Select Date"
                Exit Sub
            End Try

            Try
                dtDateEnd = New Date(cboRangeEndYear.SelectedValue, cboRangeEndMonth.SelectedValue, cboRangeEndDay.SelectedValue)

            Catch ex As Exception
                cboRangeEndDay.Focus()
                Me.errorMsg.InnerHtml = "Invalid Select Date"
                Exit Sub
            End Try


            strHeader &= "(" & dtDateBegin.ToString("dd MMMM yyyy", displayInvc) & "-" & dtDateEnd.ToString("dd MMMM yyyy", displayInvc) & ")"
            ' The end moves one day on, so a range of 1 to 3 March passes 1 March and 4 March;
            ' nothing checks that start precedes end.
            dtDateEnd = dtDateEnd.AddDays(1)

        End If


        If Not Request.QueryString("shopId") Is Nothing Then
            ' Any part of the shopId value that is not an integer rejects the whole request.
            strShopID = ParseShopIDList(Request.QueryString("shopid"))
            If strShopID Is Nothing Then
                Me.errorMsg.InnerHtml = "Invalid Select Shop"
                Exit Sub
            End If
        Else
            If cboShop.SelectedValue = 0 Then

                strShopID = ""
                ' Starts at index 1 to skip the "All Shop" entry; items 3 and 7 give "3, 7, ", and
                ' the Mid call trims the trailing ", " to "3, 7".
                For i = 1 To cboShop.Items.Count - 1
                    strShopID &= cboShop.Items(i).Value & ", "
                Next
                If strShopID = "" Then
                    strShopID = "-1"
                Else
                    strShopID = Mid(strShopID, 1, Len(strShopID) - 2)
                End If
            Else
                strShopID = cboShop.SelectedValue
            End If
        End If

        ' Two parallel arrays, one element per group: the IDs and their column types, split from
        ' the combo values.
        Dim arrOCEntGroup As String()
        Dim arrOCEntGroupID() As Integer
        Dim arrOCEntGroupColumn() As Integer
        If cboOCEntGroup.SelectedIndex = 0 Then 'All
            ' ReDim to -1 gives empty arrays, each grown by one per group, so with no groups both
            ' stay empty.
            ReDim arrOCEntGroupID(-1)
            ReDim arrOCEntGroupColumn(-1)
            For i = 1 To cboOCEntGroup.Items.Count - 1
                arrOCEntGroup = Split(cboOCEntGroup.Items(i).Value, "|") 'ID|ColumnType
                ReDim Preserve arrOCEntGroupID(arrOCEntGroupID.Length)
                ReDim Preserve arrOCEntGroupColumn(arrOCEntGroupColumn.Length)
                arrOCEntGroupID(arrOCEntGroupID.Length - 1) = arrOCEntGroup(0)
                arrOCEntGroupColumn(arrOCEntGroupColumn.Length - 1) = arrOCEntGroup(1)

            Next
        Else

            ' "5|2" splits into ID 5 and column type 2.
            arrOCEntGroup = Split(cboOCEntGroup.SelectedValue, "|") 'ID|ColumnType

            ReDim arrOCEntGroupID(0)
            ReDim arrOCEntGroupColumn(0)
            arrOCEntGroupID(0) = arrOCEntGroup(0)
            arrOCEntGroupColumn(0) = arrOCEntGroup(1)

        End If

        Me.HeaderResult.InnerHtml = strHeader

        Dim objRpt As New BackOfficeReport
        Dim strTempPath As String = Util.GetLangPath(Request.PhysicalApplicationPath)

        ' The report call returns HTML; the three option flags let it tell daily, monthly and
        ' range requests apart.
        Me.ResultData.InnerHtml = objRpt.Rensavio_OCEntReport(objCnn, BackOfficeSettingWebUtil.GrayBGColor, BackOfficeSettingWebUtil.AdminBGColor, _
                                                      Session("LangID"), dtDateBegin, dtDateEnd, strShopID, optDaily.Checked, _
                                                      optMonthly.Checked, optDateRange.Checked, arrOCEntGroupID, arrOCEntGroupColumn, strTempPath, Session("StaffRole"))


        Dim dtServerCurDateTime As Date = POSUtilSQL.GetServerCurrentDateTime(objDB, objCnn)

        ' Row 2 of the shared language table supplies the caption placed before the server's
        ' current time.
        Me.CreateReportDate.InnerHtml = dtLangDefault.Rows(2).Item(strLangColumnName) & " " & dtServerCurDateTime.ToString(FormatObject.FullDateTimeFormat, displayInvc)

        ' This wrapped table is exactly what cmdExportData_Click exports.
        Session("ReportResult") = "<table><tr><td align=""center"">" & Me.HeaderResult.InnerHtml & "</td></tr><tr><td align=""right"">" & Me.CreateReportDate.InnerHtml & "</td></tr><tr><td>" & Me.ResultData.InnerHtml & "</td></tr></table>"


    End Sub

    ''' <summary>
    ''' Each comma-separated part is trimmed and parsed as an invariant integer and written back in
    ''' normal form, so " 3,07" becomes "3, 7". Any part that fails, including the single empty part
    ''' of an empty string, makes the function return Nothing.
    ''' </summary>
    Private Function ParseShopIDList(ByVal strValue As String) As String
        Dim strResult As String = ""
        Dim intID As Integer
        For Each strPart As String In strValue.Split(","c)
            If Not Integer.TryParse(strPart.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, intID) Then
                Return Nothing
            End If
            If strResult <> "" Then strResult &= ", "
            strResult &= intID.ToString(CultureInfo.InvariantCulture)
        Next
        Return strResult
    End Function

    Protected Sub cmdExportData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExportData.Click

        Dim strExportFileName As String
        Dim strStyleSheetPath As String
        Dim strTempPath As String
        Dim strCharset As String

        ' The timestamp in yyyyMMdd_HHmmss uses the invariant culture, so the digits do not depend
        ' on the display language.
        strExportFileName = "OCEntReport" & Date.Now.ToString("yyyyMMdd_HHmmss", invc) & ".xls"

        ' The path is upper-cased and every "REPORTS" in it is removed to reach the application
        ' folder that holds StyleSheet\admin.css.
        strTempPath = Replace(UCase(Path.GetDirectoryName(Request.ServerVariables("PATH_TRANSLATED"))), UCase("Reports"), "")
        strStyleSheetPath = strTempPath & "StyleSheet\admin.css"

        strCharset = BackOfficeSettingWebUtil.GetExportCharSetWhenExportToExcel
        ' Exports the HTML from the last Generate click, with the stylesheet and the charset
        ' chosen for Excel.
        Util.ExportData(Session("ReportResult"), strExportFileName, strStyleSheetPath, strCharset, -1)

    End Sub

End Class
