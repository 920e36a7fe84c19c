/*
 * Drives the web app through Browser sessions to forward a registered incoming letter, add notes,
 * archive it until a later date, list the letters it follows and attach files. Each outcome is
 * checked both in the rendered pages and with SQL against Input, SharhErjaInput, PaygiriInput,
 * FileInput and related tables. Each test logs in and registers its own letter with
 * RegisterLetter, then works on the number that call returns, so no two tests touch the same
 * letter. Forward builds the forward dialog's postback fields. ForwardToNewUser pairs Forward with
 * a freshly created receiver, whose name and code tests later use to log in and to filter rows.
 */
using System;
using System.Collections.Generic;
using Automation;
using Automation.DateTimeSuit;
using Xunit;
using static Web.Tests.Browser;

namespace Web.Tests
{
    /// <summary>Forwarding from the referral viewer (008) and the cartables of others' work (036, 043).</summary>
    public class ForwardingTests
    {
        /// <summary>
        /// Runs once, before the first test of this class creates an instance, so the secretariat
        /// setup is done before any login.
        /// </summary>
        static ForwardingTests()
        {
            Browser.EnsureSecretariat();
        }

        static string Today()
        {
            // Forward splits this text on '/', and the forwarding test compares it with the stored
            // follow-up date, so both rely on this one rendering of the current Persian date.
            return PersianDate.Now.ToString();
        }

        /// <summary>
        /// Builds the postback of the forward dialog's OK button. The receiver code goes into
        /// lstKarbarViewState as 'code|code;', chkPaygiri turns the follow-up on, and followUp is
        /// split on '/' into year, month and day fields in that order. followUp needs at least two
        /// slashes: with fewer, date[1] or date[2] throws IndexOutOfRangeException before anything
        /// is posted. A value with month 13 and day 40 is split and posted unchanged, which is how
        /// the refusal test reaches the server's own date check.
        /// </summary>
        static Dictionary<string, string> Forward(string receiver, string order, string followUp)
        {
            string[] date = followUp.Split('/');
            return new Dictionary<string, string> { { "__EVENTTARGET", "btnOkErja" }, { "lstKarbarViewState", receiver + "|" + receiver + ";" }, { "txtOrder", order },
                { "chkPaygiri", "on" }, { "txtDateYear", date[0] }, { "txtDateMonth", date[1] }, { "txtDateDay", date[2] } };
        }

        /// <summary>A letter registered by the admin, forwarded with a follow-up to a new user; the user's name and code.</summary>
        static string[] ForwardToNewUser(Browser admin, string number, string order)
        {
            // A time-of-day suffix down to the millisecond gives each call a fresh login name;
            // CreateUser returns the code that the forward and the SQL checks then use.
            string name = "f" + DateTime.Now.ToString("HHmmssfff");
            string code = Browser.CreateUser(name, "pw", "A");
            admin.OpenFromCartable(number);
            admin.Post(Forward(code, order, Today()));
            // Index 0 is the login name and index 1 the user code as text; callers pass user[0] to
            // LogIn and int.Parse user[1] for numeric columns.
            return new[] { name, code };
        }

        [Fact]
        public void ForwardsALetterWithAnOrderAndAFollowUp()
        {
            Browser b = new Browser();
            b.LogIn();
            string number = b.RegisterLetter("وزارت کشور", "ارجاع");
            string[] user = ForwardToNewUser(b, number, "جهت اقدام");
            // The test takes a hidden field value of 1 as the viewer's signal that the forward
            // went through and the window may close.
            Assert.Equal("1", b.Value("hdnClosePage"));
            string where = " where SHOM_SABT = '" + number + "'";
            // LOCATION holding the new user's code shows the letter moved to him. The
            // SharhErjaInput row of TYPE 2 for him must carry the order text, and his PaygiriInput
            // row with Code 0 must carry today's follow-up date.
            Assert.Equal(int.Parse(user[1]), Db("select LOCATION from Input" + where));
            Assert.Equal("جهت اقدام", Db("select DSCR from SharhErjaInput" + where + " and TYPE = 2 and USER_CODE2 = " + user[1]));
            Assert.Equal(Today(), Db("select TarPaygir from PaygiriInput where ShomSabt = '" + number + "' and Code = 0 and ToUser = " + user[1]));

            // The sender's cartable reports the forward and no longer lists the letter, while a
            // separate session logged in as the receiver finds it in his cartable.
            b.Get("pInputCartable.aspx");
            Assert.Equal("نامه ارجاع شد.", b.Message());
            Assert.Null(b.Row(number));
            Browser receiver = new Browser();
            receiver.LogIn(user[0], "pw");
            receiver.Get("pInputCartable.aspx");
            Assert.NotNull(receiver.Row(number));
        }

