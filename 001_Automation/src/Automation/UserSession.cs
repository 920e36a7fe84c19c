using System.Configuration;
using System.Web;
using System.Web.SessionState;

namespace Automation
{
    /// <summary>
    /// The values of one user's session, each stored under its own name (ConnStr is Session["ConnStr"]).
    /// The server addresses fall back to the appSettings of web.config.
    /// </summary>
    public static class UserSession
    {
        private static HttpSessionState Session
        {
            get { return HttpContext.Current.Session; }
        }

        private static string Text(string key)
        {
            return Session[key] == null ? null : Session[key].ToString();
        }

        public static string ConnStr
        {
            get { return Text("ConnStr"); }
            set { Session["ConnStr"] = value; }
        }

        public static string SecurityConnectionString
        {
            get { return Text("SecurityConnectionString"); }
            set { Session["SecurityConnectionString"] = value; }
        }

        public static string DatabaseServerAdd
        {
            get { return Text("DatabaseServerAdd") ?? ConfigurationManager.AppSettings["DatabaseServerAdd"]; }
            set { Session["DatabaseServerAdd"] = value; }
        }

        public static string WebServerAdd
        {
            get { return Text("WebServerAdd") ?? ConfigurationManager.AppSettings["WebServerAdd"]; }
            set { Session["WebServerAdd"] = value; }
        }

        public static string DatabaseName
        {
            get { return Text("DatabaseName"); }
            set { Session["DatabaseName"] = value; }
        }

        public static string CurrentYear
        {
            get { return Text("CurrentYear"); }
            set { Session["CurrentYear"] = value; }
        }

        /// <summary>Today as yyyy/mm/dd in the Persian calendar.</summary>
        public static string FCurrentDate
        {
            get { return Text("FCurrentDate"); }
            set { Session["FCurrentDate"] = value; }
        }

        /// <summary>The logged-in user, a j_Karbar.</summary>
        public static object Karbar
        {
            get { return Session["Karbar"]; }
            set { Session["Karbar"] = value; }
        }

        /// <summary>The user whose place the logged-in user takes, or null.</summary>
        public static object Karbar_Janeshinkonande
        {
            get { return Session["Karbar_Janeshinkonande"]; }
            set { Session["Karbar_Janeshinkonande"] = value; }
        }

        public static object MatnError
        {
            get { return Session["MatnError"]; }
            set { Session["MatnError"] = value; }
        }
    }
}
