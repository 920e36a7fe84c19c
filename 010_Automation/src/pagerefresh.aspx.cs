/*
 * Polls on every load for new items in three mailboxes of the signed-in user (incoming letters in
 * Input, letters in output awaiting his signature, and unarchived EMAIlBOX messages) and raises an
 * alarm through two hidden fields. For each mailbox it reads the newest date-time key and compares
 * it with the key last stored in that user's UserSummary row. When the newest key sorts after the
 * stored one, it fills the hidden fields and writes the newer key back, so the same item alarms
 * only once. All queries share one connection, and the page tells the browser to reload it every
 * 60 seconds.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data.SqlClient;
using System.Web.Configuration;

namespace Automation
{
    public class PageRefresh : System.Web.UI.Page, System.Web.SessionState.IRequiresSessionState
    {
        protected HtmlHead HEAD1;
        /// <summary>
        /// Holds three ';'-separated fields: target page, message text and a sender label. A later
        /// mailbox check overwrites the value set by an earlier one.
        /// </summary>
        protected HtmlInputHidden hdnParam2RightPnl;
        /// <summary>
        /// Set to "1" when any mailbox has an item newer than the stored key, and left empty
        /// otherwise.
        /// </summary>
        protected HtmlInputHidden hdnAlarmActivated;

        /// <summary>
        /// Reused by all three checks: the newest key found, and the key last stored in UserSummary
        /// for the mailbox in hand.
        /// </summary>
        string TDateTime;
        string TLastDateTime;

        protected void Page_Load(object sender, EventArgs e)
        {
            string UserCode = Convert.ToString(UserInfo.Code).Trim();
            // Written before the user check, so the browser keeps reloading every 60 seconds even
            // when there is no user code.
            Response.Write("<meta HTTP-EQUIV=Refresh CONTENT=60>");
            Response.Cache.SetCacheability(HttpCacheability.NoCache);
            
            // With no user code nothing is queried and the hidden fields keep their markup values.
            if (UserCode == string.Empty)
                return;
            // Cleared first, so the alarm from the previous load does not carry over.
            hdnAlarmActivated.Value = "";

            try
            {
                // One connection serves every command below and is closed when the block ends,
                // including when an exception jumps to the catch.
                using (SqlConnection conn = new SqlConnection(UserSession.ConnStr))
                {
                    conn.Open();
                    // A user with no UserSummary row gets one, so the updates below store what he has seen.
                    ExecuteNonQuery("insert into UserSummary (USER_CODE) select @UserCode where not exists (select * from UserSummary where USER_CODE = @UserCode)", conn, new SqlParameter("@UserCode", UserCode));
                    // STR pads ERJA_CODE to a fixed width with leading spaces, hence the Trim
                    // calls below. ExecuteScalar keeps only the first row, which the DESC order
                    // makes the newest.
                    string sqlstr = "select (ERJA_DATE + ERJA_TIME + ';' + str(ERJA_CODE)) as DateTime " +
                                         " from  Input " +
                                         " WHERE  LOCATION= @UserCode " +
                                         " AND VAZ_NAMEH=1 " +
                                         " order by  ERJA_DATE + ERJA_TIME  DESC ";
                    object obj = ExecuteScalar(sqlstr, conn, new SqlParameter("@UserCode", UserCode));
                    // No matching row gives null, so the incoming check is skipped.
                    if (obj != null && obj != DBNull.Value)
                    {
                        // vals[0] is the date plus time key and vals[1] is the code used to look
                        // up the sender name.
                        string[] vals = obj.ToString().Split(';');
                        TDateTime = vals[0].Trim();


                        sqlstr = "select (INP_CART_DATE_TIME) as InpCartDateTime " +
                                               " from  UserSummary " +
                                               " WHERE   USER_CODE = @UserCode";
                        obj = ExecuteScalar(sqlstr, conn, new SqlParameter("@UserCode", UserCode));

                        // Reset so that a missing or NULL stored value compares as the empty
                        // string.
                        TLastDateTime = string.Empty;

                        if ((obj != null) && (obj != DBNull.Value))
                            TLastDateTime = obj.ToString();

                        // An empty stored key sorts before any non-empty key, so a user's first
                        // matching letter always raises the alarm. Equal keys give 0 and no alarm.
                        if ((TDateTime != null) && (TLastDateTime.CompareTo(TDateTime) < 0))
                        {
                            hdnAlarmActivated.Value = "1";
                            // Code "0" gets a fixed sender label instead of a j_karbar lookup.
                            if (vals[1].Trim() == "0")
                                hdnParam2RightPnl.Value = @"pInputCartable.aspx;نامه وارده جدید دارید;دبیرخانه";
                            else
                            {
                                sqlstr = "select FULL_NAME " +
                                         " from  j_karbar " +
                                         " WHERE  CODE = @Code";
                                obj = ExecuteScalar(sqlstr, conn, new SqlParameter("@Code", vals[1].Trim()));
                                hdnParam2RightPnl.Value = @"pInputCartable.aspx;نامه وارده جدید دارید;" + Convert.ToString(obj);
                            }
                            // Storing the newest key means the next refresh finds nothing newer
                            // until another letter arrives.
                            sqlstr = "update UserSummary set INP_CART_DATE_TIME = @DateTime WHERE USER_CODE= @UserCode";
                            ExecuteNonQuery(sqlstr, conn, new SqlParameter("@DateTime", TDateTime), new SqlParameter("@UserCode", UserCode));
                        }
                    }

                    // Picks output rows whose first unsigned ParafTable entry in SerialNo order
                    // names this user, so only letters waiting on him count.
                    sqlstr = "select(TYPE_DATE + TYPE_TIME) as DateTime " +
                     " from output " +
                     " where  tamam='1' " +
                     " and eslahi='0' " +
                     " and emza=0 " +
                     " and (select top 1  SignerCode " +
                            " from  ParafTable " +
                            " where Sign = '0' " +
                            " and (Type_Code = output.type_code) " +
                            " and (Type_Date = output.type_date) " +
                            " and (Type_Time = output.type_time) " +
                            " order by SerialNo)= @UserCode" +
                     " order by TYPE_DATE + TYPE_TIME DESC";
                    obj = ExecuteScalar(sqlstr, conn, new SqlParameter("@UserCode", UserCode));

                    if (obj != null && obj != DBNull.Value)
                    {
                        // This key has no code part, so it is used whole without splitting.
                        TDateTime = obj.ToString();

                        sqlstr = "select (OUT_CART_DATE_TIME) as OutCartDateTime " +
                                               " from  UserSummary " +
                                               " WHERE   USER_CODE = @UserCode";
                        obj = ExecuteScalar(sqlstr, conn, new SqlParameter("@UserCode", UserCode));

                        TLastDateTime = string.Empty;

                        if ((obj != null) && (obj != DBNull.Value))
                            TLastDateTime = obj.ToString();

                        // Same rule as the incoming check: alarm only when the newest key sorts
                        // after the stored OUT_CART_DATE_TIME.
                        if ((TDateTime != null) && (TLastDateTime.CompareTo(TDateTime) < 0))
                        {
                            hdnAlarmActivated.Value = "1";
                            hdnParam2RightPnl.Value = @"pOutputCartable.aspx;نامه صادره جدید دارید;";
                            sqlstr = "update UserSummary set OUT_CART_DATE_TIME = @DateTime WHERE USER_CODE= @UserCode";
                            ExecuteNonQuery(sqlstr, conn, new SqlParameter("@DateTime", TDateTime), new SqlParameter("@UserCode", UserCode));
                            // Returning here skips the mail check, so an output alarm is what the
                            // hidden field shows even if the incoming check also fired.
                            return;
                        }
                    }

                    // As with the incoming query, the code part after ';' is padded by STR and
                    // trimmed below.
                    sqlstr = "select (dDATE + tTIME + ';' + str(From_Code)) as DateTime " +
                                 " from  EMAIlBOX " +
                                 " WHERE  USER_CODE= @UserCode AND Archive='0' " +
                                 " order by  dDATE + tTIME  DESC ";
                    obj = ExecuteScalar(sqlstr, conn, new SqlParameter("@UserCode", UserCode));
                    if (obj != null && obj != DBNull.Value)
                    {
                        string[] strVals = obj.ToString().Split(';');
                        TDateTime = strVals[0].Trim();
                        string FromCode = strVals[1].Trim();

                        sqlstr = "select (MSG_CART_DATE_TIME) as MsgDateTime " +
                                               " from  UserSummary " +
                                               " WHERE   USER_CODE = @UserCode";
                        obj = ExecuteScalar(sqlstr, conn, new SqlParameter("@UserCode", UserCode));

                        TLastDateTime = string.Empty;

                        if ((obj != null) && (obj != DBNull.Value))
                            TLastDateTime = obj.ToString();

                        // Compared with MSG_CART_DATE_TIME, the mail counterpart of the two stored
                        // keys above.
                        if ((TDateTime != null) && (TLastDateTime.CompareTo(TDateTime) < 0))
                        {
                            hdnAlarmActivated.Value = "1";

                            sqlstr = "select FULL_NAME " +
                                     " from  j_karbar " +
                                     " WHERE  CODE = @Code";
                            obj = ExecuteScalar(sqlstr, conn, new SqlParameter("@Code", strVals[1].Trim()));

                            // The third field carries the FULL_NAME found for the sender's code.
                            hdnParam2RightPnl.Value = @"pMailCart.aspx;پیغام جدید دارید;" + obj.ToString();
                            sqlstr = "update UserSummary set MSG_CART_DATE_TIME = @DateTime WHERE USER_CODE= @UserCode";
                            ExecuteNonQuery(sqlstr, conn, new SqlParameter("@DateTime", TDateTime), new SqlParameter("@UserCode", UserCode));
                        }
                    }
                }
            }
            catch (Exception)
            {
            }

        }

        /// <summary>
        /// Returns the first column of the first row, or null when the query yields no rows. The
        /// command uses a 15-second timeout on the caller's open connection.
        /// </summary>
        private static object ExecuteScalar(string sqlstr, SqlConnection conn, params SqlParameter[] parameters)
        {
            using (SqlCommand cmd = new SqlCommand(sqlstr, conn))
            {
                cmd.CommandTimeout = 15;
                // Callers build new SqlParameter objects for each call, because a parameter
                // already attached to one command's collection cannot be added to another.
                cmd.Parameters.AddRange(parameters);
                return cmd.ExecuteScalar();
            }
        }

        /// <summary>
        /// Returns the number of rows affected.
        /// </summary>
        private static int ExecuteNonQuery(string sqlstr, SqlConnection conn, params SqlParameter[] parameters)
        {
            // Used both for the conditional insert, which affects 0 or 1 rows, and for the key
            // updates. The caller ignores the count it returns.
            using (SqlCommand cmd = new SqlCommand(sqlstr, conn))
            {
                cmd.CommandTimeout = 15;
                cmd.Parameters.AddRange(parameters);
                return cmd.ExecuteNonQuery();
            }
        }

        protected System.Web.Profile.DefaultProfile Profile
        {
            get { return ((System.Web.Profile.DefaultProfile)(this.Context.Profile)); }
        }
        protected ASP.global_asax ApplicationInstance
        {
            get
            {
                return ((ASP.global_asax)(this.Context.ApplicationInstance));
            }
        }
    }
}
