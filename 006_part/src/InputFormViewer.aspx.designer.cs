public partial class InputFormViewer
{
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden txtImageCount;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl divZamayem;
    protected global::System.Web.UI.HtmlControls.HtmlImage Img;
    protected global::System.Web.UI.HtmlControls.HtmlTextArea txtSharheErja;
    protected global::System.Web.UI.WebControls.TextBox txtDscrPay;
    protected global::System.Web.UI.WebControls.ListBox lstAttach;
    protected global::System.Web.UI.HtmlControls.HtmlInputFile FilePayvast;
}
