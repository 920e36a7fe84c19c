/*
 * Lists Input records that match search criteria kept in session, shows them in a Telerik grid,
 * and opens a viewer for a chosen record. On first load Page_Load sets a default sort, restores
 * the saved page index and calls FillGrid. FillGrid picks one of three queries by
 * Session["SearchTabIndex"], adds parameterized filters and an access-limit clause, loads a
 * DataTable, converts digits for display, then binds it and stores it in UserSession.tmpDataTable.
 * NeedDataSource and SortCommand rerun FillGrid, and PreRender colours rows and may reopen the
 * last selected record. btnCallRep relabels columns of the stored table and opens the report
 * viewer.
 */
using System;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Xml.Linq;
using System.Data.SqlClient;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Automation;
using Automation.CSCode;
public partial class SearchInputResult : System.Web.UI.Page, IRequiresSessionState
{
    private SqlTransaction MyTrans;
    /// <summary>
    /// Query text shared by FillGrid and FillForm; each assigns it fresh before appending, so
    /// nothing carries over between calls.
    /// </summary>
    private string strSql;
    private string ErrMsg;
    private string MyMsg;
    private string OutputShomSabt;
    private string OutputSabtDate;
    private string strGirande;
    private string strGirandeRoo;
    private string strEmza;
    private string MyCondition;

    #region Web Control Events

    private void Page_Load(object sender, EventArgs e)
    {
        // With endResponse true the redirect ends the request, so a user without a code never
        // reaches the query code below.
        if (Microsoft.VisualBasic.Information.IsNothing(UserInfo.Code))
            Response.Redirect("plogin.aspx?ID=20", true);
        // Marks the response not cacheable so the browser requests the list again instead of
        // showing a stored copy.
        Response.Cache.SetCacheability(HttpCacheability.NoCache);
        // Runs on every request, postbacks included, copying the selected categories into the
        // hidden field.
        this.hdnShowMsg.Value = Conversions.ToString(Session["Categories"]);
        try
        {
            if (!(IsPostBack))
            {
                GlUtils.RegLog("Entrance", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "");
                // Sorts by the integer cast of SHOM_SABT, so "10" comes after "9" instead of
                // before it as in a string sort.
                Session["SortField"] = " NewSHOM_SABT DESC";
                Session["SortDirection"] = "DESC";
                // Restores the page saved by GetData; a missing session value converts to 0, the
                // first page.
                grdCartable.CurrentPageIndex = Conversions.ToInteger(Session["SearchInputResultPageIndex"]);
                FillGrid(Session["SortField"].ToString());
            }
        }
        catch (Exception ex)
        {
        }

    }

    private void InitializeComponent()
    {
        this.Load += new EventHandler(this.Page_Load);
        this.grdCartable.PreRender += new EventHandler(this.grdCartable_PreRender);
        this.grdCartable.NeedDataSource += new Telerik.Web.UI.GridNeedDataSourceEventHandler(this.grdCartable_NeedDataSource);
        this.grdCartable.SortCommand += new Telerik.Web.UI.GridSortCommandEventHandler(this.grdCartable_SortCommand);
        this.grdCartable.ItemCommand += new Telerik.Web.UI.GridCommandEventHandler(this.grdCartable_ItemCommand);
        this.btnCallRep.Click += new EventHandler(this.btnCallRep_ServerClick);
    }
    protected override void OnInit(EventArgs e)
    {
        // Attaches the handlers before base.OnInit so they are in place when Load and the grid
        // events fire.
        InitializeComponent();
        base.OnInit(e);
    }

    #endregion

    #region "Methods"

