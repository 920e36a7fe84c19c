/*
 * Builds per-user statistics over letters and referrals and hands them to a report viewer. On
 * first load the page checks the user's access letters, fills the user list with active users, and
 * presets the date range from the first day of the current year to today. The combo box index (0
 * to 7) picks a PrepareN builder. Each builder turns every checked user into a numbered row whose
 * figures come from a scalar SQL count or an averaged time span, and stores the result in
 * UserSession.tmpDataTable. The build button then saves the title in the session and opens
 * pReportViewer.aspx in a modal window sized from session screen values.
 */
using System;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.IO;
using Telerik.Web.UI;
using Automation;
using Pririnex.Utility.DateTimeSuit;
using System.Data.SqlClient;
using Automation.CSCode.DBManager;


public class pUserReports : System.Web.UI.Page, System.Web.SessionState.IRequiresSessionState
{

    protected RadButton btnBuildStatistics;
    protected Label Label1;
    protected RadComboBox cmbReportModel;
    protected Label Label4;
    protected RadTextBox txtTitle;
    protected Label Label2;
    protected CheckBox chkSelectAll;
    protected RadListBox lstUsers;
    protected TextBox txtFromDate1;
    protected Label Label3;
    protected TextBox txtFromDate2;
    protected Label Label5;
    protected TextBox txtFromDate3;
    protected TextBox txtToDate1;
    protected Label Label12;
    protected TextBox txtToDate2;
    protected Label Label13;
    protected TextBox txtToDate3;
    protected RadAjaxPanel RadAjaxPanel1;

    private string SendReturnString = string.Empty;
    private string MySetting = string.Empty;
    private string myMsg = string.Empty;
   
    #region huge protected

    /// <summary>
    /// Typed view of the request's profile object, cast from Context.Profile.
    /// </summary>
    protected System.Web.Profile.DefaultProfile Profile
    {
        get
        {
            return ((System.Web.Profile.DefaultProfile)(this.Context.Profile));
        }
    }

    /// <summary>
    /// Typed view of the running application instance, cast from Context.ApplicationInstance.
    /// </summary>
    protected ASP.global_asax ApplicationInstance
    {
        get
        {
            return ((ASP.global_asax)(this.Context.ApplicationInstance));
        }
    }

    #endregion
    
    /// <summary>
    /// Setup runs only on the first request; postbacks keep the bound list and typed dates through
    /// view state.
    /// </summary>
    protected void Page_Load(object sender, EventArgs e)
    {

        if (!IsPostBack)
        {
            Automation.GlUtils.RegLog("Entrance", Path.GetFileName(Request.Path), "", "", "", "", "");
            // Users whose AccessLimit lacks the letter "G" are sent back to the main panel; the
            // single-argument Redirect ends the response, so the binding below is not reached for
            // them.
            if (!UserInfo.AccessLimit.Contains("G"))
            {
                Response.Redirect("pMainPanel.aspx?ID=2");
            }
            // Each item shows full_name and carries code as its value; every count method later
            // turns that value into an integer with Cnv2Int.
            lstUsers.DataSource = j_Karbar.GetDatatable_Active(false);
            lstUsers.DataTextField = "full_name";
            lstUsers.DataValueField = "code";
            lstUsers.DataBind();
            // Box 1 holds the day, box 2 the month and box 3 the year, as the builders pass them
            // in year, month, day order. The default range therefore runs from the first of month
            // 1 to today's session date.
            txtFromDate1.Text = "01";
            txtFromDate2.Text = "01";
            txtFromDate3.Text = UserSession.CurrentYear.ToString();
            txtToDate1.Text = UserSession.CurrentDay.ToString();
            txtToDate2.Text = UserSession.CurrentMonth.ToString();
            txtToDate3.Text = UserSession.CurrentYear.ToString();

        }
    }

    /// <summary>
    /// The report title defaults to the chosen combo text; the user can still edit it before
    /// building.
    /// </summary>
    protected void cmbReportModel_SelectedIndexChanged(object sender, RadComboBoxSelectedIndexChangedEventArgs e)
    {
        txtTitle.Text = cmbReportModel.Text;

        // Index 7 lists inactive users from the database and ignores the checked items, so the
        // selection controls are switched off for it, and on again when another report is chosen.
        if (cmbReportModel.SelectedIndex == 7)
        {
            chkSelectAll.Enabled = false;
            lstUsers.Enabled = false;
        }
        else
        {
            chkSelectAll.Enabled = true;
            lstUsers.Enabled = true;
        }


    }

