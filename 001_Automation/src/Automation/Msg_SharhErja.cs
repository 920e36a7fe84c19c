/*
 * Keeps the note recorded when a message goes to one receiver. BuildSharhErja composes the text
 * from the current user, the receiver and the message time. Insert stores it in SharhErjaMsg under
 * the message code and the sender and receiver codes, and Read loads it back by the same three
 * keys. Insert and Read run on the caller's connection and transaction.
 */
using System;
using System.Data.SqlClient;

namespace Automation
{
    /// <summary>The note of a message to one receiver (table SharhErjaMsg), as Input_SharhErja is a letter's.</summary>
    [Serializable]
    public class Msg_SharhErja
    {
        public string Sharh { get; set; }

        /// <summary>The note of sending the message to the receiver: sender, receiver, date and time.</summary>
        public void BuildSharhErja(string receiverName, int receiverCode, Msg msg)
        {
            // The text starts with a (*) marker, and each part sits on its own line; the date
            // comes from the session and the time from the message.
            Sharh = "(*)" + Environment.NewLine + " فرستنده:  " + UserInfo.FullName + Environment.NewLine + " گيرنده:  " + receiverName + " (" + receiverCode + ")" + Environment.NewLine
                + " تاريخ ارسال:  " + UserSession.FCurrentDate + Environment.NewLine + " ساعت ارسال:  " + msg.tTime + Environment.NewLine;
        }

        public void Insert(Msg msg, SqlConnection conn, SqlTransaction trn)
        {
            using (SqlCommand cmd = new SqlCommand("INSERT INTO SharhErjaMsg (MsgCode, FromUserCode, ToUserCode, Sharh) VALUES (@MsgCode, @FromUserCode, @ToUserCode, @Sharh)", conn, trn))
            {
                cmd.Parameters.AddWithValue("@MsgCode", msg.Code);
                cmd.Parameters.AddWithValue("@FromUserCode", msg.From_Code);
                cmd.Parameters.AddWithValue("@ToUserCode", msg.User_Code);
                // A note that was never built is stored as an empty string, not NULL.
                cmd.Parameters.AddWithValue("@Sharh", Sharh ?? string.Empty);
                cmd.ExecuteNonQuery();
            }
        }

        internal void Read(Msg msg, SqlConnection conn, SqlTransaction trn)
        {
            using (SqlCommand cmd = new SqlCommand("select Sharh from SharhErjaMsg where MsgCode = @MsgCode and FromUserCode = @FromUserCode and ToUserCode = @ToUserCode", conn, trn))
            {
                cmd.Parameters.AddWithValue("@MsgCode", msg.Code);
                cmd.Parameters.AddWithValue("@FromUserCode", msg.From_Code);
                cmd.Parameters.AddWithValue("@ToUserCode", msg.User_Code);
                // When no row matches, ExecuteScalar gives null, and Convert.ToString turns that
                // into an empty string, so Sharh is never null after Read.
                Sharh = Convert.ToString(cmd.ExecuteScalar());
            }
        }
    }
}
