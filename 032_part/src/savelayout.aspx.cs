/*
 * Writes the posted "src" value, with newlines removed, to layouts/<session code>.txt.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

public partial class savelayout : System.Web.UI.Page
{
   protected void Page_Load(object sender, EventArgs e)
    {
        string dir = System.IO.Path.GetFullPath(Server.MapPath(".\\layouts\\"));
        // The trailing separator keeps the prefix check below from accepting sibling folders like
        // "layouts2".
        if (!dir.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()))
        {
            dir += System.IO.Path.DirectorySeparatorChar;
        }
        string path = System.IO.Path.GetFullPath(dir + Session["code"].ToString() + ".txt");
        // Rejects codes such as "..\x" that resolve outside the layouts folder.
        if (!path.StartsWith(dir, StringComparison.OrdinalIgnoreCase))
        {
            throw new HttpException(400, "Bad Request");
        }
        // CreateText overwrites any existing file for this code.
        System.IO.StreamWriter sw = System.IO.File.CreateText(path);
        sw.Write(Request.Form["src"].Replace("\n", ""));
        sw.Close();
    }
}