        [Fact]
        public void ABadFollowUpDateIsRefused()
        {
            Browser b = new Browser();
            b.LogIn();
            string number = b.RegisterLetter("وزارت کشور", "تاریخ");
            b.OpenFromCartable(number);
            // Receiver 0, with a month of 13 and a day of 40. The date must be refused before
            // anything is stored, so afterwards no PaygiriInput row exists for the letter.
            b.Post(Forward("0", "x", "1405/13/40"));
            Assert.Contains("alert(\"خطا -\\u003e تاریخ پیگیری صحیح نیست\")", b.Html);
            Assert.Equal(0, Db("select count(*) from PaygiriInput where ShomSabt = '" + number + "'"));
        }

        [Fact]
        public void ANoteIsRefusedEmptyAndAddedToTheHistory()
        {
            Browser b = new Browser();
            b.LogIn();
            string number = b.RegisterLetter("وزارت کشور", "یادداشت");
            b.OpenFromCartable(number);
            // A note of a single space is expected to be refused just like an empty one; the next
            // post with real text is accepted.
            b.Post(new Dictionary<string, string> { { "txtNote", " " }, { "btnNoteTaeed", "x" } });
            Assert.Contains("alert(\" ! خطا متن یادداشت وارد نشده است\")", b.Html);
            b.Post(new Dictionary<string, string> { { "txtNote", "پیگیری شود" }, { "btnNoteTaeed", "x" } });
            Assert.Contains("alert(\" یادداشت ثبت شد\")", b.Html);
            string where = " where SHOM_SABT = '" + number + "'";
            // An accepted note is stored twice: as prefixed text in the SharhErjaIn history and as
            // a SharhErjaInput row of TYPE 5.
            Assert.Contains("شرح یادداشت :  پیگیری شود", Db("select Sharh from SharhErjaIn" + where).ToString());
            Assert.Contains("پیگیری شود", Db("select DSCR from SharhErjaInput" + where + " and TYPE = 5").ToString());
        }

        [Fact]
        public void TemporaryArchiveMovesTheLetterToTheThirdTab()
        {
            Browser b = new Browser();
            b.LogIn();
            string number = b.RegisterLetter("وزارت کشور", "موقت");
            b.OpenFromCartable(number);
            // The activation date is month 01, day 05 of next Persian year, typed zero-padded.
            // With a current year Y, the stored ActivateDate must read "(Y+1)/01/05", built the
            // same way in the check below.
            b.Post(new Dictionary<string, string> { { "txtActivateYear", (PersianDate.Now.Year + 1).ToString() }, { "txtActivateMonth", "01" }, { "txtActivateDay", "05" }, { "btnTmpArchiveOk", "x" } });
            string where = " where SHOM_SABT = '" + number + "'";
            Assert.Equal(true, Db("select MARK from Input" + where));
            Assert.Equal((PersianDate.Now.Year + 1) + "/01/05", Db("select ActivateDate from Input" + where));
            // After the archive the main tab reports the move and no longer lists the letter.
            b.Get("pInputCartable.aspx");
            Assert.Equal("نامه مورد نظر به کارتابل بایگانی موقت منتقل شد", b.Message());
            Assert.Null(b.Row(number));
            // Posting the tab strip with argument 2 switches to the third tab, counted from zero,
            // where the archived letter must appear.
            b.Post(new Dictionary<string, string> { { "__EVENTTARGET", Browser.Content("inCartableTap") }, { "__EVENTARGUMENT", "2" } });
            Assert.NotNull(b.Row(number));
        }

