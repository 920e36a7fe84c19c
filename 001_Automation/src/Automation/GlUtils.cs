using System;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using Telerik.Web.UI;
using Automation.CSCode.DBManager;
using Pririnex.Utility.DateTimeSuit;

namespace Automation
{
    /// <summary>
    /// Conversions, Persian text helpers, database shortcuts and logging shared by the library and
    /// the pages.
    /// </summary>
    public static class GlUtils
    {
        #region Conversions

        /// <summary>null, DBNull and text that is not a number give 0.</summary>
        public static int Cnv2Int(object value)
        {
            try { return value == null || value == DBNull.Value ? 0 : Convert.ToInt32(value); }
            catch { return 0; }
        }

        public static byte Cnv2Byte(object value)
        {
            try { return value == null || value == DBNull.Value ? (byte)0 : Convert.ToByte(value); }
            catch { return 0; }
        }

        public static long Cnv2Long(object value)
        {
            try { return value == null || value == DBNull.Value ? 0 : Convert.ToInt64(value); }
            catch { return 0; }
        }

        /// <summary>Latin digits become Persian digits: "1403/09" gives "۱۴۰۳/۰۹".</summary>
        public static string Num2Farsi(string text)
        {
            if (text == null) return string.Empty;
            StringBuilder sb = new StringBuilder(text);
            for (int i = 0; i < sb.Length; i++)
                if (sb[i] >= '0' && sb[i] <= '9')
                    sb[i] = (char)('\u06F0' + (sb[i] - '0'));
            return sb.ToString();
        }

        /// <summary>Persian (and Arabic-Indic) digits become Latin digits.</summary>
        public static string NumFarzin2Latin(string text)
        {
            if (text == null) return string.Empty;
            StringBuilder sb = new StringBuilder(text);
            for (int i = 0; i < sb.Length; i++)
                if (sb[i] >= '\u06F0' && sb[i] <= '\u06F9') sb[i] = (char)('0' + (sb[i] - '\u06F0'));
                else if (sb[i] >= '\u0660' && sb[i] <= '\u0669') sb[i] = (char)('0' + (sb[i] - '\u0660'));
            return sb.ToString();
        }

        /// <summary>Latin digits become Arabic-Indic digits, the older way numbers were typed.</summary>
        public static string NumLatin2Farzin(string text)
        {
            if (text == null) return string.Empty;
            StringBuilder sb = new StringBuilder(text);
            for (int i = 0; i < sb.Length; i++)
                if (sb[i] >= '0' && sb[i] <= '9') sb[i] = (char)('\u0660' + (sb[i] - '0'));
            return sb.ToString();
        }

        /// <summary>Whether the two byte arrays hold the same bytes (two nulls are the same).</summary>
        public static bool ByteArrayCompare(byte[] first, byte[] second)
        {
            if (first == null || second == null) return first == second;
            if (first.Length != second.Length) return false;
            for (int i = 0; i < first.Length; i++)
                if (first[i] != second[i]) return false;
            return true;
        }

        /// <summary>The kind of letter by its links: 1 none, 2 with atf, 3 with payro, 4 with both.</summary>
        public static byte GetNoeMokatebe(ListBox lstAtfi, ListBox lstPayro)
        {
            if (lstPayro.Items.Count > 0 && lstAtfi.Items.Count > 0) return 4;
            if (lstPayro.Items.Count > 0) return 3;
            return lstAtfi.Items.Count > 0 ? (byte)2 : (byte)1;
        }

        /// <summary>Forgets the outgoing letter a page was working on (the letter and its prepared document).</summary>
        public static void ClearAllOutputElements()
        {
            UserSession.outputObj = null;
            UserSession.uploadAction1DocByteArray = null;
            UserSession.MatnError = null;
        }

        /// <summary>A copy of a serializable object, through binary serialization.</summary>
        public static T DeepClone<T>(T source)
        {
            using (MemoryStream ms = new MemoryStream())
            {
                System.Runtime.Serialization.Formatters.Binary.BinaryFormatter formatter = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
                formatter.Serialize(ms, source);
                ms.Position = 0;
                return (T)formatter.Deserialize(ms);
            }
        }

        /// <summary>Arabic Yeh and Kaf become the Persian letters, so that typed text matches stored text.</summary>
        public static string StandardizeFarsiCharacters(string text)
        {
            if (text == null) return null;
            return text.Replace('\u064A', '\u06CC').Replace('\u0649', '\u06CC').Replace('\u0643', '\u06A9');
        }

