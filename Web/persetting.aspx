<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MasterPage_User.master" Inherits="PerSetting" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <input type="hidden" id="hdnShowMsg" runat="server" />
    <table>
        <tr><td>جانشین</td><td><telerik:RadComboBox ID="DrpDnReplacement" runat="server" /></td></tr>
        <tr><td>قالب گزارش</td><td><telerik:RadComboBox ID="DrpDnOutFormat" runat="server"><Items><telerik:RadComboBoxItem Value="DOC" Text="DOC" /><telerik:RadComboBoxItem Value="WORD" Text="WORD" /></Items></telerik:RadComboBox></td></tr>
        <tr><td>پوسته</td><td><telerik:RadComboBox ID="DrpDnThems" runat="server" /></td></tr>
    </table>
    <telerik:RadButton ID="btnSave" runat="server" Text="ثبت" />
</asp:Content>
