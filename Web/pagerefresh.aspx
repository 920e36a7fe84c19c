<%@ Page Language="C#" AutoEventWireup="true" Inherits="Automation.PageRefresh" %>
<!DOCTYPE html>
<html dir="rtl">
<head id="HEAD1" runat="server"><title></title></head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnParam2RightPnl" runat="server" />
        <input type="hidden" id="hdnAlarmActivated" runat="server" />
    </form>
</body>
</html>
