<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="GrpDef" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <input type="hidden" id="hdnShowMsg" runat="server" />
    <asp:ListBox ID="lstGrps" runat="server" Rows="10" AutoPostBack="true" />
    <div>نام گروه: <asp:TextBox ID="txtName" runat="server" /></div>
    <telerik:RadButton ID="btnSave" runat="server" Text="ثبت" />
    <telerik:RadButton ID="btnDel" runat="server" Text="حذف" />
    <div id="pnlUsers" runat="server">
        <asp:ListBox ID="lstKarbar" runat="server" Rows="10" SelectionMode="Multiple" />
        <input type="submit" id="btnSel" runat="server" value="افزودن" />
        <input type="submit" id="btnDelMem" runat="server" value="حذف عضو" />
        <asp:ListBox ID="lstMembers" runat="server" Rows="10" SelectionMode="Multiple" />
    </div>
</asp:Content>
