<%@ Page Language="C#" AutoEventWireup="true" Inherits="Help" %>
<!DOCTYPE html>
<html dir="rtl">
<head runat="server"><title>راهنما</title></head>
<body>
    <form id="form1" runat="server">
        <iframe id="IFRAME1" runat="server" width="100%" height="600" frameborder="0"></iframe>
    </form>
</body>
</html>
