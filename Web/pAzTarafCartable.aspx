<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MasterPage_User.master" Inherits="pAzTarafCartable" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <telerik:RadGrid ID="grdCartable" runat="server" AllowPaging="true" PageSize="20">
        <MasterTableView DataKeyNames="gg" NoMasterRecordsText="نامه ای نیست">
            <Columns>
                <telerik:GridButtonColumn UniqueName="Open" CommandName="Select" Text="نمایش" />
                <telerik:GridBoundColumn UniqueName="Shom_sabt" DataField="Shom_sabt" HeaderText="شماره ثبت" />
                <telerik:GridBoundColumn UniqueName="FULL_NAME" DataField="FULL_NAME" HeaderText="جانشین" />
            </Columns>
        </MasterTableView>
    </telerik:RadGrid>
</asp:Content>
