/*
 * Lists outgoing letters whose ResponseFlag is nonzero and that have a ParafTable row with the
 * current user as SignerCode, shown in a Telerik grid ordered by the sort field kept in Session.
 * Page_Load checks the login and fills the grid on the first request. NeedDataSource, SortCommand
 * and PreRender then refill or relabel the grid. Clicking a row splits its "gg" key into code,
 * date, time, signer and text shape, saves them in Session, marks the letter read and shows its
 * mail type. lstAtPay redirects to a viewer page with a return string built from those Session
 * values. The delete button sets ResponseFlag to 0 on the checked rows and reloads the grid.
 */
using System;
using System.Collections;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data.SqlClient;
using Automation;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;
using Automation.CSCode.DBManager;

public partial class pOutgoingResponse : System.Web.UI.Page
{
    #region Controls
    protected Telerik.Web.UI.RadButton btnSharhErja;
    protected Telerik.Web.UI.RadButton btnDetails;
    protected Telerik.Web.UI.RadButton btnDelPaygiri;
    protected HtmlGenericControl lblSavebegh;
    protected ListBox lstAtPay;
    protected Telerik.Web.UI.RadGrid grdCartable;
    protected HtmlInputHidden hdnShowMsg;
    protected HtmlInputHidden hdnGrdSelect;
    protected HtmlTextArea txtSharheErja;
    protected HtmlGenericControl pnlSharhErja;
    protected Label Label6;
    protected Label Label4;
    protected Label Label10;
    protected Label Label8;
    protected Label lTypeMail;
    protected TextBox txtClassman;
    protected ListBox lstSigners;
    protected ListBox lstGirande;
    protected ListBox lstGirandeRoo;
    protected HtmlGenericControl lblCnt;
    protected HtmlInputHidden hdnText_Shape;
    protected HtmlInputHidden hdnMatnFound;
    protected HtmlInputHidden hdnShowDocName;
    #endregion

    public pOutgoingResponse()
    {
        this.Init += new EventHandler(Page_Init);
        this.Load += new EventHandler(Page_Load);
    }

    [System.Diagnostics.DebuggerStepThrough]
    private void InitializeComponent()
    {
        grdCartable.PreRender += new EventHandler(grdCartable_PreRender);
        grdCartable.NeedDataSource += new Telerik.Web.UI.GridNeedDataSourceEventHandler(grdCartable_NeedDataSource);
        grdCartable.ItemCommand += new Telerik.Web.UI.GridCommandEventHandler(grdCartable_ItemCommand);
        grdCartable.SortCommand += new Telerik.Web.UI.GridSortCommandEventHandler(grdCartable_SortCommand);
        btnDelPaygiri.Click += new EventHandler(btnDelPaygiri_ServerClick);
        lstAtPay.SelectedIndexChanged += new EventHandler(lstAtPay_SelectedIndexChanged);
    }

    protected void Page_Init(object sender, EventArgs e)
    {
        // This runs during Init, so the grid and button handlers are attached before postback
        // events such as ItemCommand and Click are raised.
        InitializeComponent();
    }

    #region Variables
    /// <summary>
    /// These fields are rebuilt on every request; only values put in Session survive a postback.
    /// FillGrid, FillForm and the delete handler all reuse strSql.
    /// </summary>
    string MyMsg, ErrMsg;
    string strSql, noe_name, UniqueCode, OutputShomSabt, OutputSabtDate, strGirande, strGirandeRoo, strEmza, MyCondition, TMyCondition;
    #endregion

    //---------------------------------------------------------
    #region Page Events

    private void Page_Load(object sender, System.EventArgs e)
    {
        // Redirect with true ends the response, so no later code runs for a user without a code.
        if (Information.IsNothing(UserInfo.Code))
            Response.Redirect("plogin.aspx?ID=20", true);
        Response.Cache.SetCacheability(System.Web.HttpCacheability.NoCache);
        // This read sits outside the try block, so a missing "uniqueCode" session entry throws to
        // the page.
        UniqueCode = Session["uniqueCode"].ToString().Trim();

        try
        {
            hdnShowMsg.Value = "";
            if (!this.IsPostBack)
            {
                Automation.GlUtils.RegLog("Entrance", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "");
                // The default sort puts the newest registration number first; it is set only on
                // the first load, and valid grid sorts overwrite it.
                Session["SortField"] = " NewSHOM_SABT DESC";
                if (Session["SearchOutputResultPageIndex"] != null)
                {
                    grdCartable.CurrentPageIndex = Conversions.ToInteger(Session["SearchOutputResultPageIndex"]);
                }
                FillGrid(Conversions.ToString(Session["SortField"]));
                hdnShowMsg.Value = "3";
            }
        }
        catch (Exception ex)
        {
        }
    }

