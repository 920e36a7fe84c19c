/*
 * Holds a stored procedure's name and an optional SqlParameter array so both travel as one value;
 * the one-argument constructor leaves Parameters null, so any consumer must allow for a procedure
 * with no parameters.
 */
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data.SqlClient;
namespace Automation.CSCode.DBManager
{
    public class StoredProcedure
    {
        private string name;
        private SqlParameter[] parameters;
        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        public SqlParameter[] Parameters
        {
            get { return parameters; }
            set { parameters = value; }
        }

        public StoredProcedure(string name)
        {
            this.name = name;

        }
        /// <summary>
        /// The array is stored by reference, so later changes the caller makes to it show through
        /// Parameters.
        /// </summary>
        public StoredProcedure(string name, SqlParameter[] parameters)
        {
            this.name = name;
            this.parameters = parameters;

        }
    }
}