    /// <summary>
    /// Builds and runs the search query; SortField is appended raw after "order by", e.g. "
    /// NewSHOM_SABT DESC" or "SABT_DATE ASC".
    /// </summary>
    private void FillGrid(string SortField)
    {
        try
        {
             // Tab 5 and tab 8 have their own fixed queries; any other value uses the general
             // filter query below.
             object SearchTabIndex = Session["SearchTabIndex"];
            SqlCommand cmd = new SqlCommand();
            if (Operators.ConditionalCompareObjectEqual(SearchTabIndex, 5, false))
            {
                 
                // With FromTo = "To" the current user must be B.USER_CODE and User_Code2 must be
                // in the TUsers list, otherwise the roles swap; e.g. code 12 and TUsers "3,4" give
                // " B.USER_CODE = 12 AND B.User_Code2 in (3,4) ".
                string userWhere1 = Operators.ConditionalCompareObjectEqual(Session["FromTo"], "To", false) ? " B.USER_CODE = " + UserInfo.Code +" AND   B.User_Code2 in ("+ Session["TUsers"] + ") " : "  B.USER_CODE2 = " + UserInfo.Code +" AND   B.User_Code in ("+ Session["TUsers"] + ") ";
               

                // DISTINCT folds the several SharhErjaInput rows of one input into one. gg joins
                // SHOM_SABT, Girande and SerialNo with ';' as the row key; SQL STR pads numbers to
                // width 10, so 125, 17 and 2 give "125;        17;         2".
                strSql =@"SELECT DISTINCT  A.Vaz_Nameh, '' as  VazName, A.Girande, K.Full_Name, A.sender_name, A.MOZOU1, A.SABT_DATE , A.SHOM_SABT, cast (a.SHOM_SABT as int) as NewSHOM_SABT, A.SHOM_NAME, (a.SHOM_SABT  + ';' + str(A.Girande) + ';' + str(a.SerialNo)) as gg,  MAILREAD   from  SharhErjaInput  B with (nolock), Input A with (nolock), j_karbar K with (nolock) where  (A.girande = K.code) AND (B.shom_sabt = a.shom_sabt)  and (b.girande = a.girande) and (b.serialNo=a.serialno)  AND " + userWhere1;
                // The date filter applies only when both bounds are set; a single bound adds
                // nothing.
                if (Operators.ConditionalCompareObjectNotEqual(Session["UserFromDate"], "", false) && Operators.ConditionalCompareObjectNotEqual(Session["UserToDate"], "", false))
                {
                    strSql += " AND b.dDate BETWEEN @UserFromDate AND @UserToDate ";
                    cmd.Parameters.AddWithValue("@UserFromDate", Session["UserFromDate"]);
                    cmd.Parameters.AddWithValue("@UserToDate", Session["UserToDate"]);
                }
            }
            else
            {
                // Limits rows to category entries with InOut = 1 whose CategoryCode is in the
                // session list.
                if (Operators.ConditionalCompareObjectEqual(SearchTabIndex, 8, false))
                    strSql = @"SELECT DISTINCT  A.Vaz_Nameh, '' as  VazName, A.Girande, K.Full_Name, A.sender_name, A.MOZOU1, A.SABT_DATE , A.SHOM_SABT, cast (a.SHOM_SABT as int) as NewSHOM_SABT, A.SHOM_NAME, (a.SHOM_SABT  + ';' + str(A.Girande) + ';' + str(a.SerialNo)) as gg, a.SABT_DATE, MAILREAD   from  DocumentsCategoryInfo  B, Input A  with (nolock), j_karbar K with (nolock)  where (A.girande = K.code) AND (B.shomaresabt = A.shom_sabt) AND (B.Girande = A.Girande) AND (B.SerialNo = A.SerialNo) and (B.InOut = 1) and (B.CategoryCode in (" + Session["Categories"] + ") )";
                else
                {
                    // SHOM_SABT > '0' is a string comparison on the stored text.
                    strSql = @"SELECT DISTINCT   A.Vaz_Nameh, '' as  VazName, A.Girande, K.Full_Name,  A.sender_name, A.MOZOU1 , A.SABT_DATE , A.SHOM_SABT, cast (a.SHOM_SABT as int) as NewSHOM_SABT, A.SHOM_NAME, (a.SHOM_SABT  + ';' + str(A.Girande) + ';' + str(a.SerialNo)) as gg, MAILREAD   FROM INPUT A with (nolock), j_karbar K with (nolock) WHERE  (A.girande = K.code) and (A.SHOM_SABT > '0') ";
                    // A start number alone means an exact match on the trimmed number; once an end
                    // number is set, the range test below is used instead.
                    if (Operators.ConditionalCompareObjectNotEqual(Session["shomf"], "", false) && Operators.ConditionalCompareObjectEqual(Session["shomto"], "", false))
                    {
                        strSql += " AND ltrim(rtrim(A.SHOM_SABT))=@ShomSabt ";
                        cmd.Parameters.AddWithValue("@ShomSabt", Microsoft.VisualBasic.Strings.Trim(Conversions.ToString(Session["shomf"])));
                    }
                    // Whenever the end number is set, both bounds are compared against the integer
                    // cast of SHOM_SABT.
                    if (Operators.ConditionalCompareObjectNotEqual(Session["shomto"], "", false))
                    {
                        strSql += " AND cast(A.SHOM_SABT as int) >=@ShomSabtFrom and  cast(A.SHOM_SABT as int) <=@ShomSabtTo ";
                        cmd.Parameters.AddWithValue("@ShomSabtFrom", Session["shomf"]);
                        cmd.Parameters.AddWithValue("@ShomSabtTo", Session["shomto"]);
                    }
                    // Spaces are stripped from the letter number before the exact match, e.g. "12
                    // / 5" becomes "12/5".
                    if (Operators.ConditionalCompareObjectNotEqual(Session["Mailf"], "", false) && Operators.ConditionalCompareObjectEqual(Session["Mailto"], "", false))
                    {
                        strSql += " AND ltrim(rtrim(A.SHOM_NAME)) =@ShomName ";
                        cmd.Parameters.AddWithValue("@ShomName", Strings.Trim(Strings.Replace(Conversions.ToString(Session["Mailf"]), " ", "", 1, -1, CompareMethod.Binary)));
                    }
                    // String range on the trimmed letter number, using the same space stripping on
                    // both bounds.
                    if (Operators.ConditionalCompareObjectNotEqual(Session["Mailf"], "", false) && Operators.ConditionalCompareObjectNotEqual(Session["Mailto"], "", false))
                    {
                        strSql += " AND ltrim(rtrim(A.SHOM_NAME))>=@ShomNameFrom AND ltrim(rtrim(A.SHOM_NAME))<=@ShomNameTo ";
                        cmd.Parameters.AddWithValue("@ShomNameFrom", Microsoft.VisualBasic.Strings.Trim(Strings.Replace(Conversions.ToString(Session["Mailf"]), " ", "", 1, -1, CompareMethod.Binary)));
                        cmd.Parameters.AddWithValue("@ShomNameTo", Microsoft.VisualBasic.Strings.Trim(Strings.Replace(Conversions.ToString(Session["Mailto"]), " ", "", 1, -1, CompareMethod.Binary)));
                    }
                    // Registration date follows the same pattern: exact match with only the start
                    // set, BETWEEN with both.
                    if (Operators.ConditionalCompareObjectNotEqual(Session["SabtDatef"], "", false) && Operators.ConditionalCompareObjectEqual(Session["SabtDateto"], "", false))
                    {
                        strSql += " AND A.SABT_DATE=@SabtDate";
                        cmd.Parameters.AddWithValue("@SabtDate", Session["SabtDatef"]);
                    }
                    if (Operators.ConditionalCompareObjectNotEqual(Session["SabtDatef"], "", false) && Operators.ConditionalCompareObjectNotEqual(Session["SabtDateto"], "", false))
                    {
                        strSql += " AND A.SABT_DATE BETWEEN @SabtDateFrom AND @SabtDateTo ";
                        cmd.Parameters.AddWithValue("@SabtDateFrom", Session["SabtDatef"]);
                        cmd.Parameters.AddWithValue("@SabtDateTo", Session["SabtDateto"]);
                    }
                    // Same exact-or-range pattern for TAR_NAMEH.
                    if (Operators.ConditionalCompareObjectNotEqual(Session["MailDatef"], "", false) && Operators.ConditionalCompareObjectEqual(Session["MailDateto"], "", false))
                    {
                        strSql += " AND A.TAR_NAMEH=@MailDate";
                        cmd.Parameters.AddWithValue("@MailDate", Session["MailDatef"]);
                    }
                    if (Operators.ConditionalCompareObjectNotEqual(Session["MailDatef"], "", false) && Operators.ConditionalCompareObjectNotEqual(Session["MailDateto"], "", false))
                    {
                        strSql += " AND A.TAR_NAMEH BETWEEN @MailDateFrom AND @MailDateTo ";
                        cmd.Parameters.AddWithValue("@MailDateFrom", Session["MailDatef"]);
                        cmd.Parameters.AddWithValue("@MailDateTo", Session["MailDateto"]);
                    }
                    if (Operators.ConditionalCompareObjectNotEqual(Session["VazName"], "", false))
                    {
                        strSql += " AND A.VAZ_NAMEH=@VazName ";
                        cmd.Parameters.AddWithValue("@VazName", Session["VazName"]);
                    }
                    if (Operators.ConditionalCompareObjectNotEqual(Session["NoMail"], "", false))
                    {
                        strSql += " AND A.NOE_NAMEH=@NoMail ";
                        cmd.Parameters.AddWithValue("@NoMail", Session["NoMail"]);
                    }
                    if (Operators.ConditionalCompareObjectNotEqual(Session["TypeSend"], "", false))
                    {
                        strSql += " AND A.SendMethod=@TypeSend ";
                        cmd.Parameters.AddWithValue("@TypeSend", Session["TypeSend"]);
                    }
                    // Substring match; % or _ typed by the user still act as LIKE wildcards inside
                    // the parameter.
                    if (Operators.ConditionalCompareObjectNotEqual(Session["Keyword"], "", false))
                    {
                        strSql += " AND (KALEMAT LIKE N'%' + @Keyword + N'%' )";
                        cmd.Parameters.AddWithValue("@Keyword", Session["Keyword"]);
                    }
                    if (Operators.ConditionalCompareObjectNotEqual(Session["Subject"], "", false))
                    {
                        strSql += " AND (A.MOZOU1 LIKE N'%' + @Subject + N'%' )";
                        cmd.Parameters.AddWithValue("@Subject", Session["Subject"]);
                    }
                    // Adds conditions on the j_karbar columns SHOM_PAYR and SHOM_SABT in addition
                    // to the parameter match.
                    if (Operators.ConditionalCompareObjectNotEqual(Session["MailNoParo"], "", false))
                    {
                        strSql += " AND K.SHOM_PAYR=@MailNoParo AND K.SHOM_SABT=A.SHOM_SABT ";
                        cmd.Parameters.AddWithValue("@MailNoParo", Session["MailNoParo"]);
                    }
                    if (Operators.ConditionalCompareObjectNotEqual(Session["classMan"], "", false))
                    {
                        strSql += " AND ltrim(rtrim(A.CLASS_COD))=@ClassMan ";
                        cmd.Parameters.AddWithValue("@ClassMan", Session["classMan"]);
                    }
                    if (Operators.ConditionalCompareObjectNotEqual(Session["txtKarbarCode"], "", false))
                    {
                        strSql += " AND Girande=@KarbarCode ";
                        cmd.Parameters.AddWithValue("@KarbarCode", Session["txtKarbarCode"]);
                    }
                    if (Operators.ConditionalCompareObjectNotEqual(Session["txtSabtCode"], "", false))
                    {
                        strSql += " AND USER_CODE=@SabtCode ";
                        cmd.Parameters.AddWithValue("@SabtCode", Session["txtSabtCode"]);
                    }
                    if (Operators.ConditionalCompareObjectNotEqual(Session["txtSender"], "", false))
                    {
                        strSql += " AND A.sender_name LIKE N'%' + @Sender + N'%'";
                        cmd.Parameters.AddWithValue("@Sender", Session["txtSender"]);
                    }
                }
                
            }


            // With neither "K" nor "H" in AccessLimit, rows are limited to inputs where the user
            // is User_Code or User_Code2 in SharhErjaInput. With "H" but no "K", rows are limited
            // to the user's unit. With "K", no limit is added. The else binds to the inner if.
            if(Strings.InStr(UserInfo.AccessLimit, "K", CompareMethod.Binary) == 0)
                if (Strings.InStr(UserInfo.AccessLimit, "H", CompareMethod.Binary) == 0)
                    strSql += string.Format(" AND ( {0} in (select User_Code2 from SharhErjaInput where ltrim(rtrim(Shom_sabt)) = ltrim(rtrim(A.SHOM_SABT)) AND Girande = A.GIRANDE AND SerialNo = A.SerialNo ) OR {0} in (select User_Code from SharhErjaInput where ltrim(rtrim(Shom_sabt)) = ltrim(rtrim(A.SHOM_SABT)) AND Girande = A.GIRANDE AND SerialNo = A.SerialNo ) ) ", UserInfo.Code.ToString());
                else
                {
                    strSql += string.Format(" AND K.Unit_Code = {0} ", UserInfo.UnitCode);
                }

            strSql = strSql + " order by " + SortField;

            // The adapter opens and closes the connection itself during Fill.
            DataTable DS = new DataTable("pTimeCartable");
            using (SqlConnection cn = new SqlConnection(Automation.UserSession.ConnStr))
            {
                cmd.CommandText = strSql;
                cmd.Connection = cn;
                using (SqlDataAdapter da = new SqlDataAdapter(cmd))
                {
                    da.Fill(DS);
                }
            }

            // Converts digits for display only after the query, so database sort order is
            // unchanged; gg is left untouched so ItemCommand and GetData still split the raw
            // values.
            foreach (DataRow row in DS.Rows )
            {
                row["SHOM_SABT"] = GlUtils.Num2Farsi(row["SHOM_SABT"].ToString());
                row["sabt_date"] = GlUtils.Num2Farsi(row["sabt_date"].ToString());
                row["SHOM_NAME"] = GlUtils.Num2Farsi(row["SHOM_NAME"].ToString());
                row["Mozou1"] = GlUtils.Num2Farsi(row["Mozou1"].ToString());

                //**********  Start to show Vaz_Nameh  **********//

                row["VazName"] = VasiateNameh.GetVazName(GlUtils.Cnv2Byte(row["Vaz_Nameh"]));

                //**********   End to show Vaz_Nameh  **********//

            }

            // Marks the display edits as original values so the table carries no pending row
            // changes.
            DS.AcceptChanges();

            txtCount.Text = DS.Rows.Count.ToString();
            grdCartable.DataSource = DS;
            // Kept for btnCallRep, which builds the report from this table.
            UserSession.tmpDataTable = DS;
         }
        catch (Exception ex)
        {
            // On any failure the grid is bound to an empty table, the count shows 0 and the
            // browser shows an alert.
            txtCount.Text = "0";
            grdCartable.DataSource = new DataTable("pTimeCartable");
            ScriptManager.RegisterStartupScript(this, this.GetType(), "searchError", "alert('خطا در اجرای جستجو');", true);
        }
    }

