<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="pSarbarg" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:ListBox ID="lstSarbarg" runat="server" Rows="8" AutoPostBack="true" OnSelectedIndexChanged="lstSarbarg_SelectedIndexChanged" />
    <div>عنوان سربرگ: <asp:TextBox ID="txtDscr" runat="server" /> <asp:TextBox ID="txtUpdateTag" runat="server" style="display:none" /></div>
    <telerik:RadButton ID="btnNewSarbarg" runat="server" Text="سربرگ جدید" OnClick="btnNewSarbarg_Click" />
    <telerik:RadButton ID="btnSave" runat="server" Text="ثبت" OnClick="btnSave_Click" />
    <telerik:RadButton ID="btnDel" runat="server" Text="حذف" OnClick="btnDel_Click" />
</asp:Content>