    /// <summary>
    /// Copies the select-all state onto every list item, so unchecking it also clears items checked
    /// by hand.
    /// </summary>
    protected void chkSelectAll_CheckedChanged(object sender, EventArgs e)
    {
        bool b = false;

        if (chkSelectAll.Checked)
            b = true;

        else
            b = false;

        foreach (RadListBoxItem item in lstUsers.Items)
        {
            item.Checked = b;
        }

    }

    /// <summary>
    /// Dispatches on the combo index. Each builder overwrites UserSession.tmpDataTable before the
    /// viewer opens. An index with no case runs no builder, and the viewer opens on whatever table
    /// the session already holds.
    /// </summary>
    protected void btnBuildStatistics_Click(object sender, EventArgs e)
    {

        switch (cmbReportModel.SelectedIndex)
        {

             
            case 0:
                Prepare0();
                break;
            case 1:
                Prepare1();
                break;
            case 2:
                Prepare2();
                break;
            case 3:
                Prepare3();
                break;
            case 4:
                Prepare4();
                break;
                
            case 5:
                Prepare5();
                break;

            case 6:
                Prepare6();
                break;
            case 7:
                // Only report 7 can stop the build: a non-empty message is shown and the method
                // returns before the viewer opens.
                string Msg = Prepare7();

                if (Msg != string.Empty)
                {
                    GlUtils.ShowMsg(Master, "توجه",Msg, 350);
                    return;
                }
                break;
            

        }


        // The title must be in the session before the startup script is registered, because the
        // viewer opens on the client after this response.
        UserSession.tmpReportTitle = txtTitle.Text;
        ScriptManager.RegisterStartupScript(Page, typeof(Page), "", GlUtils.GetWinModalScript("pReportViewer.aspx", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), false);

    }

    /// <summary>
    /// Doubles single quotes so a value stays inside one '...' SQL literal; null is returned
    /// unchanged. User codes do not pass through it, because Cnv2Int puts them into the queries as
    /// integers.
    /// </summary>
    static string EscapeSql(string Value)
    {
        return Value == null ? Value : Value.Replace("'", "''");
    }

    /// <summary>
    /// Rows follow the order of the checked items and are numbered from 1. With nothing checked,
    /// the table keeps its columns and has no rows, and it is still stored and shown.
    /// </summary>
    void Prepare0()
    {
        string dt_filter = string.Empty, user_filter = string.Empty;



        string sFromDate = DateTimeUtil.BuildDateFormat_long(txtFromDate3.Text, txtFromDate2.Text, txtFromDate1.Text, true);
        string sToDate = DateTimeUtil.BuildDateFormat_long(txtToDate3.Text, txtToDate2.Text, txtToDate1.Text, true);


        DataTable dt = new DataTable("dtReport");


        dt.Columns.Add("تعداد نامه های ارجاع شده  از دیگران", typeof(int));

        dt.Columns.Add("نام و نام خانوادگی", typeof(string));
        dt.Columns.Add("ردیف", typeof(int));



        DataRow NDR;
        int i = 0;
        foreach (RadListBoxItem Item in lstUsers.CheckedItems)
        {

            NDR = dt.NewRow();
            NDR["ردیف"] = ++i;
            NDR["نام و نام خانوادگی"] = Item.Text;
            NDR["تعداد نامه های ارجاع شده  از دیگران"] = GetAllErjaFromOthers(Item.Value);

            dt.Rows.Add(NDR);

        }

        UserSession.tmpDataTable = dt;

    }
    /// <summary>
    /// Counts referral rows in the date range where the user is in SharhErjaInput.USER_CODE2,
    /// matched to Input on shom_sabt, girande and serialNo together.
    /// </summary>
    int GetAllErjaFromOthers(string UserCode)
    {

        string sFromDate = DateTimeUtil.BuildDateFormat_long(txtFromDate3.Text, txtFromDate2.Text, txtFromDate1.Text, true);
        string sToDate = DateTimeUtil.BuildDateFormat_long(txtToDate3.Text, txtToDate2.Text, txtToDate1.Text, true);


        // BETWEEN includes both ends. The dates are compared as the strings BuildDateFormat_long
        // returns, so both bounds must share its format for the range to order correctly.
        string date_filter = string.Format(" AND SharhErjaInput.dDate BETWEEN '{0}' AND '{1}'", EscapeSql(sFromDate), EscapeSql(sToDate));

        string user_filter = string.Format(" SharhErjaInput.USER_CODE2 ={0} ", GlUtils.Cnv2Int(UserCode));

        string sQuery_CntAllErjaFromOthers = "SELECT count(*) from  SharhErjaInput  with (nolock), Input with (nolock) where (SharhErjaInput.shom_sabt = Input.shom_sabt)  and (SharhErjaInput.girande = Input.girande) and (SharhErjaInput.serialNo=Input.serialno) " + " AND " + user_filter + date_filter;


        // count(*) comes back as an int, so the direct cast unboxes it.
        return (int)GlUtils.ExecuteScalar(sQuery_CntAllErjaFromOthers, UserSession.ConnStr.ToString(), 15);

    }

