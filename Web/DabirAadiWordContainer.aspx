<%@ Page Language="C#" AutoEventWireup="true" Inherits="TypeWordContainer" %>
<!DOCTYPE html>
<html dir="rtl">
<head runat="server"><title>متن نامه</title></head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <!-- The browser's Word editor control opens hdnHttpPost's document and saves to hdnHttpPost1. -->
        <input type="hidden" id="hdnHttpPost" runat="server" />
        <input type="hidden" id="hdnHttpPost1" runat="server" />
        <input type="button" id="btnSave" runat="server" value="ذخیره" />
        <input type="button" id="btnCancel" runat="server" value="انصراف" onclick="window.close()" />
    </form>
</body>
</html>
