<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MasterPage_User.master" Inherits="SendMail" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <input type="hidden" id="lstKarbarViewState" runat="server" />
    <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
    <table>
        <tr><td><asp:Label ID="lblMozou" runat="server" Text="موضوع" /></td><td><asp:TextBox ID="txtSubject" runat="server" Columns="50" />
            <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="txtSubject" ErrorMessage="موضوع وارد نشده" Enabled="false" /></td></tr>
        <tr><td><asp:Label ID="lblGroup" runat="server" Text="گروه" /></td><td><telerik:RadComboBox ID="DrpDnGrpErja" runat="server" AutoPostBack="true" />
            <asp:CheckBox ID="chkEverybody" runat="server" Text="همه کاربران" AutoPostBack="true" /></td></tr>
        <tr><td><asp:Label ID="lblGirande" runat="server" Text="گیرندگان" /></td><td><asp:ListBox ID="lstKarbar" runat="server" Rows="4" /></td></tr>
        <tr><td><asp:Label ID="lblEmail" runat="server" Text="به" /></td><td><asp:TextBox ID="txtTo" runat="server" oninput="Lookup(this, 'msgGirande', 'ctl00_ContentPlaceHolder1_lstKarbar')" /></td></tr>
        <tr><td><asp:Label ID="lblMatn" runat="server" Text="متن" /></td><td><asp:TextBox ID="txtMatn" runat="server" TextMode="MultiLine" Rows="6" Columns="60" /></td></tr>
        <tr><td><asp:Label ID="Label26" runat="server" Text="پیوست ها" /></td><td><asp:FileUpload ID="FilePayvast" runat="server" /> <asp:Button ID="btnAttach" runat="server" Text="الحاق" />
            <asp:ListBox ID="lstAttach" runat="server" Rows="3" /> <asp:ImageButton ID="btnShowAttach" runat="server" AlternateText="نمایش" /> <asp:Button ID="btnDel" runat="server" Text="حذف" /></td></tr>
    </table>
    <asp:Button ID="btnSend" runat="server" Text="ارسال" />
    <asp:Button ID="btnClear" runat="server" Text="جدید" />
    <input type="button" id="btnExit" runat="server" value="خروج" onclick="window.close()" />
</asp:Content>
