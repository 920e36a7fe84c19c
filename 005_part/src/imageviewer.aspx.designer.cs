public partial class ImageViewer : System.Web.SessionState.IRequiresSessionState
{
    protected System.Web.UI.HtmlControls.HtmlHead Head1;
    protected System.Web.UI.HtmlControls.HtmlGenericControl divZamayem;
    protected System.Web.UI.HtmlControls.HtmlImage Img;
    protected System.Web.UI.HtmlControls.HtmlInputButton btnExit;
    protected System.Web.UI.HtmlControls.HtmlInputHidden hdnDocHttpPath;
    protected System.Web.UI.HtmlControls.HtmlInputHidden hdnHttpPost;
    protected System.Web.UI.HtmlControls.HtmlInputHidden hdnTmpFolderName;
    protected System.Web.UI.HtmlControls.HtmlInputHidden hdnNewOpen;
    protected System.Web.UI.HtmlControls.HtmlInputHidden hdnClosePage;
    protected System.Web.UI.HtmlControls.HtmlInputHidden txtCurrentImageID;
    protected System.Web.UI.HtmlControls.HtmlInputHidden txtImageCount;
    protected System.Web.UI.HtmlControls.HtmlForm form1;
}
