/*
 * On a postback, sends a byte array kept in the session as a PDF; on a first visit, it only logs
 * the page's file name.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Automation;

public partial class fileViewer : System.Web.UI.Page
{
    protected void Page_Load(object sender, EventArgs e)
    {
        if (IsPostBack)
        {
            // The cast needs an earlier step to have stored a byte array in UserSession.tmpObject;
            // any other type there makes it throw.
            byte[] thePackage = (byte[])UserSession.tmpObject;
            Response.ContentType = "application/pdf";
            // The length header is the array's byte count, so the client knows how large the PDF
            // is.
            Response.AddHeader("content-length", thePackage.Length.ToString());
            Response.BinaryWrite(thePackage);
        }else
            GlUtils.RegLog("", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "");  

    }
}
