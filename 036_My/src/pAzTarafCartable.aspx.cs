/*
 * Shows the signed-in user's cartable in a Telerik RadGrid and opens a chosen row in a viewer
 * window. The rows come from SharhErjaInput joined to J_KARBAR and are filtered on the user code.
 * FillForm binds the grid on the first load only. A row command highlights the row, saves its
 * index in Session["AzTarafCartableIndex"], and rebuilds an Automation.Input from the composite
 * "gg" key before opening InputViewer.aspx. Paging runs the same query again and uses that saved
 * index to restore the highlight.
 */
using System;
using System.Collections;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Telerik.Web.UI;

    /// <summary>
    /// IRequiresSessionState gives the page read and write access to Session, which both the grid
    /// handlers and FillForm use for the saved row index.
    /// </summary>
    public class pAzTarafCartable : System.Web.UI.Page, System.Web.SessionState.IRequiresSessionState {
        [System.Runtime.CompilerServices.AccessedThroughProperty("grdCartable")]
        private Telerik.Web.UI.RadGrid _grdCartable;
        [System.Runtime.CompilerServices.AccessedThroughProperty("hdnShowMsg")]
        private System.Web.UI.HtmlControls.HtmlInputHidden _hdnShowMsg;
        [System.Runtime.CompilerServices.AccessedThroughProperty("hdnGrdSelect")]
        private System.Web.UI.HtmlControls.HtmlInputHidden _hdnGrdSelect;
        [System.Runtime.CompilerServices.AccessedThroughProperty("hdnMatnFound")]
        private System.Web.UI.HtmlControls.HtmlInputHidden _hdnMatnFound;
        private System.Data.SqlClient.SqlConnection MyConn; 
        [System.Runtime.CompilerServices.AccessedThroughProperty("btnMatn")]
        private System.Web.UI.HtmlControls.HtmlInputButton _btnMatn;
        private string MailNo;
        private string ErrMsg;
        private string MyCode;
        private string MyMsg;
        /// <summary>
        /// This one field holds the SQL text for both FillForm and grdCartable_PageIndexChanged,
        /// and each of them overwrites it before running its query.
        /// </summary>
        private string strSql;

        [System.Diagnostics.DebuggerNonUserCode()]
        public pAzTarafCartable() {
            this.Init += new System.EventHandler(this.Page_Init);
            this.Load += new System.EventHandler(this.Page_Load);
        }

        protected virtual RadGrid grdCartable {
            [System.Diagnostics.DebuggerNonUserCode()]
            get => this._grdCartable;
            [System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                // The handlers are removed from the old grid before the new grid is stored and
                // wired up. Without this, assigning the property again would leave the old grid
                // firing these events too. Removal works with new delegate instances because
                // delegates compare equal by target and method.
                Telerik.Web.UI.GridPageChangedEventHandler pageIndexChangedHandler = new Telerik.Web.UI.GridPageChangedEventHandler(this.grdCartable_PageIndexChanged);
                Telerik.Web.UI.GridCommandEventHandler itemCommandHandler = new Telerik.Web.UI.GridCommandEventHandler(this.grdCartable_ItemCommand);
                if ((this._grdCartable != null)) {
                    this._grdCartable.PageIndexChanged -= pageIndexChangedHandler;
                    this._grdCartable.ItemCommand -= itemCommandHandler;
                }
                this._grdCartable = value;
                if ((this._grdCartable != null)) {
                    this._grdCartable.PageIndexChanged += pageIndexChangedHandler;
                    this._grdCartable.ItemCommand += itemCommandHandler;
                }
            }
        }

        protected virtual System.Web.UI.HtmlControls.HtmlInputHidden hdnShowMsg {
            [System.Diagnostics.DebuggerNonUserCode()]
            get => this._hdnShowMsg;
            [System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set => this._hdnShowMsg = value;
        }

        protected virtual System.Web.UI.HtmlControls.HtmlInputHidden hdnGrdSelect {
            [System.Diagnostics.DebuggerNonUserCode()]
            get => this._hdnGrdSelect;
            [System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set => this._hdnGrdSelect = value;
        }

        protected virtual System.Web.UI.HtmlControls.HtmlInputHidden hdnMatnFound {
            [System.Diagnostics.DebuggerNonUserCode()]
            get => this._hdnMatnFound;
            [System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set => this._hdnMatnFound = value;
        }

        protected global::System.Web.Profile.DefaultProfile Profile {
            get {
                return ((global::System.Web.Profile.DefaultProfile)(this.Context.Profile));
            }
        }

        protected global::ASP.global_asax ApplicationInstance {
            get {
                return ((global::ASP.global_asax)(this.Context.ApplicationInstance));
            }
        }

        protected virtual System.Web.UI.HtmlControls.HtmlInputButton btnMatn {
            [System.Diagnostics.DebuggerNonUserCode()]
            get => this._btnMatn;
            [System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set => this._btnMatn = value;
        }

        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent() {
        }

        private void Page_Init(object sender, System.EventArgs e) {
            this.InitializeComponent();
        }

        private void Page_Load(object sender, System.EventArgs e) {
            // Redirect with endResponse true stops the request here, so nothing below runs for a
            // user without a code.
            if (Microsoft.VisualBasic.Information.IsNothing(UserInfo.Code))
                this.Response.Redirect("plogin.aspx?ID=20", true);
            // With NoCache set, the browser asks the server for the cartable again instead of
            // showing a stored copy.
            this.Response.Cache.SetCacheability(System.Web.HttpCacheability.NoCache);
            // On postbacks this block is skipped. Rebinding then happens only in
            // grdCartable_PageIndexChanged.
            if ((!this.IsPostBack)) {
                Automation.GlUtils.RegLog("Entrance", System.IO.Path.GetFileName(this.Request.Path), "", "", "", "", "");
                this.FillForm();
            }
        }

        private void FillForm() {
            try {
                // The gg column joins Shom_sabt, Girande and SerialNo with ';' into one key, which
                // grdCartable_ItemCommand splits apart later. The two numbers go through T-SQL
                // str(), so they can come back with leading spaces.
                this.strSql = "SELECT   S.Shom_sabt, (S.SHOM_SABT+\';\'+str(S.Girande)+\';\'+str(S.SerialNo))  as  gg, S.Girande, J.FULL_NAME FROM  SharhErjaInput  S, J_KARBAR J WHERE (S.AzUser_Code = J.CODE) And (J.CODE > 0) And (S.USER_CODE=" + Automation.GlUtils.Cnv2Int(UserInfo.Code).ToString() + ")";
                this.strSql = (this.strSql + " order by dDate");
                Automation.CSCode.DBManager.TableHandler th = new Automation.CSCode.DBManager.TableHandler(UserSession.ConnStr, "pTimeCartable", this.strSql);

                System.Data.DataTable MyTab = th.Table;
                this.grdCartable.DataSource = MyTab;
                this.grdCartable.DataBind();
                // The highlight is restored only when the grid has rows and an index was saved
                // earlier by grdCartable_ItemCommand.
                if ((this.grdCartable.Items.Count > 0))
                    if ((Session["AzTarafCartableIndex"] != null)) {
                        this.grdCartable.SelectedIndexes.Add(Convert.ToInt32(Session["AzTarafCartableIndex"]));
                        ((Telerik.Web.UI.GridItem)(this.grdCartable.Items[this.grdCartable.SelectedIndexes[0]])).BackColor = System.Drawing.Color.FromArgb(255, 255, 153);
                    }
            }
            catch (Exception ex) {
                // Any failure in the query or the binding is reported in a dialog on the master
                // page and is not rethrown.
                this.MyMsg = ex.Message + "خطا!";
                Automation.GlUtils.ShowMsg(this.Master, "توجه", this.MyMsg, 350);
            }
        }

        private void grdCartable_ItemCommand(object sender, Telerik.Web.UI.GridCommandEventArgs e) {
            // An ItemIndex of -1 marks an item that is not a data row, so commands from such items
            // are ignored.
            if (((e.Item != null) & (e.Item.ItemIndex != -1)))
                try {
                    // Every row is reset to white before the clicked row turns yellow, so at most
                    // one row stays highlighted.
                    for (int i = 0; i < this.grdCartable.Items.Count; i++)
                        this.grdCartable.Items[i].BackColor = System.Drawing.Color.White;
                    ((Telerik.Web.UI.GridItem)(this.grdCartable.Items[e.Item.ItemIndex])).BackColor = System.Drawing.Color.FromArgb(255, 255, 153);
                    // The saved value is a position within the current page, not a record key.
                    // grdCartable_PageIndexChanged applies it to whatever rows the new page shows.
                    this.Session["AzTarafCartableIndex"] = e.Item.ItemIndex;

                    // This lookup reads the gg value from the row's data keys, so gg has to be one
                    // of the grid's data key names.
                    string keyValue = this.grdCartable.MasterTableView.DataKeyValues[e.Item.ItemIndex]["gg"].ToString();
                    // For a key such as "A12;5;3", the split gives the record number "A12" and
                    // then the texts "5" and "3". Cnv2Int turns those two into the girande and
                    // serialNo integers.
                    string[] words = keyValue.Split(';');
                    string shomSabt = words[0];
                    int girande = Automation.GlUtils.Cnv2Int(words[1]);
                    int serialNo = Automation.GlUtils.Cnv2Int(words[2]);
                    Automation.Input MyInps = new Automation.Input(shomSabt, UserSession.ConnStr, girande, serialNo, true);
                    // The Input object is stored in UserSession before the script is registered.
                    // So it already exists when the browser runs the script and requests
                    // InputViewer.aspx.
                    UserSession.tmpInpObject = MyInps;
                    // The script is sent with the postback response and runs when the page loads
                    // again. It opens the viewer at the screen size stored for this session.
                    System.Web.UI.ScriptManager.RegisterStartupScript(this, this.GetType(), "modal", Automation.GlUtils.GetWinOpenScript("InputViewer.aspx", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), false);
                }
                catch (Exception ex) {
                    this.MyMsg = ex.Message + "خطا!";
                    Automation.GlUtils.ShowMsg(this.Master, "توجه", this.MyMsg, 350);
                }
        }

        private void grdCartable_PageIndexChanged(object sender, Telerik.Web.UI.GridPageChangedEventArgs e) {
            // The new page index has to be set before DataBind, so the grid shows the requested
            // page of the re-queried table.
            this.grdCartable.CurrentPageIndex = e.NewPageIndex;

            // This query uses the same J.CODE > 0 filter and order by dDate as FillForm, so the
            // rows keep the same set and order as the first load.
            this.strSql = "SELECT   S.Shom_sabt, (S.SHOM_SABT+\';\'+str(S.Girande)+\';\'+str(S.SerialNo))  as  gg, S.Girande, J.FULL_NAME FROM  SharhErjaInput  S, J_KARBAR J WHERE (S.AzUser_Code = J.CODE) And (J.CODE > 0) And (S.USER_CODE=" + Automation.GlUtils.Cnv2Int(UserInfo.Code).ToString() + ")";
            this.strSql = (this.strSql + " order by dDate");

            Automation.CSCode.DBManager.TableHandler th = new Automation.CSCode.DBManager.TableHandler(UserSession.ConnStr, "pTimeCartable", this.strSql);

            System.Data.DataTable MyTab = th.Table;
            this.grdCartable.DataSource = MyTab;
            this.grdCartable.DataBind();
            if ((this.grdCartable.Items.Count > 0))
                if ((Session["AzTarafCartableIndex"] != null) && (Convert.ToInt32(Session["AzTarafCartableIndex"]) < this.grdCartable.Items.Count)) {
                    this.grdCartable.SelectedIndexes.Add(Convert.ToInt32(Session["AzTarafCartableIndex"]));
                    ((Telerik.Web.UI.GridItem)(this.grdCartable.Items[this.grdCartable.SelectedIndexes[0]])).BackColor = System.Drawing.Color.FromArgb(255, 255, 153);
                }
        }
    }
