/*
 * Sends registered outgoing letters to mail servers on the local machine and takes ECE letters
 * back in. The helpers run in a fixed order. MailSettings points the system's send and receive
 * settings at local SMTP and POP3 or IMAP ports. RegisterToOrganisation creates an organisation
 * with the local address, or uses a given receiver, and registers a letter, leaving
 * pPrintAndSendLetter open on it. Send pushes that letter through WordContainerOutPrint as TIFF or
 * ECE, NewestMail reads the last file dropped in the Maildir, and Receive pulls a received ECE
 * letter into pInputForm. Other tests check the file viewers and how print and send refuse bad
 * input.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Xunit;
using static Web.Tests.Browser;

namespace Web.Tests
{
    /// <summary>Printing and sending a registered outgoing letter (018, 030) by e-mail and ECE, and the ECE intake of incoming letters (015).</summary>
    public class OutgoingSendingTests
    {
        static OutgoingSendingTests()
        {
            Browser.EnsureSecretariat();
            Browser.GrantAdmin("ABCY");
        }

        /// <summary>
        /// DATA_DIR is used when set. Otherwise the path climbs four levels up from the test
        /// assembly's folder into .data/db, and mail/Maildir is appended to either base.
        /// </summary>
        static readonly string Maildir = Path.Combine(Environment.GetEnvironmentVariable("DATA_DIR")
            ?? Path.Combine(Path.GetDirectoryName(typeof(Browser).Assembly.Location), "..", "..", "..", "..", ".data", "db"), "mail", "Maildir");

        /// <summary>Points the mail settings (022) at this machine's mail servers, receiving by the protocol given.</summary>
        static void MailSettings(Browser b, string protocol)
        {
            b.Get("pSystemSetting.aspx");
            // When SMTP_PORT or POP3_PORT is unset, the ports default to 2525 and 1110. Both
            // directions use no authentication and plain interaction, and only the receive
            // protocol varies between tests.
            b.Click("btnTaeed", "x", "txtSend_HostName", "127.0.0.1", "txtSendPortNumber", Environment.GetEnvironmentVariable("SMTP_PORT") ?? "2525",
                "txtSendEmailAdd", "dabir@localhost", "txtSendEmailPass", "dabir", "cmbSendAuthentication", "None", "cmbSendIntractionType", "Plain",
                "txtRecvHostName", "127.0.0.1", "txtRecvPortNumber", Environment.GetEnvironmentVariable("POP3_PORT") ?? "1110", "txtRecvEmailAdd", "dabir@localhost",
                "txtRecvEmailPass", "dabir", "cmbRecvAuthentication", "None", "cmbRecvIntractionType", "Plain", "cmbRecvProtocol", protocol);
            Assert.Equal("ثبت شد", b.Message());
        }

        /// <summary>Registers a letter (with an attached file unless told) to an organisation (051) with this machine's address, or to the receiver given, in DabirAadi; pPrintAndSendLetter is open on it. Returns its number.</summary>
        static string RegisterToOrganisation(Browser b, string subject, string receiver = null, bool attach = true)
        {
            // Each call creates a fresh signer, whose code fills txtKarbarCode.
            string signer = Browser.CreateUser("e" + Unique(), "pw", "V");
            if (receiver == null)
            {
                b.Get("OrgDef.aspx");
                b.Click("btnTaeed", "x", "txtCode", "", "txtName", "سازمان " + subject, "txtEmail", "dabir@localhost");
                // The receiver entry is "name|code|0;", with the organisation's code read back
                // from j_sazman by its unique name.
                receiver = "سازمان " + subject + "|" + Browser.Scalar(Browser.Database, "select code from j_sazman where sazman = N'سازمان " + subject + "'") + "|0;";
            }
            b.NewOutgoingLetter(subject);
            if (attach)
            {
                b.PostFile(new Dictionary<string, string> { { Browser.Content("btnAttach"), "x" } }, Browser.Content("FilePayvast"), "attached.txt", System.Text.Encoding.UTF8.GetBytes("پیوست " + subject));
                Assert.Equal("الحاق شد", b.Message());
            }
            b.Click("btnUplod", "x", "txtKarbarCode", signer, "txtSubject", subject, "txtKeyword", "ece", "lstReciveViewState", receiver);
            // The number is taken from the end of the URL of the page it lands on. The match is
            // empty if the registration did not land there, which the next assertion catches.
            string number = Regex.Match(b.Url, "pPrintAndSendLetter.aspx\\?ID=(\\d+)$").Groups[1].Value;
            Assert.NotEqual("", number);
            // The attachment is listed exactly when one was added.
            Assert.Equal(attach, b.Html.Contains("attached.txt"));
            return number;
        }

        /// <summary>Sends the letter open in pPrintAndSendLetter, with its attachment if any, to its checked first receiver through WordContainerOutPrint, as TIFF (1) or ECE (2).</summary>
        static void Send(Browser b, string sendType)
        {
            // A browser sends the attachment's box only where the letter has one.
            b.Click("btnSend_ECE", "x", "lstGirande$0", Box(b, "lstGirande$0"), b.Html.Contains("chkListAttached$0") ? "chkListAttached$0" : "x", Box(b, "chkListAttached$0"));
            // If the page does not point to the print window, the page's message becomes the
            // assertion text.
            Assert.True(b.Html.Contains("WordContainerOutPrint.aspx?ID=email|pPrintAndSendLetter"), b.Message());
            b.Get("WordContainerOutPrint.aspx?ID=email|pPrintAndSendLetter");
            b.Post(new Dictionary<string, string> { { "btnSend_ECE", "x" }, { "rdoList_SendType", sendType } });
            Assert.True(b.Html.Contains("ارسال ایمیل با موفقیت انجام شد"), b.Html);
        }

        /// <summary>The value a browser sends for the check box when it is checked.</summary>
        static string Box(Browser b, string name)
        {
            // The field name goes through Content and is escaped before it is matched. An empty
            // string comes back when no input with that name is rendered.
            return Regex.Match(b.Html, "name=\"" + Regex.Escape(Browser.Content(name)) + "\" value=\"([^\"]*)\"").Groups[1].Value;
        }

        static string NewestMail()
        {
            // The newest file by last write time is read. With an empty "new" folder, Last throws,
            // which fails the test.
            return File.ReadAllText(new DirectoryInfo(Path.Combine(Maildir, "new")).GetFiles().OrderBy(f => f.LastWriteTimeUtc).Last().FullName);
        }

        /// <summary>Runs the ECE intake from pInputForm, picks the letter of the subject and brings it into the form.</summary>
        static void Receive(Browser b, string subject)
        {
            b.Get("pInputForm.aspx");
            Assert.Contains("ReceiveECE.aspx", b.Html);
            b.Get("ReceiveECE.aspx");
            // The option whose text ends with the subject is chosen. Its value is the id posted
            // back to select it.
            Match item = Regex.Match(b.Html, "<option value=\"(\\d+)\">[^<]*" + subject + "</option>");
            Assert.True(item.Success, b.Html);
            b.Post(new Dictionary<string, string> { { "lstReceived", item.Groups[1].Value }, { "btnSelect", "x" } });
            // ReceiveECE answers with a script that makes the opener post back. The test replays
            // that postback by reloading pInputForm and posting btnReceiveECE with the argument
            // "true".
            Assert.Contains("window.opener.__doPostBack('btnReceiveECE', 'true')", b.Html);
            b.Get("pInputForm.aspx");
            b.Post(new Dictionary<string, string> { { "__EVENTTARGET", "btnReceiveECE" }, { "__EVENTARGUMENT", "true" } });
        }

        [Fact]
        public void ARegisteredLetterIsSentByEceAndReceivedBackByPop3()
        {
            Browser b = new Browser();
            b.LogIn();
            MailSettings(b, "POP3");
            string subject = "ECE " + Unique();
            string number = RegisterToOrganisation(b, subject);
            // The registration message quotes the same number that the URL carries.
            Assert.Equal("با شماره <" + number + ">ثبت شد", b.Message());
            // Printing with the first receiver checked leads to the print window.
            b.Click("btnPrint", "x", "lstGirande$0", Box(b, "lstGirande$0"));
            Assert.Contains("WordContainerOutPrint.aspx?ID=print|pPrintAndSendLetter", b.Html);
            b.Get("WordContainerOutPrint.aspx?ID=print|pPrintAndSendLetter");
            b.Post(new Dictionary<string, string> { { "btnChange", "x" } });
            byte[] text = Browser.Docx("@Shomare متن چاپی @Emza");
            b.SaveFromEditor("WordContainerOutPrint.aspx", text);
            // Saving from the print editor stores the new text in Matn and writes one
            // SharhErjaOutput entry whose noErja is "اصلاح".
            Assert.Equal(text.Length, ((byte[])Browser.Scalar(Browser.Database, "select m.matn from Matn m, Output o where o.SHOM_SABT = '" + number + "' and m.type_code = o.TYPE_CODE and m.type_date = o.TYPE_DATE and m.type_time = o.TYPE_TIME")).Length);
            Assert.Equal(1, Convert.ToInt32(Browser.Scalar(Browser.Database, "select count(*) from SharhErjaOutput s, Output o where o.SHOM_SABT = '" + number + "' and s.type_code = o.TYPE_CODE and s.type_date = o.TYPE_DATE and s.type_time = o.TYPE_TIME and s.noErja = N'اصلاح'")));
            b.Get("pPrintAndSendLetter.aspx?ID=" + number);

            Send(b, "2");
            // After an ECE send, the letter's SendStatus is 5.
            Assert.Equal(5, Convert.ToInt32(Browser.Scalar(Browser.Database, "select SendStatus from Output where SHOM_SABT = '" + number + "'")));
            string mail = NewestMail();
            // The sent mail carries the X-ECE_SEND header and an ECE.xml attachment, the same two
            // marks the hand-built mail below uses.
            Assert.Contains("X-ECE_SEND: 1.01", mail);
            Assert.Contains("ECE.xml", mail);

            Receive(b, subject);
            // The received letter's mail number is the sender's registration number, and its
            // subject comes over unchanged.
            Assert.Equal(number, b.Value("txtShomMail"));
            Assert.Equal(subject, b.Value("txtSubject"));
            b.Click("btnSave", "x", "txtInpSenderOrganization", "سازمان " + subject, "lstKarbarViewState", "کاربر ارشد|0;");
            Assert.Matches("با شماره < \\d+ >ثبت شد", b.Message());
            // After registering, no row in Received_ECE ends with the subject, so the letter is no
            // longer waiting in the intake.
            Assert.Equal(0, Browser.Scalar("CommonPDabir", "select count(*) from Received_ECE where eSubject like N'%" + subject + "'"));
        }

        [Fact]
        public void ALetterIsSentAsAnImageAndAnEceLetterIsReadByImap()
        {
            Browser b = new Browser();
            b.LogIn();
            MailSettings(b, "IMAP");
            string subject = "TIFF " + Unique();
            RegisterToOrganisation(b, subject);
            Send(b, "1");
            // The TIFF send attaches a file whose name contains "f_.tiff".
            Assert.Contains("f_.tiff", NewestMail());

            subject = "IMAP " + Unique();
            // The second letter has no attachment, so Send takes the path without
            // chkListAttached$0.
            string number = RegisterToOrganisation(b, subject, null, false);
            Send(b, "2");
            Receive(b, subject);
            Assert.Equal(number, b.Value("txtShomMail"));
            b.Click("btnSave", "x", "txtInpSenderOrganization", "سازمان " + subject, "lstKarbarViewState", "کاربر ارشد|0;");
            string registered = b.RegisteredNumber();
            Assert.NotEqual("", registered);
            // The stored page is the sent letter's TIFF page, made a 1000x750 JPEG.
            byte[] zip = (byte[])Browser.Scalar(Browser.Database, "select ImgName from MailInput where SHOM_SABT = '" + registered + "'");
            using (System.IO.Compression.ZipArchive pages = new System.IO.Compression.ZipArchive(new MemoryStream(zip)))
            using (System.Drawing.Image page = System.Drawing.Image.FromStream(pages.Entries[0].Open()))
                Assert.Equal(1000, page.Width);
        }

        [Fact]
        public void AnEceLetterWhosePageIsAWordDocumentRegistersWithItsPage()
        {
            Browser b = new Browser();
            b.LogIn();
            MailSettings(b, "IMAP");
            string subject = "WORD " + Unique();
            // The ECE document is built by hand. It has a sender, a letter number, the current
            // time in the local culture's format, the subject and one base64 docx origin.
            string xml = "<?xml version=\"1.0\" encoding=\"utf-8\"?><Letter><Sender Organization=\"سازمان ورد\" Code=\"7\" /><LetterNo>555</LetterNo><LetterDateTime ShowAs=\"gregorian\">"
                + DateTime.Now + "</LetterDateTime><Subject>" + subject + "</Subject><Origins><Origin ContentType=\"application/msword\" Extension=\"docx\">"
                + Convert.ToBase64String(Browser.Docx("متن ورد")) + "</Origin></Origins></Letter>";
            using (System.Net.Mail.MailMessage mail = new System.Net.Mail.MailMessage("other@localhost", "dabir@localhost", subject, "ece"))
            using (System.Net.Mail.SmtpClient smtp = new System.Net.Mail.SmtpClient("127.0.0.1", int.Parse(Environment.GetEnvironmentVariable("SMTP_PORT") ?? "2525")))
            {
                // This header and the ECE.xml attachment mark the mail as ECE for the intake.
                mail.Headers.Add("X-ECE_SEND", "1.01");
                mail.Attachments.Add(new System.Net.Mail.Attachment(new MemoryStream(System.Text.Encoding.UTF8.GetBytes(xml)), "ECE.xml"));
                smtp.Send(mail);
            }
            Receive(b, subject);
            b.Click("btnSave", "x", "lstKarbarViewState", "کاربر ارشد|0;");
            string registered = b.RegisteredNumber();
            Assert.NotEqual("", registered);
            // A letter whose origin is a docx is stored with the FileName "zipjpgs".
            Assert.Equal("zipjpgs", Browser.Scalar(Browser.Database, "select FileName from MailInput where SHOM_SABT = '" + registered + "'"));
        }

        [Fact]
        public void AnAttachmentIsShownByTheFileViewers()
        {
            Browser b = new Browser();
            b.LogIn();
            b.NewOutgoingLetter("پیوست " + Unique());
            byte[] content = System.Text.Encoding.UTF8.GetBytes("متن پیوست");
            b.PostFile(new Dictionary<string, string> { { Browser.Content("btnAttach"), "x" } }, Browser.Content("FilePayvast"), "shown.txt", content);
            // The attachment list option of value "1" is shown, and the page points to pFileViewer
            // with the file name.
            b.Click("btnShowAttach", "x", "lstAttach", "1");
            Assert.Contains("pFileViewer.aspx?ID=shown.txt", b.Html);
            // pFileViewer returns the attached bytes unchanged.
            Assert.Equal(content, b.GetBytes("pFileViewer.aspx?ID=shown.txt"));
            b.Get("fileviewer.aspx");
            // fileviewer.aspx's View button returns the same text as the response body.
            Assert.Equal("متن پیوست", b.Post(new Dictionary<string, string> { { "Button1", "View" } }));
        }

        [Fact]
        public void PrintAndSendRefuseAMissingLetterReceiverOrAddress()
        {
            Browser b = new Browser();
            b.LogIn();
            b.Get("pPrintAndSendLetter.aspx");
            // A search with no number is refused. A number with no letter, 987654, gives a message
            // and the not-found text.
            b.Click("btnSearch.x", "1", "btnSearch.y", "1", "txtShom_Sabt", "");
            Assert.Equal("شماره ثبت وارد نشده است", b.Message());
            b.Click("btnSearch.x", "1", "btnSearch.y", "1", "txtShom_Sabt", "987654");
            Assert.NotNull(b.Message());
            Assert.Contains("نامه مورد نظر وجود ندارد", b.Html);

            // Because a receiver is given, no organisation is created, and this receiver has no
            // mail address.
            string number = RegisterToOrganisation(b, "بی نشانی " + Unique(), "کاربر ارشد|0|1;");
            b.Click("btnPrint", "x");
            // Printing with no receiver checked is refused.
            Assert.Equal("هیچ گیرنده و یا رونوشتی انتخاب نشده است", b.Message());
            b.Click("btnSend_ECE", "x", "lstGirande$0", Box(b, "lstGirande$0"));
            // Sending with the receiver checked fails because no checked receiver has a mail
            // address.
            Assert.Equal("هیچیک از گیرنده ها و یا رونوشتها آدرس ایمیل ندارد", b.Message());
        }
    }
}
