<%@ Page Language="C#" AutoEventWireup="true" Inherits="ReportPanel" %>
<%@ Register Assembly="Stimulsoft.Report" Namespace="Stimulsoft.Report.Web" TagPrefix="cc1" %>
<!DOCTYPE html>
<html dir="rtl">
<head><title>گزارش</title></head>
<body>
    <form id="form1" runat="server">
        <cc1:StiWebViewer ID="StiWebViewer1" runat="server" />
        <asp:Button ID="Button1" runat="server" Text="نمایش" OnClick="Button1_Click" />
    </form>
</body>
</html>
