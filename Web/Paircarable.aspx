<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="PerCartable" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <input type="hidden" id="hdnShowMsg" runat="server" />
    <div>پوشه: <telerik:RadComboBox ID="cmdBaygani" runat="server" AutoPostBack="true" /> تعداد: <asp:TextBox ID="txtCount" runat="server" ReadOnly="true" Columns="4" /></div>
    <telerik:RadGrid ID="grdCartable" runat="server" AllowPaging="true" AllowSorting="true" PageSize="20">
        <MasterTableView DataKeyNames="gg">
            <Columns>
                <telerik:GridButtonColumn UniqueName="Open" CommandName="Select" Text="نمایش" />
                <telerik:GridBoundColumn UniqueName="NewSHOM_SABT" DataField="NewSHOM_SABT" HeaderText="شماره ثبت" SortExpression="NewSHOM_SABT" />
                <telerik:GridBoundColumn UniqueName="SABT_DATE" DataField="SABT_DATE" HeaderText="تاریخ ثبت" SortExpression="SABT_DATE" />
                <telerik:GridBoundColumn UniqueName="sender_name" DataField="sender_name" HeaderText="فرستنده" SortExpression="sender_name" />
                <telerik:GridTemplateColumn UniqueName="Select" HeaderText="انتخاب">
                    <ItemTemplate> <asp:CheckBox ID="chkSelect" runat="server" /> </ItemTemplate>
                </telerik:GridTemplateColumn>
                <telerik:GridBoundColumn UniqueName="SHOM_NAME" DataField="SHOM_NAME" HeaderText="شماره نامه" SortExpression="SHOM_NAME" />
            </Columns>
        </MasterTableView>
    </telerik:RadGrid>
    <telerik:RadButton ID="btnDel" runat="server" Text="حذف از پوشه" />
    <fieldset><legend>جابجایی</legend>
        <telerik:RadButton ID="btnRelocate" runat="server" Text="جابجایی" />
        <telerik:RadComboBox ID="DrpDnNewPosition" runat="server" /> <asp:Button ID="btnTaeed" runat="server" Text="انتقال" />
    </fieldset>
    <fieldset><legend>دسته بندی</legend>
        <asp:ListBox ID="lstCategory" runat="server" Rows="4" SelectionMode="Multiple" /> <asp:Button ID="btnCategoryOk" runat="server" Text="ثبت" />
        <telerik:RadButton ID="btnCategorize" runat="server" Text="دسته بندی" />
    </fieldset>
</asp:Content>
