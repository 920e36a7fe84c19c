/*
 * Runs the library's letter operations against the database that TestDatabase creates, seeding
 * rows with plain SQL and then counting the rows each call leaves behind. Count and Run both go
 * through GlUtils with the session's connection string. Each test uses its own letter numbers
 * (7001, 7002, 8001 to 8003), because all the tests share one database and its rows are not
 * removed between tests.
 */
using System.Data.SqlClient;
using Xunit;

namespace Automation.Tests
{
    /// <summary>The stored procedures of CreateTables, run as the library calls them.</summary>
    public class ProcedureTests : TestDatabase
    {
        /// <summary>
        /// Returns the scalar from GlUtils converted with Cnv2Int, which is enough for count(*)
        /// queries.
        /// </summary>
        int Count(string sql)
        {
            return GlUtils.Cnv2Int(GlUtils.ExecuteScalar(sql, ConnStr));
        }

        void Run(string sql)
        {
            // ExecuteNonQuery must return an empty string here, so any text it returns fails the
            // test and shows up in the failure message.
            Assert.Equal("", GlUtils.ExecuteNonQuery(sql, ConnStr, 15));
        }

        [Fact]
        public void ErjaForwardsALetterToEachReceiver()
        {
            Run("insert into j_karbar (Code, Name, Full_Name) values (2, 'u2', N'کاربر دو')");
            Run("insert into j_karbar (Code, Name, Full_Name) values (3, 'u3', N'کاربر سه')");
            Run("insert into Input (GIRANDE, LOCATION, SHOM_SABT, SerialNo, SABT_DATE, MOZOU1, TotalErjaCode, Dakheli) values (1, 1, '7001', 1, '1405/09/01', N'درخواست', '1', '0')");
            Run("insert into SharhErjaIn (SHOM_SABT, GIRANDE, SerialNo, Sharh) values ('7001', 1, 1, N'ثبت شد')");
            // The session's full name and current date are set before Erja is called.
            UserInfo.FullName = "مدیر";
            UserSession.FCurrentDate = "1405/09/24";
            Input inp = new Input { SHOM_SABT = "7001", GIRANDE = 1, SerialNo = 1 };

            // "2,3," lists two receivers with a trailing comma, and the last argument, 4, is the
            // value later found in MYBAY.SHAKH_COD.
            Assert.Equal("نامه ارجاع شد.", inp.Erja("2,3,", 0, true, "اقدام شود", "1405/10/01", 4));

            // The sender's own row at location 1 must be gone after forwarding.
            Assert.Equal(0, Count("select count(*) from Input where SHOM_SABT = '7001' and LOCATION = 1"));
            // The first receiver takes over serial 1.
            Assert.Equal(1, Count("select count(*) from Input where SHOM_SABT = '7001' and LOCATION = 2 and SerialNo = 1"));
            // The second receiver gets serial 2, with the subject copied from the original row.
            Assert.Equal(1, Count("select count(*) from Input where SHOM_SABT = '7001' and LOCATION = 3 and SerialNo = 2 and MOZOU1 = N'درخواست'"));
            // One comment row is written for each receiver, with USER_CODE 1 from the code that
            // TestDatabase sets.
            Assert.Equal(2, Count("select count(*) from SharhErjaInput where SHOM_SABT = '7001' and DSCR = N'اقدام شود' and USER_CODE = 1"));
            Assert.Equal(2, Count("select count(*) from PaygiriInput where ShomSabt = '7001' and TarPaygir = '1405/10/01'"));
            Assert.Equal(2, Count("select count(*) from MYBAY where SHOM_SABT = '7001' and SHAKH_COD = 4"));
            // The history of serial 2 names the second receiver by full name.
            Assert.Contains("کاربر سه", GlUtils.ExecuteScalar("select Sharh from SharhErjaIn where SHOM_SABT = '7001' and SerialNo = 2", ConnStr).ToString());
        }

