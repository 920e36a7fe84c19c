/*
 * Logs a visitor's first arrival and fills two hidden fields with upload addresses built from the
 * server address stored in UserSession. Postbacks skip both steps.
 */
using System;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.IO;
using Automation;

public class WordContainer : System.Web.UI.Page, System.Web.SessionState.IRequiresSessionState
{
    protected HtmlInputButton btnSave;
    protected HtmlInputHidden hdnHttpPost;
    protected HtmlInputHidden hdnHttpPost1;
    protected HtmlForm form1;

    protected void Page_Load(object sender, EventArgs e)
    {
        // No-cache keeps a browser from showing a stored copy with outdated addresses.
        Response.Cache.SetCacheability(HttpCacheability.NoCache);
        if (!Page.IsPostBack)
        {
            GlUtils.RegLog("Entrance", Path.GetFileName(Request.Path), "", "", "", "", "");
            hdnHttpPost.Value = "http://" + UserSession.WebServerAdd + "/UploadAction.aspx";
            hdnHttpPost1.Value = "http://" + UserSession.WebServerAdd + "/UploadAction1.aspx";
        }
    }
}
