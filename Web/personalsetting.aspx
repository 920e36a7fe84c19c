<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="PersonalSetting" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <div>جانشین: <telerik:RadComboBox ID="DrpDnReplacement" runat="server" /></div>
    <asp:Button ID="btnTaeed" runat="server" Text="ثبت" OnClick="btnTaeed_Click" />
</asp:Content>
