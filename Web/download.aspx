<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MasterPage_User.master" Inherits="DownLoad" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <telerik:RadGrid ID="grdCartable" runat="server" AllowPaging="true" PageSize="20">
        <MasterTableView>
            <Columns>
                <telerik:GridBoundColumn UniqueName="Title" DataField="Title" HeaderText="عنوان" />
                <telerik:GridHyperLinkColumn UniqueName="FN" DataNavigateUrlFields="FN" DataTextField="FileName" HeaderText="فایل" />
            </Columns>
        </MasterTableView>
    </telerik:RadGrid>
</asp:Content>
