/*
 * Encrypts and decrypts strings, byte arrays, files and line arrays with Rijndael in its default
 * CBC mode with PKCS7 padding, and stores one password in a file under a key fixed in code. Every
 * password-based overload derives its material the same way: PasswordDeriveBytes over the password
 * and one shared salt literal, reading 32 bytes for the key and then 16 for the IV. Data written
 * by an Encrypt overload can therefore be read back by the matching Decrypt overload only while
 * the salt, byte counts and call order stay the same. Text becomes bytes as UTF-16
 * (Encoding.Unicode) on both sides. The file also defines Input_Matn, a serializable row object
 * for the MailInput table that is loaded, inserted and deleted over ADO.NET.
 */
#region Using Section

using System;
using System.IO;
using System.Text;
using System.Security.Cryptography;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using Automation.CSCode.DBManager;

#endregion

namespace Automation
{
	/// <summary>
	/// Declared abstract with only static members, so it is used through the class name and never
	/// instantiated.
	/// </summary>
	public abstract class Cryptographer
    {

        #region PasswordFile
        /// <summary>
        /// Creates the password file, replacing any existing one.
        /// It creates the file with "Advanced Encryption Standard" algorithm
        /// </summary>
        /// <param name="password">The password that will be saved to file.</param>
        public static void CreatePasswordFile(string passwordFile, string password)
        {

            // The password is stored as UTF-16 bytes, and GetPasswordFromFile decodes it with the
            // same encoding, so changing the encoding on one side breaks the round trip.
            byte[] clearData = Encoding.Unicode.GetBytes(password);
            // FileMode.Create truncates an existing file, so an earlier password is replaced
            // rather than appended to.
            FileStream fileStream = new FileStream(passwordFile, FileMode.Create,
                FileAccess.Write); //Create the file

            //Encrypt the file
            Rijndael rijndael = Rijndael.Create();
            // This key and the IV below are fixed in code and must match the copies in
            // GetPasswordFromFile byte for byte, or reading the file back fails the padding check.
            rijndael.Key = Encoding.ASCII.GetBytes("KEY-PLACEHOLDER!");
            rijndael.IV = new byte[]
                 {
                    1,
                    2,
                    3,
                    4,
                    5,
                    6,
                    7,
                    8,
                    9,
                    16,
                    17,
                    18,
                    19,
                    20,
                    21,
                    22
                 };
            // Closing the CryptoStream writes the final padded block and also closes the
            // underlying file stream.
            CryptoStream cs = new CryptoStream(fileStream, rijndael.CreateEncryptor(),
                CryptoStreamMode.Write);
            cs.Write(clearData, 0, clearData.Length);
            cs.Close();

        }

        public static string GetPasswordFromFile(string passwordFile)
        {
            // Checked first so that a missing file produces a message naming the path, rather than
            // the FileStream constructor's own exception.
            if (!(File.Exists(passwordFile)))
                throw new Exception("Can not find " + passwordFile +
                    ".Password file missing.");
            //Open the file to read
            FileStream fileStream = new FileStream(passwordFile, FileMode.Open, FileAccess.Read);
            MemoryStream ms = new MemoryStream();
            byte[] key = Encoding.ASCII.GetBytes("KEY-PLACEHOLDER!");
            byte[] iv = new byte[]
                 {
                    1,
                    2,
                    3,
                    4,
                    5,
                    6,
                    7,
                    8,
                    9,
                    16,
                    17,
                    18,
                    19,
                    20,
                    21,
                    22
                 };

            // Copies the whole cipher file into memory in 1024-byte chunks; the last pass reads 0
            // bytes, writes nothing and ends the loop.
            int bloqueSize = 1024;
            byte[] temp = new byte[bloqueSize];

            do
            {
                int leidos = fileStream.Read(temp, 0, bloqueSize);
                ms.Write(temp, 0, leidos);
                if (leidos == 0) break;
            } while (true);

            // Closes file
            fileStream.Close();
            // Decryption starts only after the whole file is buffered, because DecryptRawData
            // works on a complete array; a wrong key or a damaged file surfaces as its generic
            // 'Incorrect Data' exception.
            byte[] decryptedData = DecryptRawData(ms.ToArray(),
                key, iv);
            ms.Close();

            // Example: a 5-character password is 10 UTF-16 bytes, stored as one 16-byte padded
            // block, and decodes back to the same 5 characters.
            return Encoding.Unicode.GetString(decryptedData);

        }
        #endregion