    /// <summary>
    /// Same shape as Prepare0, but the figure counts referrals where the user is in USER_CODE
    /// rather than USER_CODE2.
    /// </summary>
    void Prepare1()
    {

        DataTable dt = new DataTable("dtReport");

        dt.Columns.Add("تعداد نامه های ارجاع شده به دیگران", typeof(int));

        dt.Columns.Add("نام و نام خانوادگی", typeof(string));
        dt.Columns.Add("ردیف", typeof(int));

        DataRow NDR;
        int i = 0;
        foreach (RadListBoxItem Item in lstUsers.CheckedItems)
        {

            NDR = dt.NewRow();
            NDR["ردیف"] = ++i;
            NDR["نام و نام خانوادگی"] = Item.Text;
            NDR["تعداد نامه های ارجاع شده به دیگران"] = GetAllErjaToOthers(Item.Value);

            dt.Rows.Add(NDR);

        }

        UserSession.tmpDataTable = dt;

    }
    
    /// <summary>
    /// Differs from GetAllErjaFromOthers only in filtering on SharhErjaInput.USER_CODE.
    /// </summary>
    object GetAllErjaToOthers(string UserCode)
    {

        string sFromDate = DateTimeUtil.BuildDateFormat_long(txtFromDate3.Text, txtFromDate2.Text, txtFromDate1.Text, true);
        string sToDate = DateTimeUtil.BuildDateFormat_long(txtToDate3.Text, txtToDate2.Text, txtToDate1.Text, true);


        string date_filter = string.Format(" AND SharhErjaInput.dDate BETWEEN '{0}' AND '{1}'", EscapeSql(sFromDate), EscapeSql(sToDate));

        string user_filter = string.Format(" SharhErjaInput.USER_CODE ={0} ", GlUtils.Cnv2Int(UserCode));

        string sQuery_CntAllErjaToOthers = "SELECT count(*) from  SharhErjaInput  with (nolock), Input with (nolock) where (SharhErjaInput.shom_sabt = Input.shom_sabt)  and (SharhErjaInput.girande = Input.girande) and (SharhErjaInput.serialNo=Input.serialno) " + " AND " + user_filter + date_filter;


        return (int)GlUtils.ExecuteScalar(sQuery_CntAllErjaToOthers, UserSession.ConnStr.ToString(), 15);



    }


    /// <summary>
    /// Builds one Input count per checked user through GetInpCnt.
    /// </summary>
    void Prepare2()
    {

        string sFromDate = DateTimeUtil.BuildDateFormat_long(txtFromDate3.Text, txtFromDate2.Text, txtFromDate1.Text, true);
        string sToDate = DateTimeUtil.BuildDateFormat_long(txtToDate3.Text, txtToDate2.Text, txtToDate1.Text, true);


        DataTable dt = new DataTable("dtReport");


        dt.Columns.Add("تعداد نامه های ثبت شده - وارده", typeof(int));

        dt.Columns.Add("نام و نام خانوادگی", typeof(string));
        dt.Columns.Add("ردیف", typeof(int));



        DataRow NDR;
        int i = 0;
        foreach (RadListBoxItem Item in lstUsers.CheckedItems)
        {

            NDR = dt.NewRow();
            NDR["ردیف"] = ++i;
            NDR["نام و نام خانوادگی"] = Item.Text;
            NDR["تعداد نامه های ثبت شده - وارده"] = GetInpCnt(Item.Value);

            dt.Rows.Add(NDR);

        }

        UserSession.tmpDataTable = dt;


    }
    
