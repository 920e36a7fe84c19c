using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Xunit;
using static Web.Tests.Browser;

namespace Web.Tests
{
    /// <summary>The search results: outgoing (041), typed (057), incoming (045).</summary>
    public class SearchResultTests
    {
        static SearchResultTests()
        {
            Browser.EnsureSecretariat();
            Browser.GrantAdmin("BCLQY");
        }

        [Fact]
        public void AnOutgoingResultOpensTheLetterAndItsReportHasPersianCaptions()
        {
            Browser b = new Browser();
            b.LogIn();
            string subject = "نتیجه صادره " + Unique();
            string number = b.RegisterOutgoing(subject, "سازمان|1|0;", "txtSummary", "خلاصه " + subject);
            b.Get("SearchOutput.aspx");
            b.Click("btnSearchDoc", "x", "txtSubject", subject);

            b.PostRowLink(number);
            string viewer = Regex.Match(b.Html, "window.open\\('(WordContainerCustom.aspx\\?ID= [^|']+\\|SearchOutResult)'").Groups[1].Value;
            Assert.NotEqual("", viewer);
            Assert.Contains("خلاصه " + subject, b.Get(viewer));

            b.Get("SearchOutResult.aspx");
            b.Click("btnCallRep", "x");
            Assert.Contains("pReportViewer.aspx", b.Html);
            b.Get("pReportViewer.aspx");
            Assert.Contains("<td>موضوع</td>", b.Html);
            Assert.Contains("<td>امضا کننده</td>", b.Html);
            Assert.Contains(Automation.GlUtils.Num2Farsi(subject), b.Html);

            // The viewer's links: a letter of last year that the second follows leaves the database of the third,
            // which follows the second.
            string date = Db("select SABT_DATE from Output where SHOM_SABT = '" + number + "'").ToString();
            string second = b.RegisterOutgoing(subject + " ب", "سازمان|1|0;", "lstPayroViewState", number + "|" + date + ";");
            string third = b.RegisterOutgoing(subject + " ج", "سازمان|1|0;", "lstPayroViewState", second + "|" + date + ";");
            Db("update PAYRO1 set DATE_PAYR = '" + (Automation.DateTimeSuit.PersianDate.Now.Year - 1) + "/12/01' where SHOM_SABT = '" + second + "'");
            b.Get("SearchOutput.aspx");
            b.Click("btnSearchDoc", "x", "txtSubject", subject + " ب");
            b.PostRowLink(second);
            b.Get(Regex.Match(b.Html, "window.open\\('(WordContainerCustom.aspx\\?ID= [^|']+\\|SearchOutResult)'").Groups[1].Value);
            b.Post(new Dictionary<string, string> { { "btnShowPayroAtfiList", "x" } });
            Assert.Contains("value=\"" + third + ";" + Browser.Database + ";Out\"", b.Html);
        }

        [Fact]
        public void ATypedResultOpensTheLetter()
        {
            Browser b = new Browser();
            b.LogIn();
            string signer = "z" + Unique();
            string code = Browser.CreateUser(signer, "pw", "VY");
            string subject = "نتیجه تایپی " + Unique();
            b.ComposeLetter(b.NewLetterhead("سربرگ " + signer), subject, "امضا|" + code + ";", "btnTmpSave");
            b.Get("SearchTypeResult.aspx?ID=MyType");
            b.PostRowLink(subject);
            string viewer = Regex.Match(b.Html, "window.open\\('(WordContainerCustom.aspx\\?ID= [^|']+\\|SearchTypeResult)'").Groups[1].Value;
            Assert.NotEqual("", viewer);
            Assert.Contains("کاربر " + signer, b.Get(viewer));
        }

        [Fact]
        public void AnIncomingResultOpensTheLetterForReferralAndItsReportHasPersianCaptions()
        {
            Browser b = new Browser();
            b.LogIn();
            string subject = "نتیجه وارده " + Unique();
            string number = b.RegisterLetter("فرستنده نتیجه", subject);
            b.Get("SearchIncoming.aspx");
            b.Click("btnSearchDoc", "x", "txtSubject", subject);
            b.PostRowLink(number);
            Assert.Contains("window.open('InputViewerErja.aspx?ID=erjaAgain'", b.Html);
            Assert.Contains(subject, b.Get("InputViewerErja.aspx?ID=erjaAgain"));

            b.Get("SearchInputResult.aspx");
            b.Click("btnCallRep", "x");
            Assert.Contains("pReportViewer.aspx", b.Html);
            b.Get("pReportViewer.aspx");
            Assert.Contains("<td>موضوع</td>", b.Html);
            Assert.Contains("<td>فرستنده</td>", b.Html);
            Assert.Contains("فرستنده نتیجه", b.Html);
        }
    }
}
