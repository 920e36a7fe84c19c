<%@ Page Language="C#" AutoEventWireup="true" Inherits="Automation.pLogout" %>
<!DOCTYPE html>
<html dir="rtl">
<head runat="server"><title>خروج</title></head>
<body>
    <form id="form1" runat="server">
        <p>از سامانه خارج شدید.</p>
        <asp:Button ID="btnReturnToApp" runat="server" Text="ورود دوباره" OnClick="btnReturnToApp_Click" />
    </form>
</body>
</html>