    /// <summary>
    /// Counts Input rows whose User_Code is the user and whose SABT_DATE lies in the range, ends
    /// included.
    /// </summary>
    int GetInpCnt(string Code)
    {

        string sFromDate = DateTimeUtil.BuildDateFormat_long(txtFromDate3.Text, txtFromDate2.Text, txtFromDate1.Text, true);
        string sToDate = DateTimeUtil.BuildDateFormat_long(txtToDate3.Text, txtToDate2.Text, txtToDate1.Text, true);


        string date_filter = string.Format(" AND SABT_DATE BETWEEN '{0}' AND '{1}'", EscapeSql(sFromDate), EscapeSql(sToDate));

        string user_filter = string.Format(" User_Code ={0} ", GlUtils.Cnv2Int(Code));

        string sQuery_CntInp = @"select count (*) from  Input WHERE " + user_filter + date_filter;

        return GlUtils.Cnv2Int(GlUtils.ExecuteScalar(sQuery_CntInp, Session["ConnStr"].ToString()));

    }


    /// <summary>
    /// Builds one Output count per checked user through GetOutCnt.
    /// </summary>
    void Prepare3()
    {

        DataTable dt = new DataTable("dtReport");

        dt.Columns.Add("تعداد نامه های ثبت شده - صادره", typeof(int));

        dt.Columns.Add("نام و نام خانوادگی", typeof(string));
        dt.Columns.Add("ردیف", typeof(int));

        DataRow NDR;
        int i = 0;
        foreach (RadListBoxItem Item in lstUsers.CheckedItems)
        {

            NDR = dt.NewRow();
            NDR["ردیف"] = ++i;
            NDR["نام و نام خانوادگی"] = Item.Text;
            NDR["تعداد نامه های ثبت شده - صادره"] = GetOutCnt(Item.Value);

            dt.Rows.Add(NDR);

        }

        UserSession.tmpDataTable = dt;


    }
    
    /// <summary>
    /// Counts Output rows whose Sabt_Code is the user and whose SABT_DATE lies in the range.
    /// </summary>
    int GetOutCnt(string Code)
    {

        string sFromDate = DateTimeUtil.BuildDateFormat_long(txtFromDate3.Text, txtFromDate2.Text, txtFromDate1.Text, true);
        string sToDate = DateTimeUtil.BuildDateFormat_long(txtToDate3.Text, txtToDate2.Text, txtToDate1.Text, true);


        string date_filter = string.Format(" AND SABT_DATE BETWEEN '{0}' AND '{1}'", EscapeSql(sFromDate), EscapeSql(sToDate));

        string user_filter = string.Format(" Sabt_Code ={0} ", GlUtils.Cnv2Int(Code));

        string sQuery_CntOut = @"select count (*) from  Output WHERE " + user_filter + date_filter;

        return GlUtils.Cnv2Int(GlUtils.ExecuteScalar(sQuery_CntOut, Session["ConnStr"].ToString()));

    }


    #region Prepare4

    /// <summary>
    /// Builds one count per checked user through GetTypeCnt.
    /// </summary>
    void Prepare4()
    {

        DataTable dt = new DataTable("dtReport");

        dt.Columns.Add("تعداد نامه های تایپ شده", typeof(int));

        dt.Columns.Add("نام و نام خانوادگی", typeof(string));
        dt.Columns.Add("ردیف", typeof(int));

        DataRow NDR;
        int i = 0;
        foreach (RadListBoxItem Item in lstUsers.CheckedItems)
        {

            NDR = dt.NewRow();
            NDR["ردیف"] = ++i;
            NDR["نام و نام خانوادگی"] = Item.Text;
            NDR["تعداد نامه های تایپ شده"] = GetTypeCnt(Item.Value);

            dt.Rows.Add(NDR);

        }

        UserSession.tmpDataTable = dt;


    }
    
