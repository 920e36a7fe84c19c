/*
 * Shows the results of a search query held in UserSession in a Telerik grid, opens a clicked row
 * in a viewer window, and hands the current rows to a report viewer. Page_Load checks the user,
 * logs entry and, on the first request only, sets a descending default sort and fills the grid.
 * FillGrid appends the sort clause to the stored query, rewrites four columns through Num2Farsi,
 * binds the table and saves it as UserSession.tmpDataTable. Sorting toggles a direction kept in
 * Session and refills, and the report button later reads and reshapes that same saved table.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.UI;

/// <summary>
/// Implementing IRequiresSessionState gives the handler read and write access to Session, which the
/// sort state and the shared table depend on.
/// </summary>
public class SearchOutResult : System.Web.UI.Page, System.Web.SessionState.IRequiresSessionState
{
    public SearchOutResult()
    {
        this.Init += Page_Init;
        this.Load += Page_Load;
    }

    protected System.Web.Profile.DefaultProfile Profile
    {
        get
        {
            return (System.Web.Profile.DefaultProfile)Context.Profile;
        }
    }

    protected ASP.global_asax ApplicationInstance
    {
        get
        {
            return (ASP.global_asax)Context.ApplicationInstance;
        }
    }

    #region " Web Form Designer Generated Code "
    // This call is required by the Web Form Designer.
    [System.Diagnostics.DebuggerStepThrough()]
    private void InitializeComponent()
    {

    }
    private void Page_Init(object sender, System.EventArgs e)
    {
        // CODEGEN: This method call is required by the Web Form Designer
        // Do not modify it using the code editor.
        InitializeComponent();
    }
    #endregion
    private Telerik.Web.UI.RadButton _btnCallRep;
    /// <summary>
    /// The setter moves the Click handler from the old button to the new one, so the handler
    /// follows whichever instance is assigned and is never subscribed twice.
    /// </summary>
    protected virtual Telerik.Web.UI.RadButton btnCallRep
    {
        get
        {
            return _btnCallRep;
        }
        set
        {
            if (_btnCallRep != null)
            {
                _btnCallRep.Click -= btnCallRep_Click;
            }
            _btnCallRep = value;
            if (_btnCallRep != null)
            {
                _btnCallRep.Click += btnCallRep_Click;
            }
        }
    }
    private Telerik.Web.UI.RadGrid _grdCartable;
    /// <summary>
    /// Same handoff as btnCallRep, for the grid's four events.
    /// </summary>
    protected virtual Telerik.Web.UI.RadGrid grdCartable
    {
        get
        {
            return _grdCartable;
        }
        set
        {
            if (_grdCartable != null)
            {
                _grdCartable.SortCommand -= grdCartable_SortCommand;
                _grdCartable.ItemCommand -= grdCartable_ItemCommand;
                _grdCartable.PreRender -= grdCartable_PreRender;
                _grdCartable.NeedDataSource -= grdCartable_NeedDataSource;
            }
            _grdCartable = value;
            if (_grdCartable != null)
            {
                _grdCartable.SortCommand += grdCartable_SortCommand;
                _grdCartable.ItemCommand += grdCartable_ItemCommand;
                _grdCartable.PreRender += grdCartable_PreRender;
                _grdCartable.NeedDataSource += grdCartable_NeedDataSource;
            }
        }
    }
    private Telerik.Web.UI.RadAjaxPanel _RadAjaxPanel1;
    protected virtual Telerik.Web.UI.RadAjaxPanel RadAjaxPanel1
    {
        get
        {
            return _RadAjaxPanel1;
        }
        set
        {
            _RadAjaxPanel1 = value;
        }
    }
    /// <summary>
    /// Rebuilt on each FillGrid call from the stored query plus the current sort clause.
    /// </summary>
    private string strSql;
    private void Page_Load(object sender, System.EventArgs e)
    {
        // Passing true ends the response, so no code below runs for a user without a code.
        if (UserInfo.Code == null) Response.Redirect("plogin.aspx?ID=20", true); // شما به برنامه دسترسی ندارید
        Response.Cache.SetCacheability(HttpCacheability.NoCache);
        try
        {
            // Postbacks skip this so the sort chosen through grdCartable_SortCommand stays in
            // Session.
            if (!IsPostBack)
            {
                Automation.GlUtils.RegLog("Entrance", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "");
                Session["SortField"] = " NewSHOM_SABT DESC";
                FillGrid(Convert.ToString(Session["SortField"]));
            }
        }
        catch (Exception)
        {
        }
    }
    private void FillGrid(string SortField)
    {


        // With the default sort this yields the stored query followed by " order by  NewSHOM_SABT
        // DESC", so the stored query must end where an order by clause is valid.
        strSql = UserSession.tmpQueryStr + " order by " + SortField;
        DataTable dt = new Automation.CSCode.DBManager.TableHandler(UserSession.ConnStr, "SearchOutResult", strSql).Table;
        foreach (DataRow dr in dt.Rows)
        {
            dr["SHOM_SABT"] = Automation.GlUtils.Num2Farsi(dr["SHOM_SABT"].ToString());
            dr["Sabt_Date"] = Automation.GlUtils.Num2Farsi(dr["Sabt_Date"].ToString());
            dr["CLASS_COD"] = Automation.GlUtils.Num2Farsi(dr["CLASS_COD"].ToString());
            dr["Mozou"] = Automation.GlUtils.Num2Farsi(dr["Mozou"].ToString());
        }
        grdCartable.DataSource = dt;
        // btnCallRep_Click reads this saved table, so the report follows the latest sort.
        UserSession.tmpDataTable = dt;
        grdCartable_Load();
    }
    private void grdCartable_Load()
    {
    }
    private void grdCartable_ItemCommand(object source, Telerik.Web.UI.GridCommandEventArgs e)
    {
        Automation.GlUtils.RegLog("grdCartable_ItemCommand", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "");
        // Acts only on items that have a row index other than -1.
        if (!(e.Item == null) & e.Item.ItemIndex != -1)
        {
            Automation.TelerikUtil.SetGridRowBackColor(grdCartable, e.Item.ItemIndex);
            // Reads the "gg" data key of the clicked row, so the grid must list gg among its data
            // keys.
            FillForm(grdCartable.MasterTableView.DataKeyValues[e.Item.ItemIndex]["gg"].ToString());
            // Opens the viewer window, passing an encrypted value followed by "|SearchOutResult"
            // in the ID parameter.
            ScriptManager.RegisterStartupScript(this, this.GetType(), "modal", Automation.GlUtils.GetWinOpenScript("WordContainerCustom.aspx?ID= " + Automation.Cryptographer.Encrypt("view", "315") + "|SearchOutResult", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), false);
        }
    }
    /// <summary>
    /// The Output object is built on an open connection and stored in session; the connection is
    /// disposed when the using block ends.
    /// </summary>
    private void FillForm(string ShomSabt)
    {
        using (SqlConnection Conn = new SqlConnection(UserSession.ConnStr.ToString()))
        {
            Conn.Open();
            Automation.Output outputObj = new Automation.Output(ShomSabt, Conn, (SqlTransaction)null, true);
            UserSession.outputObj = outputObj;
        }
    }
    /// <summary>
    /// Accepts only a non-empty expression that exactly matches, ordinally, the SortExpression of a
    /// rendered column; anything else returns false.
    /// </summary>
    private bool IsGridSortExpression(string expression)
    {
        if (string.IsNullOrEmpty(expression)) return false;
        foreach (Telerik.Web.UI.GridColumn column in grdCartable.MasterTableView.RenderColumns)
        {
            if (string.Equals(column.SortExpression, expression, StringComparison.Ordinal)) return true;
        }
        return false;
    }
    private void grdCartable_SortCommand(object source, Telerik.Web.UI.GridSortCommandEventArgs e)
    {
        if (!IsGridSortExpression(e.SortExpression))
        {
            return;
        }
        // Toggles direction: an empty value or " ASC" becomes " DESC", and " DESC" becomes " ASC",
        // so the first click on a column sorts descending.
        if (Convert.ToString(Session["SortDirection"]) == " DESC")
        {
            Session["SortDirection"] = " ASC";
        }
        else
        {
            Session["SortDirection"] = " DESC";
        }
        // For example, a first click on SABT_DATE stores "SABT_DATE DESC".
        Session["SortField"] = e.SortExpression + Session["SortDirection"];
        FillGrid(Convert.ToString(Session["SortField"]));
    }
    protected void grdCartable_NeedDataSource(object sender, Telerik.Web.UI.GridNeedDataSourceEventArgs e)
    {

        // Rebinding uses the sort already in Session, so grid-driven refreshes keep the user's
        // order.
        FillGrid(Convert.ToString(Session["SortField"]));

    }
    protected void grdCartable_PreRender(object sender, System.EventArgs e)
    {
        grdCartable_Load();
    }
    protected void btnCallRep_Click(object sender, System.EventArgs e)
    {
        Automation.GlUtils.RegLog("btnCallRep_Click", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "");
        // Columns are removed from the saved table itself; if one is already gone, Remove throws
        // and the removals after it in the block are skipped.
        DataTable dt = (DataTable)UserSession.tmpDataTable;
        try
        {
            dt.Columns.Remove("gg");
            dt.Columns.Remove("CLASS_COD");
            dt.Columns.Remove("TYPE_DATE");
            dt.Columns.Remove("TYPE_TIME");
        }
        catch (Exception)
        {

        }
        // Keys are upper case and column names are upper-cased before lookup, so matching ignores
        // case; unmatched columns keep their names.
        Dictionary<string, string> columnHeadings = new Dictionary<string, string>();
        columnHeadings.Add("MOZOU", "موضوع");
        columnHeadings.Add("FULL_NAME", "امضا کننده");
        columnHeadings.Add("GIRANDEASHKHAS", "گیرنده");
        columnHeadings.Add("SABT_DATE", "تاریخ ثبت");
        columnHeadings.Add("SHOM_SABT", "شماره ثبت");
        foreach (DataColumn dc in dt.Columns)
        {
            if (columnHeadings.ContainsKey(dc.ColumnName.ToUpper())) dc.ColumnName = columnHeadings[dc.ColumnName.ToUpper()];
        }
        UserSession.tmpDataTable = dt;
        // Opens the report viewer in a modal window sized to the stored screen area.
        ScriptManager.RegisterStartupScript(this, this.GetType(), "modal", Automation.GlUtils.GetWinModalScript("pReportViewer.aspx", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), false);

    }
}
