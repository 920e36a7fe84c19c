/*
 * Exercises the incoming-letter form pInputForm and its viewers through Browser sessions. The
 * tests cover saving a scanned letter to a receiver, the save refusals, search and edit, reserved
 * free numbers, followed letters and attachments. Most tests log in through Admin; one creates a
 * second user to show the access limit. Page messages and list options are checked against SQL on
 * Input, SharhErjaInput, SharhErjaIn, MailInput and FileInput. A new letter gets its page uploaded
 * to SabteVarede.aspx before btnSave. Each Click passes the fields the save reads as name/value
 * pairs after the button.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Automation;
using Xunit;
using static Web.Tests.Browser;

namespace Web.Tests
{
    /// <summary>Registering incoming letters (pInputForm, 015) and viewing them (006, 007).</summary>
    public class IncomingLetterTests
    {
        /// <summary>
        /// Runs once, before the first test of this class creates an instance, so the secretariat
        /// setup is done before any login.
        /// </summary>
        static IncomingLetterTests()
        {
            Browser.EnsureSecretariat();
        }

        /// <summary>
        /// A session logged in with LogIn's default account, whose receiver entry the tests write
        /// as code 0.
        /// </summary>
        static Browser Admin()
        {
            Browser b = new Browser();
            b.LogIn();
            return b;
        }

        [Fact]
        public void RegistersAScannedLetterToItsReceiver()
        {
            Browser b = Admin();
            b.Get("pInputForm.aspx");
            // Reads the number the form offers before saving, so the save message and every query
            // can be checked against it.
            string next = b.Value("txtNewShomSabt");
            string page = b.Upload("SabteVarede.aspx", "page", "page.jpg", Browser.ScannedPage());
            // The upload response shows the first page under image ID 0.
            Assert.Contains("GetImage.ashx?ID=0", page);
            // Sent by ECE, chosen by hand: no received ECE letter is behind it.
            b.Click("btnSave", "x", "txtInpSenderOrganization", "وزارت نفت", "txtShomMail", "12/3", "txtSubject", "درخواست", "lstKarbarViewState", "کاربر ارشد|0;", "cmdTypeSend", "5");
            Assert.Equal("با شماره < " + next + " >ثبت شد", b.Message());
            string where = " where SHOM_SABT = '" + next + "'";
            // The stored row must carry the typed sender, with receiver 0 in both GIRANDE and
            // LOCATION and SerialNo 1. The checks below also need one referral row for user 0, the
            // registrar line in the history, and the MailInput file name.
            Assert.Equal("وزارت نفت", Db("select sender_name from Input" + where + " and GIRANDE = 0 and LOCATION = 0 and SerialNo = 1"));
            Assert.Equal(1, Db("select count(*) from SharhErjaInput" + where + " and User_Code2 = 0"));
            Assert.Contains("ثبت كننده:  کاربر ارشد", Db("select Sharh from SharhErjaIn" + where).ToString());
            Assert.Equal("zipjpgs", Db("select FileName from MailInput" + where));
        }

        [Fact]
        public void SaveRefusesAMissingSenderReceiverOrPageAndANumberNotFree()
        {
            Browser b = Admin();
            b.Get("pInputForm.aspx");
            // Each save fixes the fault of the one before it and leaves one rule broken: no
            // sender, then no receiver, then no page, then a register number that was never
            // reserved.
            b.Click("btnSave", "x", "txtInpSenderOrganization", "", "lstKarbarViewState", "کاربر ارشد|0;");
            Assert.Equal("فرستنده نامه مشخص نشده است", b.Message());
            b.Click("btnSave", "x", "txtInpSenderOrganization", "بانک", "lstKarbarViewState", "");
            Assert.Equal("هیچ گیرنده ای انتخاب نشده!", b.Message());
            b.Click("btnSave", "x", "txtInpSenderOrganization", "بانک", "lstKarbarViewState", "کاربر ارشد|0;");
            Assert.Equal("تصویر نامه وجود ندارد !", b.Message());
            b.Upload("SabteVarede.aspx", "page", "page.jpg", Browser.ScannedPage());
            b.Click("btnSave", "x", "txtInpSenderOrganization", "بانک", "lstKarbarViewState", "کاربر ارشد|0;", "txtShom_Sabt", "987654");
            Assert.Equal("شماره ثبت 987654 جزو شماره های آزاد نیست", b.Message());
        }

        [Fact]
        public void SearchLoadsALetterAndSaveEditsIt()
        {
            Browser b = Admin();
            string number = b.RegisterLetter("شرکت گاز", "قرارداد");
            // Searching an unknown number reports not found. A found letter reloads its sender and
            // the receiver state 'name|0;' into the form, and a second save updates MOZOU1 in
            // place with its own message.
            b.Click("btnSearch.x", "1", "btnSearch.y", "1", "txtSearch", "999999");
            Assert.Equal("نامه مورد نظر پیدا نشد!", b.Message());
            b.Click("btnSearch.x", "1", "btnSearch.y", "1", "txtSearch", number);
            Assert.Equal("شرکت گاز", b.Value("txtInpSenderOrganization"));
            Assert.Equal("کاربر ارشد|0;", b.Value("lstKarbarViewState"));
            b.Click("btnSave", "x", "txtSubject", "قرارداد اصلاحی");
            Assert.Equal("نامه شما اصلاح گرديد", b.Message());
            Assert.Equal("قرارداد اصلاحی", Db("select MOZOU1 from Input where SHOM_SABT = '" + number + "'"));

            // A fresh user with no share in the letter is refused when searching for it from his
            // own session.
            string name = "k" + DateTime.Now.ToString("HHmmssfff");
            Browser.CreateUser(name, "pw", "A");
            Browser other = new Browser();
            other.LogIn(name, "pw");
            other.Get("pInputForm.aspx");
            other.Click("btnSearch.x", "1", "btnSearch.y", "1", "txtSearch", number);
            Assert.Equal("دسترسی غیر مجاز!", other.Message());
        }

        [Fact]
        public void AFreeNumberIsReservedListedAndTaken()
        {
            Browser b = Admin();
            b.Get("pInputForm.aspx");
            b.Click("btnFreeNo", "x");
            // A null message becomes an empty string, so a missing reply fails the match and
            // Assert.True shows the message, instead of Regex throwing.
            Match free = Regex.Match(b.Message() ?? "", "شماره آزاد (\\d+)ثبت شد");
            Assert.True(free.Success, b.Message());
            string number = free.Groups[1].Value;
            // The free-number list renders numbers through GlUtils.Num2Farsi, so the check
            // converts the digits the same way.
            Assert.Contains(GlUtils.Num2Farsi(number), b.Options("lstFreeNumbers"));

            b.Upload("SabteVarede.aspx", "page", "page.jpg", Browser.ScannedPage());
            // Saving with the reserved number in txtShom_Sabt uses it up: the save message carries
            // that number, and it leaves the free list.
            b.Click("btnSave", "x", "txtShom_Sabt", number, "txtInpSenderOrganization", "شهرداری", "lstKarbarViewState", "کاربر ارشد|0;");
            Assert.Equal("با شماره < " + number + " >ثبت شد", b.Message());
            Assert.DoesNotContain(GlUtils.Num2Farsi(number), b.Options("lstFreeNumbers"));
            Assert.Equal("شهرداری", Db("select sender_name from Input where SHOM_SABT = '" + number + "'"));
        }

        [Fact]
        public void PayroIsRefusedWhenUnknownAndAKnownOneShowsItsFirstPage()
        {
            Browser b = Admin();
            string number = b.RegisterLetter("اداره برق", "پیرو");
            b.Get("pInputForm.aspx");
            // An unknown number is refused as a followed letter; the letter registered above is
            // then accepted into lstPayro.
            b.Post(new Dictionary<string, string> { { Browser.Content("chkMabda"), null }, { Browser.Content("txtShomPayro"), "999999" }, { Browser.Content("btnAddPayro"), "x" } });
            Assert.Equal("نامه پیرو مورد نظر وجود ندارد", b.Message());
            b.Post(new Dictionary<string, string> { { Browser.Content("chkMabda"), null }, { Browser.Content("txtShomPayro"), number }, { Browser.Content("btnAddPayro"), "x" } });
            Assert.Contains(number, b.Options("lstPayro"));

            // Showing the followed letter opens InputViewer with that letter's subject and an
            // image from tmpImageArray2 at index 0. The image's first two bytes, FF D8, are the
            // JPEG start-of-image marker, so the scanned page comes back as a JPEG.
            b.Post(new Dictionary<string, string> { { Browser.Content("chkMabda"), null }, { Browser.Content("txtShomPayro"), number }, { Browser.Content("btnShowPayro.x"), "1" }, { Browser.Content("btnShowPayro.y"), "1" } });
            Assert.Contains("window.open('InputViewer.aspx'", b.Html);
            b.Get("InputViewer.aspx");
            Assert.Equal("پیرو", b.Value("txtSubject"));
            Assert.Contains("src=\"GetImage.ashx?ID=0|tmpImageArray2\"", b.Html);
            byte[] page = b.GetBytes("GetImage.ashx?ID=0|tmpImageArray2");
            Assert.Equal(new byte[] { 0xFF, 0xD8 }, new[] { page[0], page[1] });
        }

        [Fact]
        public void LetterViewerAttachesAndDeletesItsOwnFiles()
        {
            Browser b = Admin();
            // A second letter with its own attachment is set up first, so the test can show that
            // deleting this letter's file leaves that one alone.
            string other = b.RegisterLetter("دانشگاه", "پیوست دیگر");
            b.Click("btnSearch.x", "1", "btnSearch.y", "1", "txtSearch", other);
            b.Get("InputFormViewer.aspx");
            b.PostFile(new Dictionary<string, string> { { "btnAttach", "x" } }, "FilePayvast", "other.txt", new byte[] { 1 });

            string number = b.RegisterLetter("دانشگاه", "پیوست");
            b.Click("btnSearch.x", "1", "btnSearch.y", "1", "txtSearch", number);
            b.Get("InputFormViewer.aspx");
            Assert.Contains("src=\"GetImage.ashx?ID=0\"", b.Html);
            b.PostFile(new Dictionary<string, string> { { "btnAttach", "x" } }, "FilePayvast", "note.txt", new byte[] { 1, 2, 3 });
            Assert.Equal(new List<string> { "note.txt" }, b.Options("lstAttach"));
            string where = " from FileInput where ShomSabt = '" + number + "'";
            // KarbarCode 0 records the logged-in admin as the uploader.
            Assert.Equal(0, Db("select KarbarCode" + where + " and FileName = 'note.txt'"));

            // The option value is cut from the HTML. 15 is the length of '<option value="', and
            // splitting the rest at the next quote leaves the bare value. This takes the first
            // option anywhere on the page and relies on it being the attachment.
            b.Post(new Dictionary<string, string> { { "lstAttach", b.Html.Substring(b.Html.IndexOf("<option value=\"") + 15).Split('"')[0] }, { "btnDel", "x" } });
            Assert.Empty(b.Options("lstAttach"));
            Assert.Equal(0, Db("select count(*)" + where));
            // Only this letter's rows are deleted; the other letter keeps its one file.
            Assert.Equal(1, Db("select count(*) from FileInput where ShomSabt = '" + other + "'"));
        }

        [Fact]
        public void AnEditedLetterKeepsOneRowPerAttachment()
        {
            Browser b = Admin();
            b.Get("pInputForm.aspx");
            // Both files are attached before the letter is saved, using control names passed
            // through Browser.Content.
            foreach (string file in new[] { "a.txt", "b.txt" })
                b.PostFile(new Dictionary<string, string> { { Browser.Content("btnAttach"), "x" } }, Browser.Content("FilePayvast"), file, new byte[] { 1 });
            b.Click("btnSave", "x", "txtInpSenderOrganization", "بیمه", "txtSubject", "دو پیوست", "lstKarbarViewState", "کاربر ارشد|0;");
            string number = b.RegisteredNumber();
            b.Click("btnSearch.x", "1", "btnSearch.y", "1", "txtSearch", number);
            // Saving an edit must not write the attachment rows again, so two files stay two rows.
            b.Click("btnSave", "x", "txtSubject", "دو پیوست اصلاحی");
            Assert.Equal("نامه شما اصلاح گرديد", b.Message());
            Assert.Equal(2, Db("select count(*) from FileInput where ShomSabt = '" + number + "'"));
        }
    }
}
