<%@ Page Language="C#" AutoEventWireup="true" Inherits="WordContainer" %>
<!DOCTYPE html>
<html dir="rtl">
<head runat="server"><title>ویرایشگر سربرگ</title></head>
<body>
    <form id="form1" runat="server">
        <!-- The browser's Word editor control opens hdnHttpPost's document and saves to hdnHttpPost1. -->
        <input type="hidden" id="hdnHttpPost" runat="server" />
        <input type="hidden" id="hdnHttpPost1" runat="server" />
        <input type="button" id="btnSave" runat="server" value="ذخیره" />
    </form>
</body>
</html>
