/*
 * Code-behind for a page that shows a received letter held in UserSession.InputObj and lets the
 * user route it, add notes, manage attachments and list the letters linked to it. Page_Load fills
 * the dropdowns and picks a mode from the ID query value. It then renders the letter's pages
 * through ShowInpLetter, which stores the page images in UserSession.tmpImageArray and builds one
 * clickable label per page. Routing runs on a postback whose event source is btnOkErja: DoErja
 * reads the recipients that cmbGrpErja_SelectedIndexChanged put into lstKarbar and its hidden
 * mirror. FullAtPayLst walks linked letters across databases for up to three rounds. The note and
 * attachment handlers write to the database inside a transaction and then call ShowInpLetter again
 * to rebuild the page labels.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Automation;
using Pririnex.Utility.DateTimeSuit;


/// <summary>
///InputViewerErja 的类
///</summary>
public partial class InputViewerErja : global::System.Web.UI.Page, System.Web.SessionState.IRequiresSessionState {
    
    /// <summary>
    ///构造函数。
    ///</summary>
    public InputViewerErja() {
    }

    /// <summary>
    ///Profile 属性。
    ///</summary>
    protected global::System.Web.Profile.DefaultProfile Profile {
        get {
            // Casts the context's profile to DefaultProfile on every read; nothing is cached in
            // the page.
            return ((global::System.Web.Profile.DefaultProfile)(this.Context.Profile));
        }
    }
    
    /// <summary>
    ///Head1 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
    
    /// <summary>
    ///ScriptManager1 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.ScriptManager ScriptManager1;
    
    /// <summary>
    ///btnPrint 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.ImageButton btnPrint;
    
    /// <summary>
    ///btnPrint2 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.Button btnPrint2;
    
    /// <summary>
    ///btnShowPayroAtfiList 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.Button btnShowPayroAtfiList;
    
    /// <summary>
    ///lstAtPay 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.ListBox lstAtPay;
    
    /// <summary>
    ///btnShowPayroAtfi 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.ImageButton btnShowPayroAtfi;
    
    /// <summary>
    ///UpdatePanel1 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.UpdatePanel UpdatePanel1;
    
    /// <summary>
    ///Label8 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.Label Label8;
    
    /// <summary>
    ///txtDscrPay 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.TextBox txtDscrPay;
    
    /// <summary>
    ///Label9 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.Label Label9;
    
    /// <summary>
    ///btnShowAttachedFile 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.ImageButton btnShowAttachedFile;
    
    /// <summary>
    ///FilePayvast 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlInputFile FilePayvast;
    
    /// <summary>
    ///btnDel 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.Button btnDel;
    
    /// <summary>
    ///btnAttach 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.Button btnAttach;
    
    /// <summary>
    ///lstAttach 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.ListBox lstAttach;
    
    /// <summary>
    ///pnlAttach 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlAttach;
    
    /// <summary>
    ///divZamayem 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl divZamayem;
    
    /// <summary>
    ///Img 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlImage Img;
    
    /// <summary>
    ///btnShowLetterLog 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlInputButton btnShowLetterLog;
    
    /// <summary>
    ///txtSharheErja 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlTextArea txtSharheErja;
    
    /// <summary>
    ///btnShowPanelErja 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlInputButton btnShowPanelErja;
    
    /// <summary>
    ///cmbErjaCmd 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.DropDownList cmbErjaCmd;
    
    /// <summary>
    ///txtOrder 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.TextBox txtOrder;
    
    /// <summary>
    ///cmbPerBayegani 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.DropDownList cmbPerBayegani;
    
    /// <summary>
    ///chkPaygiri 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlInputCheckBox chkPaygiri;
    
    /// <summary>
    ///txtDateDay 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.TextBox txtDateDay;
    
    /// <summary>
    ///lblDateDay 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.Label lblDateDay;
    
    /// <summary>
    ///lblDateYear 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.Label lblDateYear;
    
    /// <summary>
    ///txtDateYear 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.TextBox txtDateYear;
    
    /// <summary>
    ///txtDateMonth 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.TextBox txtDateMonth;
    
    /// <summary>
    ///chkExitFromCartable 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.CheckBox chkExitFromCartable;
    
    /// <summary>
    ///pnlArchivePeygiri 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlArchivePeygiri;
    
    /// <summary>
    ///btnOkErja 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlInputButton btnOkErja;
    
    /// <summary>
    ///cmbGrpErja 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.DropDownList cmbGrpErja;
    
    /// <summary>
    ///lstKarbar 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.ListBox lstKarbar;
    
    /// <summary>
    ///lstKarbarViewState 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden lstKarbarViewState;
    
    /// <summary>
    ///UpdatePanel2 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.UpdatePanel UpdatePanel2;
    
    /// <summary>
    ///txtKarbarCode 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.TextBox txtKarbarCode;
    
    /// <summary>
    ///rdoBtnLstGirOut 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.RadioButtonList rdoBtnLstGirOut;
    
    /// <summary>
    ///btnShowDetails 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlInputButton btnShowDetails;
    
    /// <summary>
    ///txtClassman 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.TextBox txtClassman;
    
    /// <summary>
    ///txtKeyword 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.TextBox txtKeyword;
    
    /// <summary>
    ///txtSubject 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.TextBox txtSubject;
    
    /// <summary>
    ///Label19 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.Label Label19;
    
    /// <summary>
    ///Label18 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.Label Label18;
    
    /// <summary>
    ///txtSummary 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.TextBox txtSummary;
    
    /// <summary>
    ///dtlPanel 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl dtlPanel;
    
    /// <summary>
    ///btnShowTmpArchiveDiv 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlInputButton btnShowTmpArchiveDiv;
    
    /// <summary>
    ///btnTmpArchiveOk 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.Button btnTmpArchiveOk;
    
    /// <summary>
    ///txtActivateDay 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.TextBox txtActivateDay;
    
    /// <summary>
    ///Label3 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.Label Label3;
    
    /// <summary>
    ///txtActivateMonth 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.TextBox txtActivateMonth;
    
    /// <summary>
    ///Label4 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.Label Label4;
    
    /// <summary>
    ///txtActivateYear 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.TextBox txtActivateYear;
    
    /// <summary>
    ///pnlTmpArchive 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlTmpArchive;
    
    /// <summary>
    ///btnNote 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlInputButton btnNote;
    
    /// <summary>
    ///btnNoteTaeed 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.Button btnNoteTaeed;
    
    /// <summary>
    ///txtNote 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.TextBox txtNote;
    
    /// <summary>
    ///lblNote 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.WebControls.Label lblNote;
    
    /// <summary>
    ///pnlNote 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlNote;
    
    /// <summary>
    ///btnExit 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlInputButton btnExit;
    
    /// <summary>
    ///hdnDocHttpPath 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden hdnDocHttpPath;
    
    /// <summary>
    ///hdnHttpPost 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden hdnHttpPost;
    
    /// <summary>
    ///hdnTmpFolderName 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden hdnTmpFolderName;
    
    /// <summary>
    ///hdnClosePage 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden hdnClosePage;
    
    /// <summary>
    ///txtCurrentImageID 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden txtCurrentImageID;
    
    /// <summary>
    ///txtImageCount 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden txtImageCount;
    
    /// <summary>
    ///form1 控件。
    ///</summary>
    /// <remarks>
    ///自动生成的字段。
    ///若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    ///</remarks>
    protected global::System.Web.UI.HtmlControls.HtmlForm form1;

    /// <summary>
    /// Runs on every request. The block guarded by IsPostBack sets up the page once, while the
    /// event-source check below it runs on postbacks too, so routing is not tied to a server-side
    /// click handler.
    /// </summary>
    protected void Page_Load(object sender, EventArgs e) {
        // Turns off caching so that reopening the page shows the current letter state rather than
        // a stored copy.
        Response.Cache.SetCacheability(HttpCacheability.NoCache);
        if (!this.Page.IsPostBack) {
            // The ID query value selects one of three modes: "erjaAgain", "show", or anything else
            // (including null) for normal routing.
            string id = this.Page.Request.QueryString["ID"];
            // FillControls must run before the month text below is set, because FillControls also
            // writes the activate-date boxes and would overwrite an earlier value.
            FillControls();
            Input inp = (Input)UserSession.InputObj;
            // Logs the entrance under the page's file name and the registration number of the
            // letter in session; this assumes UserSession.InputObj already holds an Input.
            GlUtils.RegLog("Entrance", Path.GetFileName(Request.Path), inp.SHOM_SABT, "", "", "", "");
            // In re-route mode the archive/follow-up panel is hidden. DoErja later tests this same
            // Visible flag on the postback to choose ErjaAgain instead of Erja, so the flag
            // doubles as a mode switch.
            if (id == "erjaAgain") {
                pnlArchivePeygiri.Visible = false;
                btnShowPanelErja.Value = "گردش مجدد";
                txtOrder.Height = Unit.Pixel(200);
                // When VAZ_NAMEH equals 1, the routing button is also hidden in re-route mode, so
                // no routing can start from this page.
                if (inp.VAZ_NAMEH == 1)
                    btnShowPanelErja.Visible = false;
            } else if (id == "show") {
                // View-only mode: the routing button is hidden and the remaining controls stay as
                // filled.
                btnShowPanelErja.Visible = false;
            } else {
                // Default mode starts with the exit box checked. The client script below keeps it
                // in step with the radio list: selecting the second item (client id
                // rdoBtnLstGirOut_1) clears the box, and any other item sets it.
                chkExitFromCartable.Checked = true;
                rdoBtnLstGirOut.Attributes.Add("onclick", "if (document.getElementById('rdoBtnLstGirOut_1').checked)  {  document.getElementById('chkExitFromCartable').checked = false } else  {document.getElementById('chkExitFromCartable').checked = true};");
            }
            // Overrides only the month box that FillControls filled, taking the month of
            // UserSession.FCurrentDate.
            txtActivateMonth.Text = DateTimeUtil.GetMonth(UserSession.FCurrentDate);
            ShowInpLetter(inp);
        }
        // Reads the posting control's ID from the request under the name in postEventSourceID;
        // btnOkErja is an HTML button, so its postback is detected here rather than through a
        // click event.
        string eventSource = Request.Params.Get(postEventSourceID);
        if (eventSource == "btnOkErja") {
            // Before DoErja reads lstKarbar's item values, lstKarbar is passed by ref together
            // with the hidden field that cmbGrpErja_SelectedIndexChanged fills with name|code
            // pairs.
            GlUtils.txtViewState2ListBox(lstKarbarViewState, ref lstKarbar);
            DoErja();
        }
    }

    /// <summary>
    /// Binds the three dropdowns from one open connection, each query keyed by the current user's
    /// code converted to int, then seeds the activate-date boxes.
    /// </summary>
    private void FillControls() {
        using (SqlConnection conn = new SqlConnection(UserSession.ConnStr)) {
            conn.Open();
            // Group rows bind Group_Name as text and Group_Users as value;
            // cmbGrpErja_SelectedIndexChanged later passes that value to GlUtils.IsInGroup to test
            // each user.
            cmbGrpErja.DataSource = Grouping.GetDataTable(GlUtils.Cnv2Int(UserInfo.Code), conn, null, 15);
            cmbGrpErja.DataTextField = "Group_Name";
            cmbGrpErja.DataValueField = "Group_Users";
            cmbGrpErja.DataBind();
            // Text and value both come from the dscr column, so the selected value is the
            // description text itself.
            cmbErjaCmd.DataSource = TypeOfDscr.GetDataTable(GlUtils.Cnv2Int(UserInfo.Code), conn, null, 15);
            cmbErjaCmd.DataTextField = "dscr";
            cmbErjaCmd.DataValueField = "dscr";
            cmbErjaCmd.DataBind();
            // The selected code of this list is what DoErja converts to int and passes as the last
            // argument of Erja.
            cmbPerBayegani.DataSource = Input_PersArchive_Define.GetDataTable(GlUtils.Cnv2Int(UserInfo.Code), conn, null, 15);
            cmbPerBayegani.DataTextField = "dscr";
            cmbPerBayegani.DataValueField = "code";
            cmbPerBayegani.DataBind();
        }
        // The date string has the form "WorkingYear/current month/00". Its day part is "00", which
        // btnTmpArchiveOk_Click later reads as zero and so leaves ActivateDate unchanged unless a
        // day is typed.
        DateTimeUtil.Date_SetControls(ref txtActivateYear, ref txtActivateMonth, ref txtActivateDay, string.Concat(UserSession.WorkingYear, "/", DateTimeUtil.GetMonth(UserSession.FCurrentDate), "/00"), true);
    }

    /// <summary>
    /// Builds the list of page images for the letter, stores it in session and rebuilds one label
    /// per page inside divZamayem. The labels are created in code, so every handler that posts back
    /// calls this again to recreate them.
    /// </summary>
    private void ShowInpLetter(Input inp) {
        FillOtherInfo(inp);
        List<byte[]> images = new List<byte[]>();
        // A non-empty DakheliOutPutShomSabt sends rendering through inp.Outp; otherwise the
        // letter's own image list in InpMath is shown.
        if (inp.DakheliOutPutShomSabt != string.Empty) {
            // The signer's signature image and the output's documents or images are written to the
            // user's temp path before any Word file is built from inp.Outp.
            inp.Outp.JKarbar_Signer.CreateEmzaImageInTmpFolder();
            inp.Outp.OutMatn.CreateDocOrImagesInUserTmpPath("InputViewer", false, false);
            // For Word text a docx is built from the output, loaded with GemBox, given a white
            // section background and rendered one page at a time to BMP bytes. A three-page
            // document yields three byte arrays at indexes 0, 1 and 2.
            if (inp.Outp.Text_Shape == eMatnType.Word) {
                byte[] docx = OpenXmlGemBox.CreateDocXReplacedFile_OpenXML(inp.Outp);
                GemBox.Document.DocumentModel document = GemBox.Document.DocumentModel.Load(new MemoryStream(docx), GemBox.Document.LoadOptions.DocxDefault);
                OpenXmlGemBox.SetSectionBackgroundColor(document, new GemBox.Document.Color(255, 255, 255));
                for (int page = 0; page < document.GetPaginator().Pages.Count; page++) {
                    MemoryStream stream = new MemoryStream();
                    GemBox.Document.ImageSaveOptions options = new GemBox.Document.ImageSaveOptions();
                    options.Format = GemBox.Document.ImageSaveFormat.Bmp;
                    // PageNumber is zero-based and PageCount 1, so each Save call writes exactly
                    // the page of this iteration to its own stream.
                    options.PageNumber = page;
                    options.PageCount = 1;
                    document.Save(stream, options);
                    images.Add(stream.ToArray());
                }
            } else {
                // For non-Word output the existing image list is used as is, with no rendering.
                images = inp.Outp.OutMatn.OutpImageList;
            }
        } else {
            images = inp.InpMath.InpImageList;
        }
        // The hidden count lets client script know how many page labels exist.
        txtImageCount.Value = images.Count.ToString();
        // Clears the old labels first so that repeated calls from the postback handlers do not
        // leave duplicate labels.
        divZamayem.Controls.Clear();
        for (int i = 0; i < images.Count; i++) {
            Label pageLink = new Label();
            pageLink.CssClass = "btnClass";
            pageLink.ForeColor = System.Drawing.Color.Black;
            pageLink.Font.Size = FontUnit.Point(9);
            pageLink.Width = Unit.Pixel(38);
            // Only the first label is highlighted, matching Img.Src below, which starts on image
            // index 0.
            if (i == 0)
                pageLink.Style.Add("BACKGROUND-COLOR", "#ffff99");
            else
                pageLink.Style.Add("BACKGROUND-COLOR", "white");
            // Labels show one-based numbers converted by Num2Farsi, while their IDs and URLs stay
            // zero-based: the third page shows 3 but has ID f_2 and URL GetImage.ashx?ID=2.
            pageLink.Text = GlUtils.Num2Farsi((i + 1).ToString());
            pageLink.Style.Add("border", "thin solid #000000");
            pageLink.Style.Add("margin-top", "4px");
            // The tagName attribute holds the image URL for this index; the client ShowImg
            // function receives only the label's ID.
            pageLink.Attributes.Add("tagName", "GetImage.ashx?ID=" + i.ToString());
            pageLink.ID = "f_" + i.ToString();
            pageLink.Attributes.Add("onclick", " return ShowImg(this.id)");
            pageLink.ToolTip = "جهت نمايش تصوير، روي اين لينک کليک نماييد";
            divZamayem.Controls.Add(pageLink);
        }
        // Stores the list whose zero-based indexes match the ID values in the label URLs and in
        // Img.Src.
        UserSession.tmpImageArray = images;
        Img.Src = "GetImage.ashx?ID=0";
    }

    /// <summary>
    /// Copies the letter's text fields and attachment list into the controls. When ATPAY is 1 or
    /// less, the linked-letter controls are disabled and show a single placeholder item.
    /// </summary>
    private void FillOtherInfo(Input inp) {
        if (inp.ATPAY <= 1) {
            lstAtPay.Items.Add("عطفی/پیروی ندارد");
            btnShowPayroAtfiList.Enabled = false;
            lstAtPay.Enabled = false;
            btnShowPayroAtfi.Enabled = false;
        }
        txtSharheErja.Value = inp.SharheErjaIn.Sharh;
        // Keeps a session copy of the routing text next to the text area; btnNoteTaeed_Click
        // updates both together.
        UserSession.tmpShahreErjaInp = inp.SharheErjaIn.Sharh;
        txtSummary.Text = inp.KholaseMokatebe;
        txtSubject.Text = inp.MOZOU1;
        txtKeyword.Text = inp.KALEMAT;
        txtDscrPay.Text = inp.SHARH_PAY;
        // Attachments bind FileName as text and FileInputID as value; the download, show and
        // delete handlers look rows up by that value.
        lstAttach.DataSource = inp.InpAttachedFiles.dtInpAttachedFiles;
        lstAttach.DataTextField = "FileName";
        lstAttach.DataValueField = "FileInputID";
        lstAttach.DataBind();
    }

    /// <summary>
    /// Builds a docx from the letter's images into the session byte array, then opens the Word
    /// container page in print mode through a modal-window script.
    /// </summary>
    protected void btnPrint_Click(object sender, ImageClickEventArgs e) {
        Input inp = (Input)UserSession.InputObj;
        UserSession.uploadAction1DocByteArray = OpenXmlGemBox.CreateDocxFromInputImages_OpenXML(inp);
        ScriptManager.RegisterStartupScript(this, this.GetType(), "modal", GlUtils.GetWinModalScript("WordContainerCustomShow1.aspx?ID=nobuild|print", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), false);
    }

    /// <summary>
    /// Finds the attachment row whose FileInputID equals the list's selected value and passes its
    /// name and bytes to GlUtils.OpenFile; an empty selection does nothing.
    /// </summary>
    protected void DownloadFAttachedFile(int SelectedIdx) {
        if (lstAttach.SelectedValue != string.Empty) {
            Input inp = (Input)UserSession.InputObj;
            DataRow[] rows = inp.InpAttachedFiles.dtInpAttachedFiles.Select(string.Format("FileInputID = {0}", lstAttach.SelectedValue));
            string fileName = rows[0]["FileName"].ToString();
            byte[] content = (byte[])rows[0]["FileImage"];
            GlUtils.OpenFile(fileName, content);
        }
    }

    /// <summary>
    /// Joins every lstKarbar value followed by a comma, so user codes 12 and 40 give "12,40,", with
    /// a trailing comma. Then either routes (Erja) or re-routes (ErjaAgain), depending on whether
    /// the archive panel is visible.
    /// </summary>
    private void DoErja() {
        Input inp = (Input)UserSession.InputObj;
        string receivers = string.Empty;
        for (int i = 0; i < lstKarbar.Items.Count; i++)
            receivers = receivers + lstKarbar.Items[i].Value + ",";
        if (pnlArchivePeygiri.Visible) {
            // With chkPaygiri unchecked, the follow-up date passed to Erja is DBNull.Value.
            object followUpDate = DBNull.Value;
            if (chkPaygiri.Checked) {
                followUpDate = DateTimeUtil.BuildDateFormat_long(txtDateYear.Text, txtDateMonth.Text, txtDateDay.Text, true);
                // An invalid follow-up date shows a message and returns before Erja is called, so
                // nothing is routed.
                if (!DateTimeUtil.DateIsValid(followUpDate.ToString())) {
                    ClientScript.RegisterStartupScript(typeof(Page), "", GlUtils.GetMsgReadyToShow("خطا -> تاریخ پیگیری صحیح نیست", 3000), false);
                    return;
                }
            }
            // The result message is stored in session. When the letter leaves the cartable it is
            // not shown here: hdnClosePage is set to "1" instead, and the message is shown
            // directly only when the letter stays.
            UserSession.tmpMsg = inp.Erja(receivers, GlUtils.Cnv2Int(rdoBtnLstGirOut.SelectedValue), chkExitFromCartable.Checked, txtOrder.Text, followUpDate, GlUtils.Cnv2Int(cmbPerBayegani.SelectedValue));
            if (chkExitFromCartable.Checked)
                hdnClosePage.Value = "1";
            else
                ScriptManager.RegisterStartupScript(this, typeof(Page), "", GlUtils.GetMsgReadyToShow(UserSession.tmpMsg, 3000), false);
        } else {
            // The radio value goes through Cnv2Byte and then Convert.ToBoolean, so "0" gives false
            // and any nonzero byte gives true.
            string message = inp.ErjaAgain(receivers, Convert.ToBoolean(GlUtils.Cnv2Byte(rdoBtnLstGirOut.SelectedValue)), txtOrder.Text);
            ScriptManager.RegisterStartupScript(this, typeof(Page), "", GlUtils.GetMsgReadyToShow(message, 3000), false);
        }
    }

    /// <summary>
    /// Rebuilds the recipient list for the chosen group from the active users and mirrors it into
    /// the hidden field as "name|code;" pairs, which Page_Load turns back into lstKarbar before
    /// DoErja.
    /// </summary>
    protected void cmbGrpErja_SelectedIndexChanged(object sender, EventArgs e) {
        lstKarbar.Items.Clear();
        lstKarbarViewState.Value = string.Empty;
        foreach (DataRow row in j_Karbar.GetDatatable_Active(false).Rows) {
            // A user is kept only when IsInGroup reports their Code as part of the group's
            // Group_Users value.
            if (GlUtils.IsInGroup(row["Code"].ToString(), cmbGrpErja.SelectedValue.ToString())) {
                lstKarbar.Items.Add(row["FULL_NAME"].ToString());
                lstKarbar.Items[lstKarbar.Items.Count - 1].Value = row["CODE"].ToString();
                lstKarbarViewState.Value = lstKarbarViewState.Value + row["FULL_NAME"].ToString() + "|" + row["CODE"].ToString() + ";";
            }
        }
        // Removes the trailing ';'. Two members give "A|3;B|7"; when no user matches, the field
        // stays empty and is left as is.
        if (lstKarbarViewState.Value != string.Empty) {
            lstKarbarViewState.Value = lstKarbarViewState.Value.Remove(lstKarbarViewState.Value.Length - 1, 1);
        }
    }

    /// <summary>
    /// Opens the selected attachment the same way DownloadFAttachedFile does; an empty selected
    /// value does nothing.
    /// </summary>
    protected void btnShowAttachedFile_Click(object sender, ImageClickEventArgs e) {
        if (lstAttach.SelectedValue != string.Empty) {
            Input inp = (Input)UserSession.InputObj;
            DataRow[] rows = inp.InpAttachedFiles.dtInpAttachedFiles.Select(string.Format("FileInputID = {0}", lstAttach.SelectedValue));
            string fileName = rows[0]["FileName"].ToString();
            byte[] content = (byte[])rows[0]["FileImage"];
            GlUtils.OpenFile(fileName, content);
        }
    }

    /// <summary>
    /// Fills lstAtPay on demand from the letter in session.
    /// </summary>
    protected void btnShowPayroAtfiList_Click(object sender, EventArgs e) {
        FullAtPayLst((Input)UserSession.InputObj);
    }

    protected void btnShowPayroAtfi_Click(object sender, ImageClickEventArgs e) {
        try {
            // The item value has the form "number;database;In|Out", written by AddLinkedLetters.
            // Index 0 is the registration number, index 1 the database name turned into a
            // connection string, and index 2 the kind.
            string selected = lstAtPay.Items[lstAtPay.SelectedIndex].Value;
            string[] parts = selected.Split(';');
            string shomSabt = parts[0].Trim();
            string dbName = parts[1].Trim();
            string connStr = GlUtils.GetConnStr(dbName);
            // An "In" entry loads an Input into UserSession.tmpInpObject and opens
            // InputViewer.aspx. Any other kind loads an Output, builds its docx into the session
            // byte array and opens the Word container.
            if (parts[2] == "In") {
                UserSession.tmpInpObject = new Input(shomSabt, connStr, -1, -1, true);
                ScriptManager.RegisterStartupScript(this, this.GetType(), "modal", GlUtils.GetWinOpenScript("InputViewer.aspx", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), false);
            } else {
                Output outp = new Output(shomSabt, connStr, true);
                UserSession.uploadAction1DocByteArray = OpenXmlGemBox.CreateDocXReplacedFile_OpenXML(outp);
                ScriptManager.RegisterStartupScript(this, typeof(Page), "", GlUtils.GetWinOpenScript("WordContainerCustomShow1.aspx?ID=build|show|WordContainerCustom1", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), false);
            }
        } catch (Exception ex) {
            ScriptManager.RegisterStartupScript(this, typeof(Page), "", GlUtils.GetMsgReadyToShow(" ! خطا " + ex.Message, 3000), false);
        }
    }

    /// <summary>
    /// Doubles each single quote so the value can sit inside a quoted SQL literal: O'Neil becomes
    /// O''Neil. Convert.ToString turns null into an empty string.
    /// </summary>
    private static string EscapeSqlText(object value) {
        return Convert.ToString(value).Replace("'", "''");
    }

    /// <summary>
    /// For each row with a non-empty number, adds a list item and queues a WHERE clause for the
    /// next round, and sets found so FullAtPayLst runs another round. The kind argument, not the
    /// third field of the row's Value, decides the item's kind.
    /// </summary>
    private void AddLinkedLetters(DataTable table, string kind, bool fillEmptyYear, bool resolveDatabase, string dbName, ListBox target, List<string> nextConditions, ref bool found) {
        foreach (DataRow row in table.Rows) {
            // Value comes from the SQL as "number;year;kind" or "number;;kind"; parts[1] is the
            // first four characters of a date column, or empty.
            string[] parts = row["Value"].ToString().Split(';');
            if (parts[0].Trim() != string.Empty) {
                // If fillEmptyYear is set, an empty year is replaced by UserSession.CurrentYear
                // before the database is resolved.
                if (fillEmptyYear && parts[1].Trim() == string.Empty)
                    parts[1] = UserSession.CurrentYear;
                // If resolveDatabase is set, each row's database name comes from the session
                // database and the row's year. Because dbName is a local copy, the new name
                // carries over to later rows in this call but never back to the caller.
                if (resolveDatabase)
                    dbName = Dabirkhaneha.GetNewDatabaseName(UserSession.DatabaseName, parts[1]);
                target.Items.Add(new ListItem(row["Text"].ToString(), parts[0] + ";" + dbName + ";" + kind));
                // The queued entry has the form " where ... = 'number';kind;database", the same
                // three-part shape that FullAtPayLst splits on ';'.
                nextConditions.Add(" where ltrim(rtrim(SHOM_SABT)) = '" + EscapeSqlText(parts[0].Trim()) + "';" + kind + ";" + dbName);
                found = true;
            }
        }
    }

    /// <summary>
    /// Walks linked letters breadth-first. Each round runs the queries for every queued condition
    /// against its own database and collects the next round's conditions; the walk stops when a
    /// round finds nothing or after round 3. The results are then copied into lstAtPay with
    /// duplicate values dropped.
    /// </summary>
    private void FullAtPayLst(Input inp) {
        // Starts as true only to enter the loop; each round resets it, and AddLinkedLetters sets
        // it again when it finds a row.
        bool found = true;
        ListBox tmpList = new ListBox();
        string dbName, direction, condition, subCondition, sql, outShomSabt, inpShomSabt;
        string[] parts;
        List<string> conditions = new List<string>();
        List<string> nextConditions = new List<string>();
        int round;

        // The seed is the input letter itself ("In") when there is no internal output, otherwise
        // the internal output number in session ("Out"); both start in the current session
        // database.
        if (inp.DakheliOutPutShomSabt == string.Empty) {
            condition = "WHERE ltrim(rtrim(SHOM_SABT)) ='" + EscapeSqlText(inp.SHOM_SABT) + "'";
            conditions.Add(condition + ";In;" + UserSession.DatabaseName);
        } else {
            condition = "WHERE ltrim(rtrim(SHOM_SABT)) ='" + EscapeSqlText(UserSession.pWordForm_TDakheliOutputShomSabt) + "'";
            conditions.Add(condition + ";Out;" + UserSession.DatabaseName);
        }

        tmpList.Items.Clear();
        round = 0;
        while (found) {
            round++;
            found = false;
            // Each entry has the form "condition;direction;database". The condition text holds no
            // ';' of its own unless a registration number does.
            for (int o = 0; o < conditions.Count; o++) {
                parts = conditions[o].Split(';');
                condition = parts[0].ToString();
                direction = parts[1].ToString();
                dbName = parts[2].ToString();
                using (SqlConnection conn = new SqlConnection(GlUtils.GetConnStr(dbName))) {
                    try {
                        conn.Open();
                        // "Out" entries query ATFI1 and PAYRO1 for rows of this letter, then look
                        // up the output's SHOM_SABT and search ATFI and PAYRO1 for rows that point
                        // back to it.
                        if (direction == "Out") {
                            sql = "SELECT  SHOM_ATFI, ('عطفي'+ltrim(rtrim(SHOM_ATFI))) as Text, (SHOM_ATFI + ';'+ left(DATE_ATFI,4)+';In') as Value  FROM ATFI1  " + condition + " order by DATE_ATFI DESC";
                            AddLinkedLetters(Automation.CSCode.DBManager.TableHandler.GetDataTable(sql, conn, null, 15), "In", true, true, dbName, tmpList, nextConditions, ref found);

                            sql = "SELECT  SHOM_PAYR, DATE_PAYR,  ('پيرو '+ltrim(rtrim(SHOM_PAYR))) as Text, (SHOM_PAYR + ';'+ left(DATE_PAYR,4)+';Out') as Value FROM PAYRO1 " + condition + " order by DATE_PAYR DESC";
                            AddLinkedLetters(Automation.CSCode.DBManager.TableHandler.GetDataTable(sql, conn, null, 15), "Out", true, true, dbName, tmpList, nextConditions, ref found);

                            outShomSabt = GlUtils.ExecuteScalar("select SHOM_SABT  from output " + condition, conn, null, 15).ToString();
                            // A blank or "0" output number skips the reverse lookups.
                            if (outShomSabt.Trim() != "" && outShomSabt.Trim() != "0") {
                                subCondition = " where ltrim(rtrim(SHOM_ATFI)) = '" + EscapeSqlText(outShomSabt.Trim()) + "'";
                                sql = "SELECT  SHOM_ATFI,Text_Shape,   ('عطفي'+ltrim(rtrim(SHOM_SABT))) as Text , (SHOM_SABT + ';' + left(DATE_ATFI,4) + ';Out') as Value FROM ATFI " + subCondition + " order by DATE_ATFI DESC";
                                AddLinkedLetters(Automation.CSCode.DBManager.TableHandler.GetDataTable(sql, conn, null, 15), "In", true, true, dbName, tmpList, nextConditions, ref found);
                            }

                            // Re-reads the same scalar rather than reusing the previous result, so
                            // the two reverse searches are independent.
                            outShomSabt = GlUtils.ExecuteScalar("select SHOM_SABT  from output " + condition, conn, null, 15).ToString();
                            if (outShomSabt.Trim() != "" && outShomSabt.Trim() != "0") {
                                subCondition = " where ltrim(rtrim(SHOM_PAYR)) = '" + EscapeSqlText(outShomSabt.Trim()) + "'";
                                // The Value here has no year, and both flags are false, so the
                                // entry keeps the current database name.
                                sql = "SELECT  ('پيرو '+ltrim(rtrim(SHOM_SABT))) as Text, (SHOM_SABT + ';;Out') as Value  FROM PAYRO1 " + subCondition + " order by DATE_PAYR DESC";
                                AddLinkedLetters(Automation.CSCode.DBManager.TableHandler.GetDataTable(sql, conn, null, 15), "Out", false, false, dbName, tmpList, nextConditions, ref found);
                            }
                        } else {
                            // "In" entries query ATFI and PAYRO for rows of this letter, then
                            // search ATFI1 and PAYRO for rows whose number fields point to the
                            // input's SHOM_SABT.
                            sql = "SELECT  SHOM_ATFI,Text_Shape,   ('عطفي'+ltrim(rtrim(SHOM_ATFI))) as Text , (SHOM_ATFI + ';' + left(DATE_ATFI,4) + ';Out') as Value FROM ATFI " + condition + " order by DATE_ATFI DESC";
                            AddLinkedLetters(Automation.CSCode.DBManager.TableHandler.GetDataTable(sql, conn, null, 15), "Out", true, true, dbName, tmpList, nextConditions, ref found);

                            sql = "SELECT  SHOM_PAYR, DATE_PAYR,  ('پيرو  '+ltrim(rtrim(SHOM_PAYR))) as Text , (PAYRO_ShomSabt + ';' + left(Payro_SabtDate,4)+';In') as Value  FROM PAYRO  " + condition + " order by DATE_PAYR DESC";
                            AddLinkedLetters(Automation.CSCode.DBManager.TableHandler.GetDataTable(sql, conn, null, 15), "In", true, true, dbName, tmpList, nextConditions, ref found);

                            inpShomSabt = GlUtils.ExecuteScalar("select SHOM_SABT  from INPUT " + condition, conn, null, 15).ToString();
                            if (inpShomSabt.Trim() != "") {
                                // Matches the last four characters of the database name against
                                // the first four characters of the date column, so only rows whose
                                // date starts with the database's suffix are taken. A database
                                // name shorter than four characters makes Substring throw.
                                subCondition = " where ltrim(rtrim(SHOM_ATFI)) = '" + EscapeSqlText(inpShomSabt.Trim()) + "' AND left (DATE_ATFI,4) = '" + dbName.Substring(dbName.Length - 4, 4) + "'";
                                sql = "SELECT  SHOM_ATFI,Text_Shape,   ('عطفي'+ltrim(rtrim(SHOM_SABT))) as Text , (SHOM_SABT + ';;Out') as Value  FROM ATFI1 " + subCondition + " order by DATE_ATFI DESC";
                                AddLinkedLetters(Automation.CSCode.DBManager.TableHandler.GetDataTable(sql, conn, null, 15), "Out", false, true, dbName, tmpList, nextConditions, ref found);
                            }
                            if (inpShomSabt.Trim() != "") {
                                subCondition = " where ltrim(rtrim(Payro_ShomSabt)) = '" + EscapeSqlText(inpShomSabt.Trim()) + "' AND left (DATE_PAYR,4) = '" + dbName.Substring(dbName.Length - 4, 4) + "'";
                                sql = "SELECT  SHOM_PAYR, DATE_PAYR,  ('پيرو '+ltrim(rtrim(SHOM_SABT))) as Text , (SHOM_SABT + ';;In') as Value FROM PAYRO  " + subCondition + " order by DATE_PAYR DESC";
                                AddLinkedLetters(Automation.CSCode.DBManager.TableHandler.GetDataTable(sql, conn, null, 15), "In", false, false, dbName, tmpList, nextConditions, ref found);
                            }
                        }
                    } catch (Exception) {
                    }
                }
            }
            // Swaps the queue: this round's discoveries become the next round's conditions.
            conditions.Clear();
            conditions.AddRange(nextConditions);
            nextConditions.Clear();
            // With the limit of 3, the walk reaches at most three link levels away from the
            // starting letter, even if found is still true.
            if (round >= 3)
                break;
        }

        // Copies only when something was found, so otherwise lstAtPay keeps its earlier items,
        // such as the placeholder. The first item is always kept, and later items are skipped when
        // an item with the same Value already exists.
        if (tmpList.Items.Count > 0) {
            lstAtPay.Items.Clear();
            lstAtPay.Items.Add(tmpList.Items[0]);
            for (int o = 1; o < tmpList.Items.Count; o++) {
                if (lstAtPay.Items.FindByValue(tmpList.Items[o].Value) == null)
                    lstAtPay.Items.Add(tmpList.Items[o]);
            }
        }
    }

    /// <summary>
    /// Marks the letter and saves it with Update. ActivateDate changes only when the day part of
    /// the built date is above zero, so the default "00" day leaves it untouched.
    /// </summary>
    protected void btnTmpArchiveOk_Click(object sender, EventArgs e) {
        Input inp = (Input)UserSession.InputObj;
        using (SqlConnection conn = new SqlConnection(UserSession.ConnStr)) {
            conn.Open();
            try {
                string activateDate = DateTimeUtil.BuildDateFormat_long(txtActivateYear.Text, txtActivateMonth.Text, txtActivateDay.Text, true);
                inp.MARK = true;
                if (GlUtils.Cnv2Int(DateTimeUtil.GetDay(activateDate)) > 0)
                    inp.ActivateDate = activateDate;
                inp.Update(conn, null, true);
                UserSession.tmpMsg = "نامه مورد نظر به کارتابل بایگانی موقت منتقل شد";
                // A successful save sets the close flag; the message waits in UserSession.tmpMsg
                // rather than being shown here.
                hdnClosePage.Value = "1";
            } catch (Exception ex) {
                ClientScript.RegisterStartupScript(typeof(Page), "", GlUtils.GetMsgReadyToShow(ex.Message, 3000), false);
            }
        }
    }

    /// <summary>
    /// Appends a formatted note block to the letter's routing text. The text update and a history
    /// row are written in one transaction, and the page labels are rebuilt afterwards in both
    /// branches.
    /// </summary>
    protected void btnNoteTaeed_Click(object sender, EventArgs e) {
        if (txtNote.Text.Trim() == string.Empty) {
            ScriptManager.RegisterStartupScript(this, typeof(Page), "", GlUtils.GetMsgReadyToShow(" ! خطا متن یادداشت وارد نشده است", 3000), false);
        } else {
            // The filtered text is written back into the box, so both the note block and the
            // history row use the filtered version.
            txtNote.Text = GlUtils.GetFilteredStr(txtNote.Text);
            string note = "--------------------------------------" + Environment.NewLine;
            note = note + " یادداشت توسط :  " + UserInfo.FullName + Environment.NewLine;
            // When Karbar_Janeshinkonande is set, the block adds an extra line naming
            // UserSession.Karbar, after the line with UserInfo.FullName.
            if (UserSession.Karbar_Janeshinkonande != null)
                note = note + " ( بواسطه  جانشین : " + ((j_Karbar)UserSession.Karbar).Full_Name + ")" + Environment.NewLine;
            note = note + "  شرح یادداشت :  " + txtNote.Text + Environment.NewLine;
            note = note + " تاريخ یادداشت :  " + UserSession.FCurrentDate + Environment.NewLine;
            note = note + " ساعت یادداشت :  " + DateTimeUtil.GetTime() + Environment.NewLine + Environment.NewLine;

            Input inp = (Input)UserSession.InputObj;
            // The text is appended in memory and mirrored to the text area and the session copy
            // before the database write.
            inp.SharheErjaIn.Sharh += note;
            txtSharheErja.Value = inp.SharheErjaIn.Sharh;
            UserSession.tmpShahreErjaInp = inp.SharheErjaIn.Sharh;

            Input_SharhErja history = new Input_SharhErja();
            history.SHOM_SABT = inp.SHOM_SABT;
            history.Girande = inp.GIRANDE;
            history.SerialNo = inp.SerialNo;
            // The history row copies SHOM_SABT, GIRANDE and SerialNo from the letter and carries
            // TYPE 5 together with the note text.
            history.TYPE = 5;
            history.DSCR = "<< درج یادداشت >>" + Environment.NewLine + txtNote.Text;

            string message;
            using (SqlConnection conn = new SqlConnection(UserSession.ConnStr)) {
                conn.Open();
                // Both writes share the transaction: if either throws, both are rolled back and
                // the message carries the exception text.
                SqlTransaction tran = conn.BeginTransaction();
                try {
                    inp.SharheErjaIn.Update(conn, tran);
                    history.Insert(conn, tran);
                    tran.Commit();
                    message = "یادداشت ثبت شد";
                } catch (Exception ex) {
                    tran.Rollback();
                    message = " خطا  " + ex.Message;
                }
            }
            ScriptManager.RegisterStartupScript(this, typeof(Page), "", GlUtils.GetMsgReadyToShow(" " + message, 3000), false);
        }
        ShowInpLetter((Input)UserSession.InputObj);
    }

    /// <summary>
    /// Builds a PDF from the letter's images and sends it through GlUtils.OpenFile under the fixed
    /// name InputLetter.pdf.
    /// </summary>
    protected void btnPrint2_Click(object sender, EventArgs e) {
        Input inp = (Input)UserSession.InputObj;
        byte[] pdf = OpenXmlGemBox.CreatePdfFromInputImages_OpenXML(inp);
        GlUtils.OpenFile("InputLetter.pdf", pdf);
    }

    /// <summary>
    /// Adds the posted file to the attachment list, the in-memory table and the database. An empty
    /// upload does nothing, and a name already in lstAttach only shows a message.
    /// </summary>
    protected void btnAttach_Click(object sender, EventArgs e) {
        string message = null;
        if (FilePayvast.PostedFile.ContentLength > 0) {
            string fileName = Path.GetFileName(FilePayvast.PostedFile.FileName);
            if (lstAttach.Items.FindByText(fileName) == null) {
                Input inp = (Input)UserSession.InputObj;
                DataRow row = inp.InpAttachedFiles.dtInpAttachedFiles.NewRow();
                // The new ID is one more than the current maximum, or 1 for an empty table: IDs 1,
                // 2 and 5 give 6.
                if (inp.InpAttachedFiles.dtInpAttachedFiles.Rows.Count > 0) {
                    object maxId = inp.InpAttachedFiles.dtInpAttachedFiles.Compute("MAX(FileInputID)", "");
                    row["FileInputID"] = GlUtils.Cnv2Long(maxId) + 1L;
                } else {
                    row["FileInputID"] = 1;
                }
                lstAttach.Items.Add(fileName);
                lstAttach.Items[lstAttach.Items.Count - 1].Value = row["FileInputID"].ToString();
                // Reads the whole upload into a buffer sized from the stream length; the cast to
                // int limits one Read call to int.MaxValue bytes.
                byte[] content = new byte[FilePayvast.PostedFile.InputStream.Length];
                FilePayvast.PostedFile.InputStream.Read(content, 0, (int)FilePayvast.PostedFile.InputStream.Length);
                row["FileImage"] = content;
                row["FileName"] = Path.GetFileName(FilePayvast.PostedFile.FileName);
                row["ShomSabt"] = inp.SHOM_SABT;
                // KarbarCode is set to inp.LOCATION. btnDel_Click compares against this value to
                // decide whether a file may be removed.
                row["KarbarCode"] = inp.LOCATION;
                inp.InpAttachedFiles.dtInpAttachedFiles.Rows.Add(row);
                using (SqlConnection conn = new SqlConnection(UserSession.ConnStr)) {
                    conn.Open();
                    SqlTransaction tran = conn.BeginTransaction();
                    try {
                        // The database insert gets the number, name, bytes and KarbarCode,
                        // committed or rolled back as one transaction.
                        Input_AttachedFiles attachedFile = new Input_AttachedFiles();
                        attachedFile.ShomSabt = inp.SHOM_SABT;
                        attachedFile.FileName = row["FileName"].ToString();
                        attachedFile.FileImage = (byte[])row["FileImage"];
                        attachedFile.KarbarCode = inp.LOCATION;
                        attachedFile.Insert(conn, tran);
                        tran.Commit();
                    } catch (Exception ex) {
                        tran.Rollback();
                        message = " خطا  " + ex.Message;
                    }
                }
            } else {
                message = " تکراری است  ";
            }
        }
        if (message != null)
            ScriptManager.RegisterStartupScript(this, typeof(Page), "", GlUtils.GetMsgReadyToShow(message, 3000), false);
        ShowInpLetter((Input)UserSession.InputObj);
    }

    /// <summary>
    /// Removes the selected attachment from the table, the list and the database. This happens only
    /// when the row's KarbarCode equals inp.LOCATION; otherwise nothing changes and no message is
    /// shown.
    /// </summary>
    protected void btnDel_Click(object sender, EventArgs e) {
        string message = null;
        if (lstAttach.SelectedIndex != -1) {
            Input inp = (Input)UserSession.InputObj;
            DataTable files = inp.InpAttachedFiles.dtInpAttachedFiles;
            string fileId = lstAttach.SelectedValue.ToString();
            DataRow[] rows = files.Select(string.Format("FileInputID = {0}", fileId));
            // The (int) cast unboxes the column value, so the KarbarCode column has to hold an int
            // for this comparison to run.
            if ((int)rows[0]["KarbarCode"] == inp.LOCATION) {
                Automation.CSCode.DBManager.TableHandler.DeleteDatatableRowsByCondition(ref files, string.Format("FileInputID = {0}", fileId));
                lstAttach.Items.RemoveAt(lstAttach.SelectedIndex);
                using (SqlConnection conn = new SqlConnection(UserSession.ConnStr)) {
                    conn.Open();
                    SqlTransaction tran = conn.BeginTransaction();
                    try {
                        // The database delete uses the trimmed registration number and the list's
                        // FileInputID, inside a transaction that is rolled back on error.
                        Input_AttachedFiles.Delete(inp.SHOM_SABT.Trim(), fileId, conn, tran);
                        tran.Commit();
                    } catch (Exception ex) {
                        tran.Rollback();
                        message = string.Concat(" خطا  ", ex.Message);
                    }
                }
            }
        }
        if (message != null)
            ScriptManager.RegisterStartupScript(this, typeof(Page), "", GlUtils.GetMsgReadyToShow(message, 3000), false);
        // Rebuilds the page labels, which are created in code and would otherwise be missing after
        // this postback.
        ShowInpLetter((Input)UserSession.InputObj);
    }
}
