<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="pInputLog" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <div>شماره ثبت: <asp:TextBox ID="txtShomSabt" runat="server" /> <telerik:RadButton ID="btnViewed" runat="server" Text="نمایش" /></div>
    <telerik:RadGrid ID="grdCartable" runat="server" AllowPaging="true" PageSize="20">
        <MasterTableView>
            <Columns>
                <telerik:GridBoundColumn UniqueName="dDate" DataField="dDate" HeaderText="تاریخ" />
                <telerik:GridBoundColumn UniqueName="tTime" DataField="tTime" HeaderText="ساعت" />
                <telerik:GridBoundColumn UniqueName="AzKarbarName" DataField="AzKarbarName" HeaderText="از" />
                <telerik:GridBoundColumn UniqueName="BeKarbarName" DataField="BeKarbarName" HeaderText="به" />
                <telerik:GridBoundColumn UniqueName="DSCR" DataField="DSCR" HeaderText="شرح" />
            </Columns>
        </MasterTableView>
    </telerik:RadGrid>
</asp:Content>
