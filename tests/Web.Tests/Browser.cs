using System;
using System.Collections.Generic;
using System.Net;
using System.Data.SqlClient;
using System.Net.Http;
using System.Text.RegularExpressions;
using Xunit;

// The tests share one secretariat and make users and letters through its pages (next code = max + 1),
// so they run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Web.Tests
{
    /// <summary>
    /// A browser-like client of the running site (WEB_URL, started by run.sh): keeps the session
    /// cookie, follows redirects and posts forms back with their hidden fields.
    /// </summary>
    public class Browser
    {
        public static readonly string Site = Environment.GetEnvironmentVariable("WEB_URL") ?? "http://127.0.0.1:8080/";
        public static readonly string DbServer = Environment.GetEnvironmentVariable("DB_SERVER") ?? "127.0.0.1,14330";
        readonly HttpClient client = new HttpClient(new HttpClientHandler { CookieContainer = new CookieContainer() });

        public string Url { get; private set; }
        public string Html { get; private set; }

        public string Get(string page)
        {
            return Read(client.GetAsync(Site + page).Result);
        }

        public byte[] GetBytes(string page)
        {
            return client.GetByteArrayAsync(Site + page).Result;
        }

        /// <summary>Posts just the given fields to a page, as the pages' scripts do.</summary>
        public string Post(string page, Dictionary<string, string> fields)
        {
            return Read(client.PostAsync(Site + page, new FormUrlEncodedContent(fields)).Result);
        }

        /// <summary>Posts the current page's form to its own address, as a browser fills it, with the given fields added (null: left out, as an unchecked box).</summary>
        public string Post(Dictionary<string, string> fields)
        {
            Dictionary<string, string> form = Form();
            foreach (KeyValuePair<string, string> f in fields)
                if (f.Value == null) form.Remove(f.Key); else form[f.Key] = f.Value;
            return Read(client.PostAsync(Url, new FormUrlEncodedContent(form)).Result);
        }

        /// <summary>Posts the form as multipart/form-data, with one file in the given file input.</summary>
        public string PostFile(Dictionary<string, string> fields, string fileField, string fileName, byte[] content)
        {
            MultipartFormDataContent multipart = new MultipartFormDataContent();
            Dictionary<string, string> form = Form();
            foreach (KeyValuePair<string, string> f in fields) form[f.Key] = f.Value;
            foreach (KeyValuePair<string, string> f in form) multipart.Add(new StringContent(f.Value), f.Key);
            multipart.Add(new ByteArrayContent(content), fileField, fileName);
            return Read(client.PostAsync(Url, multipart).Result);
        }

        /// <summary>Posts one file to a page, as the scanner control of the browser does; the current page stays.</summary>
        public string Upload(string page, string field, string fileName, byte[] content)
        {
            MultipartFormDataContent multipart = new MultipartFormDataContent();
            multipart.Add(new ByteArrayContent(content), field, fileName);
            return client.PostAsync(Site + page, multipart).Result.Content.ReadAsStringAsync().Result;
        }

        /// <summary>A small page image (JPEG).</summary>
        public static byte[] ScannedPage()
        {
            using (System.Drawing.Bitmap bitmap = new System.Drawing.Bitmap(120, 160))
            using (System.IO.MemoryStream jpeg = new System.IO.MemoryStream())
            {
                using (System.Drawing.Graphics g = System.Drawing.Graphics.FromImage(bitmap)) g.Clear(System.Drawing.Color.White);
                bitmap.Save(jpeg, System.Drawing.Imaging.ImageFormat.Jpeg);
                return jpeg.ToArray();
            }
        }

        /// <summary>Registers an incoming letter to the admin (or the receivers given, "name|code;" each) through pInputForm, with a scanned page; returns its number.</summary>
        public string RegisterLetter(string sender, string subject, string receivers = "کاربر ارشد|0;")
        {
            Get("pInputForm.aspx");
            Upload("SabteVarede.aspx", "page", "page.jpg", ScannedPage());
            Click("btnSave", "x", "txtInpSenderOrganization", sender, "txtShomMail", "100", "txtSubject", subject, "lstKarbarViewState", receivers);
            string number = RegisteredNumber();
            Assert.True(number != "", Message());
            return number;
        }

        /// <summary>The number that the message of pInputForm's save gives a registered letter, or "".</summary>
        public string RegisteredNumber()
        {
            return Regex.Match(Message() ?? "", "با شماره < (\\d+) >ثبت شد").Groups[1].Value;
        }

        /// <summary>The grid row that shows the text, or whose first number is the letter's number (in Persian or Latin
        /// digits), or null: a later cell, such as a received letter's sender number, may hold another letter's number.</summary>
        public string Row(string number)
        {
            foreach (Match row in Regex.Matches(Html, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline))
            {
                string shown = Regex.IsMatch(number, "^[0-9]+$") ? Regex.Match(row.Value, ">[0-9۰-۹]+<").Value : row.Value;
                if (shown.Contains(">" + Automation.GlUtils.Num2Farsi(number) + "<") || shown.Contains(">" + number + "<")) return row.Value;
            }
            return null;
        }

        /// <summary>The name of a control (e.g. its check box) in the grid row of the letter, or null.</summary>
        public string RowControl(string number, string control)
        {
            string row = Row(number);
            return row == null ? null : Regex.Match(row, "name=\"([^\"]*\\$" + Regex.Escape(control) + ")\"").Groups[1].Value;
        }

        /// <summary>Clicks the first link button of the letter's grid row (raising the grid's ItemCommand).</summary>
        public string PostRowLink(string number)
        {
            Match link = Regex.Match(Row(number) ?? "", "__doPostBack\\(&#39;([^&]+)&#39;");
            Assert.True(link.Success, "no row for " + number);
            return Post(new Dictionary<string, string> { { "__EVENTTARGET", link.Groups[1].Value } });
        }

        /// <summary>Opens the letter from the user's incoming cartable, as its row's button does, in InputViewerErja.aspx.</summary>
        public string OpenFromCartable(string number)
        {
            Get("pInputCartable.aspx");
            string open = RowControl(number, "ctl00");
            Assert.False(string.IsNullOrEmpty(open), "no row for " + number);
            Post(new Dictionary<string, string> { { open + ".x", "1" }, { open + ".y", "1" } });
            return Get("InputViewerErja.aspx?ID=erja");
        }

        /// <summary>Follows a link that posts the page back (a tree node, a list): the one whose text is given.</summary>
        public string PostBackLink(string text)
        {
            Match m = Regex.Match(Html, "__doPostBack\\(&#39;([^&]+)&#39;,&#39;([^&]*)&#39;\\)\">" + Regex.Escape(text) + "</a>");
            Assert.True(m.Success, "no link " + text);
            return Post(new Dictionary<string, string> { { "__EVENTTARGET", m.Groups[1].Value }, { "__EVENTARGUMENT", m.Groups[2].Value } });
        }

        /// <summary>The fields a browser would send: inputs, checked boxes, selected options, text areas.</summary>
        public Dictionary<string, string> Form()
        {
            Dictionary<string, string> form = new Dictionary<string, string>();
            foreach (Match tag in Regex.Matches(Html, "<input[^>]*>"))
            {
                string type = (Attribute(tag.Value, "type") ?? "text").ToLowerInvariant(), name = Attribute(tag.Value, "name");
                if (name == null || tag.Value.Contains("disabled") || type == "submit" || type == "button" || type == "image" || type == "file") continue;
                if ((type == "checkbox" || type == "radio") && !tag.Value.Contains("checked")) continue;
                form[name] = Attribute(tag.Value, "value") ?? (type == "checkbox" || type == "radio" ? "on" : "");
            }
            foreach (Match select in Regex.Matches(Html, "<select([^>]*)name=\"([^\"]+)\"([^>]*)>(.*?)</select>", RegexOptions.Singleline))
            {
                string name = WebUtility.HtmlDecode(select.Groups[2].Value);
                MatchCollection options = Regex.Matches(select.Groups[4].Value, "<option[^>]*>");
                foreach (Match option in options)
                    if (option.Value.Contains("selected")) form[name] = Attribute(option.Value, "value");
                // A drop-down list (not a list box) always sends a value: the first option's when none is selected.
                string attributes = select.Groups[1].Value + select.Groups[3].Value;
                if (!form.ContainsKey(name) && options.Count > 0 && !attributes.Contains("multiple") && !Regex.IsMatch(attributes, "size=\"([2-9]|\\d\\d)"))
                    form[name] = Attribute(options[0].Value, "value");
            }
            foreach (Match area in Regex.Matches(Html, "<textarea[^>]*name=\"([^\"]+)\"[^>]*>(.*?)</textarea>", RegexOptions.Singleline))
                form[WebUtility.HtmlDecode(area.Groups[1].Value)] = WebUtility.HtmlDecode(area.Groups[2].Value);
            return form;
        }

        static string Attribute(string tag, string name)
        {
            Match m = Regex.Match(tag, "\\b" + name + "=\"([^\"]*)\"");
            return m.Success ? WebUtility.HtmlDecode(m.Groups[1].Value) : null;
        }

        string Read(HttpResponseMessage response)
        {
            Url = response.RequestMessage.RequestUri.ToString();
            Html = response.Content.ReadAsStringAsync().Result;
            return Html;
        }

        /// <summary>The name ASP.NET gives a control of a page on MasterPage_User.</summary>
        public static string Content(string id)
        {
            return "ctl00$ContentPlaceHolder1$" + id;
        }

        /// <summary>Posts the form with the given controls of the page's content (by ID) set, the first one usually a button.</summary>
        public string Click(params string[] idsAndValues)
        {
            Dictionary<string, string> fields = new Dictionary<string, string>();
            for (int i = 0; i + 1 < idsAndValues.Length; i += 2) fields[Content(idsAndValues[i])] = idsAndValues[i + 1];
            return Post(fields);
        }

        /// <summary>The text of the message box (the master's RadNotification), or null.</summary>
        public string Message()
        {
            Match m = Regex.Match(Html, "<div id=\"ctl00_RadNotification1\"[^>]*>\\s*<b>[^<]*</b>([^<]*)</div>");
            return m.Success ? WebUtility.HtmlDecode(m.Groups[1].Value).Trim() : null;
        }

        /// <summary>The texts of a list's options.</summary>
        public List<string> Options(string id)
        {
            List<string> texts = new List<string>();
            Match select = Regex.Match(Html, "<select[^>]*id=\"[^\"]*" + id + "\"[^>]*>(.*?)</select>", RegexOptions.Singleline);
            foreach (Match option in Regex.Matches(select.Groups[1].Value, "<option[^>]*>([^<]*)</option>"))
                texts.Add(WebUtility.HtmlDecode(option.Groups[1].Value));
            return texts;
        }

        /// <summary>A value read from a database of the SQL Server stand-in.</summary>
        public static object Scalar(string database, string sql)
        {
            using (SqlConnection conn = new SqlConnection("uid=test;pwd=test;Initial Catalog=" + database + ";Data Source=" + DbServer))
            {
                conn.Open();
                return new SqlCommand(sql, conn).ExecuteScalar();
            }
        }

        /// <summary>A value read from the test secretariat's database.</summary>
        public static object Db(string sql)
        {
            return Scalar(Database, sql);
        }

        /// <summary>A part of a name that no earlier run used: the time to the millisecond.</summary>
        public static string Unique()
        {
            return DateTime.Now.ToString("HHmmssfff");
        }

        /// <summary>The value of an input of the current page.</summary>
        public string Value(string id)
        {
            Match m = Regex.Match(Html, "<input[^>]*id=\"(?:[^\"]*_)?" + id + "\"[^>]*>");
            Match v = Regex.Match(m.Value, "value=\"([^\"]*)\"");
            return WebUtility.HtmlDecode(v.Groups[1].Value);
        }

        static bool secretariatMade;

        /// <summary>Makes sure this year has a secretariat, through the setup page.</summary>
        public static void EnsureSecretariat()
        {
            lock (Site)
            {
                if (secretariatMade) return;
                Browser b = new Browser();
                b.Get("Management.aspx?ID=1");
                b.Post(new Dictionary<string, string> { { "btnDefineDabirkhane", "x" } });
                b.Post(new Dictionary<string, string> { { "txtName", "دبیرخانه آزمون" }, { "txtDatabaseName", "WEBTEST" }, { "btnSave", "x" } });
                secretariatMade = true;
            }
        }

        /// <summary>Defines an active user with the given access letters through UsersDef as the admin; returns his code.</summary>
        public static string CreateUser(string name, string password, string letters = "")
        {
            Browser b = new Browser();
            b.LogIn();
            b.Get("UsersDef.aspx");
            string code = b.Value("txtCode");
            if (letters.Contains("V"))
                b.PostFile(new Dictionary<string, string> { { Content("btnSignImgOk"), "x" } }, Content("File1"), "sign.jpg", ScannedPage());
            List<string> fields = new List<string> { "btnSave", "x", "txtName", name, "txtPass", password, "txtFull_NAme", "کاربر " + name };
            foreach (char letter in letters) fields.AddRange(new[] { "lstChkAccess$" + "ABCDEFGHIJKLMNOPQRSVXYZ".IndexOf(letter), "on" });
            b.Click(fields.ToArray());
            Assert.Equal("ثبت شد", b.Message());
            return code;
        }

        /// <summary>Checks more access letters for the setup's admin (user 0) in UsersDef.</summary>
        public static void GrantAdmin(string letters)
        {
            Browser b = new Browser();
            b.LogIn();
            b.Get("UsersDef.aspx");
            b.Click("btnLoad", "x", "txtKarbarViewState", "0");
            List<string> fields = new List<string> { "btnSave", "x" };
            foreach (char letter in letters) fields.AddRange(new[] { "lstChkAccess$" + "ABCDEFGHIJKLMNOPQRSVXYZ".IndexOf(letter), "on" });
            b.Click(fields.ToArray());
        }

        /// <summary>A .docx holding one paragraph of the text.</summary>
        public static byte[] Docx(string text)
        {
            using (System.IO.MemoryStream ms = new System.IO.MemoryStream())
            {
                using (System.IO.Compression.ZipArchive zip = new System.IO.Compression.ZipArchive(ms, System.IO.Compression.ZipArchiveMode.Create, true))
                {
                    string[,] parts = {
                        { "[Content_Types].xml", "<?xml version=\"1.0\" encoding=\"UTF-8\"?><Types xmlns=\"http://schemas.openxmlformats.org/package/2006/content-types\"><Default Extension=\"rels\" ContentType=\"application/vnd.openxmlformats-package.relationships+xml\"/><Default Extension=\"xml\" ContentType=\"application/xml\"/><Override PartName=\"/word/document.xml\" ContentType=\"application/vnd.openxmlformats-officedocument.wordprocessingml.document.main+xml\"/></Types>" },
                        { "_rels/.rels", "<?xml version=\"1.0\" encoding=\"UTF-8\"?><Relationships xmlns=\"http://schemas.openxmlformats.org/package/2006/relationships\"><Relationship Id=\"rId1\" Type=\"http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument\" Target=\"word/document.xml\"/></Relationships>" },
                        { "word/document.xml", "<?xml version=\"1.0\" encoding=\"UTF-8\"?><w:document xmlns:w=\"http://schemas.openxmlformats.org/wordprocessingml/2006/main\"><w:body><w:p><w:r><w:t>" + WebUtility.HtmlEncode(text) + "</w:t></w:r></w:p></w:body></w:document>" } };
                    for (int i = 0; i < parts.GetLength(0); i++)
                        using (System.IO.StreamWriter writer = new System.IO.StreamWriter(zip.CreateEntry(parts[i, 0]).Open()))
                            writer.Write(parts[i, 1]);
                }
                return ms.ToArray();
            }
        }

        /// <summary>Saves a document as the browser's Word editor does: a POST to the page with EDA_GETSTREAMDATA; the current page stays.</summary>
        public string SaveFromEditor(string page, byte[] docx)
        {
            MultipartFormDataContent multipart = new MultipartFormDataContent();
            multipart.Add(new StringContent("EDA_YES"), "EDA_GETSTREAMDATA");
            multipart.Add(new ByteArrayContent(docx), "file", "letter.docx");
            return client.PostAsync(Site + page, multipart).Result.Content.ReadAsStringAsync().Result;
        }

        /// <summary>A letterhead made through pSarbarg ("سربرگ جدید", "ثبت"); its serial.</summary>
        public string NewLetterhead(string title)
        {
            Get("pSarbarg.aspx");
            Click("btnNewSarbarg", "x", "txtDscr", title);
            Click("btnSave", "x", "txtDscr", title);
            return Scalar(Database, "select max(Serial) from UserPaper where Dscr = N'" + title + "'").ToString();
        }

        /// <summary>
        /// Composes a letter to the admin (or the receivers given, "name|code|internal;" each) in
        /// pDetailsOutPutCart: the letterhead picked, its text (which names the receivers) saved by the
        /// editor, the signers ("name|code;" each, the last one signing); then the button (btnTmpSave or btnSave).
        /// </summary>
        public string ComposeLetter(string paper, string subject, string signers, string button, string receivers = "کاربر ارشد|0|1;")
        {
            Get("pDetailsOutPutCart.aspx");
            Post(new Dictionary<string, string> { { "__EVENTTARGET", Content("lstPaper") }, { Content("lstPaper"), paper } });
            SaveFromEditor("TypeWordContainer.aspx", Docx("@Shomare " + subject + " @Girande"));
            // A letter is keyed by its typist and the second it was typed in.
            System.Threading.Thread.Sleep(1100);
            return Click(button, "x", "lstSignersViewState", signers, "lstReciveViewState", receivers, "txtSubject", subject);
        }

        /// <summary>Opens DabirAadi (outgoing registration) with a new letterhead picked and its text saved by the editor.</summary>
        public void NewOutgoingLetter(string name)
        {
            string paper = NewLetterhead("سربرگ " + name);
            Get("DabirAadi.aspx");
            Post(new Dictionary<string, string> { { "__EVENTTARGET", Content("lstPaper") }, { Content("lstPaper"), paper } });
            Assert.Contains("DabirAadiWordContainer.aspx", Html);
            SaveFromEditor("DabirAadiWordContainer.aspx", Docx("@Shomare " + name + " @Emza"));
            // A letter is keyed by its typist and the second it was registered in.
            System.Threading.Thread.Sleep(1100);
        }
        /// <summary>Registers an outgoing letter of that subject in DabirAadi, signed by a new user with V, to the receivers ("name|code|internal;"), with the other fields given; its number.</summary>
        public string RegisterOutgoing(string subject, string receivers, params string[] fields)
        {
            string signer = CreateUser("g" + DateTime.Now.ToString("HHmmssfff"), "pw", "V");
            NewOutgoingLetter(subject);
            List<string> all = new List<string> { "btnUplod", "x", "txtKarbarCode", signer, "txtSubject", subject, "lstReciveViewState", receivers };
            all.AddRange(fields);
            Click(all.ToArray());
            return Regex.Match(Url, "ID=(\\d+)").Groups[1].Value;
        }
        /// <summary>This year's test secretariat, which EnsureSecretariat makes.</summary>
        public static readonly string Database = "WEBTEST_" + Automation.DateTimeSuit.PersianDate.Now.Year;

        /// <summary>Logs in as the setup's admin (1/100) to the test secretariat, or to the one given.</summary>
        public string LogIn(string user = "1", string password = "100", string database = null)
        {
            Get("pLogin.aspx");
            return Post(new Dictionary<string, string> { { "cmbDabirkhane", database ?? Database }, { "txtUserName", user }, { "txtPassword", password }, { "btnLogin", "ورود" } });
        }
    }
}
