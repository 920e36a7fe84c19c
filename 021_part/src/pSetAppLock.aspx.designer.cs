public partial class pSetAppLock
{
    protected System.Web.UI.WebControls.TextBox txtShenase;
    protected System.Web.UI.WebControls.TextBox txtSerial;
    protected System.Web.UI.WebControls.Label lblMessage;
    protected System.Web.UI.WebControls.Button btnOk;
    protected System.Web.UI.HtmlControls.HtmlForm Form1;
}
