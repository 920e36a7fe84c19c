/*
 * Master page for signed-in user pages: each load turns off caching, sends visitors without a
 * UserInfo.Code to the login page, and stores the referring URL as the previous page, mapping a
 * main-form referrer to the main panel.
 */
using System;
using System.Web.Security;
using System.Web;
using System.Web.SessionState;
using System.Web.Profile;
using Telerik.Web.UI;
public class MasterPage_User : System.Web.UI.MasterPage
{
    protected System.Web.Profile.DefaultProfile Profile
    {
        get
        {
            return (System.Web.Profile.DefaultProfile)this.Context.Profile;
        }
    }
    protected ASP.global_asax ApplicationInstance
    {
        get
        {
            return (ASP.global_asax)this.Context.ApplicationInstance;
        }
    }
    protected System.Web.UI.WebControls.ContentPlaceHolder head;
    protected System.Web.UI.HtmlControls.HtmlHead HEAD1;
    protected Telerik.Web.UI.RadScriptManager RadScriptManager1;
    protected Telerik.Web.UI.RadFormDecorator RadFormDecorator1;
    protected System.Web.UI.WebControls.ContentPlaceHolder ContentPlaceHolder1;
    protected Telerik.Web.UI.RadNotification RadNotification1;
    protected System.Web.UI.UpdatePanel UpdatePanel1;
    protected System.Web.UI.HtmlControls.HtmlForm form1;
    protected System.Web.UI.HtmlControls.HtmlInputHidden hdnScreenWidth;
    protected System.Web.UI.HtmlControls.HtmlInputHidden hdnShowMsg1;
    
    protected void Page_Load(object sender, System.EventArgs e)
    {
        Response.Cache.SetCacheability(HttpCacheability.NoCache);

        // Passing true ends the response, so nothing below runs for a visitor without a code.
        if (UserInfo.Code == null) Response.Redirect("plogin.aspx?ID=20", true);
        
        // UrlReferrer is null when the request carries no Referer header.
        UserSession.tmpPreviousPage = Request.UrlReferrer;

        if (UserSession.tmpPreviousPage != null)
        {
            string[] S = UserSession.tmpPreviousPage.ToString().Split('/');
            if (S[S.Length - 1] == "pMainForm.aspx") UserSession.tmpPreviousPage = "pMainPanel.aspx?ID=1";
        }
  }
}
