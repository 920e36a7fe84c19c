<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="pInputForm" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <script type="text/javascript">
        function byId(id) { return document.getElementById(id); }
        function cmdClass_onChange() { byId('<%= txtClass.ClientID %>').value = byId('<%= cmdClass.ClientID %>').value; }
        function txtClass_onchange() { byId('<%= cmdClass.ClientID %>').value = byId('<%= txtClass.ClientID %>').value; }
        function SetCurrentAtfi() { var l = byId('<%= lstAtfi.ClientID %>'); if (l.selectedIndex >= 0) byId('<%= txtShomAtfi.ClientID %>').value = l.options[l.selectedIndex].text; }
        function SetCurrentPayro() { var l = byId('<%= lstPayro.ClientID %>'); if (l.selectedIndex >= 0) byId('<%= txtShomPayro.ClientID %>').value = l.options[l.selectedIndex].text; }
        function changeFocus() { }
        function toggleFreeNumbers() { var l = byId('<%= lstFreeNumbers.ClientID %>'); l.style.display = l.style.display == 'none' ? '' : 'none'; }
    </script>
    <input type="hidden" id="hdnImgFiles" runat="server" />
    <input type="hidden" id="lstKarbarViewState" runat="server" />
    <div>جستجوی شماره ثبت: <asp:TextBox ID="txtSearch" runat="server" /> <asp:ImageButton ID="btnSearch" runat="server" AlternateText="جستجو" OnClick="btnSearch_Click" /></div>
    <table>
        <tr><td>شماره ثبت</td><td><asp:TextBox ID="txtShom_Sabt" runat="server" /> شماره بعدی: <asp:TextBox ID="txtNewShomSabt" runat="server" ReadOnly="true" Columns="6" />
            <input type="button" id="btnFreeNumbers" runat="server" value="شماره های آزاد" onclick="toggleFreeNumbers()" />
            <asp:ListBox ID="lstFreeNumbers" runat="server" Rows="4" /></td></tr>
        <tr><td>تاریخ ثبت</td><td><asp:TextBox ID="txtDateSabtYear" runat="server" Columns="4" />/<asp:TextBox ID="txtDateSabtMonth" runat="server" Columns="2" />/<asp:TextBox ID="txtDateSabtDay" runat="server" Columns="2" /></td></tr>
        <tr><td>شماره نامه</td><td><asp:TextBox ID="txtShomMail" runat="server" /></td></tr>
        <tr><td>تاریخ نامه</td><td><asp:TextBox ID="txtDateMail3" runat="server" Columns="4" />/<asp:TextBox ID="txtDateMail2" runat="server" Columns="2" />/<asp:TextBox ID="txtDateMail1" runat="server" Columns="2" /></td></tr>
        <tr><td>نحوه ارسال</td><td><telerik:RadComboBox ID="cmdTypeSend" runat="server" /> فوریت <telerik:RadComboBox ID="cmdNoName" runat="server" /> وضعیت <telerik:RadComboBox ID="DropDnVazName" runat="server" /></td></tr>
        <tr><td>فرستنده</td><td><input type="text" id="txtInpSenderOrganization" runat="server" oninput="Lookup(this, 'inpSenderOrg', this.id, 'ctl00_ContentPlaceHolder1_txtOrgCode')" /> کد <asp:TextBox ID="txtOrgCode" runat="server" Columns="6" /></td></tr>
        <tr><td>گیرندگان</td><td><asp:TextBox ID="txtGirande" runat="server" oninput="Lookup(this, 'inpGirande', 'ctl00_ContentPlaceHolder1_lstKarbar')" /> گروه <asp:DropDownList ID="cmbGrpErja" runat="server" AutoPostBack="true" OnSelectedIndexChanged="DropDownList1_SelectedIndexChanged" />
            <asp:ListBox ID="lstKarbar" runat="server" Rows="4" /></td></tr>
        <tr><td>کلاسه</td><td><asp:TextBox ID="txtClass" runat="server" Columns="6" /> <telerik:RadComboBox ID="cmdClass" runat="server" /></td></tr>
        <tr><td>موضوع</td><td><asp:TextBox ID="txtSubject" runat="server" Columns="60" /></td></tr>
        <tr><td>کلمات کلیدی</td><td><asp:TextBox ID="txtKeyword" runat="server" /></td></tr>
        <tr><td>خلاصه</td><td><asp:TextBox ID="txtSummary" runat="server" TextMode="MultiLine" /></td></tr>
        <tr><td>شرح پیوست</td><td><asp:TextBox ID="txtDscrPay" runat="server" /></td></tr>
        <tr><td>پیوست ها</td><td><input type="file" id="FilePayvast" runat="server" /> <asp:Button ID="btnAttach" runat="server" Text="الحاق" OnClick="btnAttach_Click" />
            <asp:ListBox ID="lstAttach" runat="server" Rows="3" /> <asp:ImageButton ID="btnShowAttach" runat="server" AlternateText="نمایش" OnClick="btnShowAttach_Click" /> <asp:Button ID="btnDel" runat="server" Text="حذف" OnClick="btnDel_Click" /></td></tr>
        <tr><td>عطف</td><td><input type="text" id="txtShomAtfi" runat="server" /> <asp:TextBox ID="txtAtfiYear" runat="server" Columns="4" />/<asp:TextBox ID="txtAtfiMonth" runat="server" Columns="2" />/<asp:TextBox ID="txtAtfiDay" runat="server" Columns="2" />
            <input type="submit" id="btnAddAtfi" runat="server" value="افزودن" /> <asp:ImageButton ID="btnShowAtfi" runat="server" AlternateText="نمایش" OnClick="btnShowAtfi_Click" />
            <asp:ListBox ID="lstAtfi" runat="server" Rows="3" /> <asp:ImageButton ID="btnRemoveAtfi" runat="server" AlternateText="حذف" OnClick="btnRemoveAtfi_Click" /><asp:TextBox ID="txtAtfi" runat="server" style="display:none" /></td></tr>
        <tr><td>پیرو</td><td><input type="text" id="txtShomPayro" runat="server" /> <asp:TextBox ID="txtPayroYear" runat="server" Columns="4" />/<asp:TextBox ID="txtPayroMonth" runat="server" Columns="2" />/<asp:TextBox ID="txtPayroDay" runat="server" Columns="2" />
            <asp:CheckBox ID="chkMabda" runat="server" Text="شماره نامه مبدا" /> <input type="submit" id="btnAddPayro" runat="server" value="افزودن" /> <asp:ImageButton ID="btnShowPayro" runat="server" AlternateText="نمایش" OnClick="btnShowPayro_Click" />
            <asp:ListBox ID="lstPayro" runat="server" Rows="3" /> <asp:ImageButton ID="btnRemovePayro" runat="server" AlternateText="حذف" OnClick="btnRemovePayro_Click" /><asp:TextBox ID="txtPayro" runat="server" style="display:none" /></td></tr>
        <tr><td>دستور ارجاع</td><td><asp:DropDownList ID="DrpDnErjaCmd" runat="server" /></td></tr>
        <tr><td>شرح ارجاع</td><td><textarea id="txtSharheErja" runat="server" readonly="readonly" rows="4" cols="60"></textarea></td></tr>
    </table>
    <telerik:RadButton ID="btnNew" runat="server" Text="جدید" OnClick="btnNew_Click" />
    <telerik:RadButton ID="btnGetPicture" runat="server" Text="اسکن" OnClick="btnScan_Click" />
    <telerik:RadButton ID="btnSave" runat="server" Text="ثبت" OnClick="btnSave_Click" />
    <telerik:RadButton ID="btnFreeNo" runat="server" Text="شماره آزاد" OnClick="btnFreeNo_Click" />
    <telerik:RadButton ID="btnReceiveECE" runat="server" Text="دریافت ECE" OnClientClick="window.open('ReceiveECE.aspx'); return false;" />
    <% if (ViewState["New"] as bool? == false) { %><input type="button" value="صفحات و پیوست ها" onclick="window.open('InputFormViewer.aspx')" /><% } %>
</asp:Content>
