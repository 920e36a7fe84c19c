<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MasterPage_User.master" Inherits="SearchTypeResult" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <span id="lblUnRead" runat="server"></span>
    <telerik:RadGrid ID="grdCartable" runat="server" AllowPaging="true" PageSize="20" AllowSorting="true">
        <MasterTableView DataKeyNames="gg">
            <Columns>
                <telerik:GridButtonColumn UniqueName="Open" CommandName="Select" Text="مشاهده" />
                <telerik:GridBoundColumn UniqueName="Mozou" DataField="Mozou" HeaderText="موضوع" SortExpression="Mozou" />
                <telerik:GridBoundColumn UniqueName="FULL_NAME" DataField="FULL_NAME" HeaderText="امضا کننده" SortExpression="FULL_NAME" />
                <telerik:GridBoundColumn UniqueName="FULL_NAME2" DataField="FULL_NAME2" HeaderText="تایپیست" SortExpression="FULL_NAME2" />
                <telerik:GridBoundColumn UniqueName="type_date" DataField="type_date" HeaderText="تاریخ تایپ" SortExpression="type_date" />
                <telerik:GridBoundColumn UniqueName="CurrentPosition" DataField="CurrentPosition" HeaderText="موقعیت" />
            </Columns>
        </MasterTableView>
    </telerik:RadGrid>
    <telerik:RadButton ID="btnCallRep" runat="server" Text="گزارش" />
</asp:Content>
