<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MasterPage_User.master" Inherits="SearchInputResult" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <input type="hidden" id="hdnShowMsg" runat="server" />
    <input type="hidden" id="hdnShomSabt" runat="server" />
    <input type="hidden" id="hdnGrdSelect" runat="server" />
    <div>تعداد: <asp:TextBox ID="txtCount" runat="server" ReadOnly="true" Columns="6" /></div>
    <telerik:RadGrid ID="grdCartable" runat="server" AllowPaging="true" PageSize="20" AllowSorting="true">
        <MasterTableView DataKeyNames="gg">
            <Columns>
                <telerik:GridButtonColumn UniqueName="Open" CommandName="Select" Text="مشاهده" />
                <telerik:GridBoundColumn UniqueName="SHOM_SABT" DataField="SHOM_SABT" HeaderText="شماره ثبت" SortExpression="NewSHOM_SABT" />
                <telerik:GridBoundColumn UniqueName="SABT_DATE" DataField="SABT_DATE" HeaderText="تاریخ ثبت" SortExpression="A.SABT_DATE" />
                <telerik:GridBoundColumn UniqueName="MOZOU1" DataField="MOZOU1" HeaderText="موضوع" SortExpression="A.MOZOU1" />
                <telerik:GridBoundColumn UniqueName="sender_name" DataField="sender_name" HeaderText="فرستنده" SortExpression="A.sender_name" />
                <telerik:GridBoundColumn UniqueName="VazName" DataField="VazName" HeaderText="وضعیت" />
                <telerik:GridBoundColumn UniqueName="MAILREAD" DataField="MAILREAD" Visible="false" />
            </Columns>
        </MasterTableView>
    </telerik:RadGrid>
    <telerik:RadButton ID="btnCallRep" runat="server" Text="گزارش" />
</asp:Content>
