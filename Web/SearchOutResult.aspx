<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="SearchOutResult" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <telerik:RadAjaxPanel ID="RadAjaxPanel1" runat="server">
        <telerik:RadGrid ID="grdCartable" runat="server" AllowPaging="true" PageSize="20" AllowSorting="true">
            <MasterTableView DataKeyNames="gg">
                <Columns>
                    <telerik:GridButtonColumn UniqueName="Open" CommandName="Select" Text="مشاهده" />
                    <telerik:GridBoundColumn UniqueName="SHOM_SABT" DataField="SHOM_SABT" HeaderText="شماره ثبت" SortExpression="NewSHOM_SABT" />
                    <telerik:GridBoundColumn UniqueName="sabt_date" DataField="sabt_date" HeaderText="تاریخ ثبت" SortExpression="sabt_date" />
                    <telerik:GridBoundColumn UniqueName="mozou" DataField="mozou" HeaderText="موضوع" SortExpression="mozou" />
                    <telerik:GridBoundColumn UniqueName="full_name" DataField="full_name" HeaderText="امضا کننده" SortExpression="full_name" />
                    <telerik:GridBoundColumn UniqueName="GirandeAshkhas" DataField="GirandeAshkhas" HeaderText="گیرنده" />
                    <telerik:GridBoundColumn UniqueName="CLASS_COD" DataField="CLASS_COD" HeaderText="کلاسه" />
                </Columns>
            </MasterTableView>
        </telerik:RadGrid>
    </telerik:RadAjaxPanel>
    <telerik:RadButton ID="btnCallRep" runat="server" Text="گزارش" />
</asp:Content>
