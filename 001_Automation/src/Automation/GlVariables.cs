using System.Configuration;
using System.Data;
using Automation.CSCode.DBManager;
using Email.Net.Common.Configurations;

namespace Automation
{
    /// <summary>
    /// Settings of the whole site: paths and options from the appSettings of web.config, and the
    /// system settings row of the security database (table SystemSettings).
    /// </summary>
    public static class GlVariables
    {
        /// <summary>The site's folder of templates and files.</summary>
        public static string ServerPath
        {
            get { return ConfigurationManager.AppSettings["ServerPath"]; }
        }

        /// <summary>The folder of the files offered for download (the site's Downloads/).</summary>
        public static string ServerDownloadPath
        {
            get { return ConfigurationManager.AppSettings["ServerDownloadPath"]; }
        }

        /// <summary>The folder under which each user gets a temporary folder.</summary>
        public static string ServerTmpPath
        {
            get { return ConfigurationManager.AppSettings["ServerTmpPath"]; }
        }

        /// <summary>"Auto" when filing class codes are numbered by the program.</summary>
        public static string Classman
        {
            get { return ConfigurationManager.AppSettings["Classman"]; }
        }

        /// <summary>The installed customer; its data comes from the installation record, which CustomerInfo.LoadFile reads.</summary>
        public static CustomerInfo CustomerInfo { get; } = new CustomerInfo();

        /// <summary>The outgoing mail server and account that Email_Send uses.</summary>
        public static string Send_HostName { get; set; }
        public static string Send_EmailAddress { get; set; }
        public static string Send_EmailPassword { get; set; }
        public static int Send_Port { get; set; }
        public static EAuthenticationType Send_Authentication { get; set; }
        public static EInteractionType Send_InteractionType { get; set; }

        /// <summary>The incoming mail server and account (POP3 or IMAP).</summary>
        public static string Receive_HostName { get; set; }
        public static string Receive_EmailAddress { get; set; }
        public static string Receive_EmailPassword { get; set; }
        public static int Receive_Port { get; set; }
        public static EAuthenticationType Receive_Authentication { get; set; }
        public static EInteractionType Receive_InteractionType { get; set; }
        public static eProtocol Receive_Protocol { get; set; }

        /// <summary>The program's version, from the appSettings of web.config.</summary>
        public static string SoftwareVersion
        {
            get { return ConfigurationManager.AppSettings["SoftwareVersion"]; }
        }

        /// <summary>Numbers may be reserved ahead for letters (free numbers).</summary>
        public static bool FreeNumberIsValid { get; set; }
        /// <summary>Letters may still be registered in a past year's secretariat.</summary>
        public static bool GrantOldYearSabt { get; set; }
        /// <summary>An incoming letter may be registered without a page image.</summary>
        public static bool InputSabtWithoutImage { get; set; }

        /// <summary>The date and number of the last letter the secretariat registered, for its receipt.</summary>
        public static string Dateresid { get; set; }
        public static string NoResid { get; set; }

        public static bool HourInLetter { get; set; }
        /// <summary>Searches may start at the year's first day (the system setting LimitInDateSearch is off).</summary>
        public static bool UnlimitedDateSearch { get; set; }
        public static int DocDateDirection { get; set; }

        public static void SetGlobalVariables()
        {
            SetSystemSetting();
        }

        /// <summary>Reads the system settings row again; without a security database it keeps the values it has.</summary>
        public static void SetSystemSetting()
        {
            if (string.IsNullOrEmpty(UserSession.SecurityConnectionString)) return;
            DataTable dt = TableHandler.GetDataTable("select * from SystemSettings", UserSession.SecurityConnectionString);
            if (dt.Rows.Count == 0) return;
            DataRow row = dt.Rows[0];
            HourInLetter = GlUtils.Cnv2Int(row["HourInLetter"]) == 1;
            UnlimitedDateSearch = GlUtils.Cnv2Int(row["LimitInDateSearch"]) == 0;
            DocDateDirection = GlUtils.Cnv2Int(row["DocDateDirection"]);
            FreeNumberIsValid = GlUtils.Cnv2Int(row["FreeNumberIsValid"]) == 1;
            GrantOldYearSabt = GlUtils.Cnv2Int(row["OldYearSabtIsValid"]) == 1;
            InputSabtWithoutImage = GlUtils.Cnv2Int(row["InputSabtWithOutImage"]) == 1;
            Send_HostName = row["Send_HostName"].ToString();
            Send_Port = GlUtils.Cnv2Int(row["Send_Port"]);
            Send_EmailAddress = row["Send_EmailAddress"].ToString();
            Send_EmailPassword = row["Send_EmailPassword"].ToString();
            Send_Authentication = (EAuthenticationType)GlUtils.Cnv2Int(row["Send_Authentication"]);
            Send_InteractionType = (EInteractionType)GlUtils.Cnv2Int(row["Send_InteractionType"]);
            Receive_HostName = row["Receive_HostName"].ToString();
            Receive_Port = GlUtils.Cnv2Int(row["Receive_Port"]);
            Receive_EmailAddress = row["Receive_EmailAddress"].ToString();
            Receive_EmailPassword = row["Receive_EmailPassword"].ToString();
            Receive_Authentication = (EAuthenticationType)GlUtils.Cnv2Int(row["Receive_Authentication"]);
            Receive_InteractionType = (EInteractionType)GlUtils.Cnv2Int(row["Receive_InteractionType"]);
            Receive_Protocol = (eProtocol)GlUtils.Cnv2Int(row["Receive_Protocol"]);
        }
    }
}
