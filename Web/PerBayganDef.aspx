<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="PerBayganDef" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <input type="hidden" id="hdnShowMsg" runat="server" />
    <asp:ListBox ID="lstOrg" runat="server" Rows="10" AutoPostBack="true" />
    <div>نام پوشه: <asp:TextBox ID="txtName" runat="server" /></div>
    <telerik:RadButton ID="btnNew" runat="server" Text="جدید" />
    <telerik:RadButton ID="btnSave" runat="server" Text="ثبت" />
    <telerik:RadButton ID="btnDel" runat="server" Text="حذف" />
</asp:Content>
