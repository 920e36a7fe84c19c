// The controls of admin.aspx that its code uses and the tree declares nowhere else.
public partial class TELTERA_Admin
{
    protected global::System.Web.UI.WebControls.SqlDataSource SqlDataSource1;
    protected global::System.Web.UI.WebControls.DetailsView DetailsView1;
    protected global::System.Web.UI.WebControls.LinkButton LinkButton1;
}
