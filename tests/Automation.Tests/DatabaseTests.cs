/*
 * These xUnit facts run against the database named by the inherited Name and reached through
 * ConnStr. They check that the data classes round-trip rows: lookup rows seeded at setup, adds,
 * renames and deletes by code, bulk edits through TableHandler, encrypted user passwords, zipped
 * scans stored as one blob, and the body of the printed letter. Several facts end by deleting what
 * they added, and the seeded counts checked here are asserted again after such clean-ups.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using Automation.CSCode.DBManager;
using Ionic.Zip;
using Xunit;

namespace Automation.Tests
{
    public class DatabaseTests : TestDatabase
    {
        [Fact]
        public void CreateTablesMakesTheTablesAndLookupRows()
        {
            Assert.True(TableHandler.DB_IfExist(Name));
            // DB_IfExist must find the database both by its bare name and by its name in square
            // brackets.
            Assert.True(TableHandler.DB_IfExist("[" + Name + "]"));
            Assert.False(TableHandler.DB_IfExist("NO_SUCH_DB"));
            // The seeded lookup rows are 5 TypeMail and 6 TypeSend rows. The TypeMail count is
            // checked again after a delete elsewhere.
            Assert.Equal(5, GlUtils.Cnv2Int(GlUtils.ExecuteScalar("select count(*) from TypeMail", ConnStr)));
            Assert.Equal(6, GlUtils.Cnv2Int(GlUtils.ExecuteScalar("select count(*) from TypeSend", ConnStr)));
        }

        [Fact]
        public void TypeMailIsAddedFoundRenamedAndDeleted()
        {
            using (SqlConnection conn = new SqlConnection(ConnStr))
            {
                conn.Open();
                // The code is taken before Insert, which is given no Code. The test therefore
                // expects Insert to assign the current maximum plus one, so that Update and Delete
                // hit the new row; with a maximum of 5, code is 6.
                byte code = (byte)(TypeMail.GetMaxCode(conn, null) + 1);
                new TypeMail { Dscr = "عادی ویژه" }.Insert(conn, null);
                // The padded text must still match, so DescAlreadyExist is expected to trim its
                // argument.
                Assert.True(TypeMail.DescAlreadyExist(" عادی ویژه "));
                new TypeMail { Code = code, Dscr = "ویژه" }.Update(conn, null);
                Assert.Equal("ویژه", new TypeMail(ConnStr, code).Dscr);
                Assert.False(TypeMail.DescAlreadyExist("عادی ویژه"));
                // Delete returns an empty string on success, and the count of 5 below shows the
                // seeded rows were untouched.
                Assert.Equal("", TypeMail.Delete(code, ConnStr));
                Assert.Equal(5, TypeMail.GetDataTable(ConnStr).Rows.Count);
            }
        }

        [Fact]
        public void FilingClassesAreAddedLoadedRenamedAndDeleted()
        {
            using (SqlConnection conn = new SqlConnection(ConnStr))
            {
                conn.Open();
                new j_clasman { Class_code = "77", Class_name = "قراردادها" }.Insert(conn, null);
                Assert.True(j_clasman.NameAlreadyExist("قراردادها"));
                // A second row with the same Class_code must fail inside SQL Server rather than
                // being overwritten.
                Assert.ThrowsAny<SqlException>(() => new j_clasman { Class_code = "77", Class_name = "x" }.Insert(conn, null));
                new j_clasman { Class_code = "77", Class_name = "قراردادهای جاری" }.Update(conn, null);
                Assert.Equal("قراردادهای جاری", new j_clasman(ConnStr, "77").Class_name);
                // Both constructors, one with a connection string and one with an open connection
                // and a null third argument, must read the renamed row.
                Assert.Equal("قراردادهای جاری", new j_clasman("77", conn, null).Class_name);
                Assert.Equal("", j_clasman.Delete("77", ConnStr));
                Assert.False(j_clasman.NameAlreadyExist("قراردادهای جاری"));
            }
        }

        [Fact]
        public void TableHandlerSavesEditedAddedAndDeletedRows()
        {
            // TableHandler fills Table from the select. UpdateData writes the table's added,
            // changed and deleted rows back to j_girande.
            TableHandler th = new TableHandler(ConnStr, "j_girande", "select * from j_girande");
            DataRow row = th.Table.NewRow();
            row["shom_sabt"] = "1001"; row["type_code"] = 1; row["girande"] = 5; row["GirandeAshkhas"] = "دفتر";
            th.Table.Rows.Add(row);
            th.UpdateData();
            // Reloading by key shows that the insert reached the database, not just the in-memory
            // table.
            th = new TableHandler(ConnStr, "j_girande", "select * from j_girande where shom_sabt = '1001'");
            Assert.Equal("دفتر", th.Table.Rows[0]["GirandeAshkhas"]);
            th.Table.Rows[0]["GirandeAshkhas"] = "دفتر مرکزی";
            th.UpdateData();
            Assert.Equal("دفتر مرکزی", GlUtils.ExecuteScalar("select GirandeAshkhas from j_girande where shom_sabt = '1001'", ConnStr));
            th.Table.Rows[0].Delete();
            th.UpdateData();
            // ExecuteScalar gives null when no row matches, which proves the row was deleted.
            Assert.Null(GlUtils.ExecuteScalar("select GirandeAshkhas from j_girande where shom_sabt = '1001'", ConnStr));
        }

        [Fact]
        public void UsersLogInByNameAndPasswordOnly()
        {
            using (SqlConnection conn = new SqlConnection(ConnStr))
            {
                conn.Open();
                j_Karbar user = new j_Karbar { Name = "ali", Full_Name = "علی رضایی", Password = "secret" };
                user.Insert(conn, null);
                // The column holds the output of Cryptographer.Encrypt with the same second
                // argument, not the plain password.
                Assert.Equal(Cryptographer.Encrypt("secret", "315"), GlUtils.ExecuteScalar("select Password from j_Karbar where Name = 'ali'", conn));
                j_Karbar loaded = new j_Karbar("ali", "secret", conn);
                Assert.Equal(user.Code, loaded.Code);
                Assert.Equal("علی رضایی", loaded.Full_Name);
                // Loading decrypts, so Password is plain text again.
                Assert.Equal("secret", loaded.Password);
                Assert.ThrowsAny<Exception>(() => new j_Karbar("ali", "wrong", conn));
                // A different Code with the same name and password still counts as a duplicate;
                // user.Code + 1 stands for any other user.
                Assert.True(j_Karbar.UserIsDuplicateWithSamePass("secret", "ali", user.Code + 1, conn, null));
            }
        }

        [Fact]
        public void ZippedScansExpandIntoPages()
        {
            MemoryStream zip = new MemoryStream();
            using (ZipFile z = new ZipFile())
            {
                z.AddEntry("1.jpg", new byte[] { 1, 2, 3 });
                z.AddEntry("2.jpg", new byte[] { 4, 5, 6, 7, 8, 9, 10, 11, 12, 13 });
                z.Save(zip);
            }
            // The zip is written as a T-SQL hex literal: BitConverter gives "50-4B-…" and removing
            // the dashes leaves the digits after 0x.
            GlUtils.ExecuteNonQuery("insert into MailInput (SHOM_SABT, FileName, ImgName) values ('5005', 'zipjpgs', 0x" + BitConverter.ToString(zip.ToArray()).Replace("-", "") + ")", ConnStr, 15);
            Input_Matn matn = new Input_Matn("5005");
            // Each zip entry becomes one page, in the order the entries were added.
            Assert.Equal(new[] { new byte[] { 1, 2, 3 }, new byte[] { 4, 5, 6, 7, 8, 9, 10, 11, 12, 13 } }, matn.InpImageList);
            Assert.True(matn.MatnIsValid);
        }

        [Fact]
        public void ThePrintedLetterListsItsInitialersAfterTheBody()
        {
            // AllParafkonandeToPrint ends with a newline, yet the expected text ends right after
            // the name. The trailing newline must therefore not appear in the printed output.
            Output outp = new Output { SHOM_SABT = "12", SABT_DATE = "1405/09/24", DepartmentCode = "", AtPayShom = "", Girande_all = "مدیر", GirandeRoo_all = "", AllParafkonandeToPrint = "علی" + Environment.NewLine };
            outp.OutMatn.matn = OpenXmlTests.Template();
            outp.JKarbar_Signer = new j_Karbar { EmzaTitle = "امضا", ZirEmza = "" };
            Assert.EndsWith("اقدام کننده ها:علی", OpenXmlTests.Text(OpenXmlGemBox.CreateDocXReplacedFile_OpenXML(outp), false));
        }
    }
}