    /// <summary>
    /// Runs from PreRender once items exist. Rows whose cell 8 text converts to true get black text
    /// from column 2 onward; others get dark blue bold text.
    /// </summary>
    private void grdCartable_Load()
    {
        for (short index = 0; index <= checked((short)(grdCartable.Items.Count - 1)); index = checked((short)unchecked((short)(index + 1))))
        {
            if (Conversions.ToBoolean(grdCartable.Items[index].Cells[8].Text))
                for (short i = 2; i <= checked ((short)(grdCartable.Items[index].Cells.Count - 1)); i = checked((short)unchecked((short)(i + 1))))
                {
                    grdCartable.Items[index].Cells[i].ForeColor = System.Drawing.Color.Black;
                }
            else
                for (short i = 2; i <= checked((short)(grdCartable.Items[index].Cells.Count - 1)); i = checked((short)unchecked((short)(i + 1))))
                {
                    grdCartable.Items[index].Cells[i].ForeColor = System.Drawing.Color.DarkBlue;
                    grdCartable.Items[index].Cells[i].Font.Bold = true;
                }
        }
        // Only on first load, reopens the record at the index saved in session.
        if (!(IsPostBack))
            GetData(Session["SearchInputResultIndex"]);
    }

    /// <summary>
    /// Any command from a data row opens that record; ItemIndex -1 excludes non-data items.
    /// </summary>
    private void grdCartable_ItemCommand(object source, Telerik.Web.UI.GridCommandEventArgs e)
    {
        if ((e.Item != null) && (e.Item.ItemIndex != -1))
        {
            int Girande;
            Input anInput;
            // Splits the gg key into SHOM_SABT, Girande and SerialNo; the two numbers keep the
            // padding from STR.
            string gg = this.grdCartable.MasterTableView.DataKeyValues[e.Item.ItemIndex]["gg"].ToString();
            string[] words = gg.Split(';');
            string shomsabt = words[0];
            Girande = GlUtils.Cnv2Int(words[1]);
            int serialno =GlUtils.Cnv2Int( words[2]);
            anInput = new Input(shomsabt, UserSession.ConnStr, Girande, serialno, true);
            // The viewer page opened below reads the record from UserSession.InputObj, so it is
            // set before the script is registered.
            UserSession.InputObj = anInput;
            ScriptManager.RegisterStartupScript(this, this.GetType(), "modal", GlUtils.GetWinOpenScript("InputViewerErja.aspx?ID=erjaAgain", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), false);
        }
    }

