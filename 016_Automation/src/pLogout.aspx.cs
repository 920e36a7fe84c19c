/*
 * Handles logout on the page's first load: it records the visit, empties and deletes the user's
 * temporary directory, then ends the session. A button sends the user back to the login page.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;


using System.Data.Odbc;
using System.IO;
using System.Threading;

namespace Automation
{
    public partial class pLogout : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {

            if (!IsPostBack)
            {
                GlUtils.RegLog("Entrance", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "");

                try
                {
                    GlUtils.ClearDirectory(UserInfo.TmpDirectory, "*.*", System.IO.SearchOption.AllDirectories);
                    // Removes the empty subfolders left after the files are cleared, so the delete
                    // below starts from a mostly empty tree.
                    processDirectory(UserInfo.TmpDirectory);
                    System.Threading.Thread.Sleep(50);
                    Directory.Delete(UserInfo.TmpDirectory, true);
                    try
                    {
                        // Retries the delete once after another 50 ms. A failure here is ignored
                        // so that the session teardown below still runs.
                        Thread.Sleep(50);
                        Directory.Delete(UserInfo.TmpDirectory, true);
                    }
                    catch (Exception ex)
                    {
                    }
                    Session.Abandon();
                    Session.Clear();
                    Session.RemoveAll();
                }
                catch (Exception ex)
                {
                    // If any cleanup step above throws, Clear and RemoveAll are skipped, but the
                    // session is still abandoned.
                    Session.Abandon();
                }
            }
        }

        /// <summary>
        /// Recurses depth-first, so child folders are deleted before their parent is checked for
        /// emptiness. Folders that still hold files are kept.
        /// </summary>
        private static void processDirectory(string startLocation)
        {
            foreach (string directory in Directory.GetDirectories(startLocation))
            {
                processDirectory(directory);
                if (Directory.GetFiles(directory).Length == 0 && Directory.GetDirectories(directory).Length == 0)
                {
                    Directory.Delete(directory, true);
                }
            }
        }

        protected void btnReturnToApp_Click(object sender, EventArgs e)
        {
            Response.Redirect("pLogin.aspx");
        }
    }
}
