<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MasterPage_User.master" Inherits="pOutgoingResponse" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <input type="hidden" id="hdnShowMsg" runat="server" />
    <input type="hidden" id="hdnGrdSelect" runat="server" />
    <input type="hidden" id="hdnText_Shape" runat="server" />
    <div>تعداد: <span id="lblCnt" runat="server"></span></div>
    <telerik:RadGrid ID="grdCartable" runat="server" AllowPaging="true" PageSize="20" AllowSorting="true">
        <MasterTableView DataKeyNames="gg">
            <Columns>
                <telerik:GridButtonColumn UniqueName="Open" CommandName="Select" Text="انتخاب" />
                <telerik:GridBoundColumn UniqueName="FULL_NAME" DataField="FULL_NAME" HeaderText="امضاکننده" />
                <telerik:GridBoundColumn UniqueName="MOZOU" DataField="MOZOU" HeaderText="موضوع" />
                <telerik:GridBoundColumn UniqueName="NewSHOM_SABT" DataField="NewSHOM_SABT" HeaderText="شماره ثبت" SortExpression="NewSHOM_SABT" />
                <telerik:GridBoundColumn UniqueName="sabt_date" DataField="sabt_date" HeaderText="تاریخ ثبت" SortExpression="sabt_date" />
                <telerik:GridBoundColumn UniqueName="Response" DataField="ResponseFlag" HeaderText="پاسخ" />
                <telerik:GridBoundColumn UniqueName="ResponseFlag" DataField="ResponseFlag" Visible="false" />
                <telerik:GridTemplateColumn UniqueName="Select" HeaderText="انتخاب">
                    <ItemTemplate> <asp:CheckBox ID="chkSelect" runat="server" /> </ItemTemplate>
                </telerik:GridTemplateColumn>
            </Columns>
        </MasterTableView>
    </telerik:RadGrid>
    <div>نوع نامه: <asp:Label ID="lTypeMail" runat="server" /></div>
    <asp:ListBox ID="lstAtPay" runat="server" Rows="3" AutoPostBack="true" />
    <div id="pnlSharhErja" runat="server"><textarea id="txtSharheErja" runat="server" readonly="readonly" rows="4" cols="60"></textarea></div>
    <telerik:RadButton ID="btnDelPaygiri" runat="server" Text="حذف پیگیری" />
</asp:Content>
