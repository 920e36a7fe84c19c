using System;
using System.Data;
using System.Data.SqlClient;
using Pririnex.Utility.DateTimeSuit;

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

        /// <summary>
        /// Refers this copy of the letter (SHOM_SABT, GIRANDE, SerialNo) from the current user to
        /// each receiver of the comma-separated list, through POASP_ErjaeNameVarede. Returns the
        /// message the page shows.
        /// </summary>
        public string Erja(string receivers, int girOut, bool exitFromCartable, string order, object followUpDate, int archiveFolder)
        {
            j_Karbar substitute = UserSession.Karbar_Janeshinkonande == null ? null : (j_Karbar)UserSession.Karbar;
            using (SqlConnection conn = new SqlConnection(UserSession.ConnStr))
            using (SqlCommand command = new SqlCommand("POASP_ErjaeNameVarede", conn))
            {
                command.CommandType = CommandType.StoredProcedure;
                SqlParameter result = command.Parameters.Add("@RETURN_VALUE", SqlDbType.Int);
                result.Direction = ParameterDirection.Output;
                command.Parameters.Add("@KodeKarbareJari", SqlDbType.Int).Value = GlUtils.Cnv2Int(UserInfo.Code);
                command.Parameters.Add("@NameKarbareJari", SqlDbType.NVarChar, 70).Value = UserInfo.FullName;
                command.Parameters.Add("@ShomareSabt", SqlDbType.NVarChar, 20).Value = SHOM_SABT;
                command.Parameters.Add("@Girande", SqlDbType.Int).Value = GIRANDE;
                command.Parameters.Add("@KodeJaneshin", SqlDbType.Int).Value = substitute == null ? 0 : substitute.Code;
                command.Parameters.Add("@NameJaneshin", SqlDbType.NVarChar, 70).Value = substitute == null ? string.Empty : substitute.Full_Name;
                command.Parameters.Add("@Girandegan", SqlDbType.NVarChar, -1).Value = receivers;
                command.Parameters.Add("@KhoroojAzKartabl", SqlDbType.Bit).Value = exitFromCartable;
                command.Parameters.Add("@TarikhePeigiri", SqlDbType.NVarChar, 10).Value = followUpDate ?? DBNull.Value;
                command.Parameters.Add("@TarikheRooz", SqlDbType.NVarChar, 10).Value = UserSession.FCurrentDate;
                command.Parameters.Add("@Saat", SqlDbType.NVarChar, 8).Value = DateTimeUtil.GetTime();
                command.Parameters.Add("@DastooreErja", SqlDbType.NVarChar, -1).Value = order ?? string.Empty;
                command.Parameters.Add("@CurrentSerial", SqlDbType.Int).Value = SerialNo;
                command.Parameters.Add("@BayganiShakhsi", SqlDbType.Int).Value = archiveFolder;
                command.Parameters.Add("@Roonevesht", SqlDbType.Bit).Value = girOut != 0;
                conn.Open();
                command.ExecuteNonQuery();
                return GlUtils.Cnv2Int(result.Value) == 0 ? "نامه ارجاع شد." : "خطا ! ارجاع انجام نشد.";
            }
        }

        /// <summary>Removes one receiver's copy of the letter and its referral notes (POASP_DeleteGirandeVarede).</summary>
        public static void DeleteThisGirande(string ShomSabt, int Girande, SqlConnection Conn, SqlTransaction trn)
        {
            using (SqlCommand command = new SqlCommand("POASP_DeleteGirandeVarede", Conn, trn))
            {
                command.CommandType = CommandType.StoredProcedure;
                command.Parameters.Add("@ShomareSabteVarede", SqlDbType.NVarChar, 20).Value = ShomSabt.Trim();
                command.Parameters.Add("@GirandeVarede", SqlDbType.Int).Value = Girande;
                command.ExecuteNonQuery();
            }
        }

        /// <summary>Removes the letter's references, follow-ups and scans (POASP_DeleteAtfiPayroMailInput).</summary>
        public static void DeleteAtfiPayroMailInputHistory(string ShomSabt, SqlConnection Conn, SqlTransaction trn)
        {
            using (SqlCommand command = new SqlCommand("POASP_DeleteAtfiPayroMailInput", Conn, trn))
            {
                command.CommandType = CommandType.StoredProcedure;
                command.Parameters.Add("@ShomareSabteVarede", SqlDbType.NVarChar, 20).Value = ShomSabt.Trim();
                command.ExecuteNonQuery();
            }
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
