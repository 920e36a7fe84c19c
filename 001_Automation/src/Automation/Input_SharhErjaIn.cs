/*
 * Keeps the note text for one copy of a letter, which is identified by its registration number,
 * its receiver (Girande) and its SerialNo. A note is either built empty from an Input or loaded by
 * the reading constructor. The reading constructor fills ID and Sharh only when a matching row
 * exists. Insert adds a new row from the three keys and the text, while Update rewrites only the
 * text of the row whose ID was loaded. GetDataTable returns every receiver's notes for one letter.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace Automation
{
    /// <summary>
    /// The running referral text of one receiver's copy of an incoming letter (table SharhErjaIn).
    /// </summary>
    [Serializable]
    public class Input_SharhErjaIn
    {
        public long ID { get; set; }
        public string SHOM_SABT { get; set; }
        public int Girande { get; set; }
        public int SerialNo { get; set; }
        public string Sharh { get; set; }

        public Input_SharhErjaIn()
        {
            Sharh = string.Empty;
            // A note that has not been read from a row starts at SerialNo 1 with empty text.
            SerialNo = 1;
        }

        /// <summary>A new note for that copy of the letter.</summary>
        public Input_SharhErjaIn(Input Inp) : this()
        {
            SHOM_SABT = Inp.SHOM_SABT;
            Girande = Inp.GIRANDE;
            SerialNo = Inp.SerialNo;
        }

        public Input_SharhErjaIn(string ShomSabt, SqlConnection Conn, SqlTransaction trn, int Girande, int SerialNo)
        {
            // SHOM_SABT keeps the value exactly as passed in, while the query compares trimmed
            // values.
            SHOM_SABT = ShomSabt;
            this.Girande = Girande;
            this.SerialNo = SerialNo;
            Sharh = string.Empty;
            using (SqlCommand command = new SqlCommand("select * from SharhErjaIn where ltrim(rtrim(SHOM_SABT)) = @SHOM_SABT and GIRANDE = @GIRANDE and SerialNo = @SerialNo", Conn, trn))
            {
                command.Parameters.AddWithValue("@SHOM_SABT", ShomSabt.Trim());
                command.Parameters.AddWithValue("@GIRANDE", Girande);
                command.Parameters.AddWithValue("@SerialNo", SerialNo);
                // If several rows match, SingleRow means only the first one is read.
                using (SqlDataReader reader = command.ExecuteReader(CommandBehavior.SingleRow))
                {
                    // When no row matches, ID stays 0 and Sharh stays empty. Such a note has to be
                    // stored with Insert, because Update finds its row only by ID.
                    if (!reader.Read()) return;
                    ID = GlUtils.Cnv2Long(reader["ID"]);
                    Sharh = reader["Sharh"].ToString();
                }
            }
        }

        public static DataTable GetDataTable(string ShomSabt, SqlConnection Conn, SqlTransaction trn)
        {
            // Receiver and serial are not filtered here, so the table holds the notes of every
            // copy of the letter.
            using (SqlCommand command = new SqlCommand("select * from SharhErjaIn where ltrim(rtrim(SHOM_SABT)) = @SHOM_SABT", Conn, trn))
            {
                command.Parameters.AddWithValue("@SHOM_SABT", ShomSabt.Trim());
                DataTable table = new DataTable();
                using (SqlDataReader reader = command.ExecuteReader()) { table.Load(reader); }
                return table;
            }
        }

        public void Insert(SqlConnection Conn, SqlTransaction trn)
        {
            using (SqlCommand command = new SqlCommand("insert into SharhErjaIn (SHOM_SABT, GIRANDE, SerialNo, Sharh) values (@SHOM_SABT, @GIRANDE, @SerialNo, @Sharh)", Conn, trn))
            {
                command.Parameters.AddWithValue("@SHOM_SABT", SHOM_SABT);
                command.Parameters.AddWithValue("@GIRANDE", Girande);
                command.Parameters.AddWithValue("@SerialNo", SerialNo);
                // A null Sharh is stored as an empty string rather than NULL.
                command.Parameters.Add("@Sharh", SqlDbType.NText).Value = Sharh ?? string.Empty;
                command.ExecuteNonQuery();
            }
        }

        public void Update(SqlConnection Conn, SqlTransaction trn)
        {
            using (SqlCommand command = new SqlCommand("update SharhErjaIn set Sharh = @Sharh where ID = @ID", Conn, trn))
            {
                command.Parameters.Add("@Sharh", SqlDbType.NText).Value = Sharh ?? string.Empty;
                // Only ID picks the row. Changing SHOM_SABT, Girande or SerialNo on the object
                // does not move the note to another copy.
                command.Parameters.Add("@ID", SqlDbType.BigInt).Value = ID;
                command.ExecuteNonQuery();
            }
        }
    }
}
