<%@ Page Language="C#" AutoEventWireup="true" Inherits="WordContainerCustomShow1" %>
<!DOCTYPE html>
<html dir="rtl">
<head runat="server"><title>نمایش نامه</title></head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnHttpPost" runat="server" />
        <asp:Literal ID="Literal1" runat="server" />
        <asp:ListBox ID="lstAttach" runat="server" Rows="3" /> <asp:ImageButton ID="btnShowAttachedFile" runat="server" AlternateText="نمایش پیوست" OnClick="btnShowAttachedFile_Click" />
    </form>
</body>
</html>
