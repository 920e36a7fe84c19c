public partial class saveaccactive
{
    protected global::System.Web.UI.HtmlControls.HtmlForm form1;
}
