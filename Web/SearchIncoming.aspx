<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MasterPage_User.master" Inherits="ASP.SearchIncoming" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <input type="hidden" id="hdnTabIndex" runat="server" />
    <input type="hidden" id="lstUserViewState" runat="server" />
    <telerik:RadTabStrip ID="tsVert" runat="server" MultiPageID="RadMultiPage1">
        <Tabs>
            <telerik:RadTab Text="موضوع" />
            <telerik:RadTab Text="فرستنده و گیرنده" />
            <telerik:RadTab Text="شماره نامه" />
            <telerik:RadTab Text="شماره ثبت" />
            <telerik:RadTab Text="تاریخ نامه" />
            <telerik:RadTab Text="ارجاع ها" />
            <telerik:RadTab Text="عطف و پیرو" />
            <telerik:RadTab Text="ثبت کننده" />
            <telerik:RadTab Text="دسته بندی" />
        </Tabs>
    </telerik:RadTabStrip>
    <telerik:RadMultiPage ID="RadMultiPage1" runat="server">
        <telerik:RadPageView ID="RadPageView1" runat="server">
            موضوع <input type="text" id="txtSubject" runat="server" oninput="Lookup(this, 'inpSubject', this.id)" /> کلاسه <telerik:RadComboBox ID="cmdClass" runat="server" /> کلمات کلیدی <asp:TextBox ID="txtKeyword" runat="server" />
        </telerik:RadPageView>
        <telerik:RadPageView ID="RadPageView2" runat="server">
            فرستنده <input type="text" id="txtSender" runat="server" oninput="Lookup(this, 'inpSender', this.id)" /> گیرنده <input type="text" id="txtGirande" runat="server" oninput="Lookup(this, 'karbarAll', this.id, 'ctl00_ContentPlaceHolder1_txtKarbarCode')" /> کد <asp:TextBox ID="txtKarbarCode" runat="server" Columns="4" onchange="LookupCode(this, 'ctl00_ContentPlaceHolder1_txtGirande')" />
        </telerik:RadPageView>
        <telerik:RadPageView ID="RadPageView3" runat="server">
            از <asp:TextBox ID="txtShomMail1" runat="server" /> تا <asp:TextBox ID="txtShomMail2" runat="server" />
        </telerik:RadPageView>
        <telerik:RadPageView ID="RadPageView4" runat="server">
            <asp:Label ID="Label19" runat="server" Text="از" /> <asp:TextBox ID="txtShom_Sabt1" runat="server" /> <asp:Label ID="Label9" runat="server" Text="تا" /> <asp:TextBox ID="txtShom_Sabt2" runat="server" />
        </telerik:RadPageView>
        <telerik:RadPageView ID="RadPageView5" runat="server">
            <asp:Label ID="Label35" runat="server" Text="از" /> <asp:TextBox ID="txtfDateMail3" runat="server" Columns="4" /><asp:Label ID="Label29" runat="server" Text="/" /><asp:TextBox ID="txtfDateMail2" runat="server" Columns="2" /><asp:Label ID="Label7" runat="server" Text="/" /><asp:TextBox ID="txtfDateMail1" runat="server" Columns="2" />
            <asp:Label ID="Label26" runat="server" Text="تا" /> <asp:TextBox ID="txttoDateMail3" runat="server" Columns="4" /><asp:Label ID="Label10" runat="server" Text="/" /><asp:TextBox ID="txttoDateMail2" runat="server" Columns="2" /><asp:Label ID="Label15" runat="server" Text="/" /><asp:TextBox ID="txttoDateMail1" runat="server" Columns="2" />
        </telerik:RadPageView>
        <telerik:RadPageView ID="RadPageView6" runat="server">
            <asp:Panel ID="pnlErjaFromTo" runat="server">
                <asp:RadioButtonList ID="rdo1" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="1">ارجاع شده از</asp:ListItem><asp:ListItem Value="2">ارجاع شده به</asp:ListItem></asp:RadioButtonList>
                <asp:Label ID="lblSelectFromUser" runat="server" Text="کاربران" /> <asp:ListBox ID="lstUser" runat="server" Rows="5" SelectionMode="Multiple" />
                <asp:Label ID="lblFromGroup" runat="server" Text="گروه" /> <telerik:RadComboBox ID="DrpDnGrpErja" runat="server" AutoPostBack="true" />
                <asp:Label ID="Label37" runat="server" Text="از" /> <asp:TextBox ID="txtUserFromDate3" runat="server" Columns="4" /><asp:Label ID="Label31" runat="server" Text="/" /><asp:TextBox ID="txtUserFromDate2" runat="server" Columns="2" /><asp:Label ID="Label32" runat="server" Text="/" /><asp:TextBox ID="txtUserFromDate1" runat="server" Columns="2" />
                <asp:Label ID="Label38" runat="server" Text="تا" /> <asp:TextBox ID="txtUserToDate3" runat="server" Columns="4" /><asp:Label ID="Label33" runat="server" Text="/" /><asp:TextBox ID="txtUserToDate2" runat="server" Columns="2" /><asp:Label ID="Label34" runat="server" Text="/" /><asp:TextBox ID="txtUserToDate1" runat="server" Columns="2" />
            </asp:Panel>
        </telerik:RadPageView>
        <telerik:RadPageView ID="RadPageView7" runat="server">
            <asp:Label ID="lblShomAtfi" runat="server" Text="شماره عطف" /> <asp:TextBox ID="txtShomAtfi" runat="server" /> <asp:Label ID="Label40" runat="server" Text="شماره پیرو" /> <asp:TextBox ID="txtshomPayro" runat="server" />
        </telerik:RadPageView>
        <telerik:RadPageView ID="RadPageView8" runat="server">
            <asp:Label ID="Label41" runat="server" Text="ثبت کننده" /> <input type="text" id="txtSabtKonandeh" runat="server" oninput="Lookup(this, 'sabtKonandeh', this.id, 'ctl00_ContentPlaceHolder1_txtSabtCode')" /> <asp:TextBox ID="txtSabtCode" runat="server" Columns="4" onchange="LookupCode(this, 'ctl00_ContentPlaceHolder1_txtSabtKonandeh')" />
        </telerik:RadPageView>
        <telerik:RadPageView ID="RadPageView9" runat="server">
            <asp:Panel ID="pnlDaste" runat="server"><asp:Label ID="Label2" runat="server" Text="دسته ها" /> <asp:ListBox ID="lstDaste" runat="server" Rows="4" SelectionMode="Multiple" /></asp:Panel>
        </telerik:RadPageView>
    </telerik:RadMultiPage>
    <table>
        <tr><td><asp:CheckBox ID="chkVaziat" runat="server" /><asp:Label ID="Label8" runat="server" Text="وضعیت" /></td><td><telerik:RadComboBox ID="cmdVazname" runat="server" /></td></tr>
        <tr><td><asp:CheckBox ID="chkForiat" runat="server" /><asp:Label ID="Label6" runat="server" Text="نوع نامه" /></td><td><telerik:RadComboBox ID="cmdNoName" runat="server" /></td></tr>
        <tr><td><asp:CheckBox ID="chkTypeSend" runat="server" /><asp:Label ID="Label1" runat="server" Text="نحوه ارسال" /></td><td><telerik:RadComboBox ID="cmdTypeSend" runat="server" /></td></tr>
        <tr><td><asp:CheckBox ID="chkSabtDate" runat="server" /><asp:Label ID="Label4" runat="server" Text="از تاریخ ثبت" /></td><td><asp:TextBox ID="txtfDateSabt3" runat="server" Columns="4" /><asp:Label ID="Label3" runat="server" Text="/" /><asp:TextBox ID="txtfDateSabt2" runat="server" Columns="2" /><asp:Label ID="Label5" runat="server" Text="/" /><asp:TextBox ID="txtfDateSabt1" runat="server" Columns="2" /></td></tr>
        <tr><td><asp:Label ID="Label11" runat="server" Text="تا تاریخ ثبت" /></td><td><asp:TextBox ID="txttoDateSabt3" runat="server" Columns="4" /><asp:Label ID="Label12" runat="server" Text="/" /><asp:TextBox ID="txttoDateSabt2" runat="server" Columns="2" /><asp:Label ID="Label13" runat="server" Text="/" /><asp:TextBox ID="txttoDateSabt1" runat="server" Columns="2" /></td></tr>
    </table>
    <asp:Button ID="btnSearchDoc" runat="server" Text="جستجو" />
</asp:Content>
