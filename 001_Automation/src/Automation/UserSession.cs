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

        /// <summary>Today in the working year: today in the current year, else that year's last day.</summary>
        public static string FWorkingDate
        {
            get { return WorkingYear == CurrentYear ? FCurrentDate : WorkingYear + "/12/29"; }
        }

        /// <summary>The search a search form built (its SQL), which its result page runs.</summary>
        public static string tmpQueryStr
        {
            get { return Text("tmpQueryStr"); }
            set { Session["tmpQueryStr"] = value; }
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

        /// <summary>The incoming letter (an Input) the user works on: registered, searched or opened from the cartable.</summary>
        public static object InputObj
        {
            get { return Session["InputObj"]; }
            set { Session["InputObj"] = value; }
        }

        /// <summary>The letter as it was loaded, before the user's edits (an Input).</summary>
        public static object InputObj_Old
        {
            get { return Session["InputObj_Old"]; }
            set { Session["InputObj_Old"] = value; }
        }

        /// <summary>The letter InputViewer.aspx shows.</summary>
        public static Input tmpInpObject
        {
            get { return (Input)Session["tmpInpObject"]; }
            set { Session["tmpInpObject"] = value; }
        }

        /// <summary>The letter printforinput.aspx loaded (an Input).</summary>
        public static object pWordForm_InputObj
        {
            get { return Session["pWordForm_InputObj"]; }
            set { Session["pWordForm_InputObj"] = value; }
        }

        public static string tmpShahreErjaInp
        {
            get { return Text("tmpShahreErjaInp"); }
            set { Session["tmpShahreErjaInp"] = value; }
        }

        /// <summary>The pages InputViewer.aspx shows (a list of byte[]).</summary>
        public static object tmpImageArray2
        {
            get { return Session["tmpImageArray2"]; }
            set { Session["tmpImageArray2"] = value; }
        }

        /// <summary>The receivers of the letter pInputForm loaded (a DataTable of Girande, GirandeName).</summary>
        public static object pInputForm_Girandeha
        {
            get { return Session["pInputForm_Girandeha"]; }
            set { Session["pInputForm_Girandeha"] = value; }
        }

        public static string pInputForm_ShomSabt
        {
            get { return Text("pInputForm_ShomSabt"); }
            set { Session["pInputForm_ShomSabt"] = value; }
        }

        public static object pInputForm_Input
        {
            get { return Session["pInputForm_Input"]; }
            set { Session["pInputForm_Input"] = value; }
        }

        public static int pInputForm_ImgCnt
        {
            get { return GlUtils.Cnv2Int(Session["pInputForm_ImgCnt"]); }
            set { Session["pInputForm_ImgCnt"] = value; }
        }

        /// <summary>The names of the scanned page files ("a.jpg|b.jpg|"); empty when there are none.</summary>
        public static string pInputFormScan_Files
        {
            get { return Text("pInputFormScan_Files") ?? string.Empty; }
            set { Session["pInputFormScan_Files"] = value; }
        }

        /// <summary>The name (DSCR) of the secretariat the user logged in to.</summary>
        public static string DabirkhaneName
        {
            get { return Text("DabirkhaneName"); }
            set { Session["DabirkhaneName"] = value; }
        }

        /// <summary>The document a page prepared for the Word editor or for printing (.docx bytes).</summary>
        public static byte[] uploadAction1DocByteArray
        {
            get { return (byte[])Session["uploadAction1DocByteArray"]; }
            set { Session["uploadAction1DocByteArray"] = value; }
        }

        /// <summary>The size of the user's screen for pop-up windows; nothing sets them, so windows get their default size.</summary>
        public static string ScreenAvailWidth
        {
            get { return Text("ScreenAvailWidth"); }
            set { Session["ScreenAvailWidth"] = value; }
        }

        public static string ScreenAvailHeight
        {
            get { return Text("ScreenAvailHeight"); }
            set { Session["ScreenAvailHeight"] = value; }
        }

        /// <summary>A message a page leaves for the next page to show once.</summary>
        public static string tmpMsg
        {
            get { return Text("tmpMsg") ?? string.Empty; }
            set { Session["tmpMsg"] = value; }
        }

        /// <summary>The rows a page last listed (a DataTable), for its report.</summary>
        public static object tmpDataTable
        {
            get { return Session["tmpDataTable"]; }
            set { Session["tmpDataTable"] = value; }
        }

        /// <summary>The internal message being written (SendMail) or read (pMailCart).</summary>
        public static Msg msgObj
        {
            get { return Session["msgObj"] as Msg; }
            set { Session["msgObj"] = value; }
        }

        /// <summary>The title of the report that pReportViewer shows.</summary>
        public static string tmpReportTitle
        {
            get { return Text("tmpReportTitle"); }
            set { Session["tmpReportTitle"] = value; }
        }

        /// <summary>For an internal letter, the number of the outgoing letter it was made from.</summary>
        public static string pWordForm_TDakheliOutputShomSabt
        {
            get { return Text("pWordForm_TDakheliOutputShomSabt"); }
            set { Session["pWordForm_TDakheliOutputShomSabt"] = value; }
        }

        /// <summary>The follow-up the user chose in the follow-up cartable (an Input_Paygiri).</summary>
        public static object Input_PeygiriObj
        {
            get { return Session["Input_PeygiriObj"]; }
            set { Session["Input_PeygiriObj"] = value; }
        }

        /// <summary>The outgoing letter the user composes, signs or views.</summary>
        public static Output outputObj
        {
            get { return (Output)Session["outputObj"]; }
            set { Session["outputObj"] = value; }
        }

        /// <summary>The outgoing letter as it was loaded, before the user's edits.</summary>
        public static Output outputObj_Old
        {
            get { return (Output)Session["outputObj_Old"]; }
            set { Session["outputObj_Old"] = value; }
        }

        /// <summary>The mail (its receivers and subject) a letter is to be sent by.</summary>
        public static Email_Send emailToSendObj
        {
            get { return (Email_Send)Session["emailToSendObj"]; }
            set { Session["emailToSendObj"] = value; }
        }

        /// <summary>The ECE description of the letter to send.</summary>
        public static SendXML sendXmlObj
        {
            get { return (SendXML)Session["sendXmlObj"]; }
            set { Session["sendXmlObj"] = value; }
        }

        public static object MatnError
        {
            get { return Session["MatnError"]; }
            set { Session["MatnError"] = value; }
        }
    }
}
