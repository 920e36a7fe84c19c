public partial class pCalender
{
    protected global::Telerik.Web.UI.RadComboBox cmdYear;
    protected global::Telerik.Web.UI.RadComboBox cmdMonth;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl contentCal;
    protected global::System.Web.UI.WebControls.TextBox txtDay;
    protected global::System.Web.UI.WebControls.TextBox txtDscr;
}
