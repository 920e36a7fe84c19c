/*
 * On page load, writes the posted "act" form value to a text file named by UserInfo.Code in the
 * accactive folder.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

public partial class saveaccactive : System.Web.UI.Page
{
    protected void Page_Load(object sender, EventArgs e)
    {
        // CreateText replaces any existing file, so each post keeps only the latest value.
        System.IO.StreamWriter sw = System.IO.File.CreateText(Server.MapPath(@".\accactive\") + UserInfo.Code + ".txt");
        sw.WriteLine(Request.Form["act"]);
        sw.Close();
    }
}
