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

        public static bool HourInLetter { get; set; }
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
            DocDateDirection = GlUtils.Cnv2Int(row["DocDateDirection"]);
        }
    }
}
