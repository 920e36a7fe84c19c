<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MasterPage_User.master" Inherits="SearchMsgResult" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <input type="hidden" id="hdnShowMsg" runat="server" />
    <input type="hidden" id="hdnGrdSelect" runat="server" />
    <span id="lblUnVisited" runat="server"></span>
    <telerik:RadAjaxPanel ID="RadAjaxPanel1" runat="server">
        <telerik:RadGrid ID="grdCartable" runat="server" AllowPaging="true" PageSize="20" AllowSorting="true">
            <MasterTableView DataKeyNames="gg">
                <Columns>
                    <telerik:GridButtonColumn UniqueName="NAME" DataTextField="NAME" CommandName="Select" SortExpression="B.FULL_NAME" />
                    <telerik:GridBoundColumn UniqueName="SUBJECT" DataField="SUBJECT" HeaderText="موضوع" SortExpression="A.SUBJECT" />
                    <telerik:GridBoundColumn UniqueName="dDate" DataField="dDate" HeaderText="تاریخ" SortExpression="A.dDate+A.tTime" />
                    <telerik:GridBoundColumn UniqueName="tTime" DataField="tTime" HeaderText="ساعت" />
                    <telerik:GridBoundColumn UniqueName="READMESS" DataField="READMESS" Visible="false" />
                </Columns>
            </MasterTableView>
        </telerik:RadGrid>
        <div id="pnlSharhErja" runat="server"><textarea id="txtSharheErja" runat="server" readonly="readonly" rows="4" cols="60"></textarea></div>
        <div id="pnlMatn" runat="server" style="display:none"><asp:TextBox ID="txtMatn" runat="server" TextMode="MultiLine" ReadOnly="true" Rows="8" Columns="60" /></div>
        <div id="pnlFilePayvast" runat="server"><asp:ListBox ID="lstAttach" runat="server" Rows="3" /> <asp:ImageButton ID="btnShowAttach" runat="server" AlternateText="دریافت فایل" /></div>
    </telerik:RadAjaxPanel>
    <telerik:RadButton ID="btnMatn" runat="server" Text="متن پیغام" />
    <telerik:RadButton ID="btnSharhErja" runat="server" Text="سابقه" />
</asp:Content>
