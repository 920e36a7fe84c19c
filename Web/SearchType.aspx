<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MasterPage_User.master" Inherits="SearchType" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <input type="hidden" id="hdnTabIndex" runat="server" />
    <telerik:RadTabStrip ID="tsVert" runat="server" MultiPageID="RadMultiPage1">
        <Tabs>
            <telerik:RadTab Text="موضوع" />
            <telerik:RadTab Text="گیرنده و امضاکننده" />
            <telerik:RadTab Text="ثبت کننده و تایپیست" />
        </Tabs>
    </telerik:RadTabStrip>
    <telerik:RadMultiPage ID="RadMultiPage1" runat="server">
        <telerik:RadPageView ID="RadPageView1" runat="server">
            موضوع <input type="text" id="txtSubject" runat="server" oninput="Lookup(this, 'outpSubject', this.id)" /> کلاسه <telerik:RadComboBox ID="cmdClass" runat="server" /> کلمات کلیدی <asp:TextBox ID="txtKeyword" runat="server" />
        </telerik:RadPageView>
        <telerik:RadPageView ID="RadPageView2" runat="server">
            امضاکننده <input type="text" id="txtKarbar" runat="server" oninput="Lookup(this, 'karbarAll', this.id, 'ctl00_ContentPlaceHolder1_txtKarbarCode')" /> کد <asp:TextBox ID="txtKarbarCode" runat="server" Columns="4" onchange="LookupCode(this, 'ctl00_ContentPlaceHolder1_txtKarbar')" /> گیرنده <input type="text" id="txtReceiver" runat="server" oninput="Lookup(this, 'outpReceiver', this.id)" />
        </telerik:RadPageView>
        <telerik:RadPageView ID="RadPageView5" runat="server">
            <asp:Label ID="Label41" runat="server" Text="ثبت کننده" /> <input type="text" id="txtSabtkonandeh" runat="server" oninput="Lookup(this, 'sabtKonandeh', this.id, 'ctl00_ContentPlaceHolder1_txtSabtCode')" /> <asp:TextBox ID="txtSabtCode" runat="server" Columns="4" onchange="LookupCode(this, 'ctl00_ContentPlaceHolder1_txtSabtkonandeh')" />
            <asp:Label ID="Label6" runat="server" Text="تایپیست" /> <input type="text" id="txtTypekonande" runat="server" oninput="Lookup(this, 'typekonande', this.id, 'ctl00_ContentPlaceHolder1_txtTypeCode')" /> <asp:TextBox ID="txtTypeCode" runat="server" Columns="4" onchange="LookupCode(this, 'ctl00_ContentPlaceHolder1_txtTypekonande')" />
            <asp:Label ID="Label11" runat="server" Text="کاربر" /> <asp:TextBox ID="txtUser" runat="server" /> <asp:DropDownList ID="DrpDnTypeCode" runat="server" />
        </telerik:RadPageView>
    </telerik:RadMultiPage>
    <table>
        <tr><td><asp:Label ID="Label1" runat="server" Text="شکل متن" /></td><td><telerik:RadComboBox ID="DrpDnText_Shape" runat="server" /></td></tr>
        <tr><td><asp:Label ID="Label28" runat="server" Text="تاریخ تایپ" /> <asp:Label ID="Label4" runat="server" Text="از" /></td><td><asp:TextBox ID="txtFromDateTypeYear" runat="server" Columns="4" /><asp:Label ID="Label3" runat="server" Text="/" /><asp:TextBox ID="txtFromDateTypeMonth" runat="server" Columns="2" /><asp:Label ID="Label5" runat="server" Text="/" /><asp:TextBox ID="txtFromDateTypeDay" runat="server" Columns="2" /></td></tr>
        <tr><td><asp:Label ID="Label12" runat="server" Text="تا" /></td><td><asp:TextBox ID="txtToDateTypeYear" runat="server" Columns="4" /><asp:Label ID="Label13" runat="server" Text="/" /><asp:TextBox ID="txtToDateTypeMonth" runat="server" Columns="2" />/<asp:TextBox ID="txtToDateTypeDay" runat="server" Columns="2" /></td></tr>
    </table>
    <asp:Button ID="btnSearchDoc" runat="server" Text="جستجو" />
</asp:Content>
