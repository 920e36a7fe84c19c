/*
 * Maps rows of j_sazman to organisation objects and back. The int constructor loads one row by
 * code over its own connection, and GetDataTable lists code and name pairs. Insert and Update
 * write the current properties through the shared Save, over a connection the caller has already
 * opened. Delete removes a row by code over its own connection and reports failure as text instead
 * of throwing.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace Automation
{
    /// <summary>An outside organisation that letters are sent to or come from (table j_sazman).</summary>
    [Serializable]
    public class OrgDefine
    {
        public int Code { get; set; }
        public string Name { get; set; }
        public string Address { get; set; }
        public string Tell { get; set; }
        public string Fax { get; set; }
        public string Email { get; set; }

        public OrgDefine()
        {
        }

        /// <summary>Reads the organisation from the user's database; an unknown code (an internal receiver) throws, as its callers expect.</summary>
        public OrgDefine(int code)
        {
            using (SqlConnection conn = new SqlConnection(UserSession.ConnStr))
            using (SqlCommand cmd = new SqlCommand("select * from j_sazman where code = @code", conn))
            {
                cmd.Parameters.AddWithValue("@code", code);
                conn.Open();
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    // This line is reached only when no row matched, so the object is never half
                    // filled: callers get either every property set or the exception.
                    if (!reader.Read()) throw new ArgumentException("No organisation with code " + code);
                    Code = Convert.ToInt32(reader["code"]);
                    Name = reader["sazman"].ToString();
                    Address = reader["address"].ToString();
                    Tell = reader["tell"].ToString();
                    Fax = reader["fax"].ToString();
                    Email = reader["Email"].ToString();
                }
            }
        }

        /// <summary>The organisations whose name contains the given text (all for an empty text), by name.</summary>
        public static DataTable GetDataTable(string name)
        {
            using (SqlConnection conn = new SqlConnection(UserSession.ConnStr))
            using (SqlDataAdapter da = new SqlDataAdapter("select code, sazman as Sazman from j_sazman where sazman like @name order by sazman", conn))
            {
                // The filtered text is wrapped in wildcards, so a search for "ab" matches every
                // name that contains ab anywhere, and the rows come back ordered by name.
                da.SelectCommand.Parameters.AddWithValue("@name", "%" + GlUtils.GetFilteredStr(name) + "%");
                DataTable dt = new DataTable();
                da.Fill(dt);
                return dt;
            }
        }

        /// <summary>Inserts the organisation under the next free code, which Code then holds.</summary>
        public void Insert(SqlConnection conn)
        {
            // The new code is one above the largest existing one, so a largest code of 12 gives
            // 13. It is assigned before Save so that the insert writes it and the caller can read
            // it afterwards.
            Code = GlUtils.Cnv2Int(GlUtils.ExecuteScalar("select max(code) from j_sazman", conn)) + 1;
            Save("insert into j_sazman (code, sazman, address, tell, fax, Email) values (@code, @sazman, @address, @tell, @fax, @Email)", conn);
        }

        public void Update(SqlConnection conn)
        {
            // The row is found by Code, so Code must already hold the organisation's key, as the
            // int constructor or Insert leaves it.
            Save("update j_sazman set sazman = @sazman, address = @address, tell = @tell, fax = @fax, Email = @Email where code = @code", conn);
        }

        private void Save(string sql, SqlConnection conn)
        {
            using (SqlCommand cmd = new SqlCommand(sql, conn))
            {
                // Each text property goes in as an empty string when it is null, so an
                // organisation built with the empty constructor still fills every text column.
                cmd.Parameters.AddWithValue("@code", Code);
                cmd.Parameters.AddWithValue("@sazman", Name ?? "");
                cmd.Parameters.AddWithValue("@address", Address ?? "");
                cmd.Parameters.AddWithValue("@tell", Tell ?? "");
                cmd.Parameters.AddWithValue("@fax", Fax ?? "");
                cmd.Parameters.AddWithValue("@Email", Email ?? "");
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>Returns an empty string, or the error's message when the delete fails.</summary>
        public static string Delete(int code)
        {
            try
            {
                using (SqlConnection conn = new SqlConnection(UserSession.ConnStr))
                using (SqlCommand cmd = new SqlCommand("delete from j_sazman where code = @code", conn))
                {
                    cmd.Parameters.AddWithValue("@code", code);
                    conn.Open();
                    cmd.ExecuteNonQuery();
                }
                return string.Empty;
            }
            catch (Exception ex)
            {
                // Any exception lands here, including a failure to open the connection, so callers
                // tell success from failure only by whether the result is empty.
                return ex.Message;
            }
        }
    }
}