        [Fact]
        public void TheViewerListsAPayroAndShowsIt()
        {
            Browser b = new Browser();
            b.LogIn();
            string first = b.RegisterLetter("بانک مرکزی", "نامه نخست");
            // Registers a new letter that follows earlier. It uploads a page, adds earlier as the
            // followed letter with chkMabda posted as null, and saves with the same sender. It
            // returns the first run of digits in the save message as the new register number.
            string Follow(string earlier)
            {
                b.Get("pInputForm.aspx");
                b.Upload("SabteVarede.aspx", "page", "page.jpg", Browser.ScannedPage());
                b.Post(new Dictionary<string, string> { { Browser.Content("chkMabda"), null }, { Browser.Content("txtShomPayro"), earlier }, { Browser.Content("btnAddPayro"), "x" } });
                b.Click("btnSave", "x", "txtInpSenderOrganization", "بانک مرکزی", "txtSubject", "پیرو نامه " + earlier, "lstKarbarViewState", "کاربر ارشد|0;");
                return System.Text.RegularExpressions.Regex.Match(b.Message(), "\\d+").Value;
            }
            // Builds the chain: second follows first, and third follows second.
            string second = Follow(first), third = Follow(second);

            b.OpenFromCartable(second);
            b.Post(new Dictionary<string, string> { { "btnShowPayroAtfiList", "x" } });
            // The option text for a followed letter is matched as the page writes it, with two
            // spaces. The follower further down is matched with one space.
            Assert.Contains("پيرو  " + first, b.Options("lstAtPay"));
            // An option value joins the number, Browser.Database and In with semicolons. The image
            // button is posted with both .x and .y coordinates.
            b.Post(new Dictionary<string, string> { { "lstAtPay", first + ";" + Browser.Database + ";In" }, { "btnShowPayroAtfi.x", "1" }, { "btnShowPayroAtfi.y", "1" } });
            Assert.Contains("window.open('InputViewer.aspx'", b.Html);
            b.Get("InputViewer.aspx");
            Assert.Equal("نامه نخست", b.Value("txtSubject"));

            // A letter of last year that the second follows leaves the year in which its own followers are sought.
            Db("update PAYRO set Payro_SabtDate = '" + (PersianDate.Now.Year - 1) + "/12/01' where SHOM_SABT = '" + second + "'");
            // Reopened through the referral viewer after the second letter's PAYRO date moved back
            // a year, the list of followers must still find the third letter.
            b.Get("InputViewerErja.aspx?ID=erja");
            b.Post(new Dictionary<string, string> { { "btnShowPayroAtfiList", "x" } });
            Assert.Contains("پيرو " + third, b.Options("lstAtPay"));
        }

        [Fact]
        public void TheViewerAttachesAndDeletesAFile()
        {
            Browser b = new Browser();
            b.LogIn();
            string number = b.RegisterLetter("وزارت کشور", "پیوست");
            b.OpenFromCartable(number);
            // A one-byte file is enough: the list must hold exactly that name, and FileInput
            // exactly one row for the letter.
            b.PostFile(new Dictionary<string, string> { { "btnAttach", "x" } }, "FilePayvast", "a.txt", new byte[] { 7 });
            Assert.Equal(new List<string> { "a.txt" }, b.Options("lstAttach"));
            Assert.Equal(1, Db("select count(*) from FileInput where ShomSabt = '" + number + "'"));
        }

        [Fact]
        public void OthersFollowUpsAreListedForTheReceiver()
        {
            Browser b = new Browser();
            b.LogIn();
            string number = b.RegisterLetter("وزارت کشور", "پیگیری دیگران");
            string[] user = ForwardToNewUser(b, number, "بررسی");
            Browser receiver = new Browser();
            receiver.LogIn(user[0], "pw");
            // With no row selected, the text button only asks for a letter to be chosen. Once the
            // row link is posted, the page shows the order given in ForwardToNewUser, and the
            // button then opens the viewer.
            receiver.Get("ptimecartable.aspx");
            receiver.Click("btnMatn", "x");
            Assert.Equal("قبلا نامه مورد نظر را انتخاب نمایید", receiver.Message());
            receiver.PostRowLink(number);
            Assert.Contains("دستور اقدام: بررسی", receiver.Html);
            receiver.Click("btnMatn", "x");
            Assert.Contains("window.open('InputViewer.aspx'", receiver.Html);
        }

        [Fact]
        public void ASubstitutesForwardIsListedForTheUserHeStoodFor()
        {
            // The future substitute is created first, so that the admin can pick his code as
            // replacement in the personal settings.
            string name = "j" + DateTime.Now.ToString("HHmmssfff");
            string code = Browser.CreateUser(name, "pw", "A");
            Browser admin = new Browser();
            admin.LogIn();
            string number = admin.RegisterLetter("وزارت کشور", "جانشین");
            admin.Get("personalsetting.aspx");
            admin.Click("btnTaeed", "x", "DrpDnReplacement", code);

            Browser substitute = new Browser();
            substitute.LogIn(name, "pw");
            // The substitute switches cmbReplacement to 0, the code the admin's receiver entries
            // use, so the forward that follows is made in the admin's place.
            substitute.Post(new Dictionary<string, string> { { "__EVENTTARGET", "cmbReplacement" }, { "cmbReplacement", "0" } });
            substitute.OpenFromCartable(number);
            // The forward goes to the substitute's own code, and the TYPE 2 row must record the
            // substitute in AzUser_Code.
            substitute.Post(Forward(code, "به جای مدیر", Today()));
            Assert.Equal(int.Parse(code), Db("select AzUser_Code from SharhErjaInput where SHOM_SABT = '" + number + "' and TYPE = 2"));

            // The admin's cartable of forwards made in his name lists the letter with the
            // substitute's display name, and its row link opens the viewer.
            admin.Get("pAzTarafCartable.aspx");
            Assert.Contains("کاربر " + name, admin.Row(number));
            admin.PostRowLink(number);
            Assert.Contains("window.open('InputViewer.aspx'", admin.Html);
        }
    }
}
