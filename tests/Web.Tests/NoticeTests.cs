/*
 * Works the notice board as the admin and reads what the user page TELTERA_User.aspx shows for a
 * chosen day. One test posts a notice through admin.aspx's first link button, one inserts a notice
 * with Persian start and end dates through the DetailsView fields, and one edits a notice's title.
 * Each test uses its own Browser and, where it needs one, a time-stamped title.
 */
using System;
using System.Collections.Generic;
using Xunit;

namespace Web.Tests
{
    /// <summary>The notice board: posting (011) and a day's notices (012).</summary>
    public class NoticeTests
    {
        static NoticeTests()
        {
            Browser.EnsureSecretariat();
        }

        [Fact]
        public void ANoticePostedNowShowsTodayAndNotOnAnotherDay()
        {
            Browser b = new Browser();
            b.LogIn();
            b.Get("admin.aspx");
            // Posting back on LinkButton1 adds the notice that the user page then shows for today.
            b.Post(new Dictionary<string, string> { { "__EVENTTARGET", "ctl00$ContentPlaceHolder1$LinkButton1" } });
            string page = b.Get("TELTERA_User.aspx");
            Assert.Contains("مطلب جدید", page);
            Assert.DoesNotContain("در این تاریخ مطلبی ثبت نشده است.", page);
            // Only the year is changed to 1399, and that day must show the empty-day message.
            b.Click("Button1", "x", "ddlYear", "1399");
            Assert.Contains("در این تاریخ مطلبی ثبت نشده است.", b.Html);
        }

        [Fact]
        public void ANoticeInsertedForPersianDaysShowsOnThoseDays()
        {
            string title = "اعلان " + DateTime.Now.ToString("HHmmssfff");
            Browser b = new Browser();
            b.LogIn();
            b.Get("admin.aspx");
            b.PostBackLink("New");
            string view = Browser.Content("DetailsView1$");
            // "ctl03" is posted as the event target. "ctl01" and "ctl02" carry the title and body,
            // and the year, month and day lists give a start of 1404/01/01 and an end of
            // 1404/01/02.
            b.Post(new Dictionary<string, string> { { "__EVENTTARGET", view + "ctl03" }, { view + "ctl01", title }, { view + "ctl02", "متن" },
                { view + "ddlYear", "1404" }, { view + "ddlMonth", "01" }, { view + "ddlDay", "01" }, { view + "ddlYear1", "1404" }, { view + "ddlMonth1", "01" }, { view + "ddlDay1", "02" } });
            // The Persian start day 1404/01/01 must be stored in StartShow as the Gregorian date
            // 2025-03-21.
            Assert.Equal("2025-03-21", ((DateTime)Browser.Scalar("CommonPDabir", "select StartShow from TELTERA_Posts where Title = N'" + title + "'")).ToString("yyyy-MM-dd"));
            b.Get("TELTERA_User.aspx");
            // The notice must still be listed on its last day, 1404/01/02.
            b.Click("Button1", "x", "ddlYear", "1404", "ddlMonth", "01", "ddlDay", "02");
            Assert.Contains(title, b.Html);
        }

        [Fact]
        public void ANoticeEditedByItsTitleKeepsItsDay()
        {
            string title = "ویرایش " + DateTime.Now.ToString("HHmmssfff");
            Browser b = new Browser();
            b.LogIn();
            b.Get("admin.aspx");
            b.Post(new Dictionary<string, string> { { "__EVENTTARGET", "ctl00$ContentPlaceHolder1$LinkButton1" } });
            b.Get("admin.aspx");
            b.PostBackLink("Edit");
            string view = Browser.Content("DetailsView1$");
            // Only the new title is posted. The test then expects the notice under that title on
            // today's user page, so its days stay as they were.
            b.Post(new Dictionary<string, string> { { "__EVENTTARGET", view + "ctl03" }, { view + "ctl01", title } });
            Assert.Contains(title, b.Get("TELTERA_User.aspx"));
        }
    }
}
