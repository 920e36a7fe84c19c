<%@ Page Language="C#" AutoEventWireup="true" Inherits="InputViewerErja" %>
<!DOCTYPE html>
<html dir="rtl">
<head id="Head1" runat="server"><title>ارجاع نامه وارده</title>
    <script type="text/javascript" src="AjaxLookup.js"></script>
    <script type="text/javascript">
        function byId(id) { return document.getElementById(id); }
        // A page button carries its image's address in tagName.
        function ShowImg(id) { byId('Img').src = byId(id).getAttribute('tagName'); return false; }
        // A receiver typed by his code joins the list the server reads ("name|code;").
        function addReceiver() {
            var code = byId('txtKarbarCode').value.trim();
            if (code == '') return;
            byId('lstKarbarViewState').value += code + '|' + code + ';';
            byId('lstKarbar').options.add(new Option(code, code));
            byId('txtKarbarCode').value = '';
        }
        window.onload = function () {
            if (byId('hdnClosePage') && byId('hdnClosePage').value == '1') {
                if (window.opener) window.opener.location.reload();
                window.close();
            }
        };
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <input type="hidden" id="hdnClosePage" runat="server" />
        <input type="hidden" id="txtImageCount" runat="server" />
        <div id="divZamayem" runat="server"></div>
        <img id="Img" runat="server" alt="" />
        <table>
            <tr><td>موضوع</td><td><asp:TextBox ID="txtSubject" runat="server" ReadOnly="true" Columns="60" /></td></tr>
            <tr><td>کلمات کلیدی</td><td><asp:TextBox ID="txtKeyword" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>خلاصه</td><td><asp:TextBox ID="txtSummary" runat="server" ReadOnly="true" TextMode="MultiLine" /></td></tr>
            <tr><td>شرح ارجاع</td><td><textarea id="txtSharheErja" runat="server" readonly="readonly" rows="8" cols="70"></textarea></td></tr>
            <tr><td>عطف و پیرو</td><td><asp:Button ID="btnShowPayroAtfiList" runat="server" Text="فهرست" OnClick="btnShowPayroAtfiList_Click" />
                <asp:ListBox ID="lstAtPay" runat="server" Rows="3" /> <asp:ImageButton ID="btnShowPayroAtfi" runat="server" AlternateText="نمایش" OnClick="btnShowPayroAtfi_Click" /></td></tr>
            <tr><td>شرح پیوست</td><td><asp:TextBox ID="txtDscrPay" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>پیوست ها</td><td><asp:ListBox ID="lstAttach" runat="server" Rows="3" /> <asp:ImageButton ID="btnShowAttachedFile" runat="server" AlternateText="نمایش پیوست" OnClick="btnShowAttachedFile_Click" />
                <asp:Button ID="btnDel" runat="server" Text="حذف پیوست" OnClick="btnDel_Click" />
                <input type="file" id="FilePayvast" runat="server" /> <asp:Button ID="btnAttach" runat="server" Text="الحاق" OnClick="btnAttach_Click" /></td></tr>
        </table>
        <asp:ImageButton ID="btnPrint" runat="server" AlternateText="چاپ" OnClick="btnPrint_Click" />
        <asp:Button ID="btnPrint2" runat="server" Text="PDF" OnClick="btnPrint2_Click" />
        <fieldset><legend><input type="button" id="btnShowPanelErja" runat="server" value="ارجاع" /></legend>
            گیرنده (کد): <asp:TextBox ID="txtKarbarCode" runat="server" Columns="6" oninput="Lookup(this, 'karbar', this.id, 'txtKarbarCode')" /> <input type="button" value="افزودن" onclick="addReceiver()" />
            گروه: <asp:DropDownList ID="cmbGrpErja" runat="server" AutoPostBack="true" OnSelectedIndexChanged="cmbGrpErja_SelectedIndexChanged" />
            <asp:ListBox ID="lstKarbar" runat="server" Rows="4" />
            <input type="hidden" id="lstKarbarViewState" runat="server" />
            <asp:RadioButtonList ID="rdoBtnLstGirOut" runat="server" RepeatDirection="Horizontal">
                <asp:ListItem Value="0" Selected="True">اصل</asp:ListItem>
                <asp:ListItem Value="1">رونوشت</asp:ListItem>
            </asp:RadioButtonList>
            <div>دستور: <asp:DropDownList ID="cmbErjaCmd" runat="server" onchange="byId('txtOrder').value = this.value;" /> <asp:TextBox ID="txtOrder" runat="server" Columns="60" /></div>
            <div id="pnlArchivePeygiri" runat="server">
                <asp:CheckBox ID="chkExitFromCartable" runat="server" Text="خروج از کارتابل" />
                <input type="checkbox" id="chkPaygiri" runat="server" /> پیگیری در تاریخ
                <asp:TextBox ID="txtDateYear" runat="server" Columns="4" />/<asp:TextBox ID="txtDateMonth" runat="server" Columns="2" />/<asp:TextBox ID="txtDateDay" runat="server" Columns="2" />
                پوشه شخصی: <asp:DropDownList ID="cmbPerBayegani" runat="server" />
            </div>
            <input type="button" id="btnOkErja" value="ارجاع" onclick="__doPostBack('btnOkErja', '')" />
        </fieldset>
        <fieldset><legend>بایگانی موقت</legend>
            تا تاریخ <asp:TextBox ID="txtActivateYear" runat="server" Columns="4" />/<asp:TextBox ID="txtActivateMonth" runat="server" Columns="2" />/<asp:TextBox ID="txtActivateDay" runat="server" Columns="2" />
            <asp:Button ID="btnTmpArchiveOk" runat="server" Text="بایگانی موقت" OnClick="btnTmpArchiveOk_Click" />
        </fieldset>
        <fieldset><legend>یادداشت</legend>
            <asp:TextBox ID="txtNote" runat="server" TextMode="MultiLine" Columns="60" />
            <asp:Button ID="btnNoteTaeed" runat="server" Text="ثبت یادداشت" OnClick="btnNoteTaeed_Click" />
        </fieldset>
    </form>
</body>
</html>