        #region String Encryption &Decryption
        /// <summary>
        /// Raw data encryption
        /// </summary>
        /// <param name="clearData">The data that will be encrypted as a byte array.</param>
        private static byte[] EncryptRawData(byte[] clearData, byte[] key, byte[] iv)
        {

            // Shared encryption core for the string and byte-array overloads: it encrypts the
            // whole input into a memory buffer with the key and IV it is given.
            MemoryStream ms = new MemoryStream();
            Rijndael rijndael = Rijndael.Create();

            rijndael.Key = key;
            rijndael.IV = iv;

            CryptoStream cs = new CryptoStream(ms, rijndael.CreateEncryptor(),
                CryptoStreamMode.Write);
            cs.Write(clearData, 0, clearData.Length);
            cs.Close();

            // Read only after cs.Close, because the final padded block is written on close;
            // ToArray still returns the bytes of a closed MemoryStream.
            byte[] encryptedData = ms.ToArray();
            ms.Close();

            return encryptedData;
        }


        /// <summary>
        /// String encryption
        /// </summary>
        /// <param name="clearText">The text that will be encrypted.</param>
        /// <param name="password">The password that will be used as the encryption key.</param>
        public static string Encrypt(string clearText, string password)
        {

            byte[] clearData = Encoding.Unicode.GetBytes(clearText);
            // The key and IV come from one PasswordDeriveBytes instance in this order, 32 bytes
            // then 16. Successive GetBytes calls continue the same derived sequence, so swapping
            // the calls changes both values and Decrypt would no longer reproduce them.
            PasswordDeriveBytes pdb = new PasswordDeriveBytes(password,
                Encoding.ASCII.GetBytes("SALT-PLACEHOLDER"));

            byte[] encryptedData = EncryptRawData(clearData,
                pdb.GetBytes(32), pdb.GetBytes(16));

            // Example: "ab" is 4 UTF-16 bytes, padded to one 16-byte block, giving 24 Base64
            // characters.
            return Convert.ToBase64String(encryptedData);

        }

        /// <summary>
        /// Data encryption.
        /// </summary>
        /// <param name="clearData">The data that will be encrypted as a byte array.</param>
        /// <param name="password">The password that will be used as the encryption key.</param>
        public static byte[] Encrypt(byte[] clearData, string password)
        {

            PasswordDeriveBytes pdb = new PasswordDeriveBytes(password,
                Encoding.ASCII.GetBytes("SALT-PLACEHOLDER"));

            // Uses the same derivation as the string overload, so encrypting
            // Encoding.Unicode.GetBytes(s) here gives the same bytes the string overload
            // Base64-encodes for s.
            return EncryptRawData(clearData, pdb.GetBytes(32), pdb.GetBytes(16));


        }

        /// <summary>
        /// File encryption
        /// </summary>
        /// <param name="fileIn">The name of input file.</param>
        /// <param name="fileOut">The name of output file.</param>
        /// <param name="password">The password that will be used as the encryption key.</param>
        public static void Encrypt(string fileIn, string fileOut, string password)
        {

            //Open the input file
            FileStream readFileStream = new FileStream(fileIn, FileMode.Open, FileAccess.Read);

            //Create the output
            FileStream writeFileStream = new FileStream(fileOut, FileMode.Create,
                FileAccess.Write);

            //Get the password and iv for encryption
            PasswordDeriveBytes pdb = new PasswordDeriveBytes(password,
                Encoding.ASCII.GetBytes("SALT-PLACEHOLDER"));

            //Encrypt
            Rijndael rijndael = Rijndael.Create();
            // Key first, then IV, in the same order as every other password-based overload; the
            // decrypting side depends on this order.
            rijndael.Key = pdb.GetBytes(32);
            rijndael.IV = pdb.GetBytes(16);
            CryptoStream cs = new CryptoStream(writeFileStream, rijndael.CreateEncryptor(),
                CryptoStreamMode.Write);

            //Used for temporary storage of bytes waiting to be written.
            int bloqueSize = 4096;
            // Streams the input in 4096-byte chunks, so the file never has to fit in memory; a
            // 0-byte read marks the end of input, and the zero-length write just before the break
            // adds nothing.
            byte[] temp = new byte[bloqueSize];

            do
            {
                int leidos = readFileStream.Read(temp, 0, bloqueSize);
                cs.Write(temp, 0, leidos);
                if (leidos == 0) break;
            } while (true);

            //Close both streams
            cs.Close();
            // cs.Close on the previous line already flushed the final block and closed the output
            // file, so only the input stream is left to close here.
            readFileStream.Close();

        }

