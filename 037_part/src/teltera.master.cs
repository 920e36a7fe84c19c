/*
 * Master page that sets the theme of the page it hosts to "Default".
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

public partial class TELTERA : System.Web.UI.MasterPage
{
	protected void Page_PreInit(object sender, EventArgs e)
	{

		// ASP.NET accepts a page theme only during PreInit or earlier.
		this.Page.Theme = "Default";


	}
}
