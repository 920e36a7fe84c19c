<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="pInputCartable" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <div>تعداد (کل - خوانده نشده): <asp:TextBox ID="txtCount" runat="server" ReadOnly="true" Columns="8" /></div>
    <telerik:RadTabStrip ID="inCartableTap" runat="server">
        <Tabs>
            <telerik:RadTab Text="نامه های اصلی" />
            <telerik:RadTab Text="رونوشت ها" />
            <telerik:RadTab Text="بایگانی موقت" />
        </Tabs>
    </telerik:RadTabStrip>
    <div id="grdTitle" runat="server">
        <telerik:RadGrid ID="grdCartable" runat="server" AllowPaging="true" AllowSorting="true" PageSize="20">
            <MasterTableView DataKeyNames="gg">
                <Columns>
                    <telerik:GridButtonColumn UniqueName="visitedImg" ButtonType="ImageButton" CommandName="Select" Text="باز کردن" />
                    <telerik:GridBoundColumn UniqueName="a2" DataField="a2" HeaderText="فوریت" SortExpression="a2" />
                    <telerik:GridBoundColumn UniqueName="SHOM_SABT" DataField="SHOM_SABT" HeaderText="شماره ثبت" SortExpression="SHOM_SABT" />
                    <telerik:GridBoundColumn UniqueName="SABT_DATE" DataField="SABT_DATE" HeaderText="تاریخ ثبت" SortExpression="SABT_DATE" />
                    <telerik:GridBoundColumn UniqueName="sender_name" DataField="sender_name" HeaderText="فرستنده" SortExpression="sender_name" />
                    <telerik:GridBoundColumn UniqueName="MOZOU1" DataField="MOZOU1" HeaderText="موضوع" SortExpression="MOZOU1" />
                    <telerik:GridBoundColumn UniqueName="SHOM_NAME" DataField="SHOM_NAME" HeaderText="شماره نامه" SortExpression="SHOM_NAME" />
                    <telerik:GridTemplateColumn UniqueName="Select" HeaderText="انتخاب">
                        <ItemTemplate> <asp:CheckBox ID="chkSelect" runat="server" /> </ItemTemplate>
                    </telerik:GridTemplateColumn>
                    <telerik:GridBoundColumn UniqueName="TAR_NAMEH" DataField="TAR_NAMEH" HeaderText="تاریخ نامه" SortExpression="TAR_NAMEH" />
                    <telerik:GridBoundColumn UniqueName="ActivateDate" DataField="ActivateDate" HeaderText="تاریخ بازگشت" />
                    <telerik:GridBoundColumn UniqueName="MAILREAD" DataField="MAILREAD" Visible="false" />
                </Columns>
            </MasterTableView>
        </telerik:RadGrid>
    </div>
    <fieldset><legend>بایگانی</legend>
        دستور بایگانی: <asp:DropDownList ID="DrpDnErjaCmdBay" runat="server" onchange="document.getElementById('ctl00_ContentPlaceHolder1_txtOrderBaygani').value = this.options[this.selectedIndex].text;" />
        <asp:TextBox ID="txtOrderBaygani" runat="server" Columns="40" /> پوشه شخصی: <telerik:RadComboBox ID="DrpDnPerBayegani1" runat="server" />
        <asp:Button ID="btnErjaBay" runat="server" Text="بایگانی" />
    </fieldset>
    <fieldset><legend>فوریت</legend>
        <telerik:RadComboBox ID="DrpDnMailType" runat="server" /> <asp:Button ID="btnOkChange" runat="server" Text="تغییر فوریت" />
    </fieldset>
    <fieldset><legend>بایگانی شخصی</legend>
        <telerik:RadComboBox ID="DrpDnPersonalArchive" runat="server" /> <asp:Button ID="btnOkPersonalArchive" runat="server" Text="بایگانی شخصی" />
    </fieldset>
</asp:Content>
