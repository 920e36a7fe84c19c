<%@ Page Language="C#" AutoEventWireup="true" Inherits="InputViewer" %>
<!DOCTYPE html>
<html dir="rtl">
<head id="Head1" runat="server"><title>نمایش نامه وارده</title>
    <script type="text/javascript">
        // A page button carries its image's address in tagName.
        function ShowImg(id) { document.getElementById('Img').src = document.getElementById(id).getAttribute('tagName'); return false; }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="txtImageCount" runat="server" />
        <div id="divZamayem" runat="server"></div>
        <img id="Img" runat="server" alt="" />
        <table>
            <tr><td>موضوع</td><td><asp:TextBox ID="txtSubject" runat="server" ReadOnly="true" Columns="60" /></td></tr>
            <tr><td>کلمات کلیدی</td><td><asp:TextBox ID="txtKeyword" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>خلاصه</td><td><asp:TextBox ID="txtSummary" runat="server" ReadOnly="true" TextMode="MultiLine" /></td></tr>
            <tr><td>شرح ارجاع</td><td><textarea id="txtSharheErja" runat="server" readonly="readonly" rows="6" cols="60"></textarea></td></tr>
            <tr><td>شرح پیوست</td><td><asp:TextBox ID="txtDscrPay" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>پیوست ها</td><td><asp:ListBox ID="lstAttach" runat="server" Rows="3" /> <asp:ImageButton ID="btnShowAttachedFile" runat="server" AlternateText="نمایش پیوست" OnClick="btnShowAttachedFile_Click" /></td></tr>
        </table>
        <asp:ImageButton ID="btnPrint" runat="server" AlternateText="چاپ" OnClick="btnPrint_Click" />
    </form>
</body>
</html>
