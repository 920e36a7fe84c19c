/*
 * Sends one email over SMTP with the Email.Net library. Server settings are copied from
 * GlVariables when the object is constructed, and the caller fills in the recipient lists,
 * subject, body and attachment paths. StartToSend then builds a client and a message from the
 * current property values and sends it. The outcome is reported only through sendReturnString: it
 * is empty after a successful send, holds the server's last response text after a refused send,
 * and holds the exception message after any error, so the method never throws to its caller.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Automation
{
    /// <summary>
    /// StartToSend reads the current property values each time it runs, so changing a property
    /// between calls changes the next message.
    /// </summary>
    public class Email_Send
    {

        #region _________Property________________
         string hostName;
        public string HostName
        {
            get { return hostName; }
            set { hostName = value; }
        }

        string userName;
        public string UserName
        {
            get { return userName; }
            set { userName = value; }
        }

        string password;
        public string Password
        {
            get { return password; }
            set { password = value; }
        }

        int port;
        public int Port
        {
            get { return port; }
            set { port = value; }
        }

        Email.Net.Common.Configurations.EAuthenticationType authenticationType;
        public Email.Net.Common.Configurations.EAuthenticationType AuthenticationType
        {
            get { return authenticationType; }
            set { authenticationType = value; }
        }

        Email.Net.Common.Configurations.EInteractionType interactionType;
        public Email.Net.Common.Configurations.EInteractionType InteractionType
        {
            get { return interactionType; }
            set { interactionType = value; }
        }
        /// <summary>
        /// The three recipient lists start empty in the constructor. A list set to null makes its
        /// foreach in StartToSend throw, and that error ends up as the message in sendReturnString.
        /// </summary>
        List<string> toList;
        public List<string> ToList
        {
            get { return toList; }
            set { toList = value; }
        }
        List<string> ccList;
        public List<string> CcList
        {
            get { return ccList; }
            set { ccList = value; }
        }
        List<string> bccList;
        public List<string> BccList
        {
            get { return bccList; }
            set { bccList = value; }
        }

        string subject;
        public string Subject
        {
            get { return subject; }
            set { subject = value; }
        }

        string text;
        public string Text
        {
            get { return text; }
            set { text = value; }
        }

        List<string> attachmentFiles;
        public List<string> AttachmentFiles
        {
            get { return attachmentFiles; }
            set { attachmentFiles = value; }
        }

        /// <summary>
        /// Result of the last StartToSend call. The field is named sendResult and the property
        /// sendReturnString, but both hold this one value.
        /// </summary>
        string sendResult;
        public string sendReturnString
        {
            get { return sendResult; }
            set { sendResult = value; }
        }

        #endregion __________Property_______________

        /// <summary>
        /// The lists are created here so callers can Add to them directly. The server settings are
        /// a copy of GlVariables taken now, so later changes to GlVariables do not reach an
        /// existing instance.
        /// </summary>
        public Email_Send()
        {
            this.toList = new List<string>();
            this.ccList = new List<string>();
            this.bccList = new List<string>();
            this.attachmentFiles = new List<string>();

            // Read Mail Configuration from GlVariables
            this.HostName = GlVariables.Send_HostName;
            this.UserName = GlVariables.Send_EmailAddress;
            this.Password = GlVariables.Send_EmailPassword;
            this.Port = GlVariables.Send_Port;
            this.AuthenticationType = GlVariables.Send_Authentication;
            this.InteractionType = GlVariables.Send_InteractionType;
        }

        /// <summary>
        /// Every exception raised while building or sending the message is caught below, so callers
        /// must check sendReturnString instead of relying on an exception.
        /// </summary>
        public void StartToSend()
        {
            try
            {
                Email.Net.Smtp.SmtpClient client = new Email.Net.Smtp.SmtpClient();
                client.Host = this.HostName;
                client.Username = this.UserName;
                client.Password = this.Password;
                // Convert.ToUInt16 throws OverflowException for a Port outside 0 to 65535, for
                // example 70000. The catch turns that into the result message.
                client.Port = Convert.ToUInt16(this.Port);
                // With None, neither AuthenticationType nor InteractionType is copied to the
                // client, so InteractionType is ignored and both keep the client's own defaults.
                if (this.AuthenticationType != Email.Net.Common.Configurations.EAuthenticationType.None )
                {
                    client.AuthenticationType = this.AuthenticationType;
                    client.SSLInteractionType = this.InteractionType;
                }

                Email.Net.Common.Collections.EmailAddressCollection toCollection = new Email.Net.Common.Collections.EmailAddressCollection();
                foreach (string mailAddress in toList)
                {
                    toCollection.Add(new Email.Net.Common.EmailAddress(mailAddress));
                }

                // The sender is always the configured UserName with a fixed display name. To
                // addresses go in through the constructor, while CC and BCC addresses are added to
                // the message afterwards.
                Email.Net.Smtp.SmtpMessage message = new Email.Net.Smtp.SmtpMessage(new Email.Net.Common.EmailAddress(userName, "دبیرخانه مرکزی")
                                                          , toCollection
                                                          , this.subject
                                                          , this.text);

                foreach (string mailAddress in ccList)
                {
                    message.CarbonCopies.Add(new Email.Net.Common.EmailAddress(mailAddress));
                }

                foreach (string mailAddress in bccList)
                {
                    message.BlindedCarbonCopies.Add(new Email.Net.Common.EmailAddress(mailAddress));
                }

                foreach (string filename in attachmentFiles)
                {
                    // Every attachment gets the same generic application content type, whatever
                    // its file extension.
                    Email.Net.Common.MessageParts.Attachment attachedFile = new Email.Net.Common.MessageParts.Attachment(filename, new Email.Net.Common.ContentType("application", "octec-stream"));
                    message.Attachments.Add(attachedFile);
                }
                // extract Header Text
                message.ExtraHeaders.Add("X-ECE_SEND", "1.01");

                // Sending Email
                this.sendReturnString = string.Empty; 
                // A send that returns normally can still be unsuccessful. Only in that case is the
                // last server response text kept, and after a success the value stays empty.
                Email.Net.Smtp.SendResult Out = client.SendOne(message);
                if (!Out.IsSuccessful)
                {
                    sendReturnString = Out.LastResponse.GetResponseText();
                }

            }
            catch (Exception ex)
            {
                // This replaces the value cleared before sending, so both an exception and a
                // refused send leave text for the caller to check.
                this.sendReturnString = ex.Message;
            }

        }

    }
}
