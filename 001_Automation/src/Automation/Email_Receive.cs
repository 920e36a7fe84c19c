/*
 * Fetches mail from an IMAP or POP3 mailbox, keeps the messages whose attachment parses as XML
 * with a LetterDateTime table, and loads them into a DataTable. The server settings and the
 * attachment folder are set through properties before one of the receive methods runs. Each
 * receive method stores a user-facing status string in retValue instead of throwing, and appends
 * rows to ReseivedMessages. The receive methods delete what they read from the server, so running
 * one twice does not return the same mail again.
 */
using System.Data;
using S22.Imap;
using System.Net.Mail;
using System.Text;
using System;
using Pririnex.Utility.DateTimeSuit;
using Email.Net.Pop3;
using Email.Net.Common;
using Email.Net.Common.MessageParts;
using Email.Net.Common.Configurations;
using System.Net.Security;
using System.Collections.Generic;
using System.Net.Sockets;
using System.Data.OleDb;
using Telerik.Web.UI;
using System.IO;
using Ionic.Zip;
using Pririnex.Utility;
using GemBox.Document;
using Paragraph = GemBox.Document.Paragraph;
using Table = GemBox.Document.Table;
using Run = GemBox.Document.Run;
using System.Data.SqlClient;

namespace Automation
{
    /// <summary>
    /// Holds the connection settings, the output table and the last status text shared by the IMAP
    /// and POP3 receive methods.
    /// </summary>
    public class Email_Receive
    {
        private string hostName;

        public string HostName
        {
            get { return hostName; }
            set { hostName = value; }
        }
        private string userName;

        public string UserName
        {
            get { return userName; }
            set { userName = value; }
        }
        private string password;

        public string Password
        {
            get { return password; }
            set { password = value; }
        }
        private ushort port;

        public ushort Port
        {
            get { return port; }
            set { port = value; }
        }
        private EAuthenticationType authenticationType;

        public EAuthenticationType AuthenticationType
        {
            get { return authenticationType; }
            set { authenticationType = value; }
        }
        private EInteractionType interactionType;

        public EInteractionType InteractionType
        {
            get { return interactionType; }
            set { interactionType = value; }
        }
        private TcpClient _imapClient;
        private NetworkStream _imapNs;
        private StreamWriter _imapSw;
        private StreamReader _imapSr;


       

        
        /// <summary>
        /// Status text written by every receive method except StartToReceive1: a default message, a
        /// received-count message, a login failure message, or the message of a caught exception.
        /// </summary>
        string retvalue;

        public string retValue
        {
            get { return retvalue; }
            set { retvalue = value; }
        }
        
        string attachmentDirectory;

        public string AttachmentDirectory
        {
            get { return attachmentDirectory; }
            set { attachmentDirectory = value; }
        }
        /// <summary>
        /// Rows accumulate across calls because nothing here clears the table, so callers that
        /// reuse an instance see earlier results too.
        /// </summary>
        DataTable reseivedMessages;

        public DataTable ReseivedMessages
        {
            get { return reseivedMessages; }
            set { reseivedMessages = value; }
        }
        
        /// <summary>
        /// Sets the column layout every receive method writes to; eID is filled only by the POP3
        /// path, so IMAP rows leave it null.
        /// </summary>
        public Email_Receive()
        {
            ReseivedMessages = new DataTable();
            ReseivedMessages.Columns.Add("eID", typeof(int));
            ReseivedMessages.Columns.Add("eDate", typeof(string));
            ReseivedMessages.Columns.Add("eTime", typeof(string));
            ReseivedMessages.Columns.Add("eFrom_Name", typeof(string));
            ReseivedMessages.Columns.Add("eFrom_Add", typeof(string));
            ReseivedMessages.Columns.Add("eSubject", typeof(string));
            ReseivedMessages.Columns.Add("eText", typeof(string));
            ReseivedMessages.Columns.Add("eRegistred", typeof(string));
            ReseivedMessages.Columns.Add("eAttachFiles", typeof(string));
        }

        
        

