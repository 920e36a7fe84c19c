/*
 * Lists the follow-up entries addressed to the logged-in user in a Telerik grid and opens the
 * selected entry's text in a modal viewer. The constructor wires Init and Load, and Init attaches
 * the control handlers so they are in place before postback events fire. Clicking a row splits its
 * packed "gg" key, loads an Automation.Input into UserSession.tmpInpObject and stores the row
 * index in Session["TimeCartableIndex"]. btnMatn opens the viewer only once that index exists, and
 * FillGrid re-highlights the same row after every rebind.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Configuration;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

using Automation;
using Automation.CSCode.DBManager;


public partial class pTimeCartable : System.Web.UI.Page
{
    string MailNo;
    string ErrMsg;
    string MyMsg;
    string strSql;
    string OutputShomSabt;
    string OutputSabtDate;
    string strGirande;
    string strGirandeRoo;
    string strEmza;
    string MyCondition;

    public pTimeCartable()
    {
        this.Init += Page_Init;
        this.Load += Page_Load;
    }

    #region "Form Event"
    [System.Diagnostics.DebuggerStepThrough]
    private void InitializeComponent()
    {
        btnMatn.Click += btnMatn_ServerClick;
        grdCartable.PageIndexChanged += grdCartable_PageIndexChanged;
        grdCartable.ItemCommand += grdCartable_ItemCommand;
    }
    private void Page_Init(object sender, EventArgs e)
    {
        InitializeComponent();
    }
    private void Page_Load(object sender, EventArgs e)
    {
        // Users without a code are sent to login, and endResponse true stops the request, so
        // nothing below runs for them.
        if (Microsoft.VisualBasic.Information.IsNothing(UserInfo.Code))
        {
            Response.Redirect("plogin.aspx?ID=20", true);
            return;
        }

        Response.Cache.SetCacheability(HttpCacheability.NoCache);
        try
        {
            // The grid is filled only on the first request; paging calls FillGrid itself.
            if (!IsPostBack)
            {
                GlUtils.RegLog("Entrance", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "");
                FillGrid();
            }
        }
        catch (Exception ex)
        {
            // Any exception during first load is traced and its message shown, so the page
            // renders without a grid but the error is visible.
            System.Diagnostics.Trace.TraceError(ex.ToString());
            GlUtils.ShowMsg(this.Master, "توجه", ex.Message, 350);
        }
    }
    #endregion


    #region "Control Event"
    void grdCartable_ItemCommand(object source, Telerik.Web.UI.GridCommandEventArgs e)
    {
        if (e.Item == null | e.Item.ItemIndex == -1) return;
        // A NULL key, which the SQL concatenation yields when any part is NULL, is rejected before
        // it is split.
        if (grdCartable.MasterTableView.DataKeyValues[e.Item.ItemIndex]["gg"].ToString() == DBNull.Value.ToString())
        {
            MyMsg = "محتويات Table - Input صحيح نيست ";
            GlUtils.ShowMsg(this.Master, "توجه", MyMsg, 350);
            return;
        }

        //----Set backColor To Current Row
        for (int i = 0; i <= grdCartable.Items.Count - 1; i++) grdCartable.Items[i].BackColor = System.Drawing.Color.White;
        grdCartable.Items[e.Item.ItemIndex].BackColor = System.Drawing.Color.FromArgb(255, 255, 153);
        // This index is what btnMatn checks and what FillGrid passes to SetGridIndex.
        Session["TimeCartableIndex"] = e.Item.ItemIndex;

        //----get Selected Input
        string StrInp = grdCartable.MasterTableView.DataKeyValues[e.Item.ItemIndex]["gg"].ToString();
        // The key has the form "ShomSabt;Girande;SerialNo;ToUser", and only its first three parts
        // are used: for "A12;3;45;7", ShInp is "A12", Grd is 3 and Seri is 45.
        string[] arrInp = StrInp.Split(';');
        string ShInp = arrInp[0];
        int Grd = GlUtils.Cnv2Int(arrInp[1]);
        int Seri = GlUtils.Cnv2Int(arrInp[2]);


        SqlConnection conn = new SqlConnection(UserSession.ConnStr);
        try
        {
            conn.Open();
            // The connection is open only during this constructor call, and the finally block
            // disposes it even if loading throws.
            Automation.Input inp = new Input(ShInp, Grd, Seri, conn, null, true);
            UserSession.tmpInpObject = inp;
            txtSharheErja.Value = inp.SharheErjaIn.Sharh;
        }
        finally
        {
            conn?.Dispose();
        }
    }
    void btnMatn_ServerClick(object sender, System.EventArgs e)
    {
        // This guard depends on the session index set by ItemCommand, so a row must have been
        // clicked first.
        if (Session["TimeCartableIndex"] == null)
        {
            MyMsg = "قبلا نامه مورد نظر را انتخاب نمایید";
            GlUtils.ShowMsg(this.Master, "توجه", MyMsg, 350);
            return;
        }

        ScriptManager.RegisterStartupScript(this, this.GetType(), "modal", GlUtils.GetWinModalScript("InputViewer.aspx", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), false);
    }
    void grdCartable_PageIndexChanged(object source, Telerik.Web.UI.GridPageChangedEventArgs e)
    {
        // The new page index is set before rebinding, so DataBind renders that page.
        grdCartable.CurrentPageIndex = e.NewPageIndex;
        FillGrid();
    }
    #endregion


    #region "User Declare"
    void FillGrid()
    {
        // The gg column packs each row's identifiers into one data key, so a single key value is
        // enough to load the Input.
        strSql = "SELECT P.ShomSabt,P.TarPayGir,j.Full_Name, "
          + " (P.ShomSabt + ';' + str(p.Girande) + ';' + str(p.SerialNo) + ';' + str(P.ToUser)  ) as gg "
          + " FROM PaygiriInput P inner join  J_Karbar j on (P.CODE=j.Code) "
          + " WHERE " + "  (P.ToUser =" + UserInfo.Code + ")  ";

        DataTable tbl = (new TableHandler(UserSession.ConnStr, "pTimeCartable", strSql)).Table;
        foreach (DataRow r in tbl.Rows)
        {
            // Converting the digits in the DataTable before binding changes only the displayed
            // columns, not the gg key.
            r["ShomSabt"] = GlUtils.Num2Farsi(r["ShomSabt"].ToString());
            r["TarPayGir"] = GlUtils.Num2Farsi(r["TarPayGir"].ToString());
        }

        // The count covers every row returned for this user, and at zero the grid title is hidden.
        lblUnRead.InnerText = tbl.Rows.Count.ToString();
        if (tbl.Rows.Count == 0)
            grdTitle.Visible = false;
        else
        {
            grdTitle.Visible = true;
        }

        grdCartable.DataSource = tbl;
        grdCartable.DataBind();
        grdCartable_Load();
        // Marks the row chosen before (its index kept in the session).
        GlUtils.SetGridIndex(ref grdCartable, Microsoft.VisualBasic.CompilerServices.Conversions.ToString(Session["TimeCartableIndex"]));
    }
    /// <summary>
    /// Black text is reapplied to every cell after each bind, because FillGrid calls this right
    /// after DataBind.
    /// </summary>
    void grdCartable_Load()
    {
        //----for Setting Rows Font Color
        for (short i = 0; i <= (grdCartable.Items.Count - 1); i = (short)unchecked(i + 1))
        {
            for (short j = 0; j <= (grdCartable.Items[i].Cells.Count - 1); j = (short)unchecked(j + 1))
                grdCartable.Items[i].Cells[j].ForeColor = System.Drawing.Color.Black;
        }
    }
    #endregion
}
