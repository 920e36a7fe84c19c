/// <summary>
/// The main form's default frame (ID=1), and the page shown where a page refuses access (ID=2).
/// </summary>
public partial class pMainPanel : System.Web.UI.Page
{
    protected global::System.Web.UI.WebControls.Label lblMessage;

    protected void Page_Load(object sender, System.EventArgs e)
    {
        lblMessage.Text = Request.QueryString["ID"] == "2" ? "شما به این صفحه دسترسی ندارید." : "به سامانه اتوماسیون اداری خوش آمدید.";
    }
}
