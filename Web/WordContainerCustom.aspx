<%@ Page Language="C#" AutoEventWireup="true" Inherits="WordContainerCustom" %>
<!DOCTYPE html>
<html dir="rtl">
<head id="Head1" runat="server"><title>نامه صادره</title>
    <script type="text/javascript">
        window.onload = function () {
            var close = document.getElementById('hdnClosePage');
            if (close && close.value == '1') {
                if (window.opener) window.opener.location.reload();
                window.close();
            }
        };
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
        <!-- The browser's Word editor control opens hdnHttpPost's document and saves to hdnHttpPost1. -->
        <input type="hidden" id="hdnHttpPost" runat="server" />
        <input type="hidden" id="hdnHttpPost1" runat="server" />
        <input type="hidden" id="hdnTmpFolderName" runat="server" />
        <input type="hidden" id="hdnNewOpen" runat="server" />
        <input type="hidden" id="hdnClosePage" runat="server" />
        <div>
            <input type="submit" id="btnChange" runat="server" value="تغییر متن" />
            <input type="button" id="btnSave" runat="server" value="ذخیره متن" />
            <input type="submit" id="btnPreview" runat="server" value="پیش نمایش" />
        </div>
        <asp:Literal ID="Literal1" runat="server" />
        <table>
            <tr><td>امضاکنندگان</td><td><asp:TextBox ID="txtSigners" runat="server" TextMode="MultiLine" ReadOnly="true" /></td></tr>
            <tr><td>گیرندگان</td><td><asp:TextBox ID="txtGirande" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>رونوشت</td><td><asp:TextBox ID="txtGirandeRoo" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>فوریت</td><td><asp:DropDownList ID="cmbPriority" runat="server" /></td></tr>
            <tr><td>خلاصه</td><td><asp:TextBox ID="txtSummary" runat="server" TextMode="MultiLine" /></td></tr>
            <tr><td>سابقه</td><td><textarea id="txtSharheErja" runat="server" readonly="readonly" rows="6" cols="60"></textarea></td></tr>
            <tr><td>عطف و پیرو</td><td><asp:Button ID="btnShowPayroAtfiList" runat="server" Text="فهرست" OnClick="btnShowPayroAtfiList_Click" />
                <asp:ListBox ID="lstAtPay" runat="server" Rows="3" /> <asp:ImageButton ID="btnShowPayroAtfi" runat="server" AlternateText="نمایش" OnClick="btnShowPayroAtfi_Click" /></td></tr>
            <tr><td>پیوست ها</td><td><asp:ListBox ID="lstAttach" runat="server" Rows="3" /> <asp:ImageButton ID="btnShowAttachedFile" runat="server" AlternateText="نمایش پیوست" OnClick="btnShowAttachedFile_Click" />
                <input type="file" id="FilePayvast" runat="server" /> <asp:Button ID="btnAttach" runat="server" Text="الحاق" OnClick="btnAttach_Click" /> <asp:Button ID="btnDel" runat="server" Text="حذف پیوست" OnClick="btnDel_Click" /></td></tr>
        </table>
        <fieldset id="pnlEmza" runat="server"><legend><input type="button" id="btnShowSignPanel" runat="server" value="امضا" /></legend>
            <img id="Img" runat="server" alt="" /> <asp:Button ID="btnSign" runat="server" Text="امضا" OnClick="btnSign_Click" />
        </fieldset>
        <fieldset><legend><input type="button" id="btnBargasht" runat="server" value="برگشت" /></legend>
            به: <asp:ListBox ID="cmdReciver" runat="server" Rows="3" /> دستور: <asp:TextBox ID="txtOrder" runat="server" Columns="50" />
            <asp:Button ID="btnReturn" runat="server" Text="برگشت" OnClick="btnReturn_Click" />
        </fieldset>
        <fieldset><legend><input type="button" id="btnChngPosition" runat="server" value="تغییر موقعیت" /></legend>
            <asp:TextBox ID="txtCurrenPosition" runat="server" ReadOnly="true" /> <asp:DropDownList ID="cmbNewPosition" runat="server" />
            <asp:Button ID="btnSetNewPosition" runat="server" Text="ثبت" OnClick="btnSetNewPosition_Click" />
        </fieldset>
    </form>
</body>
</html>