        /// <summary>User-typed text with Persian letters standardized and the edges trimmed.</summary>
        public static string GetFilteredStr(string text)
        {
            return StandardizeFarsiCharacters(text ?? string.Empty).Trim();
        }

        #endregion

        #region Database

        public static object ExecuteScalar(string sql)
        {
            return ExecuteScalar(sql, UserSession.ConnStr);
        }

        public static object ExecuteScalar(string sql, string connStr, int cmdTimeout = 15)
        {
            using (SqlConnection conn = new SqlConnection(connStr))
            {
                conn.Open();
                return ExecuteScalar(sql, conn, null, cmdTimeout);
            }
        }

        public static object ExecuteScalar(string sql, SqlConnection conn)
        {
            return ExecuteScalar(sql, conn, null, 15);
        }

        public static object ExecuteScalar(string sql, SqlConnection conn, SqlTransaction trn, int cmdTimeout = 15)
        {
            using (SqlCommand cmd = new SqlCommand(sql, conn, trn))
            {
                cmd.CommandTimeout = cmdTimeout;
                return cmd.ExecuteScalar();
            }
        }

        public static int ExecuteNonQuery(SqlConnection conn, string sql, SqlTransaction trn, int cmdTimeout = 15)
        {
            using (SqlCommand cmd = new SqlCommand(sql, conn, trn))
            {
                cmd.CommandTimeout = cmdTimeout;
                return cmd.ExecuteNonQuery();
            }
        }

        public static int ExecuteNonQuery(string sql, SqlConnection conn, int cmdTimeout)
        {
            return ExecuteNonQuery(conn, sql, null, cmdTimeout);
        }

        /// <summary>As the string overload, for a connection string read from the session.</summary>
        public static string ExecuteNonQuery(string sql, object connStr)
        {
            return ExecuteNonQuery(sql, Convert.ToString(connStr));
        }

        /// <summary>Returns an empty string, or the error's message when the statement fails.</summary>
        public static string ExecuteNonQuery(string sql, string connStr, int cmdTimeout = 15)
        {
            try
            {
                using (SqlConnection conn = new SqlConnection(connStr))
                {
                    conn.Open();
                    ExecuteNonQuery(conn, sql, null, cmdTimeout);
                }
                return string.Empty;
            }
            catch (Exception ex)
            {
                return ex.Message;
            }
        }

        /// <summary>Fills a list from a query; an empty valueField uses textField for the values too.</summary>
        public static void Bind2ComboList(string connStr, ListControl list, string sql, string textField, string valueField, bool withBlankItem)
        {
            list.Items.Clear();
            if (withBlankItem) list.Items.Add(new ListItem(string.Empty, string.Empty));
            foreach (DataRow row in TableHandler.GetDataTable(sql, connStr).Rows)
                list.Items.Add(new ListItem(row[textField].ToString(), row[valueField == string.Empty ? textField : valueField].ToString()));
        }

        /// <summary>Fills a RadComboBox from a query; the blank item's value is "0", which the pages read as none chosen.</summary>
        public static void Bind2DropDownList(string connStr, ref RadComboBox list, string sql, string textField, string valueField, bool withBlankItem)
        {
            list.Items.Clear();
            if (withBlankItem) list.Items.Add(new RadComboBoxItem(string.Empty, "0"));
            foreach (DataRow row in TableHandler.GetDataTable(sql, connStr).Rows)
                list.Items.Add(new RadComboBoxItem(row[textField].ToString(), row[valueField == string.Empty ? textField : valueField].ToString()));
        }

        public static void Bind2ListBox(string connStr, ref ListBox list, string sql, string textField, string valueField, bool withBlankItem)
        {
            Bind2ComboList(connStr, list, sql, textField, valueField, withBlankItem);
        }

        /// <summary>The ORDER BY expression for a text column in Persian order; the databases' Arabic collation already sorts so.</summary>
        public static string FarsiOrder(string column)
        {
            return column;
        }

        /// <summary>
        /// Copies the users, filing classes and recipient groups of each secretariat of the previous
        /// year into its database of the session's year, for a year just made by CreateDabirkhane.
        /// </summary>
        public static void TransferData()
        {
            int year = Cnv2Int(UserSession.CurrentYear);
            foreach (DataRow db in Dabirkhaneha.GetDataTable_ByYear(year.ToString()).Rows)
            {
                string newDb = db["DatabaseName"].ToString().Trim();
                string oldConnStr = GetConnStr(Dabirkhaneha.GetNewDatabaseName(newDb, (year - 1).ToString()));
                foreach (string table in new[] { "j_karbar", "j_clasman", "Grouping" })
                {
                    TableHandler target = new TableHandler(GetConnStr(newDb), table, "select * from " + table);
                    foreach (DataRow row in TableHandler.GetDataTable("select * from " + table, oldConnStr).Rows)
                        target.Table.Rows.Add(row.ItemArray);
                    target.UpdateData();
                }
            }
        }

