/*
 * Records and reads the referral notes of an outgoing letter. Each note is one SharhErjaOutput
 * row, tied to the letter by its type code, date and time. Insert copies that key from the Output
 * before writing, either on the caller's connection and transaction or on a new connection of its
 * own. SetSharheErja_All reads every note of the letter back and joins them into one text, looking
 * up the writer's full name in j_Karbar.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace Automation
{
    /// <summary>
    /// A referral note of an outgoing letter (table SharhErjaOutput), keyed by the letter's type
    /// code, date and time.
    /// </summary>
    [Serializable]
    public class Output_SharhErja
    {
        public int type_code { get; set; }
        public string type_date { get; set; }
        public string type_time { get; set; }
        public int user_code1 { get; set; }
        public int user_code2 { get; set; }
        public string sharherja { get; set; }
        public string noErja { get; set; }
        public string dateErja { get; set; }
        public string timeErja { get; set; }
        /// <summary>All notes of the letter, oldest first, one per line.</summary>
        public string sharherja_All { get; set; }

        public Output_SharhErja()
        {
            // The texts start empty, while dateErja and timeErja stay null until set; Insert then
            // writes any that are still null as empty strings.
            sharherja = string.Empty;
            noErja = string.Empty;
            sharherja_All = string.Empty;
        }

        public void SetSharheErja_All(Output outp, SqlConnection conn, SqlTransaction trn)
        {
            // The text is cleared first, so a second call rebuilds it instead of appending the
            // same notes again.
            sharherja_All = string.Empty;
            // The left join keeps a note whose user_code1 has no j_Karbar row; the name part of
            // that line is then empty.
            using (SqlCommand command = new SqlCommand("select s.dateErja, s.timeErja, s.noErja, s.sharherja, k.Full_Name from SharhErjaOutput s left join j_Karbar k on k.Code = s.user_code1 " +
                "where s.type_code=@type_code and s.type_date=@type_date and s.type_time=@type_time order by s.dateErja, s.timeErja", conn, trn))
            {
                command.Parameters.Add("@type_code", SqlDbType.Int).Value = outp.TYPE_CODE;
                command.Parameters.Add("@type_date", SqlDbType.NVarChar).Value = outp.TYPE_DATE;
                command.Parameters.Add("@type_time", SqlDbType.NVarChar).Value = outp.TYPE_TIME;
                using (SqlDataReader reader = command.ExecuteReader())
                    while (reader.Read())
                        sharherja_All += string.Format("{0} {1} {2} ({3}) : {4}", reader["dateErja"], reader["timeErja"], reader["Full_Name"], reader["noErja"], reader["sharherja"]).Trim() + Environment.NewLine;
            }
        }

        public void Insert(Output outp, string connStr)
        {
            using (SqlConnection conn = new SqlConnection(connStr))
            {
                conn.Open();
                // A null transaction lets the insert run on its own, committed as soon as it
                // executes.
                Insert(outp, conn, null);
            }
        }

        /// <summary>The note goes on the given letter; type_code, type_date and type_time follow it.</summary>
        public void Insert(Output outp, SqlConnection conn, SqlTransaction trn)
        {
            // The key is taken from the letter on every insert, so it replaces whatever key the
            // object held before.
            type_code = outp.TYPE_CODE;
            type_date = outp.TYPE_DATE;
            type_time = outp.TYPE_TIME;
            using (SqlCommand command = new SqlCommand("INSERT INTO SharhErjaOutput (type_date, type_time, type_code, user_code1, user_code2, sharherja, noErja, dateErja, timeErja) " +
                "VALUES (@type_date, @type_time, @type_code, @user_code1, @user_code2, @sharherja, @noErja, @dateErja, @timeErja)", conn, trn))
            {
                command.Parameters.Add("@type_date", SqlDbType.NVarChar).Value = type_date;
                command.Parameters.Add("@type_time", SqlDbType.NVarChar).Value = type_time;
                command.Parameters.Add("@type_code", SqlDbType.Int).Value = type_code;
                command.Parameters.Add("@user_code1", SqlDbType.Int).Value = user_code1;
                command.Parameters.Add("@user_code2", SqlDbType.Int).Value = user_code2;
                command.Parameters.Add("@sharherja", SqlDbType.NVarChar).Value = (object)sharherja ?? string.Empty;
                command.Parameters.Add("@noErja", SqlDbType.NVarChar).Value = (object)noErja ?? string.Empty;
                command.Parameters.Add("@dateErja", SqlDbType.NVarChar).Value = (object)dateErja ?? string.Empty;
                command.Parameters.Add("@timeErja", SqlDbType.NVarChar).Value = (object)timeErja ?? string.Empty;
                command.ExecuteNonQuery();
            }
        }
    }
}
