<%@ Page Language="C#" AutoEventWireup="true" Inherits="pLogin" %>
<!DOCTYPE html>
<html dir="rtl">
<head runat="server"><title>ورود</title></head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnWindowHeight" runat="server" />
        <script>document.getElementById('hdnWindowHeight').value = window.screen.availHeight - 150;</script>
        <table>
            <tr><td>دبیرخانه</td><td><asp:DropDownList ID="cmbDabirkhane" runat="server" /></td></tr>
            <tr><td>نام کاربری</td><td><asp:TextBox ID="txtUserName" runat="server" /></td></tr>
            <tr><td>رمز عبور</td><td><asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /></td></tr>
            <tr><td></td><td><asp:Button ID="btnLogin" runat="server" Text="ورود" OnClick="btnLogin_Click" /></td></tr>
        </table>
        <asp:Label ID="lblMessage" runat="server" ForeColor="Red" />
    </form>
</body>
</html>
