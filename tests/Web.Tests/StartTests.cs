using System.Collections.Generic;
using Automation;
using Automation.DateTimeSuit;
using Xunit;

namespace Web.Tests
{
    /// <summary>The start: login, main form, layout files, logout.</summary>
    public class StartTests
    {
        static StartTests()
        {
            Browser.EnsureSecretariat();
        }

        [Fact]
        public void LoginOpensTheMainFormWithTheYearAndMenu()
        {
            Browser b = new Browser();
            b.LogIn();
            Assert.EndsWith("pMainForm.aspx", b.Url);
            Assert.Contains(GlUtils.Num2Farsi(PersianDate.Now.Year.ToString()), b.Html);
            Assert.Contains("کاربر ارشد", b.Html);
            Assert.Contains("href=\"pMainPanel.aspx?ID=1\"", b.Html);
            Assert.Contains("href=\"pLogout.aspx\"", b.Html);
            b.Get("pMainPanel.aspx?ID=1");
            Assert.Contains("خوش آمدید", b.Html);
        }

        [Fact]
        public void LoginStaysOnAWrongPasswordOrAnEmptyField()
        {
            Browser b = new Browser();
            b.LogIn("1", "101");
            Assert.Contains("pLogin.aspx", b.Url);
            Assert.Contains("نام کاربری یا رمز عبور اشتباه است", b.Html);
            b.LogIn("", "100");
            Assert.Contains("رمز عبور را وارد کنید", b.Html);
            b.Get("pMainPanel.aspx?ID=1");
            Assert.Contains("plogin.aspx?ID=20", b.Url);
        }

        [Fact]
        public void MainFormReadsBackTheSavedLayoutAndAccordion()
        {
            Browser b = new Browser();
            b.LogIn();
            Assert.Equal("layouts/0.txt", b.Value("srclayout"));
            b.Post("savelayout.aspx", new Dictionary<string, string> { { "src", "panel1,\npanel2" } });
            Assert.Equal("panel1,panel2", b.Get("layouts/0.txt"));
            b.Post("saveaccactive.aspx", new Dictionary<string, string> { { "act", "2" } });
            b.Get("pMainForm.aspx");
            Assert.Equal("2", b.Value("actacc"));
        }

        [Fact]
        public void LogoutEndsTheSession()
        {
            Browser b = new Browser();
            b.LogIn();
            b.Get("pLogout.aspx");
            Assert.Contains("خارج شدید", b.Html);
            b.Get("pMainPanel.aspx?ID=1");
            Assert.Contains("plogin.aspx?ID=20", b.Url);
        }
    }

    /// <summary>The licence stays in force: no serial registers the program.</summary>
    public class LicenceTests
    {
        [Fact]
        public void SetAppLockRefusesAnEmptyAndAWrongSerial()
        {
            Browser b = new Browser();
            b.Get("pSetAppLock.aspx");
            Assert.NotEqual("", b.Value("txtShenase"));
            b.Post(new Dictionary<string, string> { { "txtSerial", "" }, { "btnOk", "ثبت" } });
            Assert.Contains("شماره سریال صحیح نیست", b.Html);
            b.Post(new Dictionary<string, string> { { "txtSerial", "1234-5678" }, { "btnOk", "ثبت" } });
            Assert.Contains("سریال وارد شده صحیح نمی باشد", b.Html);
        }

        [Fact]
        public void CreatingTheNewYearRedirectsToRegistration()
        {
            Browser b = new Browser();
            b.Get("createdabirkhane.aspx");
            Assert.EndsWith("pSetAppLock.aspx", b.Url);
        }
    }
}
