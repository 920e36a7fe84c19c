<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="pUserReports" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <telerik:RadAjaxPanel ID="RadAjaxPanel1" runat="server">
        <table>
            <tr><td><asp:Label ID="Label1" runat="server" Text="نوع گزارش" /></td><td>
                <telerik:RadComboBox ID="cmbReportModel" runat="server" AutoPostBack="true" OnSelectedIndexChanged="cmbReportModel_SelectedIndexChanged">
                    <Items>
                        <telerik:RadComboBoxItem Text="تعداد نامه های ارجاع شده از دیگران" Value="0" />
                        <telerik:RadComboBoxItem Text="تعداد نامه های ارجاع شده به دیگران" Value="1" />
                        <telerik:RadComboBoxItem Text="تعداد نامه های ثبت شده - وارده" Value="2" />
                        <telerik:RadComboBoxItem Text="تعداد نامه های ثبت شده - صادره" Value="3" />
                        <telerik:RadComboBoxItem Text="تعداد نامه های تایپ شده" Value="4" />
                        <telerik:RadComboBoxItem Text="متوسط زمان اقدام روی نامه های وارده" Value="5" />
                        <telerik:RadComboBoxItem Text="تعداد نامه های کارتابل وارده و صادره" Value="6" />
                        <telerik:RadComboBoxItem Text="کاربران غیر فعال" Value="7" />
                    </Items>
                </telerik:RadComboBox></td></tr>
            <tr><td><asp:Label ID="Label4" runat="server" Text="عنوان گزارش" /></td><td><telerik:RadTextBox ID="txtTitle" runat="server" Columns="50" /></td></tr>
            <tr><td><asp:Label ID="Label2" runat="server" Text="کاربران" /></td><td><asp:CheckBox ID="chkSelectAll" runat="server" Text="همه" AutoPostBack="true" OnCheckedChanged="chkSelectAll_CheckedChanged" />
                <telerik:RadListBox ID="lstUsers" runat="server" CheckBoxes="true" /></td></tr>
            <tr><td><asp:Label ID="Label3" runat="server" Text="از تاریخ" /></td><td><asp:TextBox ID="txtFromDate3" runat="server" Columns="4" /><asp:Label ID="Label5" runat="server" Text="/" /><asp:TextBox ID="txtFromDate2" runat="server" Columns="2" />/<asp:TextBox ID="txtFromDate1" runat="server" Columns="2" /></td></tr>
            <tr><td><asp:Label ID="Label12" runat="server" Text="تا تاریخ" /></td><td><asp:TextBox ID="txtToDate3" runat="server" Columns="4" /><asp:Label ID="Label13" runat="server" Text="/" /><asp:TextBox ID="txtToDate2" runat="server" Columns="2" />/<asp:TextBox ID="txtToDate1" runat="server" Columns="2" /></td></tr>
        </table>
        <telerik:RadButton ID="btnBuildStatistics" runat="server" Text="تهیه گزارش" OnClick="btnBuildStatistics_Click" />
    </telerik:RadAjaxPanel>
</asp:Content>
