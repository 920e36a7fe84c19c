<%@ Page Language="C#" AutoEventWireup="true" Inherits="Automation.CreateDabirkhane" %>
<!DOCTYPE html>
<html dir="rtl">
<head runat="server"><title>ایجاد دبیرخانه های سال جدید</title></head>
<body>
    <form id="form1" runat="server">
        رمز: <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" />
        <asp:Button ID="btnOk" runat="server" Text="ایجاد" OnClick="btnOk_Click1" />
        <asp:Label ID="lblMessage0" runat="server" Visible="false" Text="لطفا صبر کنید..." />
        <asp:Label ID="lblMessage" runat="server" ForeColor="Red" />
    </form>
</body>
</html>
