<%@ Page Language="C#" AutoEventWireup="true" Inherits="InputFormViewer" %>
<!DOCTYPE html>
<html dir="rtl">
<head runat="server"><title>نامه وارده</title>
    <script type="text/javascript">
        // A page button carries its image's address in tagName.
        function ShowImg(id) { document.getElementById('Img').src = document.getElementById(id).getAttribute('tagName'); return false; }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <input type="hidden" id="txtImageCount" runat="server" />
        <div id="divZamayem" runat="server"></div>
        <img id="Img" runat="server" alt="" />
        <div>شرح ارجاع<br /><textarea id="txtSharheErja" runat="server" readonly="readonly" rows="6" cols="60"></textarea></div>
        <div>شرح پیوست <asp:TextBox ID="txtDscrPay" runat="server" ReadOnly="true" /></div>
        <div>پیوست ها <asp:ListBox ID="lstAttach" runat="server" Rows="3" /> <asp:ImageButton ID="btnShowAttachedFile" runat="server" AlternateText="نمایش پیوست" OnClick="btnShowAttachedFile_Click" />
            <asp:Button ID="btnDel" runat="server" Text="حذف پیوست" OnClick="btnDel_Click" /></div>
        <div><input type="file" id="FilePayvast" runat="server" /> <asp:Button ID="btnAttach" runat="server" Text="الحاق" OnClick="btnAttach_Click" /></div>
        <asp:ImageButton ID="btnPrint" runat="server" AlternateText="چاپ" OnClick="btnPrint_Click" />
        <asp:Button ID="btnPrint2" runat="server" Text="PDF" OnClick="btnPrint2_Click" />
    </form>
</body>
</html>
