Imports System.Globalization
Imports System.Web.UI.WebControls
Imports MySql.Data.MySqlClient

Namespace BackOfficeSettingSQL

    ''' <summary>
    ''' Row colours and the date combos for back office pages are supplied here.
    ''' </summary>
    Public Class BackOfficeSettingWebUtil

        ''' <summary>
        ''' The stripe colour for odd report rows; AdminBGColor colours the header and total rows.
        ''' </summary>
        Public Const GrayBGColor As String = "#EEEEEE"
        Public Const AdminBGColor As String = "#C6D6EE"

        ' Days 1 to 31, today selected.
        Public Shared Sub SetDisplayDayCombo(ByVal cbo As DropDownList, ByVal dtLang As DataTable, ByVal langID As Integer, ByVal strCultureString As String)
            ' Clearing first lets the combo be refilled on each load without doubling its items.
            cbo.Items.Clear()
            ' All 31 days are offered whatever the month, so a choice such as 31 February can be
            ' posted.
            For intDay As Integer = 1 To 31
                cbo.Items.Add(intDay.ToString)
            Next
            ' Items added from a string have equal text and value, so today's day number matches
            ' one of them.
            cbo.SelectedValue = Date.Today.Day.ToString
        End Sub

        ' Months named in the culture, valued 1 to 12, this month selected.
        Public Shared Sub SetDisplayMonthCombo(ByVal cbo As DropDownList, ByVal dtLang As DataTable, ByVal langID As Integer, ByVal strCultureString As String)
            ' The CultureInfo constructor throws for a culture name it does not know.
            Dim objCulture As New CultureInfo(strCultureString)
            cbo.Items.Clear()
            For intMonth As Integer = 1 To 12
                ' The text is the month name in the culture, while the value stays 1 to 12, so
                ' posted values do not depend on language.
                cbo.Items.Add(New ListItem(objCulture.DateTimeFormat.GetMonthName(intMonth), intMonth.ToString))
            Next
            cbo.SelectedValue = Date.Today.Month.ToString
        End Sub

        ' Years from 2000 to this year, shown in the culture's calendar and valued as Gregorian years.
        Public Shared Sub SetDisplayYearCombo(ByVal cbo As DropDownList, ByVal dtLang As DataTable, ByVal langID As Integer, ByVal strCultureString As String)
            Dim objCulture As New CultureInfo(strCultureString)
            cbo.Items.Clear()
            For intYear As Integer = 2000 To Date.Today.Year
                ' The year is formatted in the culture's default calendar; under th-TH, 2026 is
                ' shown as 2569. The value stays the Gregorian year.
                cbo.Items.Add(New ListItem(New Date(intYear, 1, 1).ToString("yyyy", objCulture), intYear.ToString))
            Next
            cbo.SelectedValue = Date.Today.Year.ToString
        End Sub

        ''' <summary>
        ''' Excel exports are written in this character set.
        ''' </summary>
        Public Shared Function GetExportCharSetWhenExportToExcel() As String
            Return "UTF-8"
        End Function

    End Class

    Public Class CCategory

        ' The shops (product levels) a staff role may see; -999 for all of them rather than one.
        Public Function GetProductLevelAccess(ByVal intProductLevelID As Integer, ByVal intStaffRole As Integer, ByVal objCnn As MySqlConnection) As DataTable
            ' The join keeps only shops the role has access rows for. Passing -999 makes the
            ' second condition true for every shop; any other ID narrows the result to that one
            ' shop.
            Dim objCmd As New MySqlCommand("SELECT p.ProductLevelID, p.ProductLevelName FROM ProductLevel p " & _
                "INNER JOIN StaffRoleShopAccess a ON a.ProductLevelID = p.ProductLevelID WHERE a.StaffRoleID = @StaffRole " & _
                "AND (@ProductLevelID = -999 OR p.ProductLevelID = @ProductLevelID) ORDER BY p.ProductLevelID", objCnn)
            objCmd.Parameters.AddWithValue("@StaffRole", intStaffRole)
            objCmd.Parameters.AddWithValue("@ProductLevelID", intProductLevelID)
            Dim dtData As New DataTable
            Call New MySqlDataAdapter(objCmd).Fill(dtData)
            Return dtData
        End Function

    End Class

End Namespace
