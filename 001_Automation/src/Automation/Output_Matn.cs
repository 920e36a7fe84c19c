using System;
using System.Data;
using System.Data.SqlClient;

namespace Automation
{
    /// <summary>
    /// The text of an outgoing letter (table Matn), keyed like its letter by type code, date and
    /// time. Inserted through sp_matn and updated through sp_UpdateMatn.
    /// </summary>
    [Serializable]
    public class Output_Matn
    {
        public int Serial { get; set; }
        public string shom_sabt { get; set; }
        public int type_code { get; set; }
        public string type_time { get; set; }
        public string type_date { get; set; }
        public byte[] matn { get; set; }
        public eMatnType TextShape { get; set; }
        public long UnCompressedImgSize { get; set; }

        public Output_Matn()
        {
            shom_sabt = "0";
            TextShape = eMatnType.Doc;
        }

        /// <summary>Loads the text of the letter; a letter without a text row keeps an empty one.</summary>
        public Output_Matn(Output outp, SqlConnection conn)
        {
            shom_sabt = outp.SHOM_SABT;
            type_code = outp.TYPE_CODE;
            type_date = outp.TYPE_DATE;
            type_time = outp.TYPE_TIME;
            TextShape = outp.Text_Shape;
            using (SqlCommand command = new SqlCommand("select * from Matn where type_code=@type_code and type_date=@type_date and type_time=@type_time", conn))
            {
                command.Parameters.Add("@type_code", SqlDbType.Int).Value = type_code;
                command.Parameters.Add("@type_date", SqlDbType.NVarChar).Value = type_date;
                command.Parameters.Add("@type_time", SqlDbType.NVarChar).Value = type_time;
                using (SqlDataReader reader = command.ExecuteReader(CommandBehavior.SingleRow))
                {
                    if (!reader.Read()) return;
                    Serial = GlUtils.Cnv2Int(reader["Serial"]);
                    shom_sabt = reader["shom_sabt"].ToString();
                    TextShape = (eMatnType)GlUtils.Cnv2Int(reader["TextShape"]);
                    if (reader["matn"] != DBNull.Value)
                        matn = (byte[])reader["matn"];
                    UnCompressedImgSize = matn == null ? 0 : matn.Length;
                }
            }
        }

        /// <summary>The new row's Serial is the largest one plus one.</summary>
        public void Insert(SqlConnection conn, SqlTransaction trn)
        {
            Serial = GlUtils.Cnv2Int(GlUtils.ExecuteScalar("select isnull(max(Serial),0) from Matn", conn, trn)) + 1;
            using (SqlCommand command = new SqlCommand("sp_matn", conn, trn))
            {
                command.CommandType = CommandType.StoredProcedure;
                command.Parameters.Add("@Serial", SqlDbType.Int).Value = Serial;
                command.Parameters.Add("@type_code", SqlDbType.Float).Value = type_code;
                command.Parameters.Add("@type_time", SqlDbType.NVarChar).Value = type_time;
                command.Parameters.Add("@type_date", SqlDbType.NVarChar).Value = type_date;
                command.Parameters.Add("@matn", SqlDbType.Image).Value = (object)matn ?? DBNull.Value;
                command.Parameters.Add("@shom_sabt", SqlDbType.NVarChar).Value = shom_sabt;
                command.Parameters.Add("@TextShape", SqlDbType.VarChar).Value = ((int)TextShape).ToString();
                command.ExecuteNonQuery();
            }
        }

        /// <summary>Whether the letter has a text (a stored document or image of some size).</summary>
        public bool MatnIsValid
        {
            get { return matn != null && matn.Length >= 10; }
        }

        /// <summary>The pages of a scanned text: the image, or each image of the zip.</summary>
        public System.Collections.Generic.List<byte[]> OutpImageList
        {
            get
            {
                System.Collections.Generic.List<byte[]> images = new System.Collections.Generic.List<byte[]>();
                if (matn == null) return images;
                if (TextShape != eMatnType.ZipJpgs) images.Add(matn);
                else foreach (System.IO.MemoryStream page in Zip.ReadZip(new System.IO.MemoryStream(matn))) images.Add(page.ToArray());
                return images;
            }
        }

        /// <summary>
        /// Writes the text into the folder of that name in the user's temporary folder: the
        /// document as matn.docx, or the pages as 0.jpg, 1.jpg, ...; returns the folder. With openAfter
        /// the document is the one the editor opens (UploadAction.aspx).
        /// </summary>
        public string CreateDocOrImagesInUserTmpPath(string folderName, bool clearFirst, bool openAfter)
        {
            string folder = System.IO.Path.Combine(UserInfo.TmpDirectory, folderName) + System.IO.Path.DirectorySeparatorChar;
            if (clearFirst) GlUtils.ClearDirectory(folder, "*.*", System.IO.SearchOption.AllDirectories);
            System.IO.Directory.CreateDirectory(folder);
            if (TextShape == eMatnType.Doc)
                GlUtils.CnvByteArrrayToFile(folder + "matn.docx", matn ?? new byte[0]);
            else
                for (int i = 0; i < OutpImageList.Count; i++) GlUtils.CnvByteArrrayToFile(folder + i + ".jpg", OutpImageList[i]);
            if (openAfter && TextShape == eMatnType.Doc) UserSession.uploadAction1DocByteArray = matn;
            return folder;
        }

        public void Update(Output outp, SqlConnection conn, SqlTransaction trn)
        {
            using (SqlCommand command = new SqlCommand("sp_UpdateMatn", conn, trn))
            {
                command.CommandType = CommandType.StoredProcedure;
                command.Parameters.Add("@Shom_Sabt", SqlDbType.NVarChar).Value = outp.SHOM_SABT;
                command.Parameters.Add("@type_code", SqlDbType.Int).Value = outp.TYPE_CODE;
                command.Parameters.Add("@type_time", SqlDbType.NVarChar).Value = outp.TYPE_TIME;
                command.Parameters.Add("@type_date", SqlDbType.NVarChar).Value = outp.TYPE_DATE;
                command.Parameters.Add("@matn", SqlDbType.Image).Value = (object)matn ?? DBNull.Value;
                command.ExecuteNonQuery();
            }
        }
    }
}
