/*
 * Reads one user's groups from the Grouping table. GetDataTable returns the user's groups as a
 * table with a blank first row added, and GetGrpUsers returns the Group_Users text of one group.
 */
using System;
using System.Data;

using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data.SqlClient;
namespace Automation
{
   [Serializable]
    public class Grouping 
    {

      public Grouping() { }
        /// <summary>
        /// The integer UserCode is formatted into the SQL text. The TableHandler overload that
        /// takes a transaction is used only when trn is supplied.
        /// </summary>
        public  static DataTable GetDataTable(int UserCode,  SqlConnection _connection, SqlTransaction trn = null, int cmdTimeout = 15)
        {
            string SQLCmd;
       
               SQLCmd = string.Format("SELECT  *  FROM  Grouping  WHERE  User_Code ={0}  ORDER BY Group_Name ",
                          UserCode.ToString());
            DataTable dt;
            if (trn == null)
                dt = new Automation.CSCode.DBManager.TableHandler(_connection, "Grouping", SQLCmd).Table;
            else
                dt = new Automation.CSCode.DBManager.TableHandler(_connection, "Grouping", SQLCmd ,trn).Table ;
            //____________INSERT BLANK RECORD___________

            DataRow dr = dt.NewRow();
            dr["Group_Name"] = string.Empty ;
            dr["Group_Users"] = string.Empty ;
            // The blank row is inserted at index 0 after loading, so a list bound to this table
            // starts with an empty choice. Its other columns keep their defaults.
            dt.Rows.InsertAt(dr, 0);

            return dt;
        }

        // Get Group Users Of Givin UserCode and GrpCode
        public static string GetGrpUsers(int UserCode, int GrpCode, SqlConnection Conn , SqlTransaction trn = null, int cmdTimeout = 15)
        {

            string GrpUsers = string.Empty;
            string SQLCmd = string.Format("SELECT  Group_Users  FROM  Grouping  WHERE User_Code = {0}  AND  Group_Code = {1} ORDER BY Group_Name ", UserCode.ToString(), GrpCode.ToString());

            // Value is null when no row matches, which gives an empty string. A NULL Group_Users
            // arrives as DBNull, whose ToString is also empty.
            object Value = GlUtils.ExecuteScalar(SQLCmd, Conn, trn , 15);
            if (Value != null )
                GrpUsers = Value.ToString();
            return GrpUsers;
        }

    }
}
