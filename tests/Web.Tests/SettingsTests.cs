using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Xunit;
using static Web.Tests.Browser;

namespace Web.Tests
{
    /// <summary>Personal and system settings, password change, calendar (parts 003, 013, 014, 022, 033, 066).</summary>
    public class SettingsTests
    {
        static SettingsTests()
        {
            Browser.EnsureSecretariat();
        }

        static Browser LoggedIn(string page, string user = "1", string password = "100")
        {
            Browser b = new Browser();
            b.LogIn(user, password);
            b.Get(page);
            return b;
        }

        [Fact]
        public void PersonalSettingsSaveSubstituteReportFormatAndTheme()
        {
            string name = "p" + Unique();
            string code = Browser.CreateUser(name, "pw");
            Browser b = LoggedIn("persetting.aspx", name, "pw");
            Assert.Contains("Default", b.Options("DrpDnThems"));
            b.Click("btnSave", "x", "DrpDnReplacement", "0", "DrpDnOutFormat", "DOC", "DrpDnThems", "Default");
            Assert.Equal("ثبت شد", b.Message());
            Assert.Equal(0, Db("select ReplacementCode from j_karbar where Code = " + code));
            Assert.Equal("DOC", Db("select ReportFormat from j_karbar where Code = " + code).ToString().Trim());
            Assert.Equal("Default", Db("select UserTheme from j_karbar where Code = " + code));
            b.Get("persetting.aspx");
            Assert.Contains("<option value=\"DOC\" selected=\"selected\">", b.Html);
            Assert.Contains("<option value=\"Default\" selected=\"selected\">", b.Html);
        }

        [Fact]
        public void ChosenSubstituteSeesTheUserInHisMainForm()
        {
            string name = "s" + Unique();
            string code = Browser.CreateUser(name, "pw");
            Browser b = LoggedIn("personalsetting.aspx");
            b.Click("btnTaeed", "x", "DrpDnReplacement", code);
            Assert.Equal("ثبت شد", b.Message());
            Assert.Equal(int.Parse(code), Db("select ReplacementCode from j_karbar where Code = 0"));
            b.Get("personalsetting.aspx");
            Assert.Contains("<option value=\"" + code + "\" selected=\"selected\">", b.Html);

            Browser substitute = new Browser();
            substitute.LogIn(name, "pw");
            Assert.Matches("<select name=\"cmbReplacement\"[^>]*>\\s*<option[^>]*>خودم</option>\\s*<option value=\"0\">کاربر ارشد</option>", substitute.Html);
        }

        [Fact]
        public void PasswordChangeRefusesAWrongOldOrRepeatAndChangesTwice()
        {
            string name = "c" + Unique();
            Browser.CreateUser(name, "old");
            Browser b = LoggedIn("changeuserpass.aspx", name, "old");
            b.Click("btnTaeed", "x", "txtOldPass", "wrong", "txtNewPass", "new", "txtReNewPass", "new");
            Assert.Equal("رمز تايب شده با رمز قبلي متفاوت است", b.Message());
            b.Click("btnTaeed", "x", "txtOldPass", "old", "txtNewPass", "new", "txtReNewPass", "other");
            Assert.Equal("رمز تايب شده با تكرار آن متفاوت است", b.Message());
            b.Click("btnTaeed", "x", "txtOldPass", "old", "txtNewPass", "new", "txtReNewPass", "new");
            Assert.Equal("رمز موردنظر با موفقیت تغییر و ثبت شد", b.Message());
            b.Click("btnTaeed", "x", "txtOldPass", "new", "txtNewPass", "newer", "txtReNewPass", "newer");
            Assert.Equal("رمز موردنظر با موفقیت تغییر و ثبت شد", b.Message());

            Browser other = new Browser();
            other.LogIn(name, "old");
            Assert.Contains("pLogin.aspx", other.Url);
            other.LogIn(name, "newer");
            Assert.EndsWith("pMainForm.aspx", other.Url);
        }