        /// <summary>Connection string of a database on the session's server, in the form Dabirkhaneha uses.</summary>
        public static string GetConnStr(string databaseName)
        {
            return string.Format("uid=<DB_USER>;pwd=<DB_PASSWORD>;Connection Timeout=15;Max Pool Size = 2000;Initial Catalog= {0};Data Source={1}", databaseName, UserSession.DatabaseServerAdd);
        }

        /// <summary>"Dabir_Main_1403" gives "Dabir_Main"; a name without '_' stays as it is.</summary>
        public static string GetDbNameWithoutYear(string databaseName)
        {
            int i = databaseName.Trim().LastIndexOf('_');
            return i < 0 ? databaseName.Trim() : databaseName.Trim().Substring(0, i);
        }

        /// <summary>
        /// One line per field of the letter that differs between the old and the new copy
        /// ("label : old => new"); empty when nothing changed.
        /// </summary>
        public static string GetDocChanges(Output newO, Output oldO)
        {
            string[,] fields = {
                { "شماره", oldO.SHOM_SABT, newO.SHOM_SABT }, { "تاریخ", oldO.SABT_DATE, newO.SABT_DATE },
                { "موضوع", oldO.MOZOU, newO.MOZOU }, { "خلاصه مکاتبه", oldO.KholaseMokatebe, newO.KholaseMokatebe },
                { "کلمات کلیدی", oldO.KALEMAT, newO.KALEMAT }, { "پیوست", oldO.SHARH_PAY, newO.SHARH_PAY },
                { "کلاسه", oldO.CLASS_COD, newO.CLASS_COD }, { "اولویت", oldO.Priority.ToString(), newO.Priority.ToString() } };
            StringBuilder changes = new StringBuilder();
            for (int i = 0; i < fields.GetLength(0); i++)
                if ((fields[i, 1] ?? "").Trim() != (fields[i, 2] ?? "").Trim())
                    changes.Append(Environment.NewLine + fields[i, 0] + " : " + fields[i, 1] + " => " + fields[i, 2]);
            return changes.ToString();
        }

        #endregion

        #region Log

        /// <summary>
        /// Appends one tab-separated row (date, time, user, action, source, text, letter number and
        /// type key) to RegLog.txt in the server's temporary folder. Logging never stops the caller.
        /// </summary>
        public static void RegLog(string action, string source, string text = "", string shomSabt = "",
            string typeCode = "", string typeDate = "", string typeTime = "")
        {
            try
            {
                object user = HttpContext.Current?.Session?["Code"];
                string row = string.Join("\t", DateTimeUtil.GetPersianShortDateString(DateTime.Now), DateTimeUtil.GetTime(), Convert.ToString(user), action, source, text, shomSabt, typeCode, typeDate, typeTime);
                File.AppendAllText(Path.Combine(GlVariables.ServerTmpPath, "RegLog.txt"), row + Environment.NewLine);
            }
            catch
            {
            }
        }

        #endregion

        #region Messages

        /// <summary>A script (with its tags) that opens the page in a new window, of the given size when known.</summary>
        public static string GetWinOpenScript(string url, string width, string height)
        {
            string size = string.IsNullOrEmpty(width) || string.IsNullOrEmpty(height) ? "" : "width=" + width + ",height=" + height + ",";
            return "<script type=\"text/javascript\">window.open('" + url + "', '_blank', '" + size + "resizable=yes,scrollbars=yes');</script>";
        }

        /// <summary>As GetWinOpenScript: browsers no longer have modal windows.</summary>
        public static string GetWinModalScript(string url, string width, string height)
        {
            return GetWinOpenScript(url, width, height);
        }

        /// <summary>Sends the bytes to the browser as a download of that name and ends the response.</summary>
        public static void OpenFile(string fileName, byte[] content)
        {
            HttpResponse response = HttpContext.Current.Response;
            response.Clear();
            response.ContentType = "application/octet-stream";
            response.AddHeader("Content-Disposition", "attachment; filename=" + HttpUtility.UrlPathEncode(fileName));
            response.BinaryWrite(content);
            response.End();
        }

