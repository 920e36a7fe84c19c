<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MasterPage_User.master" Inherits="pRooneveshteSadere" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <div>تعداد: <asp:TextBox ID="txtCount" runat="server" ReadOnly="true" Columns="4" /></div>
    <div id="grdTitle" runat="server">
        <telerik:RadGrid ID="grdCartable" runat="server" AllowPaging="true" PageSize="20">
            <MasterTableView DataKeyNames="gg">
                <Columns>
                    <telerik:GridButtonColumn UniqueName="Open" CommandName="Select" Text="مشاهده" />
                    <telerik:GridBoundColumn UniqueName="FULL_NAME" DataField="FULL_NAME" HeaderText="ثبت کننده" />
                    <telerik:GridBoundColumn UniqueName="MOZOU" DataField="MOZOU" HeaderText="موضوع" />
                    <telerik:GridBoundColumn UniqueName="NewSHOM_SABT" DataField="NewSHOM_SABT" HeaderText="شماره ثبت" />
                    <telerik:GridBoundColumn UniqueName="sabt_date" DataField="sabt_date" HeaderText="تاریخ ثبت" />
                    <telerik:GridBoundColumn UniqueName="CLASS_COD" DataField="CLASS_COD" HeaderText="کلاسه" />
                    <telerik:GridTemplateColumn UniqueName="Select" HeaderText="انتخاب">
                        <ItemTemplate> <asp:CheckBox ID="chkSelect" runat="server" /> </ItemTemplate>
                    </telerik:GridTemplateColumn>
                </Columns>
            </MasterTableView>
        </telerik:RadGrid>
    </div>
    <asp:TextBox ID="txtOutputKey" runat="server" style="display:none" />
    <telerik:RadButton ID="btnViewed" runat="server" Text="بایگانی" />
    <telerik:RadButton ID="btnShowAllArchived" runat="server" Text="نمایش بایگانی شده ها" />
</asp:Content>