        /// <summary>
        /// Writes the lines as one UTF-16 text, joined by CR LF with no line break after the last
        /// line, encrypted under the password-derived key; the ref-array Decrypt overload splits it
        /// back. Example: {"a","b"} is encrypted as a, CR, LF, b.
        /// </summary>
        public static void Encrypt(string[] lines, string fileOut, string password)
        {
            //Create the output
            FileStream writeFileStream = new FileStream(fileOut, FileMode.Create,
                FileAccess.Write);

            //Get the password and iv for encryption
            PasswordDeriveBytes pdb = new PasswordDeriveBytes(password,
                Encoding.ASCII.GetBytes("SALT-PLACEHOLDER"));

            //Encrypt
            Rijndael rijndael = Rijndael.Create();
            rijndael.Key = pdb.GetBytes(32);
            rijndael.IV = pdb.GetBytes(16);
            CryptoStream cs = new CryptoStream(writeFileStream, rijndael.CreateEncryptor(),
                CryptoStreamMode.Write);

            //Write the lines
            for (int i = 0; i < lines.Length; i++)
            {
                byte[] line = null;
                // Add linefeed characters when not the last line
                if (i < lines.Length - 1)
                    line = Encoding.Unicode.GetBytes(lines[i] + "\r\n");
                else
                    line = Encoding.Unicode.GetBytes(lines[i]);
                // Each line goes into the CryptoStream as soon as it is encoded; the cipher text
                // is complete only when cs.Close pads and writes the last block.
                cs.Write(line, 0, line.Length);
            }

            //Close stream
            cs.Close();

        }

        /// <summary>
        /// Decrypts a complete in-memory array with the given key and IV; GetPasswordFromFile and
        /// the string and byte-array Decrypt overloads go through here, while the two file-reading
        /// overloads use their own streams.
        /// </summary>
        private static byte[] DecryptRawData(byte[] cipherData, byte[] key, byte[] iv)
        {
            MemoryStream ms = new MemoryStream();

            Rijndael rijndael = Rijndael.Create();
            rijndael.Key = key;
            rijndael.IV = iv;
            byte[] decryptedData;
            CryptoStream cs = new CryptoStream(ms, rijndael.CreateDecryptor(),
                    CryptoStreamMode.Write);
            cs.Write(cipherData, 0, cipherData.Length);
            try
            {
                // PKCS7 padding is checked when Close flushes the final block, so a wrong key or
                // altered data usually fails here; any such error is replaced by one generic
                // message, and the original exception is not kept.
                cs.Close();
                decryptedData = ms.ToArray();


            }
            catch
            {
                decryptedData = null;
                throw new Exception("Incorrect Data.You are using invalid input data " +
                    "or incorrect password.");
            }
            finally
            {
                // Runs on both paths; on success the plain bytes were already copied out by
                // ToArray.
                ms.Close();
            }
            return decryptedData;

        }
        /// <summary>
        /// String decryption.
        /// </summary>
        /// <param name="cipherText">The text that will be decrypted.</param>
        /// <param name="password"> The password that will be used as the decryption key.</param>
        public static string Decrypt(string cipherText, string password)
        {

            // The input must be Base64 as produced by the string Encrypt; otherwise
            // FormatException is thrown here, before any decryption.
            byte[] cipherData = Convert.FromBase64String(cipherText);
            PasswordDeriveBytes pdb = new PasswordDeriveBytes(password,
                Encoding.ASCII.GetBytes("SALT-PLACEHOLDER"));
            byte[] decryptedData = DecryptRawData(cipherData,
                pdb.GetBytes(32), pdb.GetBytes(16));

            // Decoded as UTF-16 to mirror the string Encrypt.
            return Encoding.Unicode.GetString(decryptedData);

        }

