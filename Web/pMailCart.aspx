<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MasterPage_User.master" Inherits="pMailCart" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <input type="hidden" id="hdnGrdSelect" runat="server" />
    <div>تعداد (کل - خوانده نشده): <asp:TextBox ID="txtCount" runat="server" ReadOnly="true" Columns="10" /> <span id="lblUnVisited" runat="server"></span></div>
    <telerik:RadAjaxPanel ID="RadAjaxPanel1" runat="server">
        <div id="grdTitle" runat="server">
            <telerik:RadGrid ID="grdCartable" runat="server" AllowPaging="true" PageSize="20" AllowSorting="true">
                <MasterTableView DataKeyNames="gg">
                    <Columns>
                        <telerik:GridButtonColumn UniqueName="visitedImg" ButtonType="ImageButton" CommandName="Select" Text="باز کردن" />
                        <telerik:GridBoundColumn UniqueName="SUBJECT" DataField="SUBJECT" HeaderText="موضوع" SortExpression="A.SUBJECT" />
                        <telerik:GridBoundColumn UniqueName="NAME" DataField="NAME" HeaderText="فرستنده" SortExpression="B.FULL_NAME" />
                        <telerik:GridBoundColumn UniqueName="dDate" DataField="dDate" HeaderText="تاریخ" SortExpression="A.dDate+A.tTime" />
                        <telerik:GridBoundColumn UniqueName="tTime" DataField="tTime" HeaderText="ساعت" />
                        <telerik:GridBoundColumn UniqueName="READMESS" DataField="READMESS" Visible="false" />
                    </Columns>
                </MasterTableView>
            </telerik:RadGrid>
        </div>
        <div id="pnlSharhErja" runat="server"><textarea id="txtSharheErja" runat="server" readonly="readonly" rows="4" cols="60"></textarea></div>
        <div id="pnlMatn" runat="server" style="display:none"><asp:TextBox ID="txtMatn" runat="server" TextMode="MultiLine" ReadOnly="true" Rows="8" Columns="60" /></div>
        <div id="pnlFilePayvast" runat="server"><asp:ListBox ID="lstAttach" runat="server" Rows="3" /> <asp:ImageButton ID="btnShowAttach" runat="server" AlternateText="دریافت فایل" /></div>
    </telerik:RadAjaxPanel>
    <telerik:RadButton ID="btnMatn" runat="server" Text="متن پیغام" />
    <telerik:RadButton ID="btnSharhErja" runat="server" Text="سابقه" />
    <telerik:RadButton ID="btnBayegani" runat="server" Text="بایگانی" />
    <telerik:RadButton ID="btnSendMsg" runat="server" Text="ارسال پیغام" />
</asp:Content>