        /// <summary>
        /// Logs in over IMAP on the fixed port 143 without SSL, ignoring the Port property. It
        /// fetches all unseen messages and, for each attachment, replaces the body with the
        /// attachment text. The row is added only when that text parses as XML containing a
        /// LetterDateTime table.
        /// </summary>
        public void StartToReceive_IMAP()
        {
            retValue = "هیچ نامه جدیدی نیست !";
            int cnt = 0;
            
            try
            {

                using (ImapClient Client = new ImapClient(hostName, 143 , userName, password, AuthMethod.Auto, false, null))
                {
                    IEnumerable<uint> uids = Client.Search(SearchCondition.Unseen());
                    IEnumerable<System.Net.Mail.MailMessage> messages = Client.GetMessages(uids);
                    foreach (System.Net.Mail.MailMessage m in messages)
                    {
                        cnt++;
                        m.BodyEncoding = Encoding.UTF8;
                        DataRow dr = this.ReseivedMessages.NewRow();
                        try
                        {
                            // The stored date and time are when the mail was read here, not when
                            // it was sent.
                            DateTime dt = System.DateTime.Now;
                            dr["eDate"] = Pririnex.Utility.DateTimeSuit.DateTimeUtil.GetPersianShortDateString(dt);
                            // Hour and minute are not zero-padded, so 9:05 is stored as "9:5".
                            dr["eTime"] = dt.Hour.ToString() + ":" + dt.Minute.ToString();
                            dr["eFrom_Name"] = m.From.DisplayName;
                            dr["eFrom_Add"] = m.From.Address;
                            dr["eSubject"] = m.Subject;
                            dr["eText"] = m.Body;
                        }
                        catch (Exception) { }
                        foreach (System.Net.Mail.Attachment attachment in m.Attachments)
                        {
                            if (attachment != null)
                            {
                                StreamReader MyReader = new StreamReader(attachment.ContentStream, Encoding.UTF8, true);
                                string TextFile = MyReader.ReadToEnd().Trim();
                                dr["eText"] = TextFile;
                                
                                System.IO.StringReader xmlText = new System.IO.StringReader(dr["eText"].ToString());
                                DataSet eceData = new DataSet();
                                try
                                {
                                    // Setting XmlResolver to null stops the reader from resolving
                                    // external resources referenced by the attachment.
                                    eceData.ReadXml(new System.Xml.XmlTextReader(xmlText) { XmlResolver = null });
                                    // Reading the first LetterDateTime_Text value acts as the
                                    // acceptance check: if the table, row or date is missing or
                                    // invalid, the exception skips Rows.Add and the row is
                                    // dropped.
                                    DateTime dt = Convert.ToDateTime(eceData.Tables["LetterDateTime"].Rows[0]["LetterDateTime_Text"]);
                                   

                                    this.ReseivedMessages.Rows.Add(dr);
                                }
                                catch (Exception) { }
                            }
                            dr["eAttachFiles"] = string.Empty;
                        }
                        m.Dispose();
                    }
                    // cnt counts every fetched message, so the reported number can be larger than
                    // the number of rows actually added.
                    if (cnt > 0)
                    {
                        this.retValue = " تعداد   < " + GlUtils.Num2Farsi(cnt.ToString()) + " >  نامه، با موفقیت دریافت شد ";
                        // Every message found by the unseen search is deleted, including those
                        // whose attachment did not parse.
                        Client.DeleteMessages(uids);
                    }
                    else
                        this.retValue = "هیچ نامه جدیدی نیست !";
                    Client.Logout();


                }

            }
            catch (Exception ex)
            {
                this.retValue = ex.Message;
            }


        }




