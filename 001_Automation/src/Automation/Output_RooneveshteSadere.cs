/*
 * Records a row in RooneveshteSadere that ties a registration number taken from an Output object
 * to a signer code and an archive flag, then writes a log entry. The constructor sets the number
 * and clears the flag. signerCode must be assigned after construction. Insert then writes all
 * three values through the caller's connection and optional transaction.
 */
using System;
using System.Data.SqlClient;
using Telerik.Web.UI;
namespace Automation
{
    [Serializable()]
    public class Output_RooneveshteSadere
    {
        // properties of class
        private int shomareSabtField;
        private string signerCodeField;
        private bool archiveField;


        public int shomareSabt
        {
            get
            {
                return shomareSabtField;
            }
            set
            {
                shomareSabtField = value;
            }
        }
        public string signerCode
        {
            get
            {
                return signerCodeField;
            }
            set
            {
                signerCodeField = value;
            }
        }
        public bool archive
        {
            get
            {
                return archiveField;
            }
            set
            {
                archiveField = value;
            }
        }

        /// <summary>
        /// Only shomareSabt and archive are set here. signerCode stays null until assigned, and
        /// Insert both sends it as a parameter and calls ToString on it for the log.
        /// </summary>
        public Output_RooneveshteSadere(Output OutP)
        {
            this.shomareSabtField = GlUtils.Cnv2Int(OutP.SHOM_SABT);
            this.archiveField = false;
        }

        /// <summary>
        /// The connection must already be open, because it is not opened here, and trn is attached
        /// only when it is non-null. The log entry is written after ExecuteNonQuery, so an insert
        /// that throws leaves no log entry.
        /// </summary>
        public void Insert(SqlConnection _connection, SqlTransaction trn, int cmdTimeout = 15)
        {
            using (SqlCommand _command = new SqlCommand())
            {
                _command.CommandTimeout = cmdTimeout;
                if (trn != null) _command.Transaction = trn;
                _command.Connection = _connection;
                _command.CommandText = @"INSERT INTO RooneveshteSadere (ShomareSabt, UserCode, Archive) VALUES (@ShomareSabt, @UserCode, @Archive)";
                _command.Parameters.AddWithValue("@ShomareSabt", this.shomareSabt);
                _command.Parameters.AddWithValue("@UserCode", this.signerCode);
                _command.Parameters.AddWithValue("@Archive", this.archive);
                _command.ExecuteNonQuery();
                GlUtils.RegLog(" Insert - SignerCode = " + this.signerCode.ToString(), " Output_RooneveshteSadere.cs", string.Empty, this.shomareSabt.ToString(), "", "", "");
            }
        }
    }
}
