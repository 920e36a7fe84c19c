<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="TreeOrganization" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <input type="hidden" id="hdnShowMsg" runat="server" />
    <telerik:RadToolBar ID="RadToolBar" runat="server">
        <Items>
            <telerik:RadToolBarButton Text="ذخیره" />
            <telerik:RadToolBarButton Text="تغییر" />
            <telerik:RadToolBarButton Text="حذف" />
        </Items>
    </telerik:RadToolBar>
    <table>
        <tr><td><asp:Label ID="Label1" runat="server" Text="عنوان" /></td><td><asp:TextBox ID="txtOnvan" runat="server" /></td></tr>
        <tr><td><asp:Label ID="Label3" runat="server" Text="کد واحد" /></td><td><asp:TextBox ID="txtCode" runat="server" /></td></tr>
    </table>
    <asp:Label ID="Label4" runat="server" Text="نمودار سازمانی" />
    <asp:TreeView ID="TreeView1" runat="server" PathSeparator="." />
</asp:Content>