    #endregion

    //---------------------------------------------------------
    #region Functions

    private void FillGrid(string SortField)
    {
        DataSet ds = new DataSet();
        try
        {
            // The "gg" column joins type code, date, time, signer code and text shape with ';'.
            // FillForm and the delete handler split it back by position. SQL str() pads numbers
            // with leading spaces, which is why readers Trim those parts. ResponseFlag != 0 drops
            // rows that the delete button has cleared.
            strSql = "select distinct  left (a.full_name,30) as FULL_NAME,left (z.mozou, 25) as MOZOU,z.type_time, SHOM_SABT  as NewSHOM_SABT,z.sabt_date,z.type_date,(str(z.type_code)+ ';'+z.type_date+';'+z.type_time+';'+str(z.EMZA_CODE)+';'+TEXT_SHAPE) as gg, CLASS_COD, ResponseFlag " + "   from output z, j_karbar a " + "  where (z.emza_code=a.code) " + " and  (Z.ResponseFlag != 0) ";
            // The count subquery keeps a letter only when ParafTable has a row with the same code,
            // date and time and the current user as SignerCode.
            strSql = strSql + " AND " + " (select count(*)  from  ParafTable " + " where  (ParafTable.Type_Code = z.type_code) and (ParafTable.Type_Date = z.type_date) and (ParafTable.Type_Time = z.type_time)" + " and (ParafTable.SignerCode =" + UserInfo.Code.ToString() + ") ) > 0";
            strSql = strSql + " order by " + SortField;

            DataTable dt = new TableHandler(UserSession.ConnStr, "pTimeCartable", strSql).Table;

            // Column lookups here are case-insensitive against the query's aliases. AcceptChanges
            // afterwards marks the converted rows as unchanged.
            foreach (DataRow dRow in dt.Rows)
            {
                dRow["full_name"] = Automation.GlUtils.Num2Farsi(dRow["full_name"].ToString());
                dRow["Sabt_Date"] = Automation.GlUtils.Num2Farsi(dRow["Sabt_Date"].ToString());
                dRow["mozou"] = Automation.GlUtils.Num2Farsi(dRow["mozou"].ToString());
                dRow["CLASS_COD"] = Automation.GlUtils.Num2Farsi(dRow["CLASS_COD"].ToString());
                dRow["NewSHOM_SABT"] = Automation.GlUtils.Num2Farsi(dRow["NewSHOM_SABT"].ToString());
            }
            dt.AcceptChanges();
            grdCartable.DataSource = dt;
            lblCnt.InnerText = dt.Rows.Count.ToString();
            Session["SearchDataset"] = dt;
            // The grid is restored to the row index saved by ItemCommand. If that succeeds and the
            // page was opened with an ID query string, the letter described by ReturnParam is
            // reopened. ReturnParam's first five parts follow the "gg" layout.
            if (Automation.GlUtils.SetGridIndex(ref grdCartable, Conversions.ToString(Session["OutgoingResponseIndex"])))
            {
                if (Request.QueryString["ID"] != null)
                {
                    FillForm(Conversions.ToString(Session["ReturnParam"]));
                }
            }
            grdCartable_Load();
        }
        catch (Exception ex)
        {
            // Any failure in building or binding only shows a generic error message.
            Automation.GlUtils.ShowMsg(this.Master, "توجه", "خطا !!! .......", 350);
        }
    }

    private void grdCartable_Load()
    {
        int i;
        string strResponseFlag;
        for (i = 0; i <= grdCartable.Items.Count - 1; i++)
        {
            strResponseFlag = grdCartable.Items[i].Cells[8].Text;
            if (Conversions.ToDouble(strResponseFlag) == 3)
            {
                grdCartable.Items[i].Cells[7].Text = "پاسخ داده شده";
            }
            else
            {
                grdCartable.Items[i].Cells[7].Text = "";
            }
        }
    }

