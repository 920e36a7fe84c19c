<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="ClassDef" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:ListBox ID="lstOrg" runat="server" Rows="10" AutoPostBack="true" />
    <table>
        <tr><td>کد کلاسه</td><td><asp:TextBox ID="txtCode" runat="server" /> آخرین کد: <asp:TextBox ID="txtLastNo" runat="server" ReadOnly="true" /></td></tr>
        <tr><td>نام کلاسه</td><td><asp:TextBox ID="txtName" runat="server" /></td></tr>
    </table>
    <telerik:RadButton ID="btnSave" runat="server" Text="ثبت" />
    <telerik:RadButton ID="btnDel" runat="server" Text="حذف" />
</asp:Content>
