<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MasterPage_User.master" Inherits="pTimeCartable" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <div>تعداد: <span id="lblUnRead" runat="server"></span></div>
    <div id="grdTitle" runat="server">
        <telerik:RadGrid ID="grdCartable" runat="server" AllowPaging="true" PageSize="20">
            <MasterTableView DataKeyNames="gg">
                <Columns>
                    <telerik:GridButtonColumn UniqueName="Open" CommandName="Select" Text="انتخاب" />
                    <telerik:GridBoundColumn UniqueName="ShomSabt" DataField="ShomSabt" HeaderText="شماره ثبت" />
                    <telerik:GridBoundColumn UniqueName="TarPayGir" DataField="TarPayGir" HeaderText="تاریخ پیگیری" />
                    <telerik:GridBoundColumn UniqueName="Full_Name" DataField="Full_Name" HeaderText="پیگیری کننده" />
                </Columns>
            </MasterTableView>
        </telerik:RadGrid>
    </div>
    <textarea id="txtSharheErja" runat="server" readonly="readonly" rows="8" cols="70"></textarea>
    <telerik:RadButton ID="btnMatn" runat="server" Text="متن نامه" />
</asp:Content>
