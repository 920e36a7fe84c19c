<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="pDetailsOutPutCart" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <script type="text/javascript">
        function byId(id) { return document.getElementById('ctl00_ContentPlaceHolder1_' + id); }
        // Adds "text|value;" to the hidden field the server reads the list from, and shows it.
        function addTo(list, text, value) {
            if (value == '') return;
            byId(list + 'ViewState').value += text + '|' + value + ';';
            byId(list).options.add(new Option(text, value));
        }
        function addSigner() { addTo('lstSigners', byId('txtSignerName').value, byId('txtSignerCode').value); }
        function addReceiver(list) { addTo(list, byId('txtReceiverName').value, byId('txtReceiverCode').value + '|' + byId('cmbReceiverKind').value); }
        function UpdateGirande() { }
        function SetCurrentAtfi() { var l = byId('lstAtfi'); if (l.selectedIndex >= 0) byId('txtShomAtfi').value = l.options[l.selectedIndex].text; }
        function SetCurrentPayro() { var l = byId('lstPayro'); if (l.selectedIndex >= 0) byId('txtShomPayro').value = l.options[l.selectedIndex].text; }
    </script>
    <h3 id="lblHeader" runat="server"></h3>
    <input type="hidden" id="lstSignersViewState" runat="server" />
    <input type="hidden" id="lstReciveViewState" runat="server" />
    <input type="hidden" id="lstReciveRooViewState" runat="server" />
    <input type="hidden" id="lstAtfiViewState" runat="server" />
    <input type="hidden" id="lstPayroViewState" runat="server" />
    <table>
        <tr><td>سربرگ</td><td><telerik:RadComboBox ID="lstPaper" runat="server" AutoPostBack="true" /> <telerik:RadButton ID="btnOpenWord" runat="server" Text="متن نامه" /></td></tr>
        <tr><td>فوریت</td><td><telerik:RadComboBox ID="cmdNoName" runat="server" /></td></tr>
        <tr><td>موضوع</td><td><asp:TextBox ID="txtSubject" runat="server" Columns="60" /></td></tr>
        <tr><td>خلاصه</td><td><asp:TextBox ID="txtSummary" runat="server" TextMode="MultiLine" /></td></tr>
        <tr><td>امضاکنندگان</td><td>کد <asp:TextBox ID="txtSignerCode" runat="server" Columns="4" /> نام <input type="text" id="txtSignerName" runat="server" oninput="Lookup(this, 'outpSigner', this.id, 'ctl00_ContentPlaceHolder1_txtSignerCode')" />
            <input type="button" value="افزودن" onclick="addSigner()" /> <asp:ListBox ID="lstSigners" runat="server" Rows="3" /></td></tr>
        <tr><td>گیرنده</td><td>کد <input type="text" id="ctl00_ContentPlaceHolder1_txtReceiverCode" size="4" /> نام <input type="text" id="ctl00_ContentPlaceHolder1_txtReceiverName" oninput="Lookup(this, byId('cmbReceiverKind').value == '1' ? 'inpGirandeNameDakheli' : 'outpReceiver', this.id, 'ctl00_ContentPlaceHolder1_txtReceiverCode')" />
            <select id="ctl00_ContentPlaceHolder1_cmbReceiverKind"><option value="1">داخلی</option><option value="0">سازمان</option></select>
            <input type="button" value="گیرنده" onclick="addReceiver('lstRecive')" /> <input type="button" value="رونوشت" onclick="addReceiver('lstReciveRoo')" />
            <asp:ListBox ID="lstRecive" runat="server" Rows="3" /> <asp:ListBox ID="lstReciveRoo" runat="server" Rows="3" /></td></tr>
        <tr><td>شرح پیوست</td><td><asp:TextBox ID="txtDscrPay" runat="server" /></td></tr>
        <tr><td>پیوست ها</td><td><input type="file" id="FilePayvast" runat="server" /> <asp:Button ID="btnAttach" runat="server" Text="الحاق" />
            <asp:ListBox ID="lstAttach" runat="server" Rows="3" /> <input type="submit" id="btnShowAttach" runat="server" value="نمایش" /> <asp:Button ID="btnDel" runat="server" Text="حذف" /></td></tr>
        <tr><td>عطف</td><td><input type="text" id="txtShomAtfi" runat="server" /> <asp:TextBox ID="txtAtfiYear" runat="server" Columns="4" />/<asp:TextBox ID="txtAtfiMonth" runat="server" Columns="2" />/<asp:TextBox ID="txtAtfiDay" runat="server" Columns="2" />
            <input type="submit" id="btnAddAtfi" runat="server" value="افزودن" /> <asp:ImageButton ID="btnShowAtfi" runat="server" AlternateText="نمایش" /> <asp:ListBox ID="lstAtfi" runat="server" Rows="3" /></td></tr>
        <tr><td>پیرو</td><td><input type="text" id="txtShomPayro" runat="server" /> <asp:TextBox ID="txtPayroYear" runat="server" Columns="4" />/<asp:TextBox ID="txtPayroMonth" runat="server" Columns="2" />/<asp:TextBox ID="txtPayroDay" runat="server" Columns="2" />
            <input type="submit" id="btnAddPayro" runat="server" value="افزودن" /> <asp:ImageButton ID="btnShowPayro" runat="server" AlternateText="نمایش" /> <asp:ListBox ID="lstPayro" runat="server" Rows="3" /></td></tr>
        <tr><td>سابقه</td><td><textarea id="txtSharheErja" runat="server" readonly="readonly" rows="4" cols="60"></textarea><asp:TextBox ID="Ttxt" runat="server" style="display:none" /></td></tr>
    </table>
    <telerik:RadButton ID="btnNew" runat="server" Text="جدید" />
    <telerik:RadButton ID="btnTmpSave" runat="server" Text="ثبت موقت" />
    <telerik:RadButton ID="btnSave" runat="server" Text="ثبت و ارسال" />
    <telerik:RadButton ID="btnDelete" runat="server" Text="حذف نامه" />
    <telerik:RadButton ID="btnSharhErja" runat="server" Text="سابقه" />
</asp:Content>
