/*
 * Serves a file on page load by passing the query-string ID and a byte array held in the session
 * to GlUtils.OpenFile.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Web.SessionState;



using Automation;
public partial class pFileViewer : System.Web.UI.Page, IRequiresSessionState
{
   protected void Page_Load(object sender, EventArgs e) {
        Response.Cache.SetCacheability(HttpCacheability.NoCache);
        
      string userName = Page.Request.QueryString["ID"];
      // The cast throws unless the session object is a byte array or null; null passes through
      // unchanged.
      byte[] fileBytes = (byte[])UserSession.tmpObject;
      
      GlUtils.OpenFile (userName, fileBytes);
   }
}
