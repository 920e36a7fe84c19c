/*
 * Adds missing columns to existing databases and normalises stored Persian text. RepairDB first
 * works on the security database: it adds any settings columns that are absent and reads the list
 * of secretariat database names, either all of them or those of the session's year. It closes that
 * connection, then opens each listed database to add Output.SendStatus. AddColumnIfMissing checks
 * sys.columns before it alters a table, so running the repair again changes nothing.
 * RepairFarsiCharacters is separate and walks every user table of the one database it is given.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using Automation.CSCode.DBManager;

namespace Automation
{
    /// <summary>
    /// Brings databases made by older code up to what the program reads: the columns that the
    /// create scripts lack, and Arabic Yeh/Kaf in stored text turned into the Persian letters.
    /// </summary>
    public static class RepairDatabase
    {
        /// <summary>Repairs the security database and every registered secretariat database.</summary>
        public static void RepairDB()
        {
            RepairDB("select DatabaseName from Dabirkhane");
        }

        /// <summary>Repairs the security database and the secretariat databases of the session's year.</summary>
        public static void RepairDB_CurrentYear()
        {
            RepairDB("select DatabaseName from Dabirkhane where Year = @Year", new SqlParameter("@Year", UserSession.CurrentYear));
        }

        private static void RepairDB(string dbQuery, params SqlParameter[] parameters)
        {
            DataTable dbs = new DataTable();
            using (SqlConnection conn = new SqlConnection(UserSession.SecurityConnectionString))
            {
                conn.Open();
                // WITH VALUES fills existing rows with the default, so older rows read 0 instead
                // of NULL.
                AddColumnIfMissing(conn, "SystemSettings", "DocDateDirection", "int DEFAULT 0 WITH VALUES");
                // The mail settings that SystemSetting.Update writes and GlVariables reads.
                foreach (string side in new[] { "Send_", "Receive_" })
                {
                    foreach (string column in new[] { "HostName", "EmailAddress", "EmailPassword" })
                        AddColumnIfMissing(conn, "SystemSettings", side + column, "nvarchar(100) NOT NULL DEFAULT '' WITH VALUES");
                    foreach (string column in new[] { "Port", "Authentication", "InteractionType" })
                        AddColumnIfMissing(conn, "SystemSettings", side + column, "int NOT NULL DEFAULT 0 WITH VALUES");
                }
                AddColumnIfMissing(conn, "SystemSettings", "Receive_Protocol", "int NOT NULL DEFAULT 0 WITH VALUES");
                using (SqlCommand cmd = new SqlCommand(dbQuery, conn))
                {
                    cmd.Parameters.AddRange(parameters);
                    // The names are loaded into a table so that the reader and the security
                    // connection can close before any other database is opened.
                    using (SqlDataReader dr = cmd.ExecuteReader()) { dbs.Load(dr); }
                }
            }
            foreach (DataRow row in dbs.Rows)
            {
                // The name is trimmed before GlUtils.GetConnStr builds the connection string for
                // that database.
                using (SqlConnection conn = new SqlConnection(GlUtils.GetConnStr(row["DatabaseName"].ToString().Trim())))
                {
                    conn.Open();
                    AddColumnIfMissing(conn, "Output", "SendStatus", "tinyint NOT NULL DEFAULT 0 WITH VALUES");
                }
            }
        }

        private static void AddColumnIfMissing(SqlConnection conn, string table, string column, string definition)
        {
            using (SqlCommand cmd = new SqlCommand("select count(*) from sys.columns where object_id = object_id(@Table) and name = @Column", conn))
            {
                cmd.Parameters.AddWithValue("@Table", table);
                cmd.Parameters.AddWithValue("@Column", column);
                // An existing column returns here, leaving the table untouched. If the table
                // itself is missing, object_id gives NULL, the count is 0, and the ALTER below
                // then throws.
                if (GlUtils.Cnv2Int(cmd.ExecuteScalar()) > 0) return;
            }
            GlUtils.ExecuteNonQuery(conn, string.Format("ALTER TABLE [{0}] ADD [{1}] {2}", table, column, definition), null);
        }

        /// <summary>Replaces Arabic Yeh and Kaf with the Persian letters in every character column of the database.</summary>
        public static void RepairFarsiCharacters(string connStr)
        {
            using (SqlConnection conn = new SqlConnection(connStr))
            {
                conn.Open();
                List<string[]> columns = new List<string[]>();
                foreach (DataRow table in TableHandler.GetDataTable("select name from sys.tables", conn, null).Rows)
                {
                    // The condition where 1 = 0 returns no rows, only the result's schema, so the
                    // reader gives each column's type name without reading any data.
                    using (SqlCommand cmd = new SqlCommand(string.Format("select * from [{0}] where 1 = 0", table["name"]), conn))
                    using (SqlDataReader dr = cmd.ExecuteReader())
                        for (int i = 0; i < dr.FieldCount; i++)
                            if (Array.IndexOf(new[] { "nvarchar", "varchar", "nchar", "char" }, dr.GetDataTypeName(i).ToLower()) >= 0)
                                columns.Add(new[] { table["name"].ToString(), dr.GetName(i) });
                }
                foreach (string[] col in columns)
                {
                    // Each matched column is rewritten in every row. Arabic Yeh and Alef Maksura
                    // both become Persian Yeh, Arabic Kaf becomes Persian Kaf, and all other
                    // characters stay as they are. A NULL value stays NULL, since REPLACE of NULL
                    // is NULL.
                    string sql = string.Format("UPDATE [{0}] SET [{1}] = REPLACE(REPLACE(REPLACE([{1}], @ArabicYeh, @Yeh), @AlefMaksura, @Yeh), @ArabicKaf, @Kaf)", col[0], col[1]);
                    using (SqlCommand cmd = new SqlCommand(sql, conn))
                    {
                        cmd.Parameters.AddWithValue("@ArabicYeh", "\u064A");
                        cmd.Parameters.AddWithValue("@AlefMaksura", "\u0649");
                        cmd.Parameters.AddWithValue("@Yeh", "\u06CC");
                        cmd.Parameters.AddWithValue("@ArabicKaf", "\u0643");
                        cmd.Parameters.AddWithValue("@Kaf", "\u06A9");
                        cmd.ExecuteNonQuery();
                    }
                }
            }
        }
    }
}
