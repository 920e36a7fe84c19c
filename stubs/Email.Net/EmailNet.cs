// Stand-in for Email.Net, written for this project from its callers (Automation's Email_Send and
// Email_Receive); sending and receiving are handed on to MailKit (SMTP and POP3). Only the members the
// project calls are here.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using MailKit.Security;
using MimeKit;

namespace Email.Net.Common.Configurations
{
    /// <summary>In the order of the project's own eAuthentication (0 to 5).</summary>
    public enum EAuthenticationType { None, Auto, Plain, CramMD5, DigestMD5, Login }
    /// <summary>In the order of the project's own eInteractionType: no TLS, TLS on connect, STARTTLS.</summary>
    public enum EInteractionType { Plain, SSLPort, StartTLS }
}

namespace Email.Net.Common
{
    public class EmailAddress
    {
        public EmailAddress(string address) : this(address, string.Empty) { }
        public EmailAddress(string address, string displayName) { Address = address; DisplayName = displayName ?? string.Empty; }
        public string Address { get; }
        public string DisplayName { get; }
        internal MailboxAddress ToMailbox() => new MailboxAddress(DisplayName, Address);
    }

    public class ContentType
    {
        public ContentType(string type, string subType) { Type = type; SubType = subType; }
        internal string Type { get; }
        internal string SubType { get; }
    }

    public class MessageHeader
    {
        /// <summary>The message's non-standard headers (such as X-...), by name, ignoring case.</summary>
        public Dictionary<string, string> ExtraHeaders { get; } = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
    }

    /// <summary>A received message; its attachments are already written to the client's AttachmentDirectory.</summary>
    public class Rfc822Message
    {
        public MessageHeader Header { get; } = new MessageHeader();
        public EmailAddress From { get; private set; }
        public string Subject { get; private set; }
        public string Text { get; private set; }
        public List<MessageParts.Attachment> Attachments { get; } = new List<MessageParts.Attachment>();

        internal static Rfc822Message Create(MimeMessage m, string attachmentDirectory)
        {
            var box = m.From.Mailboxes.FirstOrDefault();
            var r = new Rfc822Message { From = new EmailAddress(box?.Address ?? string.Empty, box?.Name), Subject = m.Subject ?? string.Empty, Text = m.TextBody ?? m.HtmlBody ?? string.Empty };
            foreach (var h in m.Headers.Where(h => h.Id == HeaderId.Unknown)) r.Header.ExtraHeaders[h.Field] = h.Value;
            string dir = Path.GetFullPath(string.IsNullOrEmpty(attachmentDirectory) ? Path.GetTempPath() : attachmentDirectory);
            Directory.CreateDirectory(dir);
            int n = 0;
            foreach (var e in m.Attachments)
            {
                n++;
                string sent = (e as MimePart)?.FileName ?? e.ContentDisposition?.FileName ?? e.ContentType.Name;
                // Only the last part of the sent name is used, so a file is never written outside the directory.
                string name = Path.GetFileName((sent ?? string.Empty).Replace('\\', '/').Split('/').Last());
                string full = Path.Combine(dir, string.IsNullOrWhiteSpace(name) || name == ".." ? "attachment" + n : name);
                using (var f = File.Create(full))
                    if (e is MimePart p) p.Content?.DecodeTo(f);
                    else if (e is MessagePart mp) mp.Message.WriteTo(f);
                r.Attachments.Add(new MessageParts.Attachment(full, new ContentType(e.ContentType.MediaType, e.ContentType.MediaSubtype)) { TransferFilename = sent ?? name });
            }
            return r;
        }
    }
}

namespace Email.Net.Common.Collections
{
    public class EmailAddressCollection : List<EmailAddress> { }
}

