using System.Data;
using System.Data.SqlClient;

namespace Automation
{
    /// <summary>How a letter came or goes (table typeSend: Code, send).</summary>
    public static class TypeSend
    {
        public static DataTable GetDataTable(SqlConnection conn, int cmdTimeout = 15)
        {
            return CSCode.DBManager.TableHandler.GetDataTable("select code as Code, send from typeSend order by code", conn, null, cmdTimeout);
        }
    }
}
