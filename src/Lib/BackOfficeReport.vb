Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Web
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace POSBackOfficeReport

    ''' <summary>
    ''' Shared helpers read a language XML file and pick texts out of it; the instance method builds
    ''' the report HTML on top of them.
    ''' </summary>
    Public Class BackOfficeReport

        ' The rows of one page of a language file, in text-ID order.
        Public Shared Function GetLanguageDataTable(ByVal strPath As String, ByVal strFileName As String, ByVal intPage As Integer, ByVal intOption As Integer) As DataTable
            ' ReadXml loads the file, and only its first table is used. A missing file makes
            ' ReadXml throw.
            Dim dsLang As New DataSet
            dsLang.ReadXml(Path.Combine(strPath, strFileName))
            Dim dtLang As DataTable = dsLang.Tables(0)
            ' TextID is read from XML as text, so this computed integer copy gives a numeric sort.
            ' For example, IDs "8", "9", "10" come out as 8, 9, 10 and not as "10", "8", "9".
            dtLang.Columns.Add("TextOrder", GetType(Integer), "Convert(TextID, 'System.Int32')")
            ' The Page filter compares against a quoted literal. ToTable returns a new table
            ' holding only that page's rows in TextOrder order.
            Return New DataView(dtLang, "Page = '" & intPage & "'", "TextOrder", DataViewRowState.CurrentRows).ToTable()
        End Function

        ' One text of a language table, or the default when the table has none.
        Public Shared Function GetLanguageText(ByVal dtLang As DataTable, ByVal intTextID As Integer, ByVal strColumnName As String, ByVal strDefault As String) As String
            ' The ID is quoted in the filter, matching TextID as read from XML. If several rows
            ' share an ID, only the first one is used.
            Dim objRows() As DataRow = dtLang.Select("TextID = '" & intTextID & "'")
            ' Each of three cases falls back to the default: no row, a language column absent from
            ' the file, or a null cell.
            If objRows.Length = 0 OrElse Not dtLang.Columns.Contains(strColumnName) OrElse IsDBNull(objRows(0)(strColumnName)) Then Return strDefault
            Return CStr(objRows(0)(strColumnName))
        End Function

        ' The OC./ Ent. bills of the shops and groups in the period [dtDateBegin, dtDateEnd) as an HTML table.
        Public Function Rensavio_OCEntReport(ByVal objCnn As MySqlConnection, ByVal strGrayBGColor As String, ByVal strAdminBGColor As String, _
                                             ByVal langID As Integer, ByVal dtDateBegin As Date, ByVal dtDateEnd As Date, ByVal strShopID As String, _
                                             ByVal isDaily As Boolean, ByVal isMonthly As Boolean, ByVal isDateRange As Boolean, _
                                             ByVal arrOCEntGroupID() As Integer, ByVal arrOCEntGroupColumn() As Integer, _
                                             ByVal strTempPath As String, ByVal staffRole As Integer) As String
            ' All captions of this report come from page 205 of the language file.
            Dim dtLang As DataTable = GetLanguageDataTable(strTempPath, "Language01.xml", 205, 1)
            ' For example, langID 2 selects the column "lang2". An unknown language yields no such
            ' column, so every caption keeps its English default.
            Dim strLangColumnName As String = "lang" & langID
            Dim arrCaption() As String = {"Time", "Receipt No.", "Shop", "Group", "OC.", "Ent.", "Total"}
            Dim objCmd As New MySqlCommand("", objCnn)
            ' The comma list is split and each piece goes through CInt, so "3,7" becomes @Shop0,
            ' @Shop1 with values 3 and 7. A non-numeric piece such as "x", or an empty string,
            ' throws before any query runs.
            Dim strShopParam As String = AddInParameters(objCmd, "Shop", Array.ConvertAll(strShopID.Split(","c), Function(strID) CInt(strID)))
            Dim strGroupParam As String = AddInParameters(objCmd, "Group", arrOCEntGroupID)
            ' The period is half-open, so a sale at exactly dtDateEnd is left out. Rows are
            ' ordered by time, then receipt, across all shops.
            objCmd.CommandText = "SELECT b.SaleDateTime, b.ReceiptNumber, s.ProductLevelName, g.GroupName, b.GroupID, b.Amount " & _
                "FROM OCEntBill b INNER JOIN ProductLevel s ON s.ProductLevelID = b.ProductLevelID INNER JOIN OCEntGroup g ON g.GroupID = b.GroupID " & _
                "WHERE b.ProductLevelID IN (" & strShopParam & ") AND b.GroupID IN (" & strGroupParam & ") " & _
                "AND b.SaleDateTime >= @DateBegin AND b.SaleDateTime < @DateEnd ORDER BY b.SaleDateTime, b.ReceiptNumber"
            objCmd.Parameters.AddWithValue("@DateBegin", dtDateBegin)
            objCmd.Parameters.AddWithValue("@DateEnd", dtDateEnd)
            Dim dtData As New DataTable
            Call New MySqlDataAdapter(objCmd).Fill(dtData)

            ' A daily report shows only the time, because every row falls on the same day. Monthly
            ' and range reports also need the date.
            Dim strTimeFormat As String = IIf(isDaily, "HH:mm", "dd/MM/yyyy HH:mm")
            ' The array is sized 0 to 2 so that a group's column value (1 or 2) indexes it
            ' directly.
            Dim decTotal(2) As Decimal ' 1 = OC., 2 = Ent.
            ' Invariant culture keeps the separators fixed whatever the page language, so 1670.5
            ' becomes "1,670.50".
            Dim FormatAmount = Function(decAmount As Decimal) decAmount.ToString("#,##0.00", CultureInfo.InvariantCulture)
            Dim objHtml As New StringBuilder("<table class=""report"" width=""100%"" cellpadding=""3"" cellspacing=""1""><tr bgcolor=""" & strAdminBGColor & """>")
            Dim i As Integer
            ' Header cells use text IDs 8 to 13 for captions 0 to 5. Caption 6 ("Total") is taken
            ' from text 14 in the closing row.
            For i = 0 To 5
                objHtml.Append("<th>" & GetLanguageText(dtLang, 8 + i, strLangColumnName, arrCaption(i)) & "</th>")
            Next
            objHtml.Append("</tr>")
            For i = 0 To dtData.Rows.Count - 1
                Dim objRow As DataRow = dtData.Rows(i)
                ' arrOCEntGroupID and arrOCEntGroupColumn are parallel arrays. For example, IDs
                ' {1, 4} with columns {1, 2} send a GroupID 4 row to index 1, which is column 2,
                ' Ent. The query only returns groups listed in arrOCEntGroupID, so IndexOf finds
                ' each row's group.
                Dim intColumn As Integer = arrOCEntGroupColumn(Array.IndexOf(arrOCEntGroupID, CInt(objRow("GroupID"))))
                Dim strAmount As String = FormatAmount(objRow("Amount"))
                decTotal(intColumn) += CDec(objRow("Amount"))
                ' Odd rows get the gray background, giving stripes. Database text is HTML-encoded,
                ' and the amount lands in the OC. or Ent. cell, leaving the other empty.
                objHtml.Append("<tr" & IIf(i Mod 2 = 1, " bgcolor=""" & strGrayBGColor & """", "") & "><td>" & _
                    CDate(objRow("SaleDateTime")).ToString(strTimeFormat, CultureInfo.InvariantCulture) & "</td><td>" & _
                    HttpUtility.HtmlEncode(objRow("ReceiptNumber")) & "</td><td>" & HttpUtility.HtmlEncode(objRow("ProductLevelName")) & "</td><td>" & _
                    HttpUtility.HtmlEncode(objRow("GroupName")) & "</td><td align=""right"">" & IIf(intColumn = 1, strAmount, "") & _
                    "</td><td align=""right"">" & IIf(intColumn = 2, strAmount, "") & "</td></tr>")
            Next
            ' The label spans the four text columns, so the two sums sit under the OC. and Ent.
            ' headers. An empty result still prints 0.00 in both.
            objHtml.Append("<tr bgcolor=""" & strAdminBGColor & """><td colspan=""4"">" & GetLanguageText(dtLang, 14, strLangColumnName, arrCaption(6)) & _
                "</td><td align=""right"">" & FormatAmount(decTotal(1)) & _
                "</td><td align=""right"">" & FormatAmount(decTotal(2)) & "</td></tr></table>")
            Return objHtml.ToString()
        End Function

        ' Adds a parameter per value and returns their names for an IN list.
        Private Shared Function AddInParameters(ByVal objCmd As MySqlCommand, ByVal strPrefix As String, ByVal arrValue() As Integer) As String
            ' Names are built as "@" & prefix & index. Prefix "Group" with values {1, 4} returns
            ' "@Group0, @Group1" and adds both parameters to objCmd.
            Dim strNames As String = ""
            For i As Integer = 0 To arrValue.Length - 1
                strNames &= IIf(i = 0, "", ", ") & "@" & strPrefix & i
                objCmd.Parameters.AddWithValue("@" & strPrefix & i, arrValue(i))
            Next
            Return strNames
        End Function

    End Class

    ''' <summary>
    ''' The SQL shared by report pages is kept here.
    ''' </summary>
    Public Class ReportShareSQL

        ' Every OC./ Ent. group with its column (1 = OC., 2 = Ent.).
        Public Shared Function Rensavio_ListOCEntGroup(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection) As DataTable
            Dim dtData As New DataTable
            ' Groups come back in GroupID order, and ColumnType is the column number the report
            ' expects in arrOCEntGroupColumn.
            Call New MySqlDataAdapter("SELECT GroupID, GroupName, ColumnType FROM OCEntGroup ORDER BY GroupID", objCnn).Fill(dtData)
            Return dtData
        End Function

    End Class

End Namespace
