<%@ Page Language="C#" AutoEventWireup="true" Inherits="pReportViewer" %>
<%@ Register Assembly="Stimulsoft.Report" Namespace="Stimulsoft.Report.Web" TagPrefix="cc1" %>
<!DOCTYPE html>
<html dir="rtl">
<head><title>گزارش</title></head>
<body>
    <form id="form1" runat="server">
        <cc1:StiWebViewer ID="StiWebViewer1" runat="server" />
    </form>
</body>
</html>