        [Fact]
        public void DeletingAReceiverAndTheHistoryRemovesTheirRows()
        {
            Run("insert into Input (GIRANDE, LOCATION, SHOM_SABT, SerialNo, SABT_DATE) values (5, 5, '7002', 1, '1405/09/01')");
            Run("insert into SharhErjaIn (SHOM_SABT, GIRANDE, SerialNo, Sharh) values ('7002', 5, 1, 'x')");
            Run("insert into SharhErjaInput (Shom_sabt, Girande, SerialNo, Dscr) values ('7002', 5, 1, 'x')");
            Run("insert into ATFI (SHOM_SABT, SHOM_ATFI, DATE_ATFI) values ('7002', '10', '1405/01/01')");
            Run("insert into Payro (SHOM_SABT, SHOM_PAYR, DATE_PAYR, Payro_SabtDate) values ('7002', '11', '1405/01/01', '1405/01/01')");
            Run("insert into MailInput (SHOM_SABT, FileName) values ('7002', 'a.jpg')");
            using (SqlConnection conn = new SqlConnection(ConnStr))
            {
                conn.Open();
                SqlTransaction trn = conn.BeginTransaction();
                // The number is passed with spaces around it and must still match the seeded
                // '7002' rows.
                Input.DeleteThisGirande(" 7002 ", 5, conn, trn);
                // Both deletes run in one transaction, and nothing is checked until it has
                // committed.
                Input.DeleteAtfiPayroMailInputHistory("7002", conn, trn);
                trn.Commit();
            }
            // Together the two calls clear the letter from all six tables.
            foreach (string table in new[] { "Input", "SharhErjaIn", "SharhErjaInput", "ATFI", "Payro", "MailInput" })
                Assert.Equal(0, Count("select count(*) from " + table + " where SHOM_SABT = '7002'"));
        }

        [Fact]
        public void ALetterIsWrittenWithItsTextAndAttachmentThenDeletedWhole()
        {
            Output outp = new Output { TYPE_CODE = 1, TYPE_DATE = "1405/09/24", TYPE_TIME = "10:00:00", SHOM_SABT = "8001", MOZOU = "گزارش" };
            outp.OutMatn.matn = new byte[] { 1, 2, 3 };
            using (SqlConnection conn = new SqlConnection(ConnStr))
            {
                conn.Open();
                // A null transaction is passed, so each call runs on the open connection alone.
                outp.Insert(conn, null);
                outp.OutMatn.matn = new byte[] { 4, 5 };
                outp.Update(conn, null);
                // Loading the text again from the database returns the bytes written by Update,
                // not those written by Insert.
                Assert.Equal(new byte[] { 4, 5 }, new Output_Matn(outp, conn).matn);
                new Output_AttachedFiles(outp) { AttachedFileName = "a.pdf", AttachedFile = new byte[] { 9 } }.Insert(conn, null);
                // FileOutputAttach keys the letter by a number, while the other tables use the
                // string '8001'.
                Assert.Equal(1, Count("select count(*) from FileOutputAttach where ShomareSabt = 8001 and AttachedFileName = 'a.pdf'"));
                Run("insert into j_girande (shom_sabt, type_time, type_date, type_code, girande) values ('8001', '10:00:00', '1405/09/24', 1, 2)");

                // This removes the attachments and the receivers' rows but keeps the Output row
                // itself, which is checked next.
                outp.DeleteAll_SabteGardeshi(conn, null);
                Assert.Equal(0, Count("select count(*) from FileOutputAttach where ShomareSabt = 8001"));
                Assert.Equal(0, Count("select count(*) from j_girande where shom_sabt = '8001'"));
                Assert.Equal(1, Count("select count(*) from Output where SHOM_SABT = '8001'"));
                // DeleteAll then removes the Output row and its text in Matn.
                outp.DeleteAll(conn, null);
            }
            Assert.Equal(0, Count("select count(*) from Output where SHOM_SABT = '8001'"));
            Assert.Equal(0, Count("select count(*) from Matn where shom_sabt = '8001'"));
        }

        [Fact]
        public void RegisteredLettersAreDeletedByNumberAndScansInsertedByProcedure()
        {
            Run("insert into Output (SHOM_SABT, TYPE_CODE, TYPE_TIME, TYPE_DATE) values ('8002', 1, '11:00:00', '1405/09/24')");
            Run("insert into FileOutputAttach (ShomareSabt, AttachedFileName, AttachedFile) values (8002, 'b.pdf', 0x01)");
            using (SqlConnection conn = new SqlConnection(ConnStr))
            {
                conn.Open();
                // Only the number is set on the Output, and that is enough to delete the row and
                // its attachments.
                new Output { SHOM_SABT = "8002" }.DeleteAllDependecies(conn, null);
                // The scanned page goes into MailInput under the given file name.
                new Input_Matn { SHOM_SABT = "8003", FileName = "p.jpg", Img = new byte[] { 7, 7 } }.Insert(conn, null);
            }
            Assert.Equal(0, Count("select count(*) from Output where SHOM_SABT = '8002'"));
            Assert.Equal(0, Count("select count(*) from FileOutputAttach where ShomareSabt = 8002"));
            Assert.Equal(1, Count("select count(*) from MailInput where SHOM_SABT = '8003' and FileName = 'p.jpg'"));
        }
    }
}