    /// <summary>
    /// Reads the same Output table as GetOutCnt, but matches the user on Type_Code and the range on
    /// TYPE_DATE, so one letter can count for different users in reports 3 and 4.
    /// </summary>
    int GetTypeCnt(string Code)
    {

        string sFromDate = DateTimeUtil.BuildDateFormat_long(txtFromDate3.Text, txtFromDate2.Text, txtFromDate1.Text, true);
        string sToDate = DateTimeUtil.BuildDateFormat_long(txtToDate3.Text, txtToDate2.Text, txtToDate1.Text, true);


        string date_filter = string.Format(" AND TYPE_DATE BETWEEN '{0}' AND '{1}'", EscapeSql(sFromDate), EscapeSql(sToDate));

        string user_filter = string.Format(" Type_Code ={0} ", GlUtils.Cnv2Int(Code));

        string sQuery_CntType = @"select count (*) from  Output WHERE "  + user_filter + date_filter;

        return GlUtils.Cnv2Int(GlUtils.ExecuteScalar(sQuery_CntType, Session["ConnStr"].ToString()));

    }

    #endregion


    #region Prepare5

    /// <summary>
    /// The figure column is a string because GetAVGTime returns "days:hours:minutes", or an empty
    /// string for a user with no matching referrals.
    /// </summary>
    void Prepare5()
    {
       

        DataTable dt = new DataTable("dtReport");

        dt.Columns.Add("متوسط زمان اقدام روی نامه های وارده", typeof(string));

        dt.Columns.Add("نام و نام خانوادگی", typeof(string));
        dt.Columns.Add("ردیف", typeof(int));

        DataRow NDR;
        int i = 0;

        // A single connection is opened here and handed to GetAVGTime for every checked user, then
        // closed when the using block ends.
        using (SqlConnection cn = new SqlConnection(UserSession.ConnStr.ToString()))
        {
            cn.Open();

            foreach (RadListBoxItem Item in lstUsers.CheckedItems)
            {

                NDR = dt.NewRow();
                NDR["ردیف"] = ++i;
                NDR["نام و نام خانوادگی"] = Item.Text;
                NDR["متوسط زمان اقدام روی نامه های وارده"] = GetAVGTime(Item.Value,cn);
                dt.Rows.Add(NDR);
            }

        }

        
        UserSession.tmpDataTable = dt;


    }

