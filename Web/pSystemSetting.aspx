<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="pSystemSetting" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <table>
        <tr><th colspan="2">ارسال نامه الکترونیکی</th></tr>
        <tr><td>سرور</td><td><asp:TextBox ID="txtSend_HostName" runat="server" /></td></tr>
        <tr><td>درگاه</td><td><asp:TextBox ID="txtSendPortNumber" runat="server" /></td></tr>
        <tr><td>نشانی</td><td><asp:TextBox ID="txtSendEmailAdd" runat="server" /></td></tr>
        <tr><td>رمز</td><td><asp:TextBox ID="txtSendEmailPass" runat="server" TextMode="Password" /></td></tr>
        <tr><td>احراز هویت</td><td><telerik:RadComboBox ID="cmbSendAuthentication" runat="server" /></td></tr>
        <tr><td>نوع ارتباط</td><td><telerik:RadComboBox ID="cmbSendIntractionType" runat="server" /></td></tr>
        <tr><th colspan="2">دریافت نامه الکترونیکی</th></tr>
        <tr><td>سرور</td><td><asp:TextBox ID="txtRecvHostName" runat="server" /></td></tr>
        <tr><td>درگاه</td><td><asp:TextBox ID="txtRecvPortNumber" runat="server" /></td></tr>
        <tr><td>نشانی</td><td><asp:TextBox ID="txtRecvEmailAdd" runat="server" /></td></tr>
        <tr><td>رمز</td><td><asp:TextBox ID="txtRecvEmailPass" runat="server" TextMode="Password" /></td></tr>
        <tr><td>احراز هویت</td><td><telerik:RadComboBox ID="cmbRecvAuthentication" runat="server" /></td></tr>
        <tr><td>نوع ارتباط</td><td><telerik:RadComboBox ID="cmbRecvIntractionType" runat="server" /></td></tr>
        <tr><td>پروتکل</td><td><telerik:RadComboBox ID="cmbRecvProtocol" runat="server" /></td></tr>
    </table>
    <asp:Button ID="btnTaeed" runat="server" Text="ثبت" OnClick="btnTaeed_Click" />
</asp:Content>