    void grdCartable_ItemCommand(object source, Telerik.Web.UI.GridCommandEventArgs e)
    {
        int i;
        // Header and footer items carry ItemIndex -1 and are skipped.
        if ((e.Item != null) & (e.Item.ItemIndex != -1))
        {
            // Every row is reset to white before the clicked row is highlighted pale yellow. Its
            // index and page are stored so a later FillGrid can select it again.
            for (i = 0; i <= grdCartable.Items.Count - 1; i++)
                grdCartable.Items[i].BackColor = System.Drawing.Color.White;
            grdCartable.Items[e.Item.ItemIndex].BackColor = Color.FromArgb(255, 255, 153);
            Session["OutgoingResponseIndex"] = e.Item.ItemIndex;
            Session["OutgoingResponsePageIndex"] = grdCartable.CurrentPageIndex;
            FillForm(grdCartable.MasterTableView.DataKeyValues[e.Item.ItemIndex]["gg"].ToString());
        }
    }

    private void FillForm(string Key)
    {
        string TmpCondition;
        // Key must have at least five ';'-separated parts, or indexing parts[4] throws. SQL str()
        // pads numbers with spaces, hence the Trim on each part.
        string[] parts = Strings.Split(Key, ";", -1, CompareMethod.Binary);
        Session["aCode"] = Strings.Trim(parts[0]);
        Session["aDate"] = Strings.Trim(parts[1]);
        Session["aTime"] = Strings.Trim(parts[2]);
        Session["Emza_code"] = Strings.Trim(parts[3]);
        Session["Text_Shape"] = Strings.Trim(parts[4]);
        hdnText_Shape.Value = Conversions.ToString(Session["Text_Shape"]);
        hdnGrdSelect.Value = "1";


        // Date and time have quotes doubled, and the code must parse as a long. For example, a
        // padded part "   12" becomes TYPE_CODE=12, while a non-numeric code throws.
        TmpCondition = " WHERE  TYPE_TIME='" + Conversions.ToString(Session["aTime"]).Replace("'", "''") + "' AND TYPE_DATE='" + Strings.Trim(Conversions.ToString(Session["aDate"])).Replace("'", "''") + "' AND TYPE_CODE=" + long.Parse(Strings.Trim(Conversions.ToString(Session["aCode"]))).ToString();
        // The update uses Session["ConnStr"], while the reads below use UserSession.ConnStr.
        strSql = ("update Output set MailRead = 1  " + TmpCondition);
        Automation.GlUtils.ExecuteNonQuery(strSql, Conversions.ToString(Session["ConnStr"]));

        // The letter's NOE_NAME selects the row in typemail whose description is shown in
        // lTypeMail.
        noe_name = Conversions.ToString(Automation.GlUtils.ExecuteScalar("select NOE_NAME from Output" + TmpCondition, UserSession.ConnStr));
        strSql = "select dscr from typemail where code=" + noe_name;
        lTypeMail.Text = Conversions.ToString(Automation.GlUtils.ExecuteScalar(strSql, UserSession.ConnStr));


    }

    private void lstAtPay_SelectedIndexChanged(object sender, System.EventArgs e)
    {
        // The item value is split on ';': part 0 is the id, part 1 a database name, part 2 "Out"
        // or another marker. A value with fewer than three parts throws here.
        string[] strAtPayCode = Strings.Split(lstAtPay.Items[lstAtPay.SelectedIndex].Value, ";", -1, CompareMethod.Binary);
        if (strAtPayCode[2] == "Out")
        {
            // CallerParam carries the id, two empty fields, this page's name and the current grid
            // page.
            Session["CallerParam"] = (strAtPayCode[0] + ";;OutgoingResponse.aspx;" + grdCartable.CurrentPageIndex.ToString());
            // ReturnParam holds the five saved key parts, then this page and the grid page. After
            // the viewer returns with an ID, FillGrid passes it back to FillForm, which reads the
            // first five parts.
            Session["ReturnParam"] = Operators.AddObject(Operators.AddObject(Operators.AddObject(Operators.AddObject(Operators.AddObject(Operators.AddObject(Operators.AddObject(Operators.AddObject(Operators.AddObject(Operators.AddObject(Operators.AddObject(Session["aCode"], ";"), Session["aDate"]), ";"), Session["aTime"]), ";"), Session["Emza_code"]), ";"), Session["Text_Shape"]), ";"), "OutgoingResponse.aspx;"), grdCartable.CurrentPageIndex.ToString());
            Session["CurrentDatabase"] = UserSession.DatabaseName;
            Response.Redirect("OutputDocShow.aspx", true);
        }

        else
        {
            Session["ReturnParam"] = Operators.AddObject(Operators.AddObject(Operators.AddObject(Operators.AddObject(Operators.AddObject(Operators.AddObject(Operators.AddObject(Operators.AddObject(Operators.AddObject(Operators.AddObject(Operators.AddObject(Session["aCode"], ";"), Session["aDate"]), ";"), Session["aTime"]), ";"), Session["Emza_code"]), ";"), Session["Text_Shape"]), ";"), "OutgoingResponse.aspx;"), grdCartable.CurrentPageIndex.ToString());
            // Other items switch CurrentDatabase to the database named in part 1 before opening
            // InputShow.
            Session["CurrentDatabase"] = strAtPayCode[1];
            Response.Redirect("InputShow.aspx?ID=" + strAtPayCode[0] + ";;;OutgoingResponse.aspx;1", true);
        }
    }