        /// <summary>
        /// Data decryption.
        /// </summary>
        /// <param name="cipherData">The data that will be decrypted as a byte array.</param>
        /// <param name="password">The password that will be used as the decryption key.</param>
        public static byte[] Decrypt(byte[] cipherData, string password)
        {
            PasswordDeriveBytes pdb = new PasswordDeriveBytes(password,
                Encoding.ASCII.GetBytes("SALT-PLACEHOLDER"));

            return DecryptRawData(cipherData, pdb.GetBytes(32), pdb.GetBytes(16));
        }

        /// <summary>
        /// File decryption
        /// </summary>
        /// <param name="fileIn">The name of input file.</param>
        /// <param name="fileOut">The name of output file.</param>
        /// <param name="password">The password that will be used as the decryption key.</param>
        public static void Decrypt(string fileIn, string fileOut, string password)
        {
            //Open the input file
            FileStream readFileStream = new FileStream(fileIn, FileMode.Open, FileAccess.Read);

            //Create the output
            FileStream writeFileStream = new FileStream(fileOut, FileMode.Create,
                FileAccess.Write);

            //Get the password and IV for encryption
            PasswordDeriveBytes pdb = new PasswordDeriveBytes(password,
                Encoding.ASCII.GetBytes("SALT-PLACEHOLDER"));

            //Decrypt
            Rijndael rijndael = Rijndael.Create();
            rijndael.Key = pdb.GetBytes(32);
            rijndael.IV = pdb.GetBytes(16);
            CryptoStream cs = new CryptoStream(writeFileStream, rijndael.CreateDecryptor(),
                CryptoStreamMode.Write);

            //Used for temporary storage of bytes waiting to be written.
            int bloqueSize = 4096;
            byte[] temp = new byte[bloqueSize];

            // Reading and the final Close are wrapped, so a padding failure becomes the generic
            // 'Incorrect Data' exception; by then the output file has already been created, and it
            // may be left empty or partly written.
            try
            {
                do
                {

                    int leidos = readFileStream.Read(temp, 0, bloqueSize);
                    cs.Write(temp, 0, leidos);
                    if (leidos == 0)
                        break;
                } while (true);

                cs.Close();
            }
            catch
            {
                throw new Exception("Incorrect Data.You are using invalid input file " +
                    "or incorrect password.");
            }
            finally
            {
                // Only the input is closed here; on success cs.Close has already closed the output
                // file.
                readFileStream.Close();

            }

        }

        /// <summary>
        /// Decrypts a file written by the line-array Encrypt in memory and hands back its lines
        /// through the ref parameter, which is assigned only when decryption succeeds.
        /// </summary>
        public static void Decrypt(string fileIn, ref string[] decryptedlines, string password)
        {
            //Open the input file
            FileStream readFileStream = new FileStream(fileIn, FileMode.Open, FileAccess.Read);

            //Create the output
            MemoryStream writeFileStream = new MemoryStream();

            //Get the password and IV for encryption
            PasswordDeriveBytes pdb = new PasswordDeriveBytes(password,
                Encoding.ASCII.GetBytes("SALT-PLACEHOLDER"));

            //Decrypt
            Rijndael rijndael = Rijndael.Create();
            rijndael.Key = pdb.GetBytes(32);
            rijndael.IV = pdb.GetBytes(16);
            CryptoStream cs = new CryptoStream(writeFileStream, rijndael.CreateDecryptor(),
                CryptoStreamMode.Write);

            //Used for temporary storage of bytes waiting to be written.
            int bloqueSize = 4096;
            byte[] temp = new byte[bloqueSize];

            try
            {
                do
                {

                    int leidos = readFileStream.Read(temp, 0, bloqueSize);
                    cs.Write(temp, 0, leidos);
                    if (leidos == 0)
                        break;
                } while (true);

                cs.Close();

                //Extract the lines.
                string decryptedText = Encoding.Unicode.GetString(writeFileStream.ToArray());
                // Splitting on CR alone leaves each following piece starting with LF, and the Trim
                // below removes it. Example: a, CR, LF, b splits into "a" and LF+"b", which trim
                // to "a" and "b". Trim also strips any leading or trailing spaces the lines
                // originally had.
                decryptedlines = decryptedText.Split('\r');
                for (int i = 0; i < decryptedlines.Length; i++)
                    decryptedlines[i] = decryptedlines[i].Trim();
            }
            catch
            {
                throw new Exception("Incorrect Data.You are using invalid input file or " +
                    "incorrect password.");
            }
            finally
            {
                readFileStream.Close();

            }
        }
        #endregion
    }
    /// <summary>
    /// Serializable holder for one MailInput row, looked up by SHOM_SABT, which every query
    /// compares after trimming; the raw blob is kept in Img, and loading also unpacks it into
    /// InpImageList.
    /// </summary>
    [Serializable]
    public class Input_Matn
    {
        private long mailInputIDField;

