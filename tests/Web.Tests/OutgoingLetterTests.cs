/*
 * Tests letterheads and the outgoing sign cycle through Browser sessions. The tests cover making
 * and deleting a letterhead; composing a letter with an initial or sign route; editing, attaching
 * to and signing it in WordContainerCustom.aspx; returning it to its typist; and clearing the mark
 * an incoming reply leaves on a signed letter. The sign tests create their own users with Unique
 * names and their own letterhead, and compose through an admin session. The routed user then
 * reaches the letter with OpenToSign. Outgoing rows are found by their MOZOU subject and joined to
 * SharhErjaOutput, Matn and FileOutputAttach on TYPE_CODE, TYPE_DATE and TYPE_TIME.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Xunit;
using static Web.Tests.Browser;

namespace Web.Tests
{
    /// <summary>Letterheads (020, 054), the sign cycle in the letter viewer (028, 029) and the replies to signed letters (048).</summary>
    public class OutgoingLetterTests
    {
        /// <summary>
        /// Runs once, before the first test of this class creates an instance: sets up the
        /// secretariat, then calls Browser.GrantAdmin with BLQY.
        /// </summary>
        static OutgoingLetterTests()
        {
            Browser.EnsureSecretariat();
            Browser.GrantAdmin("BLQY");
        }

        /// <summary>The user logged in, with the letter of that subject opened from his sign cartable in WordContainerCustom.aspx.</summary>
        static Browser OpenToSign(string user, string subject)
        {
            // Logs in, posts the cartable row link that carries the subject, and follows the first
            // window.open URL in the resulting page, taken from the regex's first group.
            Browser b = new Browser();
            b.LogIn(user, "pw");
            b.Get("pOutputCartable.aspx");
            b.PostRowLink(subject);
            b.Get(Regex.Match(b.Html, "window.open\\('([^']*)'").Groups[1].Value);
            return b;
        }

        [Fact]
        public void LetterheadsAreMadeRefusedWithoutTitleAndDeleted()
        {
            Browser b = new Browser();
            b.LogIn();
            b.Get("pSarbarg.aspx");
            // An empty title is refused. A titled letterhead opens WordContainer, whose page
            // points at UploadAction1.aspx, and that download must start with PK, the zip
            // signature a Word document carries.
            b.Click("btnNewSarbarg", "x", "txtDscr", "");
            Assert.Equal("عنوان سربرگ مشخص نشده", b.Message());
            string title = "سربرگ " + Unique();
            b.Click("btnNewSarbarg", "x", "txtDscr", title);
            Assert.Contains("window.open('WordContainer.aspx'", b.Html);
            string editor = System.Text.Encoding.UTF8.GetString(b.GetBytes("WordContainer.aspx"));
            Assert.Contains("/UploadAction1.aspx\"", editor);
            byte[] paper = b.GetBytes("UploadAction1.aspx");
            Assert.Equal("PK", System.Text.Encoding.ASCII.GetString(paper, 0, 2));

            // Saving stores the paper. Its UserPaper row is found by the title, and its Paper
            // bytes must be exactly as long as the download.
            b.Click("btnSave", "x", "txtDscr", title);
            Assert.Equal("ثبت شد", b.Message());
            string serial = Db("select Serial from UserPaper where Dscr = N'" + title + "'").ToString();
            Assert.Equal(paper.Length, ((byte[])Db("select Paper from UserPaper where Serial = " + serial)).Length);

            // Selecting the serial in lstSarbarg loads the title back, and btnDel then removes the
            // row.
            b.Post(new Dictionary<string, string> { { "__EVENTTARGET", Browser.Content("lstSarbarg") }, { Browser.Content("lstSarbarg"), serial } });
            Assert.Equal(title, b.Value("txtDscr"));
            b.Click("btnDel", "x");
            Assert.Equal("حذف شد", b.Message());
            Assert.Equal(0, Db("select count(*) from UserPaper where Serial = " + serial));
        }

        [Fact]
        public void TheSignerSavesAttachesAndSignsTheLetter()
        {
            string signer = "v" + Unique();
            string code = Browser.CreateUser(signer, "pw", "VY");
            Browser admin = new Browser();
            admin.LogIn();
            string paper = admin.NewLetterhead("سربرگ " + signer);
            string subject = "امضا " + signer;
            // The route text 'step|code;' gives the new user a single sign step; the admin's
            // compose then reports the letter saved and sent.
            admin.ComposeLetter(paper, subject, "امضا|" + code + ";", "btnSave");
            Assert.Equal("نامه مورد نظر  ثبت و ارسال شد!", admin.Message());
            string where = " where MOZOU = N'" + subject + "'";

            Browser b = OpenToSign(signer, subject);
            Assert.Contains("WordContainerCustom.aspx", b.Url);
            // btnChange is posted before the editor saves. The saved Docx must leave one
            // SharhErjaOutput entry starting with the text-contents wording, and a Matn body
            // exactly as long as the Docx bytes.
            b.Post(new Dictionary<string, string> { { "btnChange", "x" } });
            b.SaveFromEditor("WordContainerCustom.aspx", Browser.Docx("@Shomare متن تازه"));
            Assert.Equal(1, Db("select count(*) from SharhErjaOutput s, Output o" + where + " and s.type_code = o.TYPE_CODE and s.type_date = o.TYPE_DATE and s.type_time = o.TYPE_TIME and s.sharherja like N'محتویات متن%'"));
            // where.Replace splices the join in front of the subject filter: " where MOZOU = N'x'"
            // becomes " where m.type_code = o.TYPE_CODE and ... and MOZOU = N'x'".
            Assert.Equal(Browser.Docx("@Shomare متن تازه").Length, ((byte[])Db("select m.matn from Matn m, Output o" + where.Replace("where", "where m.type_code = o.TYPE_CODE and m.type_date = o.TYPE_DATE and m.type_time = o.TYPE_TIME and"))).Length);

            // After the upload, deleting with nothing selected is refused. The attachment's ID is
            // then read from FileOutputAttach and posted as the lstAttach choice, which removes
            // its row.
            b.PostFile(new Dictionary<string, string> { { "btnAttach", "x" } }, "FilePayvast", "a.txt", new byte[] { 1, 2 });
            Assert.Contains("alert(\"الحاق شد\")", b.Html);
            b.Post(new Dictionary<string, string> { { "btnDel", "x" } });
            Assert.Contains("alert(\"هیچ موردی انتخاب نشده است\")", b.Html);
            string attach = Db("select a.FileOutputAttachID from FileOutputAttach a, Output o" + where + " and a.Type_Code = o.TYPE_CODE and a.Type_Date = o.TYPE_DATE and a.Type_Time = o.TYPE_TIME").ToString();
            b.Post(new Dictionary<string, string> { { "lstAttach", attach }, { "btnDel", "x" } });
            Assert.Contains("alert(\"حذف شد\")", b.Html);
            Assert.Equal(0, Db("select count(*) from FileOutputAttach where FileOutputAttachID = " + attach));

            // Signing closes the window, sets EMZA to 1, and makes the cartable report the
            // signature.
            b.Post(new Dictionary<string, string> { { "btnSign", "x" } });
            Assert.Equal("1", b.Value("hdnClosePage"));
            Assert.Equal(1, Db("select EMZA from Output" + where));
            b.Get("pOutputCartable.aspx");
            Assert.Equal("نامه مورد نظر امضا شد", b.Message());
        }

        [Fact]
        public void TheSignWindowShowsEveryReceiverWhole()
        {
            string signer = "w" + Unique();
            string code = Browser.CreateUser(signer, "pw", "VY");
            Browser admin = new Browser();
            admin.LogIn();
            string subject = "گیرندگان " + signer;
            // The last argument passes two receivers, one 'name|…|…;' entry each.
            admin.ComposeLetter(admin.NewLetterhead("سربرگ " + signer), subject, "امضا|" + code + ";", "btnSave", "وزارت صنعت|1|0;کاربر ارشد|0|1;");
            Browser b = OpenToSign(signer, subject);
            // UploadAction.aspx returns the letter as a Word zip, and word/document.xml holds its
            // body. Every XML tag is replaced with a space, so finding a whole receiver name
            // followed by a space shows the name was not cut short.
            using (System.IO.Compression.ZipArchive zip = new System.IO.Compression.ZipArchive(new System.IO.MemoryStream(b.GetBytes("UploadAction.aspx"))))
            using (System.IO.StreamReader reader = new System.IO.StreamReader(zip.GetEntry("word/document.xml").Open()))
            {
                string text = Regex.Replace(reader.ReadToEnd(), "<[^>]+>", " ");
                Assert.Contains("وزارت صنعت ", text);
                Assert.Contains("کاربر ارشد ", text);
            }
        }

        [Fact]
        public void TheInitialerInitialsAndTheSignerReturnsTheLetterToItsTypist()
        {
            string first = "i" + Unique();
            string firstCode = Browser.CreateUser(first, "pw", "Y");
            string signer = "s" + Unique();
            string signerCode = Browser.CreateUser(signer, "pw", "VY");
            Browser admin = new Browser();
            admin.LogIn();
            string paper = admin.NewLetterhead("سربرگ " + signer);
            string subject = "برگشت " + signer;
            // The route lists the initial step before the sign step, and the test initials through
            // the first user before the signer opens the letter.
            admin.ComposeLetter(paper, subject, "پاراف|" + firstCode + ";امضا|" + signerCode + ";", "btnSave");

            Browser b = OpenToSign(first, subject);
            b.Post(new Dictionary<string, string> { { "btnSign", "x" } });
            b.Get("pOutputCartable.aspx");
            Assert.Equal("نامه مورد نظر پاراف شد", b.Message());

            b = OpenToSign(signer, subject);
            // Returning with no receiver chosen is refused. With receiver 0 and an order, the
            // letter gets ESLAHI set, and the admin's unfinished list filtered on ESLAHI='1' shows
            // it under the corrections caption.
            b.Post(new Dictionary<string, string> { { "btnReturn", "x" } });
            Assert.Contains("alert(\"خطا ! ارجاع شونده انتخاب نشده است  \")", b.Html);
            b.Post(new Dictionary<string, string> { { "cmdReciver", "0" }, { "txtOrder", "اصلاح شود" }, { "btnReturn", "x" } });
            Assert.Equal(true, Db("select ESLAHI from Output where MOZOU = N'" + subject + "'"));
            admin.Get("NotFinished.aspx?ID=ESLAHI='1'");
            Assert.Contains("<caption>تایپ نامه های اصلاحی</caption>", admin.Html);
            Assert.NotNull(admin.Row(subject));
        }

        [Fact]
        public void AnIncomingReplyMarksTheSignedLetterWhichItsSignerSeesReadsAndClears()
        {
            string signer = "p" + Unique();
            string code = Browser.CreateUser(signer, "pw", "VY");
            Browser admin = new Browser();
            admin.LogIn();
            string subject = "پاسخ " + signer;
            admin.ComposeLetter(admin.NewLetterhead("سربرگ " + signer), subject, "امضا|" + code + ";", "btnSave");
            // The signer signs first, so the reply below is tied to a signed letter.
            OpenToSign(signer, subject).Post(new Dictionary<string, string> { { "btnSign", "x" } });
            string where = " where MOZOU = N'" + subject + "'";
            // Numbering a signed letter is a secretariat step that is not in this tree: it gets a number
            // the secretariat's "شماره آزاد" (039) reserves, set here directly.
            admin.Get("DabirAadi.aspx");
            admin.Click("btnFreeNo", "x");
            string number = Regex.Match(admin.Message(), "شماره آزاد (\\d+)ثبت شد").Groups[1].Value;
            Db("update Output set SHOM_SABT = '" + number + "', SABT_DATE = TYPE_DATE" + where);
            // The stored SABT_DATE is split on '/' into the year, month and day fields of the
            // reply's reference.
            string[] date = Db("select SABT_DATE from Output" + where).ToString().Split('/');

            admin.Get("pInputForm.aspx");
            admin.Upload("SabteVarede.aspx", "page", "page.jpg", Browser.ScannedPage());
            // btnAddAtfi adds the signed letter's number and date as the letter this incoming one
            // answers, before the save posts the rest.
            admin.Click("btnAddAtfi", "x", "txtShomAtfi", number, "txtAtfiYear", date[0], "txtAtfiMonth", date[1], "txtAtfiDay", date[2]);
            admin.Click("btnSave", "x", "txtInpSenderOrganization", "پاسخ دهنده", "txtSubject", "پاسخ به " + number, "lstKarbarViewState", "کاربر ارشد|0;");
            Assert.Matches("با شماره < \\d+ >ثبت شد", admin.Message());
            // Saving the reply must leave ResponseFlag at 3 on the signed letter.
            Assert.Equal(3, Convert.ToInt32(Db("select ResponseFlag from Output" + where)));

            Browser b = new Browser();
            b.LogIn(signer, "pw");
            b.Get("OutgoingResponse.aspx");
            Assert.Contains(">پاسخ داده شده<", b.Row(number));
            // Deleting with nothing ticked is refused, and posting the row link sets MailRead.
            b.Click("btnDelPaygiri", "x");
            Assert.Equal("موردی انتخاب نشده", b.Message());
            b.PostRowLink(number);
            Assert.Equal(true, Db("select MailRead from Output" + where));
            // The row's checkbox name comes from RowControl with Browser.Content("") removed, so
            // the bare control name is posted. Ticking it clears the follow-up, drops ResponseFlag
            // to 0, and the row stays gone after a reload.
            b.Click("btnDelPaygiri", "x", b.RowControl(number, "chkSelect").Replace(Browser.Content(""), ""), "on");
            Assert.Equal("پیگیری یا پیگیریهای مورد نظر حذف شد", b.Message());
            Assert.Null(b.Row(number));
            Assert.Equal(0, Convert.ToInt32(Db("select ResponseFlag from Output" + where)));
            b.Get("OutgoingResponse.aspx");
            Assert.Null(b.Row(number));
        }

        [Fact]
        public void TheShowPageRendersTheViewerWithOrWithoutToolbars()
        {
            Browser b = new Browser();
            b.LogIn();
            // The ID's parts choose the rendering: nobuild|print gives toolbars and a post target
            // ending in UploadAction.aspx, while build|show|x gives no toolbars.
            b.Get("WordContainerCustomShow1.aspx?ID=nobuild|print");
            Assert.Contains("<param name='Toolbars' value='1' />", b.Html);
            Assert.EndsWith("/UploadAction.aspx", b.Value("hdnHttpPost"));
            b.Get("WordContainerCustomShow1.aspx?ID=build|show|x");
            Assert.Contains("<param name='Toolbars' value='0' />", b.Html);
        }
    }
}
