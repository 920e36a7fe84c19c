/*
 * Lists the entries whose show window overlaps one selected day. On the first request the day
 * comes from the session's current date, and on postback it comes from the year, month and day
 * drop-downs. Page_Load sets the label and the drop-downs from that date, filters the data source
 * to that day, and binds the repeater. When no rows come back or an exception is thrown, the
 * repeater is hidden and the message label is shown instead.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data.SqlClient;
using Pririnex.Utility.DateTimeSuit;

public partial class TELTERA_User : System.Web.UI.Page
{
    protected void Page_PreInit(object sender, EventArgs e)
    {
        Page.Theme = "Default";
        // Caching is turned off so each request rebuilds the list for the date that is currently
        // selected.
        Response.Cache.SetCacheability(HttpCacheability.NoCache);
    }

    protected void Page_Load(object sender, EventArgs e)
    {
        try
        {
            this.SqlDataSource1.ConnectionString = UserSession.SecurityConnectionString;

            this.Repeater1.Visible = true;
            this.lblMessage.Visible = false;

            String initDate;
            // On the first request the drop-downs hold no user choice yet, so the session date
            // seeds them.
            if (!this.Page.IsPostBack)
                initDate = UserSession.FCurrentDate;
            else
                initDate = DateTimeUtil.BuildDateFormat_long(ddlYear.SelectedValue, ddlMonth.SelectedValue, ddlDay.SelectedValue, true);

            this.Label1.Text = DateTimeUtil.ToWritten(initDate);
            ddlYear.SelectedValue = DateTimeUtil.GetYear(initDate);
            ddlMonth.SelectedValue = DateTimeUtil.GetMonth(initDate);
            ddlDay.SelectedValue = DateTimeUtil.GetDay(initDate);

            DateTime date = DateTimeUtil.ToDateTime(initDate);
            DateTime date2 = date.Add(new TimeSpan(1, 0, 0, 0)); // روز بعد تاریخ انتخاب شده

            // Zero padding gives a fixed format: month 3 and day 5 become "03-05T00:00:00".
            string date_1 = date.Year.ToString() + "-" + date.Month.ToString().PadLeft(2, '0') + "-" + date.Day.ToString().PadLeft(2, '0') + "T00:00:00";
            string date_2 = date2.Year.ToString() + "-" + date2.Month.ToString().PadLeft(2, '0') + "-" + date2.Day.ToString().PadLeft(2, '0') + "T00:00:00";

            // Overlap test: a row matches if it ends on or after the start of the day and starts
            // before midnight of the next day.
            this.SqlDataSource1.SelectCommand += " WHERE [EndShow] >= @ShowFrom  AND [StartShow] < @ShowTo";
            SetSelectParameter("ShowFrom", date_1);
            SetSelectParameter("ShowTo", date_2);
            this.Repeater1.DataBind();

            if (this.Repeater1.Items.Count == 0)
            {
                this.lblMessage.Text = "در این تاریخ مطلبی ثبت نشده است.";
                this.Repeater1.Visible = false;
                this.lblMessage.Visible = true;
            }

        }
        catch (System.Exception exp)
        {
            this.SqlDataSource1 = null;
            lblMessage.Text = exp.Message;
            this.Repeater1.Visible = false;
            this.lblMessage.Visible = true;
        }
    }

    /// <summary>
    /// Changes the default value of a parameter that already exists instead of adding a second one
    /// with the same name.
    /// </summary>
    private void SetSelectParameter(string name, string value)
    {
        Parameter parameter = this.SqlDataSource1.SelectParameters[name];
        if (parameter == null)
            this.SqlDataSource1.SelectParameters.Add(name, value);
        else
            parameter.DefaultValue = value;
    }

    protected string PrintDate(object date)
    {
        return DateTimeUtil.ToWritten(DateTimeUtil.GetPersianShortDateString((DateTime)date));
    }
}