        private string sHOM_SABTField;

        private string fileNameField;

        private byte[] imgField;
        private long unCompressedImgSizeField;
        private bool matnIsValidField;
        private List<byte[]> inpImageListField;

        public long MailInputID
        {
            get { return this.mailInputIDField; }
            set { this.mailInputIDField = value; }
        }

        public string SHOM_SABT
        {

            // Trims on read, so values padded in the database come back clean; a null field makes
            // this getter throw NullReferenceException, which Insert would also hit.
            get { return this.sHOM_SABTField.Trim(); }
            set { this.sHOM_SABTField = value; }
        }
        public string FileName
        {
            get { return this.fileNameField; }
            set { this.fileNameField = value; }
        }
        public byte[] Img
        { get { return imgField; } set { imgField = value; } }
        /// <summary>
        /// GetData sets this to the raw blob length, before any zip is expanded.
        /// </summary>
        public long UnCompressedImgSize { get => unCompressedImgSizeField; set => unCompressedImgSizeField = value; }
        public bool MatnIsValid { get => matnIsValidField; set => matnIsValidField = value; }
        public List<byte[]> InpImageList { get => inpImageListField; set => inpImageListField = value; }

        public Input_Matn()
        {

        }

        /// <summary>
        /// Uses the caller's already-open connection; quotes in ShomSabt are doubled, and null
        /// becomes an empty string, before the value is placed in the SQL literal.
        /// </summary>
        public Input_Matn(string ShomSabt, SqlConnection conn)
        {

            string commandText = string.Format("select * from MailInput where ltrim(rtrim(SHOM_SABT))='{0}'", (ShomSabt ?? "").Replace("'", "''"));
            GetData(commandText, conn);

        }

        /// <summary>
        /// Opens its own connection from UserSession.ConnStr and disposes it once the row is read.
        /// </summary>
        public Input_Matn(string ShomSabt)
        {
            string commandText = string.Format("select * from MailInput where ltrim(rtrim(SHOM_SABT))='{0}'", (ShomSabt ?? "").Replace("'", "''"));
            using (SqlConnection conn = new SqlConnection(UserSession.ConnStr.ToString()))
            {
                conn.Open();

                GetData(commandText, conn);
            }
        }

