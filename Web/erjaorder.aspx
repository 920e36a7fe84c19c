<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MasterPage_User.master" Inherits="ErjaOrder" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <input type="hidden" id="hdnShowMsg" runat="server" />
    <asp:ListBox ID="lstOrg" runat="server" Rows="10" AutoPostBack="true" />
    <div>متن دستور ارجاع: <asp:TextBox ID="txtName" runat="server" Columns="60" /></div>
    <telerik:RadButton ID="btnNew" runat="server" Text="جدید" />
    <telerik:RadButton ID="btnSave" runat="server" Text="ثبت" />
    <telerik:RadButton ID="btnDel" runat="server" Text="حذف" />
</asp:Content>
