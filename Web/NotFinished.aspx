<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="NotFinished" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <input type="hidden" id="hdnShowMsg" runat="server" />
    <telerik:RadGrid ID="grdCartable" runat="server" AllowPaging="true" PageSize="20">
        <MasterTableView NoMasterRecordsText="نامه ای نیست">
            <Columns>
                <telerik:GridButtonColumn UniqueName="Open" CommandName="Select" Text="باز کردن" />
                <telerik:GridBoundColumn UniqueName="mozou" DataField="mozou" HeaderText="موضوع" />
                <telerik:GridBoundColumn UniqueName="type_date" DataField="type_date" HeaderText="تاریخ تایپ" />
                <telerik:GridBoundColumn UniqueName="type_time" DataField="type_time" HeaderText="ساعت" />
                <telerik:GridBoundColumn UniqueName="full_name" DataField="full_name" HeaderText="امضاکننده" />
                <telerik:GridBoundColumn UniqueName="dd" DataField="dd" Visible="false" />
            </Columns>
        </MasterTableView>
    </telerik:RadGrid>
</asp:Content>
