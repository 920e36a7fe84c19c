<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="DownloadsManage" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <input type="hidden" id="hdnShowMsg" runat="server" />
    <div><asp:Label ID="lblOnvan" runat="server" Text="عنوان" /> <asp:TextBox ID="txtOnvan" runat="server" /> <input type="file" id="File1" runat="server" />
        <asp:Button ID="btnTaeedUpLoad" runat="server" Text="ارسال فایل" /></div>
    <telerik:RadGrid ID="grdCartable" runat="server" AllowPaging="true" PageSize="20">
        <MasterTableView DataKeyNames="DownLoadsID">
            <Columns>
                <telerik:GridBoundColumn UniqueName="Title" DataField="Title" HeaderText="عنوان" />
                <telerik:GridBoundColumn UniqueName="FileName" DataField="FileName" HeaderText="فایل" />
                <telerik:GridTemplateColumn UniqueName="Select" HeaderText="انتخاب">
                    <ItemTemplate> <asp:CheckBox ID="chkSelect" runat="server" /> </ItemTemplate>
                </telerik:GridTemplateColumn>
                <telerik:GridTemplateColumn UniqueName="Members" HeaderText="کاربران">
                    <ItemTemplate> <asp:ImageButton ID="btnMembers" runat="server" CommandName="Select" AlternateText="کاربران" /> </ItemTemplate>
                </telerik:GridTemplateColumn>
                <telerik:GridBoundColumn UniqueName="UsersCode" DataField="UsersCode" Visible="false" />
                <telerik:GridBoundColumn UniqueName="DownLoadsID" DataField="DownLoadsID" Visible="false" />
            </Columns>
        </MasterTableView>
    </telerik:RadGrid>
    <table>
        <tr><td>همه کاربران</td><td></td><td>کاربران مجاز</td></tr>
        <tr><td><asp:ListBox ID="lstKarbar" runat="server" Rows="6" SelectionMode="Multiple" /></td>
            <td><input type="submit" id="btnSel" runat="server" value="افزودن" /><br /><input type="submit" id="btnDelMem" runat="server" value="حذف" /></td>
            <td><asp:ListBox ID="lstMembers" runat="server" Rows="6" SelectionMode="Multiple" /></td></tr>
    </table>
    <telerik:RadButton ID="btnSave" runat="server" Text="ثبت" />
    <telerik:RadButton ID="btnDel" runat="server" Text="حذف فایل ها" />
</asp:Content>
