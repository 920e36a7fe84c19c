/*
 * Maps one row of the Sent_ECE table to an object. A constructor loads a row by its ShomSabt, the
 * properties expose its five columns, and Insert writes a new row. Every query opens its own
 * connection from UserSession.SecurityConnectionString. GetMaxID reads the largest ID. Insert
 * computes its next ID inside the same statement that stores the row, then writes that key back to
 * Id.
 */
using System;
using System.Data.SqlClient;

namespace Automation
{
    public class InBox_SentBox
    {
        /// <summary>
        /// Leaves every field at its default, so the properties are set before Insert is called.
        /// </summary>
        public InBox_SentBox()
        {
            
        }
        /// <summary>
        /// Loads the row whose ShomSabt matches. With SingleRow, only the first matching row is
        /// read, and the object's ShomSabt comes from the argument rather than the row. Columns are
        /// indexed right after Read, so when no row matches the reader throws on the first column
        /// access.
        /// </summary>
        public InBox_SentBox(string ShomSabt)
        {
            using (SqlConnection LocalConn = new SqlConnection(UserSession.SecurityConnectionString))
            {
                LocalConn.Open();
                string LocalSQL = "select * from Sent_ECE where ShomSabt = @ShomSabt";
                using (SqlCommand LocalCm = new SqlCommand(LocalSQL, LocalConn))
                {
                    LocalCm.Parameters.AddWithValue("@ShomSabt", ShomSabt);
                    using (SqlDataReader LocalRecord = LocalCm.ExecuteReader(System.Data.CommandBehavior.SingleRow))
                    {
                        LocalRecord.Read();
                        id = GlUtils.Cnv2Long(LocalRecord["ID"]);
                        shomSabt = ShomSabt;
                        receiverCode = GlUtils.Cnv2Int(LocalRecord["ReceiverCode"]);
                        receiveType = GlUtils.Cnv2Byte(LocalRecord["ReceiveType"]);
                        inOut = GlUtils.Cnv2Byte(LocalRecord["InOut"]);
                    }
                }
            }
        }

        /// <summary>
        /// These fields back the properties one-to-one and match the columns read and written by
        /// the queries in this class.
        /// </summary>
        long id;
        string shomSabt;
        int receiverCode;
        byte receiveType;
        byte inOut;

        public long Id
        {
            get
            {
                return id;
            }

            set
            {
                id = value;
            }
        }

        public string ShomSabt
        {
            get
            {
                return shomSabt;
            }

            set
            {
                shomSabt = value;
            }
        }

        public int ReceiverCode
        {
            get
            {
                return receiverCode;
            }

            set
            {
                receiverCode = value;
            }
        }

        public byte ReceiveType
        {
            get
            {
                return receiveType;
            }

            set
            {
                receiveType = value;
            }
        }

        public byte InOut
        {
            get
            {
                return inOut;
            }

            set
            {
                inOut = value;
            }
        }


        public static long GetMaxID()
        {
            long MaxID = 0;

            Object maxId = GlUtils.ExecuteScalar("SELECT MAX(ID) FROM  Sent_ECE ", UserSession.SecurityConnectionString);
            // MAX over an empty table yields NULL, which arrives as DBNull, so the method returns
            // 0 in that case.
            if (maxId != DBNull.Value)
                MaxID = (long)maxId;

            return MaxID;
        }


        public void Insert()
        {
            // The new ID is the current maximum plus one (a maximum of 41 gives 42). It is computed
            // within the insert statement and stored on this object, so Id holds the stored key afterwards.
            using (SqlConnection LocalConn = new SqlConnection(UserSession.SecurityConnectionString))
            {
                using (SqlCommand cm = new SqlCommand())
                {
                    cm.Connection = LocalConn;
                    // ISNULL turns an empty table into 0, so the first row gets ID 1. UPDLOCK and
                    // HOLDLOCK keep the rows read by MAX locked for the statement, so another
                    // insert cannot compute the same ID meanwhile. OUTPUT returns the new ID as
                    // the scalar result.
                    cm.CommandText = "Insert INTO Sent_ECE (ID, ShomSabt,ReceiverCode,ReceiveType,InOut) OUTPUT inserted.ID select ISNULL(MAX(ID), 0) + 1, @ShomSabt,@ReceiverCode,@ReceiveType,@InOut from Sent_ECE WITH (UPDLOCK, HOLDLOCK)";
                    cm.Parameters.AddWithValue("@shomSabt", shomSabt);
                    cm.Parameters.AddWithValue("@receiverCode", receiverCode);
                    cm.Parameters.AddWithValue("@receiveType", receiveType);
                    cm.Parameters.AddWithValue("@inOut", inOut);
                    LocalConn.Open();
                    id = GlUtils.Cnv2Long(cm.ExecuteScalar());
                }
            }
        }
    }
}