    /// <summary>
    /// Loads the user's referral rows in the date range, sums each row's span from dDate/tTime to
    /// ToDate/ToTime in seconds, and formats the mean.
    /// </summary>
    string GetAVGTime(string UserCode,SqlConnection Conn)
    {

        string sRetVal = string.Empty;
        long TDays, THours, TMinutes, TSeconds, Seconds;

        string sFromDate = DateTimeUtil.BuildDateFormat_long(txtFromDate3.Text, txtFromDate2.Text, txtFromDate1.Text, true);
        string sToDate = DateTimeUtil.BuildDateFormat_long(txtToDate3.Text, txtToDate2.Text, txtToDate1.Text, true);
        string date_filter = string.Format(" AND dDate BETWEEN '{0}' AND '{1}'", EscapeSql(sFromDate), EscapeSql(sToDate));

        int iUserCode = GlUtils.Cnv2Int(UserCode);
        // A referral is taken for USER_CODE when ToDate is set, and for USER_CODE2 when ToDate is
        // empty. The two branches are bracketed, so the date filter holds for both.
        string sEraja = "SELECT  *   FROM SharhErjaInput  WHERE  ((User_Code = "+ iUserCode + " and (ToDate<>'')) or (User_Code2 = "+iUserCode+" and (ToDate=''))) " + date_filter;

        TSeconds = 0L;

        long ErjaCnt = 0L;

        // Unlike the count methods, this reads full rows through the caller's open connection.
        DataTable dtEraja = TableHandler.GetDataTable(sEraja, Conn, null, 15);

        foreach (DataRow rowEraja in dtEraja.Rows)
        {
            // The parts are reset per row because CalcDifTime writes through ref, and a branch it
            // skips would otherwise leave the previous row's value.
            TDays = 0L; THours = 0L; TMinutes = 0L; Seconds = 0L;
            CalcDifTime(rowEraja["dDate"].ToString(), rowEraja["tTime"].ToString(), rowEraja["ToDate"].ToString(), rowEraja["ToTime"].ToString(), ref TDays, ref THours, ref TMinutes, ref Seconds);
            TSeconds += TDays * 86400 + THours * 3600 + TMinutes * 60 + Seconds;
            ErjaCnt++;
        }

        // With no rows the division is skipped and the empty string is returned.
        if (ErjaCnt != 0)
        {
            // Example: spans of 90000 s and 3600 s total 93600 s and average 46800 s, which gives
            // 0 days, 13 hours and 0 minutes, returned as "0:13:0". Leftover seconds are dropped.
            TSeconds = TSeconds / ErjaCnt;
            TDays = Convert.ToInt32(TSeconds / 86400);
            TSeconds = TSeconds % 86400;
            THours = Convert.ToInt32(TSeconds / 3600);
            TSeconds = TSeconds % 3600;
            TMinutes = Convert.ToInt32(TSeconds / 60);
            sRetVal = TDays.ToString() + ":" + THours.ToString() + ":" + TMinutes.ToString();
        }
        return sRetVal;
    }
    
    
    /// <summary>
    /// Splits the span from the from-date and time to the to-date and time into days, hours,
    /// minutes and seconds, borrowing like hand subtraction. Example, same day from 10:20:30 to
    /// 12:10:45: seconds 45-30=15; minutes 10 is not above 20, so hours drop to 11 and minutes
    /// become 70-20=50; hours 11-10=1, giving 0 days, 1 hour, 50 minutes, 15 seconds.
    /// </summary>
    void CalcDifTime(string fDate, string fTime, string tDate, string tTime,
   ref long TDays, ref long THours, ref long TMinutes, ref long TSeconds)
    {
        int hRes, mRes, sRes, dval;
        sRes = mRes = hRes = 0;


        // A "0" end time or end date is replaced with the current time or FCurrentDate, so the
        // span runs up to now.
        if (tTime.Trim() == "0") tTime = DateTimeUtil.GetTime();
        if (tDate.Trim() == "0") tDate = UserSession.FCurrentDate.ToString();

        int hVal, mVal, sVal;
        // Whole-day difference, to-date minus from-date, as returned by
        // DateTimeAssistant.SubtractDates.
        dval = DateTimeAssistant.SubtractDates(tDate, fDate);
        hVal = GlUtils.Cnv2Int(DateTimeUtil.GetHour(tTime));
        mVal = GlUtils.Cnv2Int(DateTimeUtil.GetMinute(tTime));
        sVal = GlUtils.Cnv2Int(DateTimeUtil.GetSecond(tTime));

        int hf, mf, sf;
        hf = GlUtils.Cnv2Int(DateTimeUtil.GetHour(fTime));
        mf = GlUtils.Cnv2Int(DateTimeUtil.GetMinute(fTime));
        sf = GlUtils.Cnv2Int(DateTimeUtil.GetSecond(fTime));
        // Seconds not above the start seconds borrow one minute.
        if (sVal > sf)
            sRes = sVal - sf;
        else
        {
            mVal -= 1;
            sVal += 60;
            sRes = sVal - sf;
        }

        // Minutes not above the start minutes borrow one hour.
        if (mVal > mf)
            mRes = mVal - mf;
        else
        {
            hVal -= 1;
            mVal += 60;
            mRes = mVal - mf;
        }

        // Hours are worked out for a same-day span too (dval zero). A borrow then leaves dval at -1
        // and adds 24 hours, which comes to the same length.
        if (dval >= 0)
        {
            if (hVal > hf) hRes = hVal - hf; else
            {
                dval -= 1;
                hVal += 24;
                hRes = hVal - hf;
            }
            // A negative hour result, possible after an earlier borrow, is clamped to zero.
            if (hRes < 0) hRes = 0;
        }


        // When dval starts negative the hour block is skipped, so hours come back as zero and the
        // negative day count is passed on as it is.
        TDays = dval;
        THours = hRes;
        TMinutes = mRes;
        TSeconds = sRes;


    }
    

