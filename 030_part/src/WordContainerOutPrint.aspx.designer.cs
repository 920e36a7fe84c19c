public partial class WordContainerOutPrint
{
    protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
    protected global::Telerik.Web.UI.RadScriptManager RadScriptManager1;
    protected global::System.Web.UI.WebControls.RadioButtonList rdoList_SendType;
    protected global::System.Web.UI.WebControls.Button btnSend_ECE;
    protected global::Telerik.Web.UI.RadAjaxPanel RadAjaxPanel1;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlSendEmail;
    protected global::System.Web.UI.WebControls.Label Label5;
    protected global::System.Web.UI.WebControls.TextBox txtAttachedFiles;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlAttach;
    protected global::System.Web.UI.WebControls.Literal Literal1;
    protected global::System.Web.UI.HtmlControls.HtmlInputButton btnChange;
    protected global::System.Web.UI.HtmlControls.HtmlInputButton btnSave;
    protected global::System.Web.UI.HtmlControls.HtmlInputButton btnPreview;
    protected global::System.Web.UI.HtmlControls.HtmlInputButton btnShowLetterLog;
    protected global::System.Web.UI.HtmlControls.HtmlTextArea txtSharheErja;
    protected global::System.Web.UI.HtmlControls.HtmlInputButton btnExit;
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden hdnHttpPost;
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden hdnHttpPost1;
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden hdnTmpFolderName;
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden hdnNewOpen;
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden hdnClosePage;
    protected global::System.Web.UI.HtmlControls.HtmlForm form1;
}