        /// <summary>
        /// Fills the fields from the first matching row only; when no row matches, Read returns
        /// false and the first column access throws InvalidOperationException.
        /// </summary>
        private void GetData(string commandText, SqlConnection conn)
        {
            using (SqlCommand command = new SqlCommand(commandText, conn))
            {
                using (SqlDataReader reader = command.ExecuteReader(CommandBehavior.SingleRow))
                {
                    reader.Read();
                    this.sHOM_SABTField = reader["sHOM_SABT"].ToString();
                    this.mailInputIDField = GlUtils.Cnv2Long(reader["mailInputID"]);
                    this.fileNameField = reader["fileName"].ToString();
                    // A NULL blob becomes an empty array, so the Length checks below never see
                    // null.
                    imgField = reader["ImgName"] != System.DBNull.Value ? (byte[])reader["ImgName"] : new byte[0];

                    List<MemoryStream> imageMemoryStreamList = new List<MemoryStream>();
                    UnCompressedImgSize = Img.Length;
                    // A FileName of 'zipjpgs' marks the blob as a zip that Zip.ReadZip expands
                    // into a list of streams; any other name treats the blob as one image, even
                    // when it is empty. A zip-flagged empty blob gives an empty InpImageList.
                    if (this.FileName != "zipjpgs")
                        imageMemoryStreamList.Add(new MemoryStream(Img));
                    else if (Img.Length > 0)
                        imageMemoryStreamList = Zip.ReadZip(new MemoryStream(Img));

                    this.InpImageList = new List<byte[]>();
                    // Each stream's bytes are copied out with ToArray before the stream is
                    // disposed.
                    foreach (MemoryStream imgMemoryStream in imageMemoryStreamList)
                    {
                        this.InpImageList.Add(imgMemoryStream.ToArray());
                        imgMemoryStream.Dispose();
                    }


                    // A NULL blob or one shorter than 10 bytes marks the record as not valid; for
                    // NULL, Img stays the empty array set above.
                    if (reader["ImgName"] != System.DBNull.Value && ((byte[])(reader["ImgName"])).Length >= 10)
                    {
                        imgField = (byte[])reader["ImgName"];
                        this.MatnIsValid = true;
                    }
                    else
                        this.MatnIsValid = false;
                }
            }
        }
        /// <summary>
        /// Returns every MailInput column for the trimmed number, using the given connection
        /// through TableHandler; ShomSabt must not be null because it is trimmed directly.
        /// </summary>
        public static System.Data.DataTable GetDataTable(string ShomSabt, SqlConnection conn)
        {

            string commandText = string.Format("SELECT * FROM MailInput WHERE ltrim(rtrim(SHOM_SABT))='{0}' ", ShomSabt.Trim().Replace("'", "''"));
            DataTable table = new TableHandler(conn, "MailInput", commandText).Table;
            return table;
        }
        /// <summary>
        /// Although the name matches the overload above, this one reads selected columns from the
        /// Output table, not MailInput. Its connection string comes from the ASP.NET session, so it
        /// works only inside a request that has ConnStr in session.
        /// </summary>
        public static System.Data.DataTable GetDataTable(string ShomSabt)
        {

            string commandText = string.Format("SELECT EMZA_CODE,type_time,type_date,type_code,SABT_DATE,FormNo,Text_Shape, nomok  FROM Output WHERE ltrim(rtrim(SHOM_SABT))='{0}' ", ShomSabt.Trim().Replace("'", "''"));
            DataTable table = new TableHandler(System.Web.HttpContext.Current.Session["ConnStr"].ToString(), "Output", commandText).Table;
            return table;
        }

        public void Insert(SqlConnection Conn, SqlTransaction trn)
        {

            using (SqlCommand command = new SqlCommand("sp_MailInput", Conn, trn))
            {
                if (trn != null)
                {
                    command.Transaction = trn;

                }

                command.CommandType = CommandType.StoredProcedure;
                // Read through the trimming getter, so the key is stored without surrounding
                // spaces.
                command.Parameters.Add("@shom_sabt", SqlDbType.VarChar).Value = this.SHOM_SABT;
                command.Parameters.Add("@filename", SqlDbType.VarChar).Value = this.FileName;
                // Only the raw Img blob is sent; InpImageList is not written back.
                command.Parameters.Add("@ImgName", SqlDbType.Image).Value = this.Img;
                command.ExecuteNonQuery();
                GlUtils.RegLog(" Insert ", " Input_Matn.cs", "", "", "", "", "");
            }
        }
        /// <summary>
        /// Deletes every MailInput row whose trimmed SHOM_SABT equals the trimmed argument, using a
        /// parameter instead of a literal, and joins trn when one is given.
        /// </summary>
        public static void Delete(string ShomSabt, SqlConnection Conn, SqlTransaction trn)
        {
            using (SqlCommand command = new SqlCommand())
            {
                command.Connection = Conn;
                if (trn != null)
                {
                    command.Transaction = trn;

                }
                command.CommandText = "DELETE  MailInput WHERE ltrim(rtrim(SHOM_SABT)) = @SHOM_SABT";
                command.Parameters.AddWithValue("@SHOM_SABT", ShomSabt.Trim());
                command.ExecuteNonQuery();
                GlUtils.RegLog(" Delete ", " Input_Matn.cs", "", "", "", "", "");
            }
        }
    }
}
