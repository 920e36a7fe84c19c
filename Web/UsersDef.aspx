<%@ Page Language="C#" AutoEventWireup="true" MasterPageFile="~/MasterPage_User.master" Inherits="UsersDef" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <span id="Span2" runat="server">تعریف کاربران</span>
    <div>
        کد کاربر: <input type="text" onchange="this.form['<%= txtKarbarViewState.UniqueID %>'].value = this.value" />
        <input type="hidden" id="txtKarbarViewState" runat="server" />
        <asp:Button ID="btnLoad" runat="server" Text="نمایش" />
    </div>
    <input type="hidden" id="hdnMode" runat="server" />
    <input type="hidden" id="hdnShowMsg" runat="server" />
    <table>
        <tr><td>کد</td><td><asp:TextBox ID="txtCode" runat="server" /></td></tr>
        <tr><td>نام کاربری</td><td><asp:TextBox ID="txtName" runat="server" /> <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="txtName" ErrorMessage="نام کاربری وارد نشده" ValidationGroup="Save" /></td></tr>
        <tr><td>رمز عبور</td><td><asp:TextBox ID="txtPass" runat="server" TextMode="Password" /></td></tr>
        <tr><td>تکرار رمز عبور</td><td><asp:TextBox ID="txtRePass" runat="server" TextMode="Password" /></td></tr>
        <tr><td>نام و نام خانوادگی</td><td><asp:TextBox ID="txtFull_NAme" runat="server" /> <asp:RequiredFieldValidator ID="RequiredFieldValidator3" runat="server" ControlToValidate="txtFull_NAme" ErrorMessage="نام و نام خانوادگی وارد نشده" ValidationGroup="Save" /></td></tr>
        <tr><td>نام داخلی</td><td><asp:TextBox ID="txtDakheli_Name" runat="server" /></td></tr>
        <tr><td>جنسیت</td><td><telerik:RadComboBox ID="DrpDnSex" runat="server" /></td></tr>
        <tr><td>وضعیت</td><td><telerik:RadComboBox ID="DrpDnStatus" runat="server"><Items><telerik:RadComboBoxItem Value="0" Text="فعال" /><telerik:RadComboBoxItem Value="1" Text="غیرفعال" /></Items></telerik:RadComboBox></td></tr>
        <tr><td>واحد</td><td><asp:TextBox ID="txtUnit" runat="server" ReadOnly="true" /> <asp:Button ID="btnShowTree" runat="server" Text="..." />
            <asp:TextBox ID="txt" runat="server" style="display:none" /><asp:TextBox ID="eee" runat="server" style="display:none" />
            <asp:TreeView ID="TreeView1" runat="server" PathSeparator="." /></td></tr>
        <tr><td>تاریخ شروع</td><td><asp:TextBox ID="txtYear" runat="server" Columns="4" />/<asp:TextBox ID="txtMonth" runat="server" Columns="2" />/<asp:TextBox ID="txtDay" runat="server" Columns="2" /></td></tr>
        <tr><td>عنوان امضا</td><td><asp:TextBox ID="txtEmza" runat="server" /></td></tr>
        <tr><td>زیر امضا</td><td><asp:TextBox ID="txtZirEmza" runat="server" /></td></tr>
        <tr><td>تصویر امضا</td><td><img id="mm" runat="server" alt="" /> <asp:ImageButton ID="btnDelEmzaImg" runat="server" AlternateText="حذف تصویر امضا" />
            <input type="file" id="File1" runat="server" /> <input type="submit" id="btnSignImgOk" runat="server" value="ارسال تصویر امضا" /></td></tr>
        <tr><td>نشانی</td><td><asp:TextBox ID="txtAddress" runat="server" /></td></tr>
        <tr><td>تلفن</td><td><asp:TextBox ID="txtTel" runat="server" /></td></tr>
        <tr><td>پست الکترونیک</td><td><asp:TextBox ID="txtEmail" runat="server" /></td></tr>
        <tr><td>فایل صدا</td><td><asp:TextBox ID="txtUserSoundPath" runat="server" /></td></tr>
    </table>
    <telerik:RadListBox ID="lstChkAccess" runat="server" CheckBoxes="true">
        <Items>
            <telerik:RadListBoxItem Value="A" Text="A ثبت نامه وارده" />
            <telerik:RadListBoxItem Value="B" Text="B ثبت نامه صادره" />
            <telerik:RadListBoxItem Value="C" Text="C چاپ و ارسال نامه" />
            <telerik:RadListBoxItem Value="D" Text="D سازمان ها" />
            <telerik:RadListBoxItem Value="E" Text="E کلاسمان" />
            <telerik:RadListBoxItem Value="F" Text="F" />
            <telerik:RadListBoxItem Value="G" Text="G کاربران" />
            <telerik:RadListBoxItem Value="H" Text="H" />
            <telerik:RadListBoxItem Value="I" Text="I" />
            <telerik:RadListBoxItem Value="J" Text="J جستجوی همه نامه ها" />
            <telerik:RadListBoxItem Value="K" Text="K ویرایش نامه دیگران" />
            <telerik:RadListBoxItem Value="L" Text="L سربرگ ها" />
            <telerik:RadListBoxItem Value="M" Text="M" />
            <telerik:RadListBoxItem Value="N" Text="N" />
            <telerik:RadListBoxItem Value="O" Text="O فایل های دریافتی" />
            <telerik:RadListBoxItem Value="P" Text="P" />
            <telerik:RadListBoxItem Value="Q" Text="Q تایپ نامه" />
            <telerik:RadListBoxItem Value="R" Text="R" />
            <telerik:RadListBoxItem Value="S" Text="S دسته بندی اسناد" />
            <telerik:RadListBoxItem Value="V" Text="V امضا کننده" />
            <telerik:RadListBoxItem Value="X" Text="X" />
            <telerik:RadListBoxItem Value="Y" Text="Y" />
            <telerik:RadListBoxItem Value="Z" Text="Z" />
        </Items>
    </telerik:RadListBox>
    <telerik:RadButton ID="btnNew" runat="server" Text="جدید" />
    <telerik:RadButton ID="btnSave" runat="server" Text="ثبت" ValidationGroup="Save" />
    <telerik:RadButton ID="btnDel" runat="server" Text="حذف" />
    <telerik:RadButton ID="btnSignOut" runat="server" Text="SignOut" />
    <div>کد جدید: <asp:TextBox ID="txtNewCode" runat="server" /> <input type="submit" id="btnTaeedChange" runat="server" value="تغییر کد کاربر" /></div>
</asp:Content>
