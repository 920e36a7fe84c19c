<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="ChangeUserPass" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <table>
        <tr><td>رمز فعلی</td><td><asp:TextBox ID="txtOldPass" runat="server" TextMode="Password" /></td></tr>
        <tr><td>رمز جدید</td><td><asp:TextBox ID="txtNewPass" runat="server" TextMode="Password" /></td></tr>
        <tr><td>تکرار رمز جدید</td><td><asp:TextBox ID="txtReNewPass" runat="server" TextMode="Password" /></td></tr>
    </table>
    <asp:Button ID="btnTaeed" runat="server" Text="ثبت" OnClick="btnTaeed_Click" />
</asp:Content>
