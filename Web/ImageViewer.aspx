<%@ Page Language="C#" AutoEventWireup="true" Inherits="ImageViewer" %>
<!DOCTYPE html>
<html dir="rtl">
<head id="Head1" runat="server"><title>تصویر نامه</title>
    <script type="text/javascript">
        // A page button carries its image's address in tagName.
        function ShowImg(id) { document.getElementById('Img').src = document.getElementById(id).getAttribute('tagName'); return false; }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnNewOpen" runat="server" />
        <input type="hidden" id="txtImageCount" runat="server" />
        <div id="divZamayem" runat="server"></div>
        <img id="Img" runat="server" alt="" />
    </form>
</body>
</html>
