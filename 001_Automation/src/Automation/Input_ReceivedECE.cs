using System;
using System.Data.SqlClient;


namespace Automation
{
    /// <summary>
    /// Provides static helpers that delete rows from Received_ECE by eID.
    /// </summary>
    [Serializable]
    public class Input_ReceivedECE
    {
        public Input_ReceivedECE()
        {

        }


        #region Static Methods

        #region Static Delete Methods
        /// <summary>
        /// به یک SqlConnection نوشته شده است Delete این کلاس تابع
        /// </summary>
        public static void Delete(int eID, SqlConnection Conn, SqlTransaction trn = null, 
                                    int cmdTimeout = 15) 
        {
            // eID is an int, so the formatted SQL holds only a number.
            string SQLString = string.Format(@"DELETE FROM Received_ECE WHERE eID= {0}", eID.ToString());

            // Both branches make the same call, so a null trn is passed through to
            // ExecuteNonQuery.
            if (trn != null)
                GlUtils.ExecuteNonQuery(Conn, SQLString, trn, cmdTimeout);
			else
			    GlUtils.ExecuteNonQuery(Conn, SQLString, trn, cmdTimeout);
        }



        /// <summary>
        /// به یک رشته اتصال نوشته شده است Delete این کلاس تابع
        /// </summary>
        public static void Delete(int eID, string ConnStr)
        {
            string SQLString = string.Format(@"DELETE FROM Received_ECE WHERE eID= {0}", eID.ToString());

            try
            {
                // Any exception from the delete is swallowed, so callers get no signal when the
                // row was not removed.
                GlUtils.ExecuteNonQuery(SQLString, ConnStr, 15);
            }
            catch (Exception)
            {                
            }
        }
        #endregion


        #endregion


    }
}
