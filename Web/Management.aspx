<%@ Page Language="C#" AutoEventWireup="true" Inherits="Automation.Management" %>
<!DOCTYPE html>
<html dir="rtl">
<head runat="server"><title>مدیریت دبیرخانه ها</title></head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnShowMsg" runat="server" />
        <div id="lblMsg" runat="server"></div>
        <asp:Button ID="btnDefineDabirkhane" runat="server" Text="تعریف دبیرخانه" />
        <asp:Button ID="btnSetting" runat="server" Text="تنظیمات سیستم" />
        <asp:Button ID="btnRepair" runat="server" Text="ترمیم" />
        <asp:Label ID="lblMessage" runat="server" />
        <div id="pnlDabirkhane" runat="server">
            <asp:Label ID="Label32" runat="server" Text="سال" /> <asp:DropDownList ID="DrpDnYear" runat="server" />
            <br /><asp:ListBox ID="lstDabirkhane" runat="server" Rows="8" AutoPostBack="true" OnSelectedIndexChanged="lstDabirkhane_SelectedIndexChanged" />
            <table>
                <tr><td><asp:Label ID="Label2" runat="server" Text="نام دبیرخانه" /></td><td><asp:TextBox ID="txtName" runat="server" /></td></tr>
                <tr><td><asp:Label ID="Label13" runat="server" Text="نام پایگاه داده" /></td><td><asp:TextBox ID="txtDatabaseName" runat="server" /></td></tr>
                <tr><td><asp:Label ID="lblYear" runat="server" Text="سال" /></td><td><asp:TextBox ID="txtYear" runat="server" /></td></tr>
            </table>
            <asp:Button ID="btnSave" runat="server" Text="ایجاد" />
            <asp:Button ID="btnDel" runat="server" Text="حذف" OnClick="btnDel_Click" />
            <asp:Button ID="btnTransfer1" runat="server" Text="انتقال" />
            <asp:Label ID="lblMsgDabirkhane" runat="server" />
        </div>
        <asp:Panel ID="pnlRepair" runat="server"></asp:Panel>
        <div id="pnlSetting" runat="server">
            <table>
                <tr><td><asp:Label ID="lblRefreshTime" runat="server" Text="زمان بازخوانی (ثانیه)" /></td><td><asp:TextBox ID="txtRefreshTime" runat="server" /></td></tr>
                <tr><td><asp:Label ID="lblslogan" runat="server" Text="شعار نامه صادره" /></td><td><asp:TextBox ID="txtslogan" runat="server" /></td></tr>
                <tr><td colspan="2"><asp:Label ID="Label1" runat="server" /></td></tr>
                <tr><td><asp:Label ID="Label3" runat="server" Text="ثبت نامه در سال گذشته" /></td><td><asp:DropDownList ID="cmbOldYearSabt" runat="server"><asp:ListItem Value="0">خیر</asp:ListItem><asp:ListItem Value="1">بله</asp:ListItem></asp:DropDownList></td></tr>
                <tr><td><asp:Label ID="Label7" runat="server" Text="محدودیت تاریخ در جستجو" /></td><td><asp:DropDownList ID="cmbSearchDateLimit" runat="server"><asp:ListItem Value="0">خیر</asp:ListItem><asp:ListItem Value="1">بله</asp:ListItem></asp:DropDownList></td></tr>
                <tr><td><asp:Label ID="Label4" runat="server" Text="ثبت وارده بدون تصویر" /></td><td><asp:DropDownList ID="cmbInputSabtWithoutImage" runat="server"><asp:ListItem Value="0">خیر</asp:ListItem><asp:ListItem Value="1">بله</asp:ListItem></asp:DropDownList></td></tr>
                <tr><td><asp:Label ID="Label33" runat="server" Text="ترتیب شماره و تاریخ در نامه" /></td><td><asp:DropDownList ID="cmbDocDateDirection" runat="server"><asp:ListItem Value="0">راست به چپ</asp:ListItem><asp:ListItem Value="1">چپ به راست</asp:ListItem></asp:DropDownList></td></tr>
                <tr><td><asp:Label ID="Label5" runat="server" Text="شکل پیش فرض متن" /></td><td><asp:DropDownList ID="cmbShekleMatn" runat="server"><asp:ListItem Value="0">-</asp:ListItem><asp:ListItem Value="1">متن</asp:ListItem><asp:ListItem Value="2">تصویر</asp:ListItem></asp:DropDownList></td></tr>
                <tr><td><asp:Label ID="Label6" runat="server" Text="استفاده از شماره های آزاد" /></td><td><asp:DropDownList ID="cmbFreeNumber" runat="server"><asp:ListItem Value="0">خیر</asp:ListItem><asp:ListItem Value="1">بله</asp:ListItem></asp:DropDownList></td></tr>
                <tr><td><asp:Label ID="Label8" runat="server" Text="شماره موقت صادره" /></td><td><asp:DropDownList ID="cmbTmpOutputNumber" runat="server"><asp:ListItem Value="0">خیر</asp:ListItem><asp:ListItem Value="1">بله</asp:ListItem></asp:DropDownList></td></tr>
                <tr><td><asp:Label ID="Label10" runat="server" Text="ساعت در نامه" /></td><td><asp:DropDownList ID="cmbHourInLetter" runat="server"><asp:ListItem Value="0">خیر</asp:ListItem><asp:ListItem Value="1">بله</asp:ListItem></asp:DropDownList></td></tr>
            </table>
            <asp:Button ID="btnOkSetting" runat="server" Text="ثبت" />
            <asp:Label ID="lblSetting" runat="server" />
        </div>
    </form>
</body>
</html>