        /// <summary>
        /// Logs in over POP3 and reports the total number of messages on the server as retValue.
        /// Unlike the receive methods, exceptions from Login or GetStatistic are not caught here
        /// and reach the caller.
        /// </summary>
        public void GetUnreadCnt_Pop3()
        {
            Pop3Client pop3 = new Pop3Client();
          pop3.AttachmentDirectory = attachmentDirectory ;
          pop3.Host = hostName;
          pop3.Username = userName;
            pop3.Password = password;
          pop3.Port = port ;
            pop3.ReceiveTimeout = 200000;
            Pop3Response  st = pop3.Login();
            if (st.Type == EPop3ResponseType.Ok)
            {
                Pop3MessageStatistics stat = pop3.GetStatistic();
              
                this.retValue = " تعداد ایمیلهای جدید    < " + GlUtils.Num2Farsi(stat.CountMessages.ToString()) + " >  مورد است";
                this.retValue += "شامل کلیه ایمیلهای ece و غیر ece";



            }
            else
                this.retValue = st.Message;
        }

        /// <summary>
        /// Reads up to cntToRead POP3 messages and keeps those marked with the X-ECE_SEND header.
        /// It deletes each message it reaches, whether it was kept, not marked, or failed to
        /// download.
        /// </summary>
        public void StartToReceive_Pop3(int cntToRead)
        {
            Pop3Client pop3 = new Pop3Client();
            // The folder must exist before the client is given it, and IsInAttachmentDirectory
            // later resolves paths against it.
            if (!System.IO.Directory.Exists(this.attachmentDirectory))
                System.IO.Directory.CreateDirectory(this.attachmentDirectory);
            pop3.AttachmentDirectory = this.attachmentDirectory;
            pop3.Host = this.hostName;
            pop3.Username = this.userName;
            pop3.Password = this.password;
            pop3.Port = port;
            pop3.ReceiveTimeout = 200000;
            try
            {
                this.retValue = "هیچ نامه ای دریافت نشد";
                Pop3Response st = pop3.Login();

                int cnt = 0;


                if (st.Type == EPop3ResponseType.Ok)
                {
                    Pop3MessageStatistics stat = pop3.GetStatistic();

                    Rfc822Message message;
                                        
                    // A negative cntToRead makes Convert.ToUInt32 throw, which the outer catch
                    // turns into retValue. Otherwise the smaller of the two counts is used: for
                    // example, asking for 10 with 4 on the server reads 4.
                    var maxToRead = Convert.ToUInt32(cntToRead);
                    uint countToRead = ((maxToRead <= stat.CountMessages) ? maxToRead : stat.CountMessages);

                    // POP3 message numbers start at 1, so the loop runs from 1 to countToRead
                    // inclusive.
                    for (uint i = 1; i <= countToRead; ++i)
                    {
                        try
                        {
                            // A message that cannot be downloaded is deleted and skipped rather
                            // than retried.
                            message = pop3.GetMessage(i);
                        }
                        catch (Exception)
                        {
                            pop3.DeleteMessage(i);
                            continue;
                        }

                        #region ECE

                        if (message.Header.ExtraHeaders.ContainsKey("X-ECE_SEND"))
                        {
                            cnt++;
                            DataRow dr = this.ReseivedMessages.NewRow();
                            try
                            {
                                DateTime dt = System.DateTime.Now;
                                dr["eDate"] = Pririnex.Utility.DateTimeSuit.DateTimeUtil.GetPersianShortDateString(dt);
                                dr["eTime"] = dt.Hour.ToString() + ":" + dt.Minute.ToString();
                                dr["eFrom_Name"] = message.From.DisplayName;
                                dr["eFrom_Add"] = message.From.Address;
                                dr["eSubject"] = message.Subject;
                                dr["eText"] = message.Text;
                                // The POP3 message number is stored as the row's ID.
                                dr["eID"] = i;
                            }
                            catch (Exception) { }

                            foreach (Email.Net.Common.MessageParts.Attachment attachment in message.Attachments)
                            {
                                if (attachment != null)
                                {
                                    String fname = attachment.FullFilename.ToString();
                                    // Attachments whose resolved path falls outside the attachment
                                    // folder are skipped before the file is opened.
                                    if (!IsInAttachmentDirectory(fname))
                                        continue;
                                    string attachmentPath = pop3.AttachmentDirectory + attachment.TransferFilename.ToString();
                                    attachmentPath = fname;
                                    // The path is written with a trailing "|" that is trimmed
                                    // after the attachment is handled. Each attachment overwrites
                                    // the value, so only the last path remains, e.g.
                                    // "C:\att\a.xml|" becomes "C:\att\a.xml".
                                    dr["eAttachFiles"] = attachmentPath + "|";
                                    System.IO.StreamReader attachmentReader = System.IO.File.OpenText(attachmentPath);
                                    dr["eText"] = attachmentReader.ReadToEnd();
                                    attachmentReader.Close();
                                    System.IO.StringReader xmlText = new System.IO.StringReader(dr["eText"].ToString().Trim());
                                    DataSet eceData = new DataSet();
                                    // Unlike the IMAP path, a parse or date failure here is not
                                    // caught per attachment. It ends the whole loop through the
                                    // outer catch, leaving earlier rows and deletions in place.
                                    eceData.ReadXml(new System.Xml.XmlTextReader(xmlText) { XmlResolver = null });
                                    DateTime dt = Convert.ToDateTime(eceData.Tables["LetterDateTime"].Rows[0]["LetterDateTime_Text"]);

                                    // The row is attached only once, even when several attachments
                                    // of one message parse.
                                    if (dr.RowState == DataRowState.Detached)
                                        this.ReseivedMessages.Rows.Add(dr);
                                }
                                dr["eAttachFiles"] = dr["eAttachFiles"].ToString().Remove(dr["eAttachFiles"].ToString().Length - 1, 1);
                            }
                        }
                        #endregion
                        // Messages without the ECE header are deleted too.
                        pop3.DeleteMessage(i);
                    }

                    if (cnt > 0)
                        this.retValue = " تعداد   < " + GlUtils.Num2Farsi(cnt.ToString()) + " >  نامه، با موفقیت دریافت شد ";

                }
                else
                    this.retValue = st.Message;

            }
            catch (Exception ex)
            {

                this.retValue = ex.Message;
            }
        }


