<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="pPrintAndSendLetter" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <table>
        <tr><td><asp:Label ID="Label1" runat="server" Text="شماره ثبت" /></td><td><asp:TextBox ID="txtShom_Sabt" runat="server" /> <asp:ImageButton ID="btnSearch" runat="server" AlternateText="جستجو" OnClick="btnSearch_Click" /></td></tr>
        <tr><td><asp:Label ID="Label2" runat="server" Text="تاریخ ثبت" /></td><td><asp:TextBox ID="txtSabt_date" runat="server" ReadOnly="true" /></td></tr>
        <tr><td><asp:Label ID="Label4" runat="server" Text="گیرندگان" /></td><td><telerik:RadListBox ID="lstGirande" runat="server" CheckBoxes="true" /></td></tr>
        <tr><td><asp:Label ID="Label5" runat="server" Text="رونوشت" /></td><td><telerik:RadListBox ID="lstGirandeRoo" runat="server" CheckBoxes="true" /></td></tr>
        <tr><td><asp:Label ID="Label3" runat="server" Text="پیوست ها" /></td><td><asp:CheckBoxList ID="chkListAttached" runat="server" /> <asp:ImageButton ID="btnShowAttachedFile" runat="server" AlternateText="نمایش پیوست" OnClick="ImageButton1_Click" /></td></tr>
        <tr><td></td><td><asp:CheckBox ID="chkPrintParafkonande" runat="server" Text="چاپ پاراف کنندگان" /></td></tr>
        <tr><td></td><td><asp:RadioButtonList ID="rdoEmza" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="0" Selected="True">بدون تصویر امضا</asp:ListItem><asp:ListItem Value="1">با تصویر امضا</asp:ListItem></asp:RadioButtonList></td></tr>
        <tr><td><asp:Label ID="lblEmza" runat="server" Text="عنوان امضا" /></td><td><asp:TextBox ID="txtEmza" runat="server" /></td></tr>
        <tr><td><asp:Label ID="lblZirEmza" runat="server" Text="زیر امضا" /></td><td><asp:TextBox ID="txtZirEmza" runat="server" /></td></tr>
        <tr><td><asp:Label ID="lblSlogan1" runat="server" Text="شعار" /></td><td><asp:TextBox ID="txtSlogan" runat="server" /></td></tr>
        <tr><td><asp:Label ID="lblSlogan0" runat="server" Text="کد واحد" /></td><td><asp:TextBox ID="txtDeptCode" runat="server" /></td></tr>
        <tr><td>ارسال شده</td><td><telerik:RadListBox ID="lstGirande_Sent" runat="server" /> <telerik:RadListBox ID="lstGirandeRoo_Sent" runat="server" /> <asp:TextBox ID="txtSendStatus" runat="server" ReadOnly="true" Columns="40" /></td></tr>
    </table>
    <telerik:RadButton ID="btnPrint" runat="server" Text="چاپ" OnClick="btnPrint_Click" />
    <telerik:RadButton ID="btnSend_ECE" runat="server" Text="ارسال ECE" OnClick="btnSend_ECE_Click" />
</asp:Content>
