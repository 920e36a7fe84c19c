<%@ Page Language="C#" AutoEventWireup="true" Inherits="pMainForm" %>
<!DOCTYPE html>
<html dir="rtl">
<head runat="server"><title>اتوماسیون اداری</title>
    <script type="text/javascript">
        // The poll's news (pagerefresh.aspx): its text and sender; a click opens its page in the content frame.
        function ShowAlarm(param) {
            var parts = param.split(';'), link = document.getElementById('lnkAlarm');
            link.href = parts[0];
            link.innerHTML = '';
            link.appendChild(document.createTextNode(parts[1] + (parts[2] ? ' - ' + parts[2] : '')));
            document.getElementById('divAlarm').style.display = '';
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnExit" runat="server" />
        <input type="hidden" id="hdnPageName" runat="server" />
        <input type="hidden" id="srclayout" runat="server" />
        <input type="hidden" id="actacc" runat="server" />
        <div>
            <b id="lblOrgName" runat="server"></b>
            <span id="lblDate" runat="server"></span>
            سال کاری: <span id="lblWorkingYear" runat="server"></span>
            <asp:DropDownList ID="cmbWorkingYear" runat="server" AutoPostBack="true" OnSelectedIndexChanged="cmbWorkingYear_SelectedIndexChanged" />
            سمت: <asp:DropDownList ID="cmbPosition" runat="server" AutoPostBack="true" OnSelectedIndexChanged="cmbPosition_SelectedIndexChanged" />
            جانشینی: <asp:DropDownList ID="cmbReplacement" runat="server" AutoPostBack="true" OnSelectedIndexChanged="cmbReplacement_SelectedIndexChanged" />
            <asp:Button ID="btnRet" runat="server" Text="بازگشت" OnClick="btnRet_Click" />
        </div>
        <div id="divAlarm" style="display:none"><a id="lnkAlarm" target="ifContent" onclick="document.getElementById('divAlarm').style.display = 'none';"></a></div>
        <table width="100%">
            <tr>
                <td class="menu" valign="top" width="150" onclick="if (event.target.target == 'ifContent') document.getElementById('hdnPageName').value = event.target.getAttribute('href');">
                    <a href="pMainPanel.aspx?ID=1" target="ifContent">صفحه اصلی</a>
                    <a href="pInputForm.aspx" target="ifContent">ثبت نامه وارده</a>
                    <a href="pInputCartable.aspx" target="ifContent">کارتابل نامه های وارده</a>
                    <a href="pDetailsOutPutCart.aspx" target="ifContent">تایپ نامه صادره</a>
                    <a href="NotFinished.aspx?ID=TAMAM='0'" target="ifContent">نامه های ناتمام</a>
                    <a href="NotFinished.aspx?ID=ESLAHI='1'" target="ifContent">نامه های اصلاحی</a>
                    <a href="pOutputCartable.aspx" target="ifContent">کارتابل امضا</a>
                    <a href="pSarbarg.aspx" target="ifContent">سربرگ ها</a>
                    <a href="DabirAadi.aspx" target="ifContent">ثبت نامه صادره</a>
                    <a href="pPrintAndSendLetter.aspx" target="ifContent">چاپ و ارسال نامه صادره</a>
                    <a href="pRooneveshteSadere.aspx" target="ifContent">رونوشت های صادره</a>
                    <a href="OutgoingResponse.aspx" target="ifContent">پاسخ نامه های صادره</a>
                    <a href="pPaygiriCartable.aspx" target="ifContent">کارتابل پیگیری</a>
                    <a href="ptimecartable.aspx" target="ifContent">پیگیری های دیگران</a>
                    <a href="pAzTarafCartable.aspx" target="ifContent">ارجاع های جانشین</a>
                    <a href="Paircarable.aspx" target="ifContent">بایگانی شخصی</a>
                    <a href="printforinput.aspx" target="ifContent">چاپ نامه وارده</a>
                    <a href="pinputlog.aspx" target="ifContent">سابقه ارجاع نامه وارده</a>
                    <a href="pMailCart.aspx" target="ifContent">پیغام ها</a>
                    <a href="SearchIncoming.aspx" target="ifContent">جستجوی نامه های وارده</a>
                    <a href="SearchOutput.aspx" target="ifContent">جستجوی نامه های صادره</a>
                    <a href="SearchType.aspx" target="ifContent">جستجوی نامه های تایپ شده</a>
                    <a href="SearchTypeResult.aspx?ID=MyType" target="ifContent">نامه های تایپ شده من</a>
                    <a href="searchmsg.aspx" target="ifContent">جستجوی پیغام ها</a>
                    <a href="TELTERA_User.aspx" target="ifContent">تابلوی اعلانات</a>
                    <a href="admin.aspx" target="ifContent">مدیریت اعلانات</a>
                    <a href="download.aspx" target="ifContent">دریافت فایل</a>
                    <a href="DownloadsManage.aspx" target="ifContent">مدیریت فایل ها</a>
                    <a href="pUserReports.aspx" target="ifContent">گزارش عملکرد کاربران</a>
                    <a href="ReportPanel.aspx?reportname=DabAmar" target="ifContent">آمار دبیرخانه</a>
                    <a href="UsersDef.aspx" target="ifContent">کاربران</a>
                    <a href="TreeOrganization.aspx" target="ifContent">نمودار سازمانی</a>
                    <a href="OrgDef.aspx" target="ifContent">سازمان ها</a>
                    <a href="classdef.aspx" target="ifContent">کلاسمان</a>
                    <a href="CategoryDefine.aspx" target="ifContent">دسته بندی اسناد</a>
                    <a href="GrpDef.aspx" target="ifContent">گروه های ارجاع</a>
                    <a href="erjaorder.aspx" target="ifContent">دستورهای ارجاع</a>
                    <a href="PerBayganDef.aspx" target="ifContent">پوشه های بایگانی شخصی</a>
                    <a href="persetting.aspx" target="ifContent">تنظیمات شخصی</a>
                    <a href="personalsetting.aspx" target="ifContent">جانشین</a>
                    <a href="changeuserpass.aspx" target="ifContent">تغییر رمز عبور</a>
                    <a href="pSystemSetting.aspx" target="ifContent">تنظیمات پست الکترونیک</a>
                    <a href="pCalender.aspx" target="ifContent">تقویم</a>
                    <a href="help.aspx" target="ifContent">راهنما</a>
                    <a href="about.aspx" target="ifContent">درباره</a>
                    <a href="pLogout.aspx" target="_top">خروج</a>
                </td>
                <td><iframe id="ifContent" name="ifContent" runat="server" src="pMainPanel.aspx?ID=1" width="100%" frameborder="0"></iframe>
                    <iframe id="ifRefresh" src="pagerefresh.aspx" style="display:none"></iframe></td>
            </tr>
        </table>
    </form>
</body>
</html>
