/*
 * An admin sends a message with a text attachment to every user, and a newly created user then
 * finds it unread in the inbox, opens it, downloads the attachment and archives it. Each step is
 * checked against the returned HTML and against the EmailBox row for that user and subject. The
 * static constructor calls EnsureSecretariat once, before any test in the class runs.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Xunit;

namespace Web.Tests
{
    /// <summary>The inbox of internal messages (040).</summary>
    public class MailCartTests
    {
        static MailCartTests()
        {
            Browser.EnsureSecretariat();
        }

        [Fact]
        public void AMessageIsListedUnreadThenReadDownloadedAndArchived()
        {
            // The time of day down to milliseconds makes the user name, and so the subject, differ
            // on each run. The database queries filter by subject, so they only see this run's
            // row.
            string name = "m" + DateTime.Now.ToString("HHmmssfff");
            string code = Browser.CreateUser(name, "pw");
            Browser admin = new Browser();
            admin.LogIn();
            admin.Get("SendMail.aspx");
            // Posting the check box as __EVENTTARGET runs its postback. This is done before the
            // attach and send posts.
            admin.Post(new Dictionary<string, string> { { "__EVENTTARGET", Browser.Content("chkEverybody") }, { Browser.Content("chkEverybody"), "on" } });
            admin.PostFile(new Dictionary<string, string> { { Browser.Content("btnAttach"), "x" } }, Browser.Content("FilePayvast"), "f.txt", System.Text.Encoding.UTF8.GetBytes("فایل پیغام"));
            string subject = "به " + name;
            admin.Click("btnSend", "x", "txtSubject", subject, "txtMatn", "متن برای " + name);

            Browser b = new Browser();
            b.LogIn(name, "pw");
            b.Get("pMailCart.aspx");
            // Archiving before any message is opened must be refused with the "no item to archive"
            // message.
            b.Click("btnBayegani", "x");
            Assert.Equal("موردی برای بایگانی وجود ندارد", b.Message());
            b.Click("btnSendMsg", "x");
            Assert.Contains("SendMail.aspx", b.Html);
            // A user created for this run has exactly this one message, so the counter reads "1 -
            // 1".
            Assert.Equal("1 - 1", b.Value("txtCount"));
            Assert.Contains("Images/mail.png", b.Row(subject));
            // The row's "ctl00" control is an image button, and the next post sends its .x/.y
            // click coordinates to open the message.
            string open = b.RowControl(subject, "ctl00");
            b.Post(new Dictionary<string, string> { { open + ".x", "1" }, { open + ".y", "1" } });
            Assert.Equal(true, Browser.Scalar(Browser.Database, "select ReadMess from EmailBox where Subject = N'" + subject + "' and User_Code = " + code));
            Assert.Contains("متن برای " + name, b.Html);
            Assert.Contains("گيرنده:  کاربر " + name, b.Html);
            // The attachment's id is the value of its "f.txt" option. An empty string is used if
            // no such option is rendered.
            string file = Regex.Match(b.Html, "<option value=\"(\\d+)\">f.txt</option>").Groups[1].Value;
            b.Click("btnMatn", "x");
            Assert.Contains("pnlMatn", b.Html);
            Assert.Equal("فایل پیغام", b.Post(new Dictionary<string, string> { { Browser.Content("lstAttach"), file }, { Browser.Content("btnShowAttach") + ".x", "1" }, { Browser.Content("btnShowAttach") + ".y", "1" } }));

            b.Get("pMailCart.aspx");
            // The same message is opened again so that it is the current one when btnBayegani
            // archives it.
            b.Post(new Dictionary<string, string> { { open + ".x", "1" }, { open + ".y", "1" } });
            b.Click("btnBayegani", "x");
            Assert.Equal("پیغام مورد نظر بایگانی شد", b.Message());
            // An archived message leaves the list, so Row finds nothing.
            Assert.Null(b.Row(subject));
            Assert.Equal(true, Browser.Scalar(Browser.Database, "select Archive from EmailBox where Subject = N'" + subject + "' and User_Code = " + code));
        }
    }
}
