/*
 * Takes one standard referral-order text through its whole life on the erjaorder page. It is saved
 * and listed, and a second save of the same text is refused. Selecting it in the list loads it for
 * editing, so the next save replaces it instead of adding a row. Deleting needs a selection first.
 * Each change is confirmed against TypeOfDscr rows with User_Code 0.
 */
using System;
using System.Collections.Generic;
using Xunit;
using static Web.Tests.Browser;

namespace Web.Tests
{
    /// <summary>The user's standard referral-order texts (erjaorder.aspx, part 070).</summary>
    public class ErjaOrderTests
    {
        static ErjaOrderTests()
        {
            Browser.EnsureSecretariat();
        }

        [Fact]
        public void TextsAreAddedRefusedTwiceUpdatedAndDeleted()
        {
            Browser b = new Browser();
            b.LogIn();
            b.Get("erjaorder.aspx");
            // The time stamp keeps the text unique per run, so the duplicate refusal comes from
            // this run's own first save.
            string text = "جهت اقدام " + DateTime.Now.ToString("HHmmssfff");
            b.Click("btnSave", "x", "txtName", text);
            Assert.Equal("ثبت شد", b.Message());
            Assert.Contains(text, b.Options("lstOrg"));
            b.Click("btnSave", "x", "txtName", text);
            Assert.Equal("تکراری است", b.Message());

            // Posting __EVENTTARGET as the list raises its change event, as an auto-postback
            // would, and copies the chosen text into txtName.
            b.Post(new Dictionary<string, string> { { "__EVENTTARGET", Browser.Content("lstOrg") }, { Browser.Content("lstOrg"), text } });
            Assert.Equal(text, b.Value("txtName"));
            b.Click("btnSave", "x", "txtName", text + " فوری");
            Assert.Equal(1, Db("select count(*) from TypeOfDscr where User_Code = 0 and DSCR = N'" + text + " فوری'"));
            // The old text's count dropping to 0 while the new one is 1 shows the save updated the
            // selected row rather than inserting a second one.
            Assert.Equal(0, Db("select count(*) from TypeOfDscr where User_Code = 0 and DSCR = N'" + text + "'"));

            // After btnNew nothing is selected, so the delete that follows is refused with a
            // message.
            b.Click("btnNew", "x");
            b.Click("btnDel", "x");
            Assert.Equal("موردي براي حذف انتخاب نشده", b.Message());
            b.Post(new Dictionary<string, string> { { "__EVENTTARGET", Browser.Content("lstOrg") }, { Browser.Content("lstOrg"), text + " فوری" } });
            b.Click("btnDel", "x");
            Assert.DoesNotContain(text + " فوری", b.Options("lstOrg"));
            Assert.Equal(0, Db("select count(*) from TypeOfDscr where User_Code = 0 and DSCR = N'" + text + " فوری'"));
        }
    }
}
