<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="pOutputCartable" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <div>تعداد (کل - خوانده نشده): <span id="lblUnRead" runat="server"></span></div>
    <div id="grdTitle" runat="server">
        <telerik:RadGrid ID="grdCartable" runat="server" AllowPaging="true" PageSize="20">
            <MasterTableView DataKeyNames="gg">
                <Columns>
                    <telerik:GridButtonColumn UniqueName="Open" CommandName="Select" Text="باز کردن" />
                    <telerik:GridBoundColumn UniqueName="full_name" DataField="full_name" HeaderText="امضاکننده" />
                    <telerik:GridBoundColumn UniqueName="MOZOU" DataField="MOZOU" HeaderText="موضوع" />
                    <telerik:GridBoundColumn UniqueName="type_date" DataField="type_date" HeaderText="تاریخ" />
                    <telerik:GridBoundColumn UniqueName="MAILREAD" DataField="MAILREAD" Visible="false" />
                    <telerik:GridBoundColumn UniqueName="Response" DataField="ResponseFlag" HeaderText="پاسخ" />
                    <telerik:GridBoundColumn UniqueName="ResponseFlag" DataField="ResponseFlag" Visible="false" />
                    <telerik:GridBoundColumn UniqueName="type_time" DataField="type_time" HeaderText="ساعت" />
                </Columns>
            </MasterTableView>
        </telerik:RadGrid>
    </div>
    <fieldset><legend>دسته بندی</legend>
        <asp:ListBox ID="lstCategory" runat="server" Rows="3" SelectionMode="Multiple" /> <asp:Button ID="btnCategoryOk" runat="server" Text="ثبت" />
    </fieldset>
</asp:Content>
