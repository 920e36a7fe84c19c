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

        /// <summary>Parts of FCurrentDate (yyyy/mm/dd).</summary>
        public static string CurrentYear
        {
            get { return DatePart(0); }
        }

        public static string CurrentMonth
        {
            get { return DatePart(1); }
        }

        public static string CurrentDay
        {
            get { return DatePart(2); }
        }

        private static string DatePart(int index)
        {
            string[] parts = (FCurrentDate ?? "").Split('/');
            return parts.Length > index ? parts[index] : null;
        }

        /// <summary>The year whose secretariat database the user works in.</summary>
        public static string WorkingYear
        {
            get { return Text("WorkingYear"); }
            set { Session["WorkingYear"] = value; }
        }

        /// <summary>Height of the browser's window, for the main form's frame.</summary>
        public static string WindowAvailHeight
        {
            get { return Text("WindowAvailHeight"); }
            set { Session["WindowAvailHeight"] = value; }
        }

        /// <summary>The page the user came from (a Uri or a relative address).</summary>
        public static object tmpPreviousPage
        {
            get { return Session["tmpPreviousPage"]; }
            set { Session["tmpPreviousPage"] = value; }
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

        /// <summary>An object a page keeps between requests (the user being edited, a file's bytes).</summary>
        public static object tmpObject
        {
            get { return Session["tmpObject"]; }
            set { Session["tmpObject"] = value; }
        }

        /// <summary>The image (byte[]) or images (a list of byte[]) that GetImage.ashx serves.</summary>
        public static object tmpImageArray
        {
            get { return Session["tmpImageArray"]; }
            set { Session["tmpImageArray"] = value; }
        }

        public static object MatnError
        {
            get { return Session["MatnError"]; }
            set { Session["MatnError"] = value; }
        }
    }
}
