public partial class pMainForm
{
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden hdnExit;
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden hdnPageName;
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden srclayout;
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden actacc;
    protected global::System.Web.UI.WebControls.DropDownList cmbWorkingYear;
    protected global::System.Web.UI.WebControls.DropDownList cmbPosition;
    protected global::System.Web.UI.WebControls.DropDownList cmbReplacement;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl ifContent;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblOrgName;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblDate;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblWorkingYear;
}