    private void grdCartable_SortCommand(object source, Telerik.Web.UI.GridSortCommandEventArgs e)
    {
        // An unrecognised expression leaves the previous field in place. The value concatenated
        // into ORDER BY is therefore always the default or a grid column's sort expression.
        if (IsGridSortExpression(e.SortExpression))
            Session["SortField"] = e.SortExpression;
        FillGrid(Conversions.ToString(Session["SortField"]));
    }

    private bool IsGridSortExpression(string expression)
    {
        if (string.IsNullOrEmpty(expression))
            return false;
        foreach (Telerik.Web.UI.GridColumn column in grdCartable.MasterTableView.Columns)
        {
            if (string.Equals(column.SortExpression, expression, StringComparison.OrdinalIgnoreCase))
                return true;
        }
        foreach (Telerik.Web.UI.GridColumn column in grdCartable.MasterTableView.AutoGeneratedColumns)
        {
            if (string.Equals(column.SortExpression, expression, StringComparison.OrdinalIgnoreCase))
                return true;
        }
        return false;
    }

    private void btnDelPaygiri_ServerClick(object sender, System.EventArgs e)
    {

        int i, intMod;
        string strVal, tmptypedate, tmptime;
        CheckBox chk;
        string[] parts;

        try
        {
            hdnShowMsg.Value = "";
            for (i = 0; i <= grdCartable.Items.Count - 1; i++)
            {
                // The checkbox is found by position, as Controls[1] of cell 9. If the template is
                // laid out differently, the cast throws and the generic error is shown. Item i and
                // DataKeyValues[i] refer to the same row on the current page.
                chk = (CheckBox)((System.Web.UI.WebControls.TableRow)grdCartable.Items[i]).Cells[9].Controls[1];
                if (chk.Checked == true)
                {
                    parts = Strings.Split(grdCartable.MasterTableView.DataKeyValues[i]["gg"].ToString(), ";", -1, CompareMethod.Binary);
                    strVal = long.Parse(Strings.Trim(parts[0])).ToString();
                    tmptypedate = Strings.Trim(parts[1]);
                    // The time part is used as stored, without Trim, so it must match TYPE_TIME
                    // exactly.
                    tmptime = parts[2];
                    strSql = "update  output  set  ResponseFlag = 0 WHERE TYPE_TIME='" + tmptime.Replace("'", "''") + "' AND TYPE_DATE='" + tmptypedate.Replace("'", "''") + "' AND TYPE_CODE=" + strVal + "";
                    Automation.GlUtils.ExecuteNonQuery(strSql, Conversions.ToString(Session["ConnStr"]));
                    // hdnShowMsg doubles as a flag that at least one row was updated.
                    hdnShowMsg.Value = "1";
                }
            }
            if (hdnShowMsg.Value == "1")
            {
                grdCartable.SelectedIndexes.Clear();
                MyMsg = "پیگیری یا پیگیریهای مورد نظر حذف شد";
                // The grid is refilled from the database and rebound so the cleared rows disappear
                // in this response.
                FillGrid(Conversions.ToString(Session["SortField"]));
                grdCartable.DataBind();
            }
            else
            {
                MyMsg = "موردی انتخاب نشده";
            }
        }
        catch (Exception ex)
        {
            MyMsg = "خطا !!! .......";
        }
        // The message is shown on every path, including the error path.
        Automation.GlUtils.ShowMsg(this.Master, "توجه", MyMsg, 350);
    }





    protected void grdCartable_NeedDataSource(object sender, Telerik.Web.UI.GridNeedDataSourceEventArgs e)
    {
        // Each time the grid asks for data, the query runs again with the current sort field.
        FillGrid(Conversions.ToString(Session["SortField"]));

    }

    protected void grdCartable_PreRender(object sender, EventArgs e)
    {
        // Relabelling is repeated after any rebind in the request, because binding resets the
        // status cell text.
        grdCartable_Load();
    }
    #endregion
}
