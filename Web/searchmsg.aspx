<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MasterPage_User.master" Inherits="SearchMsg" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <script type="text/javascript">
        function lstKarbar_OnChange() { }
        function txtKarbar_OnChange() { }
    </script>
    <table>
        <tr><td><asp:Label ID="Label1" runat="server" Text="کاربران" /></td><td><asp:TextBox ID="txtKarbar" runat="server" oninput="Lookup(this, 'karbarAll', 'ctl00_ContentPlaceHolder1_lstKarbar')" /> <asp:ListBox ID="lstKarbar" runat="server" Rows="6" SelectionMode="Multiple" /></td></tr>
        <tr><td><asp:Label ID="Label6" runat="server" Text="گروه" /></td><td><telerik:RadComboBox ID="DrpDnGrpErja" runat="server" AutoPostBack="true" /></td></tr>
        <tr><td><asp:Label ID="Label28" runat="server" Text="نوع" /></td><td><asp:RadioButtonList ID="rdo1" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="1">پیغام های رسیده</asp:ListItem><asp:ListItem Value="2">پیغام های فرستاده</asp:ListItem></asp:RadioButtonList></td></tr>
        <tr><td><asp:Label ID="Label4" runat="server" Text="از تاریخ" /></td><td><asp:TextBox ID="txtfDateYear" runat="server" Columns="4" /><asp:Label ID="Label3" runat="server" Text="/" /><asp:TextBox ID="txtfDateMonth" runat="server" Columns="2" /><asp:Label ID="Label5" runat="server" Text="/" /><asp:TextBox ID="txtfDateDay" runat="server" Columns="2" /></td></tr>
        <tr><td><asp:Label ID="Label11" runat="server" Text="تا تاریخ" /></td><td><asp:TextBox ID="txttoDateYear" runat="server" Columns="4" /><asp:Label ID="Label12" runat="server" Text="/" /><asp:TextBox ID="txttoDateMonth" runat="server" Columns="2" /><asp:Label ID="Label13" runat="server" Text="/" /><asp:TextBox ID="txttoDateDay" runat="server" Columns="2" /></td></tr>
    </table>
    <input type="submit" id="btnSearchDoc" runat="server" value="جستجو" />
</asp:Content>
