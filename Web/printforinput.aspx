<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="PrintForInput" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <table>
        <tr><td>شماره ثبت</td><td><asp:TextBox ID="txtshom_Sabt" runat="server" /> <asp:Button ID="btnLoad" runat="server" Text="نمایش" /></td></tr>
        <tr><td>تاریخ ثبت</td><td><input type="text" id="txtSabt_date" runat="server" readonly="readonly" /></td></tr>
        <tr><td>شماره نامه</td><td><input type="text" id="txtshom_name" runat="server" readonly="readonly" /></td></tr>
        <tr><td>تاریخ نامه</td><td><input type="text" id="txtTarName" runat="server" readonly="readonly" /></td></tr>
        <tr><td>فرستنده</td><td><asp:TextBox ID="txtTransfer" runat="server" ReadOnly="true" /></td></tr>
        <tr><td>بزرگنمایی</td><td><asp:TextBox ID="txtZoom" runat="server" Columns="4" /></td></tr>
    </table>
    <asp:Button ID="btnPrint1" runat="server" Text="چاپ" />
    <asp:Button ID="btnPrint2" runat="server" Text="چاپ با سربرگ" />
</asp:Content>
