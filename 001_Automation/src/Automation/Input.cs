using System;
using System.Data;
using System.Data.SqlClient;
using Automation.CSCode.DBManager;

namespace Automation
{
    /// <summary>
    /// One routing row of an incoming letter (table Input): the letter SHOM_SABT as held by
    /// LOCATION for the receiver GIRANDE, with its serial.
    /// </summary>
    [Serializable]
    public class Input
    {
        public string SHOM_SABT { get; set; }
        public string SABT_DATE { get; set; }
        public int GIRANDE { get; set; }
        public int SerialNo { get; set; }
        public int USER_CODE { get; set; }
        public byte VAZ_NAMEH { get; set; }
        public string Dakheli { get; set; }
        /// <summary>For an internal letter, the number of the outgoing letter it was made from; empty otherwise.</summary>
        public string DakheliOutPutShomSabt { get; set; }
        public Input_Matn InpMath { get; set; }
        public Output Outp { get; set; }

        public Input()
        {
            SHOM_SABT = string.Empty;
            SABT_DATE = string.Empty;
            Dakheli = "0";
            DakheliOutPutShomSabt = string.Empty;
        }

        /// <summary>Every routing row of the letter.</summary>
        public static DataTable GetDataTable(string ShomSabt, SqlConnection Conn, SqlTransaction trn)
        {
            using (SqlCommand command = new SqlCommand("select * from Input where ltrim(rtrim(SHOM_SABT)) = @SHOM_SABT", Conn, trn))
            {
                command.Parameters.AddWithValue("@SHOM_SABT", ShomSabt.Trim());
                DataTable table = new DataTable();
                using (SqlDataReader reader = command.ExecuteReader()) { table.Load(reader); }
                return table;
            }
        }
    }
}
