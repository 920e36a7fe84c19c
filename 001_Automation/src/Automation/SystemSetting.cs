/*
 * Holds the outgoing and incoming mail server settings and writes them to SystemSettings in the
 * security database. Update turns each property into a parameter named after its column. It tries
 * an update first and inserts a row only when the update touched none. OutputSlogan is read from
 * the same table on each get.
 */
using System;
using System.Data.SqlClient;

namespace Automation
{
    /// <summary>The mail settings of the system settings row (table SystemSettings of the security database).</summary>
    public class SystemSetting
    {
        public string Send_HostName { get; set; }
        public int Send_Port { get; set; }
        public string Send_EmailAddress { get; set; }
        public string Send_EmailPassword { get; set; }
        public eAuthentication Send_Authentication { get; set; }
        public eInteractionType Send_InteractionType { get; set; }

        public string Receive_HostName { get; set; }
        public int Receive_Port { get; set; }
        public string Receive_EmailAddress { get; set; }
        public string Receive_EmailPassword { get; set; }
        public eAuthentication Receive_Authentication { get; set; }
        public eInteractionType Receive_InteractionType { get; set; }
        public eProtocol Receive_Protocol { get; set; }

        /// <summary>The slogan printed on outgoing letters, as the setup page stores it.</summary>
        public string OutputSlogan
        {
            // No value is cached: every read runs a query on a new connection.
            get { return Convert.ToString(GlUtils.ExecuteScalar("select OutputSlogan from SystemSettings", UserSession.SecurityConnectionString)); }
        }

        /// <summary>Writes the mail settings to the row, which is added when there is none yet.</summary>
        public void Update()
        {
            string[] columns = { "Send_HostName", "Send_Port", "Send_EmailAddress", "Send_EmailPassword", "Send_Authentication", "Send_InteractionType",
                "Receive_HostName", "Receive_Port", "Receive_EmailAddress", "Receive_EmailPassword", "Receive_Authentication", "Receive_InteractionType", "Receive_Protocol" };
            // The values array must stay in the same order as the columns array, since the two are
            // paired by index. Null strings become empty strings and enums become their int
            // values.
            object[] values = { Send_HostName ?? "", Send_Port, Send_EmailAddress ?? "", Send_EmailPassword ?? "", (int)Send_Authentication, (int)Send_InteractionType,
                Receive_HostName ?? "", Receive_Port, Receive_EmailAddress ?? "", Receive_EmailPassword ?? "", (int)Receive_Authentication, (int)Receive_InteractionType, (int)Receive_Protocol };
            using (SqlConnection conn = new SqlConnection(UserSession.SecurityConnectionString))
            using (SqlCommand cmd = new SqlCommand("", conn))
            {
                for (int i = 0; i < columns.Length; i++) cmd.Parameters.AddWithValue("@" + columns[i], values[i]);
                conn.Open();
                // The update has no WHERE clause, so every row of SystemSettings receives the same
                // settings.
                cmd.CommandText = "UPDATE SystemSettings SET " + string.Join(", ", System.Array.ConvertAll(columns, c => c + " = @" + c));
                // Zero affected rows means the table has no row; the insert then reuses the
                // parameters already attached to the command.
                if (cmd.ExecuteNonQuery() == 0)
                {
                    cmd.CommandText = "INSERT INTO SystemSettings (" + string.Join(", ", columns) + ") VALUES (@" + string.Join(", @", columns) + ")";
                    cmd.ExecuteNonQuery();
                }
            }
        }
    }
}
