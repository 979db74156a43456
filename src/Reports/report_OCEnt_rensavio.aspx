<%@ Page Language="C#" AutoEventWireup="false" Inherits="Reports_report_OCEnt_rensavio" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>OC./ Ent. Report</title>
    <link href="../StyleSheet/admin.css" rel="stylesheet" type="text/css" />
</head>
<body>
    <div id="showPage" runat="server">
    <form id="form1" runat="server">
        <h2><asp:Label ID="lblHeader" runat="server" /></h2>
        <table id="tbCondition" runat="server" cellpadding="3">
            <tr>
                <td>Shop</td>
                <td><asp:DropDownList ID="cboShop" runat="server" /></td>
                <td>OC./ Ent.</td>
                <td><asp:DropDownList ID="cboOCEntGroup" runat="server" /></td>
            </tr>
            <tr>
                <td colspan="2"><asp:RadioButton ID="optDaily" runat="server" GroupName="ReportType" Text="Daily" Checked="true" /></td>
                <td colspan="2"><asp:DropDownList ID="cboDailDay" runat="server" /> <asp:DropDownList ID="cboDailyMonth" runat="server" /> <asp:DropDownList ID="cboDailyYear" runat="server" /></td>
            </tr>
            <tr>
                <td colspan="2"><asp:RadioButton ID="optMonthly" runat="server" GroupName="ReportType" Text="Monthly" /></td>
                <td colspan="2"><asp:DropDownList ID="cboMonthlyMonth" runat="server" /> <asp:DropDownList ID="cboMonthlyYear" runat="server" /></td>
            </tr>
            <tr>
                <td colspan="2"><asp:RadioButton ID="optDateRange" runat="server" GroupName="ReportType" Text="Date Range" /></td>
                <td colspan="2"><asp:DropDownList ID="cboRangeStartDay" runat="server" /> <asp:DropDownList ID="cboRangeStartMonth" runat="server" /> <asp:DropDownList ID="cboRangeStartYear" runat="server" />
                    - <asp:DropDownList ID="cboRangeEndDay" runat="server" /> <asp:DropDownList ID="cboRangeEndMonth" runat="server" /> <asp:DropDownList ID="cboRangeEndYear" runat="server" /></td>
            </tr>
            <tr>
                <td colspan="4"><asp:Button ID="cmdDisplayReport" runat="server" /></td>
            </tr>
        </table>
        <div id="HeaderResult" runat="server" align="center"></div>
        <div id="CreateReportDate" runat="server" align="right"></div>
        <asp:LinkButton ID="cmdExportData" runat="server" />
        <div id="ResultData" runat="server"></div>
    </form>
    </div>
    <div id="errorMsg" runat="server"></div>
</body>
</html>