        [Fact]
        public void SystemSettingsAreSavedShownAndKeepABlankPassword()
        {
            Browser visitor = new Browser();
            visitor.Get("pSystemSetting.aspx");
            Assert.EndsWith("kmg.aspx?ID=war", visitor.Url);

            Browser b = LoggedIn("pSystemSetting.aspx");
            string host = "mail" + Unique() + ".example";
            b.Click("btnTaeed", "x", "txtSend_HostName", host, "txtSendPortNumber", "2525", "txtSendEmailAdd", "dabir@example.com", "txtSendEmailPass", "secret",
                "cmbSendAuthentication", "Login", "cmbSendIntractionType", "StartTLS", "txtRecvHostName", host, "txtRecvPortNumber", "143", "txtRecvEmailAdd", "in@example.com",
                "txtRecvEmailPass", "secret2", "cmbRecvAuthentication", "Plain", "cmbRecvIntractionType", "Plain", "cmbRecvProtocol", "IMAP");
            Assert.Equal("ثبت شد", b.Message());
            Assert.Equal(host, Browser.Scalar("CommonPDabir", "select Send_HostName from SystemSettings"));
            Assert.Equal(5, Browser.Scalar("CommonPDabir", "select Send_Authentication from SystemSettings"));
            Assert.Equal(1, Browser.Scalar("CommonPDabir", "select Receive_Protocol from SystemSettings"));

            b.Get("pSystemSetting.aspx");
            Assert.Equal("2525", b.Value("txtSendPortNumber"));
            Assert.Contains("<option value=\"StartTLS\" selected=\"selected\">", b.Html);
            Assert.Equal("", b.Value("txtSendEmailPass"));
            b.Click("btnTaeed", "x", "txtSendPortNumber", "587");
            Assert.Equal(587, Browser.Scalar("CommonPDabir", "select Send_Port from SystemSettings"));
            Assert.Equal("secret", Browser.Scalar("CommonPDabir", "select Send_EmailPassword from SystemSettings"));
            Assert.Equal("secret2", Browser.Scalar("CommonPDabir", "select Receive_EmailPassword from SystemSettings"));
        }

        [Fact]
        public void CalendarSavesShowsAndDeletesADaysNote()
        {
            Browser b = LoggedIn("pCalender.aspx");
            Assert.Null(b.Message());
            b.Click("btnSave", "x", "txtDay", "", "txtDscr", "جلسه");
            Assert.Equal("روز مشخص نيست", b.Message());

            string note = "جلسه " + Unique();
            b.Click("btnSave", "x", "cmdMonth", "10", "txtDay", "5", "txtDscr", note);
            Assert.Equal("ثبت يادداشت با موفقيت انجام شد", b.Message());
            string date = b.Form()[Browser.Content("cmdYear")] + "/10/05";
            Assert.Equal(note, Db("select DSCR from CalDateTime where User_code = 0 and dDate = '" + date + "'"));
            Assert.Matches("<td id=\"ctl00_ContentPlaceHolder1_5\" title=\"" + note + "\"", b.Html);
            Assert.Equal(30, Regex.Matches(b.Html, "onclick=\"LoadText").Count);

            b.Click("btnDel", "x", "cmdMonth", "10", "txtDay", "5", "txtDscr", note);
            Assert.Equal("يادداشت مورد نظر حذف شد", b.Message());
            Assert.Equal(note, b.Value("txtDscr"));
            Assert.Equal(0, Db("select count(*) from CalDateTime where User_code = 0 and dDate = '" + date + "'"));
        }

        [Fact]
        public void DemoPageDeleteButtonReportsDone()
        {
            Browser b = new Browser();
            b.Get("Default.aspx");
            b.Post(new Dictionary<string, string> { { "btnDelete", "x" } });
            Assert.Contains("عملیات انجام شد!", b.Html);
        }
    }
}