    /// <summary>
    /// A null index does nothing. Otherwise it highlights the row, saves the index and current page
    /// in session for Page_Load and grdCartable_Load, and opens the viewer as ItemCommand does.
    /// </summary>
    private void GetData(object GridRowIndex)
    {
        if (GridRowIndex != null)
        {
            try
            {
                TelerikUtil.SetGridRowBackColor(grdCartable, Conversions.ToInteger(GridRowIndex));

                Session["SearchInputResultIndex"] = GridRowIndex;
                Session["SearchInputResultPageIndex"] = grdCartable.CurrentPageIndex;
                // The index refers to the current page's DataKeyValues, so it is only meaningful
                // together with the saved page index.
                string gg = this.grdCartable.MasterTableView.DataKeyValues[GlUtils.Cnv2Int(GridRowIndex)]["gg"].ToString();
                string[] words = gg.Split(';');
                string ShomSabt = words[0];
                int Girande = GlUtils.Cnv2Int(words[1]);
                int serialno = GlUtils.Cnv2Int(words[2]);

                Input anInput = new Input(ShomSabt, UserSession.ConnStr, Girande, serialno , true);
                UserSession.InputObj = anInput;
                ScriptManager.RegisterStartupScript(this, this.GetType(), "modal", GlUtils.GetWinOpenScript("InputViewerErja.aspx?ID=erjaAgain", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), false);  
            }
            catch (Exception ex)
            {
            }
        }
    }

