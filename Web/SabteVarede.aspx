<%@ Page Language="C#" AutoEventWireup="true" Inherits="SabteVarede" %>
<!DOCTYPE html>
<html dir="rtl">
<head><title>اسکن نامه وارده</title></head>
<body>
    <form method="post" enctype="multipart/form-data" action="SabteVarede.aspx">
        <input type="file" name="page" accept="image/*" multiple="multiple" /> <input type="submit" value="افزودن صفحه" />
    </form>
    <asp:Literal ID="litPages" runat="server" />
</body>
</html>
