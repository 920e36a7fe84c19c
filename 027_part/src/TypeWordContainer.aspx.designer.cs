public partial class TypeWordContainer
{
  protected global::System.Web.UI.HtmlControls.HtmlInputButton btnSave;
  protected global::System.Web.UI.HtmlControls.HtmlInputButton btnCancel;
  protected global::System.Web.UI.HtmlControls.HtmlInputHidden hdnHttpPost;
  protected global::System.Web.UI.HtmlControls.HtmlInputHidden hdnHttpPost1;
  protected global::System.Web.UI.HtmlControls.HtmlForm form1;
}