    /// <summary>
    /// Key must have three ';'-separated parts in gg order; the trimmed parts go to session and
    /// hidden fields before the row is read.
    /// </summary>
    private void FillForm(string Key)
    {
        //---(شماره ثبت-گیرنده اصلی-سریال)
        string[] Words = Key.Split(';');
        Session["TSHOM_SABT"] = Strings.Trim(Words[0]);
        this.hdnShomSabt.Value = Conversions.ToString(this.Session["TSHOM_SABT"]);
        Session["TGirande"] = Strings.Trim(Words[1]);
        Session["SerialNo"] = Strings.Trim(Words[2]);
        hdnGrdSelect.Value = "1";

        // Uses the connection string in Session["ConnStr"], not UserSession.ConnStr as the other
        // queries do.
        SqlConnection MyConnection = new SqlConnection(Conversions.ToString(Session["ConnStr"]));
        MyConnection.Open();
            strSql = @"SELECT  CLASS_COD, MOZOU1, KholaseMokatebe, KALEMAT, SHARH_PAY,TAR_NAMEH  FROM INPUT WHERE ltrim(rtrim(SHOM_SABT))=@ShomSabt AND GIRANDE=@Girande AND SerialNo =@SerialNo";

        SqlCommand MyCommand = new SqlCommand(strSql, MyConnection);
        MyCommand.Parameters.AddWithValue("@ShomSabt", Session["TSHOM_SABT"]);
        MyCommand.Parameters.AddWithValue("@Girande", Session["TGirande"]);
        MyCommand.Parameters.AddWithValue("@SerialNo", Session["SerialNo"]);
        SqlDataReader MyDataReader = MyCommand.ExecuteReader();
        // Read's result is not checked, so the key must match an existing row; otherwise the
        // column access throws InvalidOperationException.
        MyDataReader.Read();
        string ClassCode = Conversions.ToString(MyDataReader["CLASS_COD"]);

        string TarikhNameh = Conversions.ToString(MyDataReader["TAR_NAMEH"]);
        MyDataReader.Close();
        MyConnection.Close();

    }