namespace Email.Net.Common.MessageParts
{
    public class Attachment
    {
        /// <summary>A file to send, named in the message by its own file name.</summary>
        public Attachment(string fullFilename, ContentType contentType)
        {
            FullFilename = fullFilename; TransferFilename = Path.GetFileName(fullFilename); ContentType = contentType;
        }
        public string FullFilename { get; }
        public string TransferFilename { get; internal set; }
        internal ContentType ContentType { get; }
    }
}

namespace Email.Net.Smtp
{
    using Email.Net.Common;
    using Email.Net.Common.Collections;
    using Email.Net.Common.Configurations;
    using Email.Net.Common.MessageParts;

    public class SmtpMessage
    {
        public SmtpMessage(EmailAddress from, EmailAddressCollection to, string subject, string text)
        {
            From = from; To = to ?? new EmailAddressCollection(); Subject = subject; Text = text;
        }
        internal EmailAddress From { get; }
        internal EmailAddressCollection To { get; }
        internal string Subject { get; }
        internal string Text { get; }
        public EmailAddressCollection CarbonCopies { get; } = new EmailAddressCollection();
        public EmailAddressCollection BlindedCarbonCopies { get; } = new EmailAddressCollection();
        public List<Attachment> Attachments { get; } = new List<Attachment>();
        public Dictionary<string, string> ExtraHeaders { get; } = new Dictionary<string, string>();

        internal MimeMessage ToMime()
        {
            var m = new MimeMessage();
            m.From.Add(From.ToMailbox());
            m.To.AddRange(To.Select(a => a.ToMailbox()));
            m.Cc.AddRange(CarbonCopies.Select(a => a.ToMailbox()));
            m.Bcc.AddRange(BlindedCarbonCopies.Select(a => a.ToMailbox()));
            m.Subject = Subject ?? string.Empty;
            var body = new TextPart("plain") { Text = Text ?? string.Empty };
            if (Attachments.Count == 0) m.Body = body;
            else
            {
                var mixed = new Multipart("mixed") { body };
                foreach (var a in Attachments)
                    mixed.Add(new MimePart(a.ContentType.Type, a.ContentType.SubType)
                    {
                        Content = new MimeContent(new MemoryStream(File.ReadAllBytes(a.FullFilename))),
                        ContentDisposition = new ContentDisposition(ContentDisposition.Attachment),
                        ContentTransferEncoding = ContentEncoding.Base64,
                        FileName = a.TransferFilename
                    });
                m.Body = mixed;
            }
            foreach (var h in ExtraHeaders) m.Headers.Add(h.Key, h.Value);
            return m;
        }
    }

    public class SmtpResponse
    {
        readonly string text;
        internal SmtpResponse(string text) { this.text = text ?? string.Empty; }
        public string GetResponseText() => text;
    }

    public class SendResult
    {
        internal SendResult(bool ok, string response) { IsSuccessful = ok; LastResponse = new SmtpResponse(response); }
        public bool IsSuccessful { get; }
        public SmtpResponse LastResponse { get; }
    }

    /// <summary>
    /// Sends through MailKit. Auto authenticates when a user name is set and the server offers AUTH; the
    /// other types force that SASL mechanism. A server's refusal is returned as an unsuccessful
    /// SendResult; a connection failure throws.
    /// </summary>
    public class SmtpClient
    {
        public string Host { get; set; }
        public ushort Port { get; set; } = 25;
        public string Username { get; set; }
        public string Password { get; set; }
        public EAuthenticationType AuthenticationType { get; set; } = EAuthenticationType.Auto;
        public EInteractionType SSLInteractionType { get; set; } = EInteractionType.Plain;

