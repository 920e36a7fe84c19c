/*
 * Drives the download-management page as a logged-in user through one sequence. It checks two
 * refusals first, then uploads a real file and confirms it is listed, recorded and served back
 * byte for byte. A second upload under the same name is refused, and the file is then assigned to
 * a newly created user. The static constructor runs once before the test to prepare the
 * secretariat data and an admin grant.
 */
using System;
using System.Collections.Generic;
using Xunit;

namespace Web.Tests
{
    /// <summary>The files offered for download (038).</summary>
    public class DownloadTests
    {
        static DownloadTests()
        {
            Browser.EnsureSecretariat();
            Browser.GrantAdmin("O");
        }

        [Fact]
        public void AnUploadedFileIsListedFetchedAndOpenedToAUser()
        {
            // The time stamp runs down to milliseconds, so this run's user name and the file name
            // built from it do not collide with rows left by earlier runs.
            string name = "u" + DateTime.Now.ToString("HHmmssfff");
            string code = Browser.CreateUser(name, "pw");
            Browser b = new Browser();
            b.LogIn();
            b.Get("DownloadsManage.aspx");
            // An upload whose file part is empty is answered with a message rather than listed.
            b.PostFile(new Dictionary<string, string> { { Browser.Content("btnTaeedUpLoad"), "x" } }, Browser.Content("File1"), "empty.txt", new byte[0]);
            Assert.Equal("مسیر فایل صحیح نیست!!", b.Message());
            // Deleting with no row chosen is refused with its own message.
            b.Click("btnDel", "x");
            Assert.Equal("موردی انتخاب نشده", b.Message());

            // The row is later found by this exact name, both in the page's grid and in the
            // FileName column of Downloads.
            string file = name + "_annual_report_of_the_archive_unit_for_all_staff.txt";
            byte[] content = System.Text.Encoding.UTF8.GetBytes("فایل " + name);
            b.PostFile(new Dictionary<string, string> { { Browser.Content("btnTaeedUpLoad"), "x" }, { Browser.Content("txtOnvan"), "عنوان " + name } }, Browser.Content("File1"), file, content);
            Assert.NotNull(b.Row(file));
            // Until a user is assigned, the row's UsersCode is -1; the last step checks that it
            // becomes the new user's code.
            Assert.Equal("-1", Browser.Scalar(Browser.Database, "select UsersCode from Downloads where FileName = N'" + file + "'"));
            Assert.Equal(content, b.GetBytes("Downloads/" + file));
            // The same name with different content is refused, and the byte check that follows
            // shows the stored file was not replaced.
            b.PostFile(new Dictionary<string, string> { { Browser.Content("btnTaeedUpLoad"), "x" }, { Browser.Content("txtOnvan"), "دیگری" } }, Browser.Content("File1"), file, new byte[] { 1 });
            Assert.Equal("تکراری است", b.Message());
            Assert.Equal(content, b.GetBytes("Downloads/" + file));

            string members = b.RowControl(file, "btnMembers");
            // The per-row image button is clicked by posting its .x and .y coordinates, which is
            // how ASP.NET image buttons report a click.
            b.Post(new Dictionary<string, string> { { members + ".x", "1" }, { members + ".y", "1" } });
            b.Click("btnSel", "x", "lstKarbar", code);
            Assert.Equal(code, Browser.Scalar(Browser.Database, "select UsersCode from Downloads where FileName = N'" + file + "'"));
        }
    }
}