    /// <summary>
    /// Toggles between " ASC" and " DESC" on each click. After first load the stored value is
    /// "DESC" with no leading space, so the first click yields " DESC".
    /// </summary>
    private void grdCartable_SortCommand(object source, Telerik.Web.UI.GridSortCommandEventArgs e)
    {
        if (Operators.ConditionalCompareObjectEqual(Session["SortDirection"], " DESC", false))
            Session["SortDirection"] = " ASC";
        else
            Session["SortDirection"] = " DESC";

        // Joins the column and direction, e.g. "SABT_DATE" + " ASC" gives "SABT_DATE ASC", and
        // saves it for NeedDataSource.
        Session["SortField"] = Operators.AddObject(e.SortExpression, Session["SortDirection"]);
        FillGrid(Conversions.ToString(Session["SortField"]));
    }

    #endregion

    #region "Buttons Events"

    /// <summary>
    /// Prepares the stored result table for the report viewer page.
    /// </summary>
    private void btnCallRep_ServerClick(object sender, System.EventArgs e)
    {
        
        DataTable tmpDT = (DataTable)(UserSession.tmpDataTable);
        // If a column is already gone, as on a second click, the exception stops the remaining
        // removals and is ignored.
        try
        {
            tmpDT.Columns.Remove("MAILREAD");
            tmpDT.Columns.Remove("gg");
            tmpDT.Columns.Remove("Girande");
        }
        catch (Exception ex)
        {
        }

        System.Collections.Generic.Dictionary<string, string> ColumnDescriptions = new System.Collections.Generic.Dictionary<string, string>();
        ColumnDescriptions.Add("MOZOU1", "موضوع");
        ColumnDescriptions.Add("SENDER_NAME", "فرستنده");
        ColumnDescriptions.Add("SABT_DATE", "تاریخ ثبت");
        ColumnDescriptions.Add("SHOM_SABT", "شماره ثبت");
        ColumnDescriptions.Add("SHOM_NAME", "شماره نامه");
        foreach (DataColumn column in tmpDT.Columns)
        {
            // Column names are uppercased to match the keys, so "sender_name" maps to the
            // SENDER_NAME caption.
            if (ColumnDescriptions.ContainsKey(column.ColumnName.ToUpper()))
                column.ColumnName = ColumnDescriptions[column.ColumnName.ToUpper()];
        }
        ScriptManager.RegisterStartupScript(this, this.GetType(), "modal", GlUtils.GetWinModalScript("pReportViewer.aspx", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), false);

    }

    #endregion
    /// <summary>
    /// Reruns the full query with the sort stored in session whenever the grid asks for data, such
    /// as on paging.
    /// </summary>
    protected void grdCartable_NeedDataSource(object sender, global::Telerik.Web.UI.GridNeedDataSourceEventArgs e)
    {
        this.FillGrid(Conversions.ToString(Session["SortField"]));
    }
    /// <summary>
    /// Styles rows here because by PreRender the grid has been bound and its items exist.
    /// </summary>
    protected void grdCartable_PreRender(object sender, EventArgs e)
    {
        this.grdCartable_Load();
    }
}
