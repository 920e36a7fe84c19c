/*
 * Code-behind for an admin page whose SqlDataSource1 stores records with StartShow and EndShow
 * dates, edited through DetailsView1. Page_Load points the data source at the session's security
 * connection string and makes sure the image folder exists. Before an insert or update, the
 * DetailsView handlers read a Persian year, month and day from two sets of dropdowns, convert each
 * date to Gregorian, and replace the StartShow and EndShow parameters so the data source sends
 * those values. PrintDate and CurrentDate return Persian date text built with DateTimeUtil.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Xml.Linq;
using System.IO;
using Automation;
using Pririnex.Utility.DateTimeSuit;
using FarsiLibrary.Utils;

public partial class TELTERA_Admin : System.Web.UI.Page
{
    
    /// <summary>
    /// The theme has to be set in PreInit because ASP.NET rejects Page.Theme changes after this
    /// stage; NoCache stops the browser from reusing an old copy of the page.
    /// </summary>
    protected void Page_PreInit(object sender, EventArgs e)
    {
        Page.Theme = "Default";
        this.Response.Cache.SetCacheability(HttpCacheability.NoCache);
    }
    
    protected void Page_Load(object sender, EventArgs e)
    {
        // This runs on every request, postbacks included, so the connection string is in place
        // before the data source selects, inserts or updates.
        SqlDataSource1.ConnectionString = UserSession.SecurityConnectionString;
        
        // Directory.CreateDirectory also creates any missing parent folders under ServerPath.
        if (!Directory.Exists(GlVariables.ServerPath + "\\TELTERA\\TELTERAImages"))
            Directory.CreateDirectory(GlVariables.ServerPath + "\\TELTERA\\TELTERAImages");
    }

    /// <summary>
    /// Bound values arrive typed as object, so the cast throws if the value is DBNull or not a
    /// DateTime.
    /// </summary>
    protected string PrintDate(Object date)
    {
        return DateTimeUtil.ToWritten(DateTimeUtil.GetPersianShortDateString(
                (DateTime)date));
    }

    protected string CurrentDate()
    {
        return DateTimeUtil.ToWritten(UserSession.FCurrentDate);
    }
    protected void LinkButton1_Click(object sender, EventArgs e)
    {
        try
        {
            // Removing and re-adding a parameter replaces its value; both dates become the current
            // time as a string, which the data source parses as a DateTime.
            SqlDataSource1.InsertParameters.Remove(
               SqlDataSource1.InsertParameters["StartShow"]);
            SqlDataSource1.InsertParameters.Add("StartShow", TypeCode.DateTime,
                System.DateTime.Now.ToString());
            SqlDataSource1.InsertParameters.Remove(
                SqlDataSource1.InsertParameters["EndShow"]);
            SqlDataSource1.InsertParameters.Add("EndShow", TypeCode.DateTime,
                System.DateTime.Now.ToString());

            SqlDataSource1.Insert();
        }
        catch
        {
            SqlDataSource1 = null;
            
        }
    }
    /// <summary>
    /// ItemInserting runs before the DetailsView insert, so the parameters set here are the ones
    /// sent; if a dropdown is missing from the template, FindControl returns null and the handler
    /// throws, and a non-numeric selection makes int.Parse throw.
    /// </summary>
    protected void DetailsView1_ItemInserting(object sender, DetailsViewInsertEventArgs e)
    {
        DropDownList ddlYear = (DropDownList)DetailsView1.FindControl("ddlYear");
        DropDownList ddlMonth = (DropDownList)DetailsView1.FindControl("ddlMonth");
        DropDownList ddlDay = (DropDownList)DetailsView1.FindControl("ddlDay");
        int year = (int.Parse(ddlYear.SelectedValue));
        int month = (int.Parse(ddlMonth.SelectedValue));
        int day = (int.Parse(ddlDay.SelectedValue));
        // The three selected strings are combined into DateTimeUtil's long Persian format, which
        // ToGregorianDateTimeString then turns into Gregorian text.
        string date = DateTimeUtil.BuildDateFormat_long(ddlYear.SelectedValue,
            ddlMonth.SelectedValue, ddlDay.SelectedValue, true);

        string selectedDate = DateTimeUtil.ToGregorianDateTimeString(date);

        SqlDataSource1.InsertParameters.Remove(
            SqlDataSource1.InsertParameters["StartShow"]);
        SqlDataSource1.InsertParameters.Add("StartShow", TypeCode.DateTime, selectedDate);

        // The same steps as for the start date, using the dropdowns whose names end in 1.
        DropDownList ddlYear1 = (DropDownList)DetailsView1.FindControl("ddlYear1");
        DropDownList ddlMonth1 = (DropDownList)DetailsView1.FindControl("ddlMonth1");
        DropDownList ddlDay1 = (DropDownList)DetailsView1.FindControl("ddlDay1");
        int year1 = (int.Parse(ddlYear1.SelectedValue));
        int month1 = (int.Parse(ddlMonth1.SelectedValue));
        int day1 = (int.Parse(ddlDay1.SelectedValue));
        date = DateTimeUtil.BuildDateFormat_long(ddlYear1.SelectedValue,
            ddlMonth1.SelectedValue, ddlDay1.SelectedValue, true);

        selectedDate = DateTimeUtil.ToGregorianDateTimeString(date);
        SqlDataSource1.InsertParameters.Remove(
            SqlDataSource1.InsertParameters["EndShow"]);
        SqlDataSource1.InsertParameters.Add("EndShow", TypeCode.DateTime, selectedDate);
    }
    /// <summary>
    /// On update, the numbers parsed from the dropdowns go through FarsiLibrary's PersianDate and
    /// PersianDateConverter instead of DateTimeUtil's string conversion.
    /// </summary>
    protected void DetailsView1_ItemUpdating(object sender, DetailsViewUpdateEventArgs e)
    {
        DropDownList ddlYear = (DropDownList)DetailsView1.FindControl("ddlYear");
        DropDownList ddlMonth = (DropDownList)DetailsView1.FindControl("ddlMonth");
        DropDownList ddlDay = (DropDownList)DetailsView1.FindControl("ddlDay");
        int year = (int.Parse(ddlYear.SelectedValue));
        int month = (int.Parse(ddlMonth.SelectedValue));
        int day = (int.Parse(ddlDay.SelectedValue));
        DropDownList ddlYear1 = (DropDownList)DetailsView1.FindControl("ddlYear1");
        DropDownList ddlMonth1 = (DropDownList)DetailsView1.FindControl("ddlMonth1");
        DropDownList ddlDay1 = (DropDownList)DetailsView1.FindControl("ddlDay1");
        int year1 = (int.Parse(ddlYear1.SelectedValue));
        int month1 = (int.Parse(ddlMonth1.SelectedValue));
        int day1 = (int.Parse(ddlDay1.SelectedValue));

        PersianDate pDate = new PersianDate(new PersianDate(year, month,
            day));
        DateTime dtDate = PersianDateConverter.ToGregorianDateTime(pDate);

        SqlDataSource1.UpdateParameters.Remove(
            SqlDataSource1.UpdateParameters["StartShow"]);
        // The converted DateTime travels as a string built with the current culture, and the data
        // source parses it back into a DateTime.
        SqlDataSource1.UpdateParameters.Add("StartShow", TypeCode.DateTime, dtDate.ToString());
        pDate = new PersianDate(new PersianDate(year1, month1, day1));
        DateTime dtDate1 = PersianDateConverter.ToGregorianDateTime(pDate);

        SqlDataSource1.UpdateParameters.Remove(
            SqlDataSource1.UpdateParameters["EndShow"]);
        SqlDataSource1.UpdateParameters.Add("EndShow", TypeCode.DateTime,
                                            dtDate1.ToString());
    }
}
