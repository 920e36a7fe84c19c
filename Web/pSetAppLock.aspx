<%@ Page Language="C#" AutoEventWireup="true" Inherits="pSetAppLock" %>
<!DOCTYPE html>
<html dir="rtl">
<head runat="server"><title>ثبت نرم افزار</title></head>
<body>
    <form id="Form1" runat="server">
        <table>
            <tr><td>شناسه</td><td><asp:TextBox ID="txtShenase" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>شماره سریال</td><td><asp:TextBox ID="txtSerial" runat="server" /></td></tr>
            <tr><td></td><td><asp:Button ID="btnOk" runat="server" Text="ثبت" OnClick="btnOk_Click" /></td></tr>
        </table>
        <asp:Label ID="lblMessage" runat="server" ForeColor="Red" />
    </form>
</body>
</html>
