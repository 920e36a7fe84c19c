using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Web;

/// <summary>
/// The scan window of the incoming-letter form (pInputForm's btnScan): the scanner control of the
/// browser uploads each page by a file POST, which is added to the letter's pages
/// (UserSession.tmpImageArray); the pages so far are shown through GetImage.ashx.
/// </summary>
public partial class SabteVarede : System.Web.UI.Page
{
    protected global::System.Web.UI.WebControls.Literal litPages;

    protected void Page_Load(object sender, EventArgs e)
    {
        if (UserInfo.Code == null) Response.Redirect("plogin.aspx?ID=20", true);
        Response.Cache.SetCacheability(HttpCacheability.NoCache);
        List<byte[]> pages = UserSession.tmpImageArray as List<byte[]> ?? new List<byte[]>();
        for (int i = 0; i < Request.Files.Count; i++)
        {
            if (Request.Files[i].ContentLength == 0) continue;
            using (MemoryStream page = new MemoryStream())
            {
                Request.Files[i].InputStream.CopyTo(page);
                pages.Add(page.ToArray());
            }
        }
        UserSession.tmpImageArray = pages;
        StringBuilder html = new StringBuilder();
        for (int i = 0; i < pages.Count; i++)
            html.Append("<div>" + GlUtils.Num2Farsi((i + 1).ToString()) + "<br /><img src=\"GetImage.ashx?ID=" + i + "\" width=\"400\" /></div>");
        litPages.Text = html.ToString();
    }
}
