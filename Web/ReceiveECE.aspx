<%@ Page Language="C#" AutoEventWireup="true" Inherits="ReceiveECE" %>
<!DOCTYPE html>
<html dir="rtl">
<head><title>دریافت نامه ECE</title></head>
<body>
    <form id="form1" runat="server">
        <asp:Label ID="lblMsg" runat="server" />
        <div><asp:ListBox ID="lstReceived" runat="server" Rows="10" /></div>
        <asp:Button ID="btnSelect" runat="server" Text="ثبت نامه انتخاب شده" OnClick="btnSelect_Click" />
    </form>
</body>
</html>
