/*
 * Gives every test class a fresh HttpContext with an in-process session, and one database shared
 * by all tests in the process. The Lazy creates the database and runs CreateTables once, on the
 * first construction, and each constructor sets the session values only after its context is
 * installed.
 */
using System;
using System.IO;
using System.Web;
using System.Web.SessionState;

namespace Automation.Tests
{
    /// <summary>
    /// A request with a session, as the site gives the library, and one secretariat database made by
    /// Dabirkhaneha.CreateTables on the SQL Server stand-in that test.sh starts (DB_SERVER).
    /// </summary>
    public abstract class TestDatabase
    {
        public static readonly string Server = Environment.GetEnvironmentVariable("DB_SERVER") ?? "127.0.0.1,14330";
        /// <summary>
        /// The time to the millisecond gives each test run its own database, and the name ends in a
        /// year, as the database names in DabirkhanehaTests do.
        /// </summary>
        public static readonly string Name = "TEST_" + DateTime.Now.ToString("HHmmssfff") + "_1404";
        /// <summary>
        /// Lazy runs this creation only once, even when several test classes are constructed at the
        /// same time.
        /// </summary>
        static readonly Lazy<bool> created = new Lazy<bool>(() =>
        {
            // The database is created through master, with an Arabic collation.
            GlUtils.ExecuteNonQuery("CREATE DATABASE " + Name + " COLLATE ARABIC_CI_AS", ConnStrOf("master"), 15);
            Dabirkhaneha.CreateTables(Name);
            return true;
        });

        public static string ConnStrOf(string db)
        {
            return "uid=test;pwd=test;Initial Catalog=" + db + ";Data Source=" + Server;
        }

        protected string ConnStr => UserSession.ConnStr;

        protected TestDatabase()
        {
            HttpContext context = new HttpContext(new HttpRequest("", "http://localhost/", ""), new HttpResponse(TextWriter.Null));
            SessionStateUtility.AddHttpSessionStateToContext(context, new HttpSessionStateContainer("test", new SessionStateItemCollection(),
                new HttpStaticObjectsCollection(), 20, true, HttpCookieMode.UseCookies, SessionStateMode.InProc, false));
            HttpContext.Current = context;
            UserSession.DatabaseServerAdd = Server;
            UserInfo.Code = 1;
            // Reading Value makes sure the database exists before the connection string to it is
            // set.
            bool ready = created.Value;
            UserSession.ConnStr = ConnStrOf(Name);
        }
    }
}
