<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MasterPage_User.master" Inherits="DabirAadi" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <script type="text/javascript">
        function byId(id) { return document.getElementById('ctl00_ContentPlaceHolder1_' + id); }
        // Adds "text|value;" to the hidden field the server reads the list from, and shows it.
        function addTo(list, text, value) {
            if (value == '') return;
            byId(list + 'ViewState').value += text + '|' + value + ';';
            byId(list).options.add(new Option(text, value));
        }
        function addReceiver(list) { addTo(list, byId('txtReceiverName').value, byId('txtReceiverCode').value + '|' + byId('cmbReceiverKind').value); }
        function UpdateGirande() { }
        function changeFocus() { }
        function SetCurrentAtfi() { var l = byId('lstAtfi'); if (l.selectedIndex >= 0) byId('txtShomAtfi').value = l.options[l.selectedIndex].text; }
        function SetCurrentPayro() { var l = byId('lstPayro'); if (l.selectedIndex >= 0) byId('txtShomPayro').value = l.options[l.selectedIndex].text; }
        function toggle(id) { var l = byId(id); l.style.display = l.style.display == 'none' ? '' : 'none'; }
    </script>
    <input type="hidden" id="NameMachine" runat="server" />
    <input type="hidden" id="hdnImgFiles" runat="server" />
    <input type="hidden" id="hdnDocName" runat="server" />
    <input type="hidden" id="lstReciveViewState" runat="server" />
    <input type="hidden" id="lstReciveRooViewState" runat="server" />
    <input type="hidden" id="lstAtfiViewState" runat="server" />
    <input type="hidden" id="lstPayroViewState" runat="server" />
    <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
    <div>جستجوی شماره ثبت: <asp:TextBox ID="txtSearch" runat="server" /> <asp:ImageButton ID="btnSearch" runat="server" AlternateText="جستجو" /></div>
    <table>
        <tr><td><asp:Label ID="Label12" runat="server" Text="شماره ثبت" /></td><td><asp:TextBox ID="txtShom_Sabt" runat="server" />
            <input type="button" id="btnFreeNumbers" runat="server" value="شماره های آزاد" onclick="toggle('lstFreeNumbers')" />
            <asp:ListBox ID="lstFreeNumbers" runat="server" Rows="4" /> <asp:Label ID="lblFreeDate" runat="server" /></td></tr>
        <tr><td><asp:Label ID="Label20" runat="server" Text="تاریخ ثبت" /></td><td><asp:TextBox ID="txtDateSabtYear" runat="server" Columns="4" />/<asp:TextBox ID="txtDateSabtMonth" runat="server" Columns="2" />/<asp:TextBox ID="txtDateSabtDay" runat="server" Columns="2" /></td></tr>
        <tr><td><asp:Label ID="Label11" runat="server" Text="موضوع" /></td><td><asp:TextBox ID="txtSubject" runat="server" Columns="60" /></td></tr>
        <tr><td><asp:Label ID="Label17" runat="server" Text="کلاسه" /></td><td><telerik:RadComboBox ID="cmdClass" runat="server" /></td></tr>
        <tr><td><asp:Label ID="lblEmza" runat="server" Text="امضاکننده" /></td><td>کد <asp:TextBox ID="txtKarbarCode" runat="server" Columns="4" /> نام <input type="text" id="txtSignerName" runat="server" oninput="Lookup(this, 'outpSignerAdi', this.id, 'ctl00_ContentPlaceHolder1_txtKarbarCode')" /></td></tr>
        <tr><td><asp:Label ID="Label6" runat="server" Text="سربرگ" /></td><td><asp:DropDownList ID="lstPaper" runat="server" AutoPostBack="true" /> <telerik:RadButton ID="btnOpenWord" runat="server" Text="متن نامه" /> <telerik:RadButton ID="btnImgContent" runat="server" Text="تصویر متن" /></td></tr>
        <tr><td><asp:Label ID="Label9" runat="server" Text="فوریت" /></td><td><asp:DropDownList ID="cmdNoName" runat="server" /></td></tr>
        <tr><td><asp:Label ID="Label1" runat="server" Text="شکل متن" /></td><td><asp:DropDownList ID="cmbText_Shape1" runat="server" /></td></tr>
        <tr><td><asp:Label ID="Label18" runat="server" Text="نحوه ارسال" /></td><td><asp:DropDownList ID="cmdTypeSend" runat="server" /></td></tr>
        <tr><td><asp:Label ID="Label2" runat="server" Text="کلمات کلیدی" /></td><td><asp:TextBox ID="txtKeyword" runat="server" /></td></tr>
        <tr><td>گیرنده</td><td>کد <input type="text" id="ctl00_ContentPlaceHolder1_txtReceiverCode" size="4" /> نام <input type="text" id="ctl00_ContentPlaceHolder1_txtReceiverName" oninput="Lookup(this, byId('cmbReceiverKind').value == '1' ? 'inpGirandeNameDakheli' : 'outpReceiver', this.id, 'ctl00_ContentPlaceHolder1_txtReceiverCode')" />
            <select id="ctl00_ContentPlaceHolder1_cmbReceiverKind"><option value="1">داخلی</option><option value="0">سازمان</option></select>
            <input type="button" value="گیرنده" onclick="addReceiver('lstRecive')" /> <input type="button" value="رونوشت" onclick="addReceiver('lstReciveRoo')" />
            <span id="lblGirande" runat="server">گیرندگان</span> <asp:ListBox ID="lstRecive" runat="server" Rows="3" />
            <span id="lblRoonevesht" runat="server">رونوشت</span> <asp:ListBox ID="lstReciveRoo" runat="server" Rows="3" /></td></tr>
        <tr><td>خلاصه</td><td><asp:TextBox ID="txtSummary" runat="server" TextMode="MultiLine" /></td></tr>
        <tr><td><asp:Label ID="Label14" runat="server" Text="شرح پیوست" /></td><td><asp:TextBox ID="txtDscrPay" runat="server" /></td></tr>
        <tr><td><asp:Label ID="Label26" runat="server" Text="پیوست ها" /></td><td><input type="file" id="FilePayvast" runat="server" /> <asp:Button ID="btnAttach" runat="server" Text="الحاق" />
            <asp:ListBox ID="lstAttach" runat="server" Rows="3" /> <input type="submit" id="btnShowAttach" runat="server" value="نمایش" /> <asp:Button ID="btnDel" runat="server" Text="حذف" /></td></tr>
        <tr><td>عطف</td><td><input type="text" id="txtShomAtfi" runat="server" /> <asp:TextBox ID="txtAtfiYear" runat="server" Columns="4" />/<asp:TextBox ID="txtAtfiMonth" runat="server" Columns="2" />/<asp:TextBox ID="txtAtfiDay" runat="server" Columns="2" />
            <input type="submit" id="btnAddAtfi" runat="server" value="افزودن" /> <asp:ImageButton ID="btnShowAtfi" runat="server" AlternateText="نمایش" /> <asp:ListBox ID="lstAtfi" runat="server" Rows="3" /></td></tr>
        <tr><td>پیرو</td><td><input type="text" id="txtShomPayro" runat="server" /> <asp:TextBox ID="txtPayroYear" runat="server" Columns="4" />/<asp:TextBox ID="txtPayroMonth" runat="server" Columns="2" />/<asp:TextBox ID="txtPayroDay" runat="server" Columns="2" />
            <input type="submit" id="btnAddPayro" runat="server" value="افزودن" /> <asp:ImageButton ID="btnShowPayro" runat="server" AlternateText="نمایش" /> <asp:ListBox ID="lstPayro" runat="server" Rows="3" /></td></tr>
        <tr><td>دستور</td><td><asp:TextBox ID="txtOrder" runat="server" /></td></tr>
    </table>
    <div id="pnlSharhErja" runat="server"><textarea id="txtSharheErja" runat="server" readonly="readonly" rows="4" cols="60"></textarea></div>
    <telerik:RadButton ID="btnClear" runat="server" Text="جدید" />
    <telerik:RadButton ID="btnUplod" runat="server" Text="ثبت و چاپ" />
    <telerik:RadButton ID="btnFreeNo" runat="server" Text="شماره آزاد" />
    <telerik:RadButton ID="btnSharhErja" runat="server" Text="سابقه" />
    <input type="button" id="btnDelete" runat="server" value="حذف" visible="false" />
</asp:Content>
