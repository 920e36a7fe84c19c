// Stand-in for S22.Imap, written for this project from its caller (Automation's Email_Receive); the IMAP
// work is handed on to MailKit's ImapClient, on the INBOX. Only the members the project calls are here.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Mail;
using System.Net.Security;
using MailKit;
using MailKit.Search;
using MailKit.Security;
using MimeKit;

namespace S22.Imap
{
    public enum AuthMethod { Auto }

    public sealed class SearchCondition
    {
        internal readonly SearchQuery Query;
        SearchCondition(SearchQuery query) { Query = query; }
        public static SearchCondition Unseen() => new SearchCondition(SearchQuery.NotSeen);
    }

    /// <summary>Connects and logs in on construction (TLS on connect when ssl is true, else plain); throws when either fails.</summary>
    public sealed class ImapClient : IDisposable
    {
        readonly MailKit.Net.Imap.ImapClient client = new MailKit.Net.Imap.ImapClient();

        public ImapClient(string hostname, int port, string username, string password, AuthMethod method, bool ssl, RemoteCertificateValidationCallback validate)
        {
            if (validate != null) client.ServerCertificateValidationCallback = validate;
            client.Connect(hostname, port, ssl ? SecureSocketOptions.SslOnConnect : SecureSocketOptions.None);
            client.Authenticate(username, password);
            client.Inbox.Open(FolderAccess.ReadWrite);
        }

        /// <summary>The UIDs of the INBOX messages that match.</summary>
        public IEnumerable<uint> Search(SearchCondition criteria) => client.Inbox.Search(criteria.Query).Select(u => u.Id).ToList();

        /// <summary>Fetches the messages and marks them seen.</summary>
        public IEnumerable<MailMessage> GetMessages(IEnumerable<uint> uids)
        {
            var ids = uids.Select(u => new UniqueId(u)).ToList();
            var list = ids.Select(id => ToMailMessage(client.Inbox.GetMessage(id))).ToList();
            if (ids.Count > 0) client.Inbox.AddFlags(ids, MessageFlags.Seen, true);
            return list;
        }

        /// <summary>Marks the messages deleted and expunges them.</summary>
        public void DeleteMessages(IEnumerable<uint> uids)
        {
            var ids = uids.Select(u => new UniqueId(u)).ToList();
            if (ids.Count == 0) return;
            client.Inbox.AddFlags(ids, MessageFlags.Deleted, true);
            client.Inbox.Expunge();
        }

        public void Logout() { if (client.IsConnected) client.Disconnect(true); }

        public void Dispose()
        {
            try { Logout(); } catch (Exception) { }
            client.Dispose();
        }

        static MailMessage ToMailMessage(MimeMessage m)
        {
            var r = new MailMessage { Subject = m.Subject ?? string.Empty };
            var from = m.From.Mailboxes.FirstOrDefault();
            if (from != null) r.From = new MailAddress(from.Address, from.Name ?? string.Empty);
            foreach (var a in m.To.Mailboxes) r.To.Add(new MailAddress(a.Address, a.Name ?? string.Empty));
            foreach (var a in m.Cc.Mailboxes) r.CC.Add(new MailAddress(a.Address, a.Name ?? string.Empty));
            r.IsBodyHtml = m.TextBody == null && m.HtmlBody != null;
            r.Body = m.TextBody ?? m.HtmlBody ?? string.Empty;
            foreach (var h in m.Headers.Where(h => h.Id == HeaderId.Unknown)) r.Headers.Add(h.Field, h.Value);
            int n = 0;
            foreach (var e in m.Attachments)
            {
                var ms = new MemoryStream();
                if (e is MimePart p) p.Content?.DecodeTo(ms);
                else if (e is MessagePart mp) mp.Message.WriteTo(ms);
                ms.Position = 0;
                string name = (e as MimePart)?.FileName ?? e.ContentType.Name ?? "attachment" + ++n;
                r.Attachments.Add(new Attachment(ms, name, e.ContentType.MimeType));
            }
            return r;
        }
    }
}