        /// <summary>
        /// Resolves both paths to absolute form and checks a case-insensitive prefix match. The
        /// base gets a trailing separator so that "C:\att" does not accept "C:\att2\x.xml", while
        /// "C:\att\x.xml" is accepted.
        /// </summary>
        private bool IsInAttachmentDirectory(string path)
        {
            string baseDir = System.IO.Path.GetFullPath(this.attachmentDirectory);
            if (!baseDir.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()))
                baseDir += System.IO.Path.DirectorySeparatorChar;
            return System.IO.Path.GetFullPath(path).StartsWith(baseDir, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Opens a TCP connection on port 143 wrapped in an SslStream and writes USER, PASS, RETR 1
        /// and QUIT commands. It then reads reply lines into a local list and returns on a line
        /// that is a single "." or after more than 1000 lines; it sets no fields and no retValue.
        /// </summary>
        public void StartToReceive1()
        {
            TcpClient x = new TcpClient();
            x.Connect("mail.iran.ir", 143);
            SslStream stream = new SslStream(x.GetStream());

            
            StreamWriter writer = new StreamWriter(stream);

            StreamReader reader = new StreamReader(stream);
            writer.WriteLine("USER sample.user");
            writer.Flush();
            writer.WriteLine("PASS YOUR_PASSWORD");
            writer.Flush();
            writer.WriteLine("RETR 1");
            writer.Flush();
            writer.WriteLine("Quit ");
            writer.Flush();
            string response = string.Empty;
            string line = string.Empty;
            int i = 0;
            List<string> list = new List<string>();
            // Reading also ends when the server closes the stream and ReadLine returns null.
            while ((line = reader.ReadLine()) != null)
            {
                i++;
                if (line == ".")
                {
                    // End of response
                    return;
                }
                list.Add(line);
                if (i > 1000)
                    return;
            }

           

        }

    }

}
