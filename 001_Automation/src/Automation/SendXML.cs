using System;
using System.Collections.Generic;

namespace Automation
{
    /// <summary>
    /// An outgoing letter described for ECE (electronic correspondence exchange): who sends it to
    /// whom, its number, date, subject, priority and keywords, its page images (Origins) and
    /// attachments. WordContainerOutPrint writes it out as ECE.xml.
    /// </summary>
    [Serializable]
    public class SendXML
    {
        public Protocol1 Protocol { get; set; } = new Protocol1 { Name = "ECE", Version = "1.01" };
        public Software1 Software { get; set; } = new Software1 { SoftwareDeveloper = "", Version = GlVariables.SoftwareVersion ?? "", GUID = "" };
        public Sender1 Sender { get; set; } = new Sender1 { Organization = GlVariables.CustomerInfo.OrganizationName ?? "", Name = "", Code = "" };
        public Receiver1 Receiver { get; set; } = new Receiver1();
        public List<Receiver1> OtherReceivers { get; set; } = new List<Receiver1>();
        public string LetterNo { get; set; }
        public string LetterDateTime { get; set; }
        public string Subject { get; set; }
        public CodeName1 Priority { get; set; } = new CodeName1();
        public CodeName1 Classification { get; set; } = new CodeName1();
        public List<string> Keyword { get; set; } = new List<string>();
        public List<Origin1> Origins { get; set; } = new List<Origin1>();
        public List<Attachment1> Attachments { get; set; } = new List<Attachment1>();
    }

    [Serializable]
    public class Protocol1
    {
        public string Name { get; set; }
        public string Version { get; set; }
    }

    [Serializable]
    public class Software1
    {
        public string SoftwareDeveloper { get; set; }
        public string Version { get; set; }
        public string GUID { get; set; }
    }

    [Serializable]
    public class CodeName1
    {
        public string Name { get; set; }
        public string Code { get; set; }
    }

    [Serializable]
    public class Sender1
    {
        public string Organization { get; set; }
        public string Department { get; set; }
        public string Position { get; set; }
        public string Name { get; set; }
        public string Code { get; set; }
    }

    /// <summary>A receiver: an organisation, as main receiver (ToPublic) or copy (AndCc).</summary>
    [Serializable]
    public class Receiver1 : Sender1
    {
        public Receiver1()
        {
            Department = Position = Name = "";
        }

        public eReceiveType ReceiveType { get; set; }
    }

    /// <summary>A file of the letter: its content (base64), kind and extension.</summary>
    [Serializable]
    public class Attachment1
    {
        public eContentType ContentType { get; set; }
        public string Extension { get; set; }
        public string Description { get; set; }
        public string Content { get; set; }

        /// <summary>The content type as ECE names it (a MIME type).</summary>
        public string ContentTypeString
        {
            get
            {
                switch (ContentType)
                {
                    case eContentType.jpeg: return "image/jpeg";
                    case eContentType.tiff: return "image/tiff";
                    case eContentType.gif: return "image/gif";
                    case eContentType.png: return "image/png";
                    case eContentType.msword: return "application/msword";
                    case eContentType.pdf: return "application/pdf";
                    default: return "text/plain";
                }
            }
        }
    }

    /// <summary>A page image of the letter.</summary>
    [Serializable]
    public class Origin1 : Attachment1
    {
    }
}
