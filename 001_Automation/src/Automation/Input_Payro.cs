/*
 * Holds one row for the Payro table and writes it with a parameterised INSERT on the caller's
 * connection and transaction. A new object has Change set to false and Text_Shape set to "2". The
 * caller fills in the number and date fields and then calls Insert. The fld_ and tbl_ constants
 * are not used by Insert, which names its Payro columns directly.
 */
using System;

using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data.SqlClient;

namespace Automation
{
    [Serializable()]
    public class Input_Payro
    {
        #region ConstantDefinitions
        public const string fld_ShomSabt = "Shom_Sabt";
        public const string fld_ShomAtfi = "Shom_Atfi";
        public const string fld_DateAtfi = "Date_Atfi";
        public const string fld_Change = "Change";
        public const string fld_TextShape = "TEXT_SHAPE";
        public const string tbl_ShomSabtInput = "ShomSabtInput";
        #endregion

        #region PrivateMenbers
        
        private string shom_Sabt;

        /// <summary>
        /// Written to the SHOM_PAYR column. The property name and the column name differ.
        /// </summary>
        private string shom_Payro;

        /// <summary>
        /// Written to the DATE_PAYR column, as a string.
        /// </summary>
        private string date_Payro;

        private string payro_ShomSabt;

        private string payro_SabtDate;

        /// <summary>
        /// Sent as the CHANGE parameter. It stays false unless the caller sets it.
        /// </summary>
        private bool change ;

        /// <summary>
        /// Stored and sent as text, and defaults to "2".
        /// </summary>
        private string text_Shape ;

        #endregion

        #region Propertys
        public string Shom_Sabt
        {
            get
            {
                return this.shom_Sabt;
            }
            set
            {
                this.shom_Sabt = value;
            }
        }

        public string Shom_Payro
        {
            get
            {
                return this.shom_Payro;
            }
            set
            {
                this.shom_Payro = value;
            }
        }

        public string Date_Payro
        {
            get
            {
                return this.date_Payro;
            }
            set
            {
                this.date_Payro = value;
            }
        }

        public string Payro_ShomSabt
        {
            get
            {
                return this.payro_ShomSabt;
            }
            set
            {
                this.payro_ShomSabt = value;
            }
        }

        public string Payro_SabtDate
        {
            get
            {
                return this.payro_SabtDate;
            }
            set
            {
                this.payro_SabtDate = value;
            }
        }

        public bool Change
        {
            get
            {
                return this.change;
            }
            set
            {
                this.change = value;
            }
        }

        public string Text_Shape
        {
            get
            {
                return this.text_Shape;
            }
            set
            {
                this.text_Shape = value;
            }
        }

        #endregion
         
        #region Constructors

        /// <summary>
        /// Only Change and Text_Shape get defaults here. The five string fields stay null until
        /// they are assigned.
        /// </summary>
        public Input_Payro()
        {
            this.change = false;
            this.text_Shape = "2";
        }

        /// <summary>
        /// conn must already be open. trn may be null, and then the command runs without a
        /// transaction. Errors from ExecuteNonQuery are not caught, so the caller's transaction
        /// handling decides what happens next.
        /// </summary>
        public void Insert(SqlConnection conn, SqlTransaction trn)
        {
            string SQLCmd;

            SQLCmd = "INSERT INTO Payro (SHOM_SABT, SHOM_PAYR, DATE_PAYR, Payro_ShomSabt, Payro_SabtDate, CHANGE, TEXT_SHAPE)" +
                " VALUES (@SHOM_SABT, @SHOM_PAYR, @DATE_PAYR, @Payro_ShomSabt, @Payro_SabtDate, @CHANGE, @TEXT_SHAPE)";

            using (SqlCommand cmd = new SqlCommand(SQLCmd, conn, trn))
            {
                // A null property gives a parameter whose Value is null, and SqlClient rejects
                // that as a parameter that was not supplied. Every string field must therefore be
                // set, or set to DBNull, before Insert.
                cmd.Parameters.Add(new SqlParameter("@SHOM_SABT", this.Shom_Sabt));
                cmd.Parameters.Add(new SqlParameter("@SHOM_PAYR", this.Shom_Payro));
                cmd.Parameters.Add(new SqlParameter("@DATE_PAYR", this.Date_Payro));
                cmd.Parameters.Add(new SqlParameter("@Payro_ShomSabt", this.Payro_ShomSabt));
                cmd.Parameters.Add(new SqlParameter("@Payro_SabtDate", this.Payro_SabtDate));
                // The bool is sent as a Bit parameter, inferred from its .NET type.
                cmd.Parameters.Add(new SqlParameter("@CHANGE", this.Change));
                cmd.Parameters.Add(new SqlParameter("@TEXT_SHAPE", this.Text_Shape));
                // Execute the command
                cmd.ExecuteNonQuery();
            }
        }

        #endregion
    }
}
