/*
 * Wires the delete button to open a client-side jQuery dialog and shows a status message when the
 * server-side delete handler runs.
 */
using System;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

public partial class _Default : Page
{
    protected void Page_Load(object sender, EventArgs e)
    {
        // Page_Load runs before click handlers, so the message only survives a request in which
        // btnDelete_Click sets it.
        Label1.Text = "";
        // Returning false cancels the button's own postback.
        btnDelete.OnClientClick = "javascript: $('#dialogContent').dialog('open'); return false;";

    }
    public static int GetDialogTitle()
    {
        return 0;
    }

    protected void Button1_Click(object sender, EventArgs e)
    {

    }
    protected void btnDelete_Click(object sender, EventArgs e)
    {
        Label1.Text = "عملیات انجام شد!";
    }
}