    #endregion

    /// <summary>
    /// Unlike reports 0 to 5, both counts here ignore the date boxes and use the current state of
    /// the letters.
    /// </summary>
    void Prepare6()
    {
        

        DataTable dt = new DataTable("dtReport");

        dt.Columns.Add("تعداد  صادره", typeof(string));

        dt.Columns.Add("تعداد وارده", typeof(string));

        dt.Columns.Add("نام و نام خانوادگی", typeof(string));
        dt.Columns.Add("ردیف", typeof(int));

        DataRow NDR;
        int i = 0;

        using (SqlConnection cn = new SqlConnection(UserSession.ConnStr.ToString()))
        {
            cn.Open();

            foreach (RadListBoxItem Item in lstUsers.CheckedItems)
            {

                NDR = dt.NewRow();
                NDR["ردیف"] = ++i;
                NDR["نام و نام خانوادگی"] = Item.Text;
                // Both figures are queried per checked user through Session["ConnStr"].
                NDR["تعداد وارده"] = GetCnt_InpCart(Item.Value);
                NDR["تعداد  صادره"] = GetCnt_OutCart(Item.Value);

                dt.Rows.Add(NDR);

            }

        }

        UserSession.tmpDataTable = dt;


    }

    /// <summary>
    /// Counts output rows joined to j_karbar on emza_code, with tamam='1', eslahi='0' and emza=0.
    /// It keeps only those whose first ParafTable row with Sign '0' for the same type code, date
    /// and time has SignerCode equal to the user.
    /// </summary>
    object GetCnt_OutCart(string Code)
    {
        string user_filter = string.Format(" output.emza_code=j_karbar.code " +
                                           " AND  tamam='1' AND eslahi='0' AND output.emza=0 " +
                                           " and (select top 1  " +
                                           " SignerCode  from  ParafTable  where Sign = '0' and (Type_Code = output.type_code) and (Type_Date = output.type_date) and (Type_Time = output.type_time)) = {0}", GlUtils.Cnv2Int(Code));

        string QueryCount_OutCart = @"select count (*) from output, j_karbar  WHERE " + user_filter;

        return GlUtils.Cnv2Int(GlUtils.ExecuteScalar(QueryCount_OutCart, Session["ConnStr"].ToString()));


    }
    /// <summary>
    /// Counts Input rows with VAZ_NAMEH 1, Roonevesht 0 and Location equal to the user.
    /// </summary>
    object GetCnt_InpCart(string Code)
    {
        string user_filter = string.Format(" VAZ_NAMEH = 1 AND Location ={0}  AND Roonevesht = 0 ", GlUtils.Cnv2Int(Code));

        string QueryCount_InpCart = @"select count (*) from  Input WHERE " + user_filter;

        return GlUtils.Cnv2Int(GlUtils.ExecuteScalar(QueryCount_InpCart, Session["ConnStr"].ToString()));


    }
    /// <summary>
    /// Lists inactive users from j_Karbar instead of the checked items, with the row number as the
    /// only figure. It returns a message for the caller to show when there are none.
    /// </summary>
    string Prepare7()
    {
        string Msg = string.Empty;


        DataTable dt = new DataTable("dtReport");
        dt.Columns.Add("نام و نام خانوادگی", typeof(string));
        dt.Columns.Add("ردیف", typeof(int));

        DataRow NDR;
        int i = 0;


        DataTable dtUser = j_Karbar.GetDatatable_InActive(false);
        foreach (DataRow Row in dtUser.Rows)
        {

            NDR = dt.NewRow();
            NDR["ردیف"] = ++i;
            NDR["نام و نام خانوادگی"] = Row["Full_Name"].ToString();

            dt.Rows.Add(NDR);

        }

        // The session table is replaced only when there are rows; the non-empty message stops the
        // caller before the viewer opens.
        if (dt.Rows.Count > 0)
        {

            UserSession.tmpDataTable = dt;
        }
        else
            Msg = "هیچگونه اطلاعاتی استخراج نشد";

        return Msg;
    }

    
}