        public SendResult SendOne(SmtpMessage message)
        {
            using (var c = new MailKit.Net.Smtp.SmtpClient())
            {
                c.Connect(Host, Port, SSLInteractionType == EInteractionType.SSLPort ? SecureSocketOptions.SslOnConnect
                    : SSLInteractionType == EInteractionType.StartTLS ? SecureSocketOptions.StartTls : SecureSocketOptions.None);
                try
                {
                    var cred = new System.Net.NetworkCredential(Username ?? string.Empty, Password ?? string.Empty);
                    switch (AuthenticationType)
                    {
                        case EAuthenticationType.None: break;
                        case EAuthenticationType.Auto:
                            if (!string.IsNullOrEmpty(Username) && c.Capabilities.HasFlag(MailKit.Net.Smtp.SmtpCapabilities.Authentication)) c.Authenticate(cred);
                            break;
                        case EAuthenticationType.Plain: c.Authenticate(new SaslMechanismPlain(cred)); break;
                        case EAuthenticationType.Login: c.Authenticate(new SaslMechanismLogin(cred)); break;
                        case EAuthenticationType.CramMD5: c.Authenticate(new SaslMechanismCramMd5(cred)); break;
                        case EAuthenticationType.DigestMD5: c.Authenticate(new SaslMechanismDigestMd5(cred)); break;
                    }
                    string response = c.Send(message.ToMime());
                    c.Disconnect(true);
                    return new SendResult(true, response);
                }
                catch (MailKit.Net.Smtp.SmtpCommandException ex) { return new SendResult(false, (int)ex.StatusCode + " " + ex.Message); }
                catch (AuthenticationException ex) { return new SendResult(false, ex.Message); }
            }
        }
    }
}

namespace Email.Net.Pop3
{
    using Email.Net.Common;

    public enum EPop3ResponseType { Ok, Err }

    public class Pop3Response
    {
        internal Pop3Response(EPop3ResponseType type, string message) { Type = type; Message = message; }
        public EPop3ResponseType Type { get; }
        public string Message { get; }
    }

    public class Pop3MessageStatistics
    {
        internal Pop3MessageStatistics(uint count) { CountMessages = count; }
        public uint CountMessages { get; }
    }

    /// <summary>
    /// POP3 through MailKit: plain on any port but 995 (TLS on connect). Message numbers are 1-based and stay
    /// those seen at login: each DeleteMessage is committed at once (QUIT) and the next call logs in again,
    /// counting the messages deleted before it.
    /// </summary>
    public class Pop3Client
    {
        MailKit.Net.Pop3.Pop3Client client;
        readonly List<uint> deleted = new List<uint>();

        public string AttachmentDirectory { get; set; }
        public string Host { get; set; }
        public ushort Port { get; set; } = 110;
        public string Username { get; set; }
        public string Password { get; set; }
        public int ReceiveTimeout { get; set; } = 100000;

        MailKit.Net.Pop3.Pop3Client Client
        {
            get
            {
                if (client != null && client.IsConnected) return client;
                client?.Dispose();
                client = new MailKit.Net.Pop3.Pop3Client { Timeout = ReceiveTimeout };
                client.Connect(Host, Port, Port == 995 ? SecureSocketOptions.SslOnConnect : SecureSocketOptions.None);
                client.Authenticate(Username ?? string.Empty, Password ?? string.Empty);
                return client;
            }
        }
        int Index(uint number) => (int)(number - 1) - deleted.Count(d => d < number);

        public Pop3Response Login()
        {
            try
            {
                deleted.Clear();
                client?.Dispose();
                client = null;
                return new Pop3Response(EPop3ResponseType.Ok, "+OK " + Client.Count + " messages");
            }
            catch (Exception ex) { return new Pop3Response(EPop3ResponseType.Err, ex.Message); }
        }

        public Pop3MessageStatistics GetStatistic() => new Pop3MessageStatistics((uint)Client.Count);

        public Rfc822Message GetMessage(uint number) => Rfc822Message.Create(Client.GetMessage(Index(number)), AttachmentDirectory);

        public void DeleteMessage(uint number)
        {
            if (deleted.Contains(number)) return;
            Client.DeleteMessage(Index(number));
            client.Disconnect(true);
            deleted.Add(number);
        }
    }
}
