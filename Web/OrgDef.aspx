<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="OrgDef" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:Label ID="Label1" runat="server" Text="سازمان ها" />
    <div><asp:TextBox ID="txtSearch" runat="server" /> <asp:ImageButton ID="btnSearch" runat="server" AlternateText="جستجو" /></div>
    <asp:ListBox ID="lstOrg" runat="server" Rows="10" AutoPostBack="true" />
    <table>
        <tr><td>کد</td><td><asp:TextBox ID="txtCode" runat="server" /></td></tr>
        <tr><td>نام سازمان</td><td><asp:TextBox ID="txtName" runat="server" /> <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="txtName" ErrorMessage="نام سازمان وارد نشده" ValidationGroup="Save" /></td></tr>
        <tr><td>نشانی</td><td><asp:TextBox ID="txtAddress" runat="server" /></td></tr>
        <tr><td>تلفن</td><td><asp:TextBox ID="txtTel" runat="server" /></td></tr>
        <tr><td>نمابر</td><td><asp:TextBox ID="txtFax" runat="server" /></td></tr>
        <tr><td>پست الکترونیک</td><td><asp:TextBox ID="txtEmail" runat="server" /> <asp:RegularExpressionValidator ID="RegularExpressionValidator3" runat="server" ControlToValidate="txtEmail" ValidationExpression="[^@\s]+@[^@\s]+" ErrorMessage="پست الکترونیک نامعتبر است" ValidationGroup="Save" /></td></tr>
    </table>
    <asp:Button ID="btnTaeed" runat="server" Text="ثبت" ValidationGroup="Save" />
    <telerik:RadButton ID="btnDel" runat="server" Text="حذف" />
</asp:Content>
