/*
 * Builds user statistics in pUserReports.aspx and reads them back in pReportViewer.aspx, and reads
 * the secretariat counts from ReportPanel.aspx. UserWithTwoLetters gives a test a fresh user with
 * two incoming letters he registered to himself, so the expected figures are known in advance. A
 * report model is chosen by posting cmbReportModel as the event target. btnBuildStatistics, posted
 * with the user's checkbox ticked, then builds the table the viewer shows.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Xunit;
using static Web.Tests.Browser;

namespace Web.Tests
{
    /// <summary>The users' statistics (023) shown in the report viewer (019), and the secretariat counts (024).</summary>
    public class ReportTests
    {
        /// <summary>
        /// Runs once, before the first test of this class creates an instance, so the secretariat
        /// setup is done before any login.
        /// </summary>
        static ReportTests()
        {
            Browser.EnsureSecretariat();
        }

        /// <summary>A user who registered two incoming letters to himself through pInputForm; his code.</summary>
        static string UserWithTwoLetters(string name)
        {
            // Both letters name the user himself as receiver with 'name|code;', so both count for
            // him as registered letters and as cartable letters.
            string code = Browser.CreateUser(name, "pw", "A");
            Browser user = new Browser();
            user.LogIn(name, "pw");
            user.RegisterLetter("فرستنده", "اول", name + "|" + code + ";");
            user.RegisterLetter("فرستنده", "دوم", name + "|" + code + ";");
            return code;
        }

        [Fact]
        public void TheIncomingRegisteredAndCartableReportsOfAUserOpenInTheViewer()
        {
            string name = "r" + Unique();
            string code = UserWithTwoLetters(name);
            Browser b = new Browser();
            b.LogIn();
            b.Get("pUserReports.aspx");
            b.Post(new Dictionary<string, string> { { "__EVENTTARGET", Browser.Content("cmbReportModel") }, { Browser.Content("cmbReportModel"), "2" } });
            Assert.Equal("تعداد نامه های ثبت شده - وارده", b.Value("txtTitle"));
            // The user's checkbox name is found by its value among the lstUsers$N inputs, and the
            // same name is reused for every later build.
            string box = Regex.Match(b.Html, "name=\"([^\"]*lstUsers\\$\\d+)\" value=\"" + code + "\"").Groups[1].Value;
            b.Post(new Dictionary<string, string> { { Browser.Content("btnBuildStatistics"), "x" }, { box, code } });
            Assert.Contains("pReportViewer.aspx", b.Html);

            b.Get("pReportViewer.aspx");
            Assert.Contains("<td>تعداد نامه های ثبت شده - وارده</td>", b.Html);
            // The header comes out count, name, row, and the fresh user's single row reads 2, his
            // display name, 1.
            Assert.Contains("<td>تعداد نامه های ثبت شده - وارده</td><td>نام و نام خانوادگی</td><td>ردیف</td>", b.Html);
            Assert.Contains("<td>2</td><td>کاربر " + name + "</td><td>1</td>", b.Html);

            b.Get("pUserReports.aspx");
            b.Post(new Dictionary<string, string> { { "__EVENTTARGET", Browser.Content("cmbReportModel") }, { Browser.Content("cmbReportModel"), "6" } });
            b.Post(new Dictionary<string, string> { { Browser.Content("btnBuildStatistics"), "x" }, { box, code } });
            b.Get("pReportViewer.aspx");
            // Report 6 shows two figures for the same user, 0 then 2.
            Assert.Contains("<td>0</td><td>2</td><td>کاربر " + name + "</td><td>1</td>", b.Html);

            // Report 5 after report 7 lets users be checked again. Of two referrals, one before this year and one of
            // three hours on one day, only the second is in the range: it is the average.
            string referral = " where USER_CODE = " + code + " and SHOM_SABT = (select {0}(SHOM_SABT) from SharhErjaInput where USER_CODE = " + code + ")";
            Db("update SharhErjaInput set dDate = '1404/12/01', tTime = '08:00:00', ToDate = '1404/12/02', ToTime = '08:00:00'" + string.Format(referral, "min"));
            Db("update SharhErjaInput set tTime = '08:00:00', ToDate = dDate, ToTime = '11:00:00'" + string.Format(referral, "max"));
            b.Get("pUserReports.aspx");
            b.Post(new Dictionary<string, string> { { "__EVENTTARGET", Browser.Content("cmbReportModel") }, { Browser.Content("cmbReportModel"), "7" } });
            b.Post(new Dictionary<string, string> { { "__EVENTTARGET", Browser.Content("cmbReportModel") }, { Browser.Content("cmbReportModel"), "5" } });
            // After switching from report 7 to 5, the user's checkbox must carry no disabled
            // attribute.
            Assert.DoesNotContain("disabled", Regex.Match(b.Html, "<input[^>]*lstUsers\\$\\d+\" value=\"" + code + "\"[^>]*>").Value);
            b.Post(new Dictionary<string, string> { { Browser.Content("btnBuildStatistics"), "x" }, { box, code } });
            b.Get("pReportViewer.aspx");
            // The single in-range referral of three hours gives the average 0:3:0.
            Assert.Contains("<td>0:3:0</td><td>کاربر " + name + "</td><td>1</td>", b.Html);
        }

        [Fact]
        public void TheInactiveUsersReportWithoutAnyShowsTheMessageAndNoViewer()
        {
            Browser b = new Browser();
            b.LogIn();
            b.Get("pUserReports.aspx");
            b.Post(new Dictionary<string, string> { { "__EVENTTARGET", Browser.Content("cmbReportModel") }, { Browser.Content("cmbReportModel"), "7" } });
            // With no user ticked, the build reports that nothing was extracted and leaves no link
            // to the viewer.
            b.Click("btnBuildStatistics", "x");
            Assert.Equal("هیچگونه اطلاعاتی استخراج نشد", b.Message());
            Assert.DoesNotContain("pReportViewer.aspx", b.Html);
        }

        [Fact]
        public void TheSecretariatCountsShowEachUsersLetters()
        {
            string name = "d" + Unique();
            UserWithTwoLetters(name);
            Browser b = new Browser();
            b.LogIn();
            b.Get("ReportPanel.aspx?reportname=DabAmar");
            // The new user's row must show 2 incoming and 0 outgoing letters.
            Assert.Contains("<td>نام و نام خانوادگی</td><td>وارده</td><td>صادره</td>", b.Html);
            Assert.Contains("<td>کاربر " + name + "</td><td>2</td><td>0</td>", b.Html);
        }
    }
}
