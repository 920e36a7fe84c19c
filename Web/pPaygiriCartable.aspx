<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="pPaygiriCartable" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <div>تعداد (کل - دیده نشده): <span id="lblUnVisited" runat="server"></span></div>
    <div id="grdTitle" runat="server">
        <telerik:RadGrid ID="grdCartable" runat="server" AllowPaging="true" PageSize="20">
            <MasterTableView DataKeyNames="gg">
                <Columns>
                    <telerik:GridButtonColumn UniqueName="Open" CommandName="Select" Text="انتخاب" />
                    <telerik:GridBoundColumn UniqueName="ShomSabt" DataField="ShomSabt" HeaderText="شماره ثبت" />
                    <telerik:GridTemplateColumn UniqueName="Select" HeaderText="انتخاب">
                        <ItemTemplate> <asp:CheckBox ID="chkSelect" runat="server" /> </ItemTemplate>
                    </telerik:GridTemplateColumn>
                    <telerik:GridBoundColumn UniqueName="TARPAYGIR" DataField="TARPAYGIR" HeaderText="تاریخ پیگیری" />
                    <telerik:GridBoundColumn UniqueName="FULL_NAME" DataField="FULL_NAME" HeaderText="گیرنده" />
                </Columns>
            </MasterTableView>
        </telerik:RadGrid>
    </div>
    <textarea id="txtSharheErja" runat="server" readonly="readonly" rows="8" cols="70"></textarea>
    <div>
        <telerik:RadButton ID="btnMatn" runat="server" Text="متن نامه" />
        <telerik:RadButton ID="btnDelPaygiri" runat="server" Text="حذف پیگیری" />
    </div>
    <fieldset><legend>تاریخ پیگیری جدید</legend>
        <asp:TextBox ID="txtDateMail3" runat="server" Columns="4" />/<asp:TextBox ID="txtDateMail2" runat="server" Columns="2" />/<asp:TextBox ID="txtDateMail1" runat="server" Columns="2" />
        <asp:Button ID="btnTaeedChange" runat="server" Text="ثبت" ValidationGroup="Date" />
        <asp:RangeValidator ID="RangeDate1" runat="server" ControlToValidate="txtDateMail1" Type="Integer" MinimumValue="1" MaximumValue="31" ErrorMessage="روز نامعتبر است" ValidationGroup="Date" />
        <asp:RangeValidator ID="RangeDate2" runat="server" ControlToValidate="txtDateMail2" Type="Integer" MinimumValue="1" MaximumValue="12" ErrorMessage="ماه نامعتبر است" ValidationGroup="Date" />
        <asp:RequiredFieldValidator ID="RequiredDate1" runat="server" ControlToValidate="txtDateMail1" ErrorMessage="روز وارد نشده" ValidationGroup="Date" />
        <asp:RequiredFieldValidator ID="RequiredDate2" runat="server" ControlToValidate="txtDateMail2" ErrorMessage="ماه وارد نشده" ValidationGroup="Date" />
    </fieldset>
    <fieldset><legend>دستور مجدد</legend>
        <asp:TextBox ID="txtNote" runat="server" Columns="60" /> <asp:Button ID="btnDastoorTaeed" runat="server" Text="ثبت" />
    </fieldset>
</asp:Content>
