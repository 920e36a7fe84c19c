/*
 * Tests the AjaxEngine.aspx lookups and the pagerefresh.aspx poll. A visitor who has not logged in
 * is sent to plogin.aspx?ID=20. After login, a lookup by name answers with an HTML table calling
 * UpdateAjaxControl, while a lookup by code answers with the plain "name|control|form|code" text.
 * The poll reports a new letter on the first call only, and reports again after a mail is sent to
 * everybody.
 */
using System;
using System.Collections.Generic;
using Xunit;

namespace Web.Tests
{
    /// <summary>The forms' lookups (002) and the main form's poll for news (010).</summary>
    public class LookupAndPollTests
    {
        static LookupAndPollTests()
        {
            Browser.EnsureSecretariat();
        }

        [Fact]
        public void UsersAreLookedUpByNameAndCode()
        {
            string name = "k" + DateTime.Now.ToString("HHmmssfff");
            string code = Browser.CreateUser(name, "pw");
            Browser visitor = new Browser();
            // The param has four '|'-separated parts; the answer echoes the control and form parts
            // back along with the user's code.
            visitor.Get("AjaxEngine.aspx?param=karbar|txtTo|" + name + "|form");
            Assert.Contains("plogin.aspx?ID=20", visitor.Url, StringComparison.OrdinalIgnoreCase);

            Browser b = new Browser();
            b.LogIn();
            string table = b.Get("AjaxEngine.aspx?param=karbar|txtTo|" + name + "|form");
            // The table comes HTML-encoded, so it is decoded before the script call is searched
            // for.
            Assert.Contains("UpdateAjaxControl('کاربر " + name + "|txtTo|form|" + code + "' )", System.Net.WebUtility.HtmlDecode(table));
            Assert.Equal("کاربر " + name + "|txtTo|form|" + code, b.Get("AjaxEngine.aspx?param=karbarCode|txtTo|" + code + "|form"));
            // This sender-organization check returns an empty answer for these values.
            Assert.Equal("", b.Get("AjaxEngine.aspx?param=chkSenderOrgReplication|0|" + name + "|1400/01/01"));
        }

        [Fact]
        public void ThePollAnnouncesEachNewItemOnce()
        {
            // Browser.Unique keeps the name, and so the letter subject, apart from earlier runs.
            string name = "r" + Browser.Unique();
            string code = Browser.CreateUser(name, "pw");
            Browser admin = new Browser();
            admin.LogIn();
            admin.RegisterLetter("اداره پست", "خبر " + name, "کاربر " + name + "|" + code + ";");
            Browser b = new Browser();
            b.LogIn(name, "pw");
            b.Get("pagerefresh.aspx");
            Assert.Equal("1", b.Value("hdnAlarmActivated"));
            Assert.Equal("pInputCartable.aspx;نامه وارده جدید دارید;دبیرخانه", b.Value("hdnParam2RightPnl"));
            // A second poll with nothing new leaves hdnAlarmActivated empty, so each item is
            // announced once.
            b.Get("pagerefresh.aspx");
            Assert.Equal("", b.Value("hdnAlarmActivated"));

            admin.Get("SendMail.aspx");
            // Raising chkEverybody's change event checks it on the server before btnSend posts the
            // mail.
            admin.Post(new Dictionary<string, string> { { "__EVENTTARGET", Browser.Content("chkEverybody") }, { Browser.Content("chkEverybody"), "on" } });
            admin.Click("btnSend", "x", "txtSubject", "خبر " + name);
            b.Get("pagerefresh.aspx");
            Assert.Equal("1", b.Value("hdnAlarmActivated"));
            Assert.Equal("pMailCart.aspx;پیغام جدید دارید;کاربر ارشد", b.Value("hdnParam2RightPnl"));
        }
    }
}
