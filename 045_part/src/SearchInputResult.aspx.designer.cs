// The controls of SearchInputResult.aspx, which the tree declares nowhere else.
public partial class SearchInputResult
{
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden hdnShowMsg;
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden hdnShomSabt;
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden hdnGrdSelect;
    protected global::System.Web.UI.WebControls.TextBox txtCount;
    protected global::Telerik.Web.UI.RadGrid grdCartable;
    protected global::Telerik.Web.UI.RadButton btnCallRep;
}
