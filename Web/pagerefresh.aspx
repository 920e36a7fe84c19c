<%@ Page Language="C#" AutoEventWireup="true" Inherits="Automation.PageRefresh" %>
<!DOCTYPE html>
<html dir="rtl">
<head id="HEAD1" runat="server"><title></title>
    <script type="text/javascript">
        // Something new: the main form shows it (hdnParam2RightPnl is "page;text;sender").
        window.onload = function () {
            if (document.getElementById('hdnAlarmActivated').value == '1' && parent.ShowAlarm) parent.ShowAlarm(document.getElementById('hdnParam2RightPnl').value);
        };
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnParam2RightPnl" runat="server" />
        <input type="hidden" id="hdnAlarmActivated" runat="server" />
    </form>
</body>
</html>
