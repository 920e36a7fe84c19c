<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="About" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <p>اتوماسیون اداری، نسخه <asp:Label ID="lblVersion" runat="server" /></p>
</asp:Content>
