<%@ Page Language="C#" AutoEventWireup="true" Inherits="_Default" %>
<!DOCTYPE html>
<html dir="rtl">
<head runat="server"><title></title></head>
<body>
    <form id="form1" runat="server">
        <asp:Button ID="btnDelete" runat="server" Text="حذف" OnClick="btnDelete_Click" />
        <asp:Label ID="Label1" runat="server" />
    </form>
</body>
</html>