        /// <summary>Fills the list from the hidden field the page's script keeps ("name|code;name|code;").</summary>
        public static void txtViewState2ListBox(System.Web.UI.HtmlControls.HtmlInputHidden viewState, ref ListBox list)
        {
            list.Items.Clear();
            foreach (string entry in viewState.Value.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
            {
                string[] parts = entry.Split(new[] { '|' }, 2);
                list.Items.Add(new ListItem(parts[0], parts.Length > 1 ? parts[1] : parts[0]));
            }
        }

        /// <summary>Writes the list's items to the hidden field, as txtViewState2ListBox reads them.</summary>
        public static void ListBox2lstboxVeiwState(ListBox list, ref System.Web.UI.HtmlControls.HtmlInputHidden viewState)
        {
            StringBuilder value = new StringBuilder();
            foreach (ListItem item in list.Items) value.Append(item.Text + "|" + item.Value + ";");
            viewState.Value = value.ToString();
        }

        /// <summary>A script (with its tags) that shows the message to the user.</summary>
        public static string GetMsgReadyToShow(string message, int milliseconds)
        {
            return "<script type=\"text/javascript\">alert(\"" + HttpUtility.JavaScriptStringEncode(message ?? "") + "\");</script>";
        }

        /// <summary>Whether the user's code is one of the group's members ("3,5,8").</summary>
        public static bool IsInGroup(string userCode, string groupUsers)
        {
            return Array.IndexOf((groupUsers ?? "").Split(','), userCode.Trim()) >= 0;
        }

        /// <summary>Marks the grid's row of that index (the one chosen before) as selected; false when there is none.</summary>
        public static bool SetGridIndex(ref RadGrid grid, string index)
        {
            int i;
            if (!int.TryParse(index, out i) || i < 0 || i >= grid.Items.Count) return false;
            grid.Items[i].BackColor = System.Drawing.Color.FromArgb(255, 255, 153);
            return true;
        }

        /// <summary>A startup script that shows the page's hidden panel (the end of its element id) at top and left.</summary>
        public static string GetDivReadyToShow(string divId, int top, int left, bool show, string title)
        {
            return "<script type=\"text/javascript\">var d = document.querySelector('[id$=\"" + divId + "\"]'); if (d) { d.style.display = '" + (show ? "block" : "none")
                + "'; d.style.top = '" + top + "px'; d.style.left = '" + left + "px'; d.title = '" + HttpUtility.JavaScriptStringEncode(title) + "'; }</script>";
        }

        /// <summary>Shows a message in the master page's notification at the given place.</summary>
        public static void ShowAlert(MasterPage master, string title, string text, NotificationPosition position, int width)
        {
            ShowMsg(master, title, text, width);
        }

        /// <summary>Shows a message in the master page's notification (RadNotification1); a page without a master shows it in an alert.</summary>
        public static void ShowMsg(MasterPage master, string title, string text)
        {
            ShowMsg(master, title, text, 350);
        }

        public static void ShowMsg(MasterPage master, string title, string text, int width)
        {
            if (master == null)
            {
                Page page = (Page)HttpContext.Current.Handler;
                page.ClientScript.RegisterStartupScript(page.GetType(), "ShowMsg", GetMsgReadyToShow(title + " " + text, 3000), false);
                return;
            }
            RadNotification notification = (RadNotification)master.FindControl("RadNotification1");
            notification.Title = title;
            notification.Text = text;
            notification.Width = Unit.Pixel(width);
            notification.Show();
        }

        #endregion

        #region Files

        /// <summary>Writes the bytes to the file, making its folder when missing.</summary>
        public static void CnvByteArrrayToFile(string path, byte[] content)
        {
            Directory.CreateDirectory(path.Substring(0, path.LastIndexOfAny(new[] { '\\', '/' })));
            File.WriteAllBytes(path, content);
        }

        public static byte[] CnvFileToByteArray(string path)
        {
            return File.ReadAllBytes(path);
        }

        public static byte[] ConvertFileToByteArray(string path)
        {
            return CnvFileToByteArray(path);
        }

        /// <summary>Deletes the files that match the pattern; with AllDirectories the subfolders go too.</summary>
        public static void ClearDirectory(string directory, string pattern, SearchOption option)
        {
            if (!Directory.Exists(directory)) return;
            foreach (string file in Directory.GetFiles(directory, pattern, option))
                File.Delete(file);
            if (option == SearchOption.AllDirectories)
                foreach (string dir in Directory.GetDirectories(directory))
                    Directory.Delete(dir, true);
        }

        #endregion
    }
}
