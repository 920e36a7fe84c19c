/*
 * Shows a Persian-calendar month grid for the signed-in user and lets them save or delete one note
 * per day in the CalDateTime table. On the first request Page_Load fills the year and month combos
 * and calls DoCalendar. DoCalendar builds a six-by-seven table, asks GetText for each day's note
 * and highlights the days that have one. The save and delete handlers combine the selected year
 * and month with the day in txtDay, change that user's row for that date, then call DoCalendar
 * again so the grid shows the change. Every query keys the date as a "yyyy/MM/dd" string.
 */
using System;
using System.Data.SqlClient;
using System.Web;
using Pririnex.Utility.DateTimeSuit;

public partial class pCalender : System.Web.UI.Page
{
    public pCalender()
    { }

    //============================================================
    private string MyMsg;
    /// <summary>
    /// Holds the SQL text for the current statement and is reused by both handlers.
    /// </summary>
    private string strSql;
    /// <summary>
    /// The connection and the transaction below are used only by the save handler.
    /// </summary>
    private SqlConnection MyConn;
    private SqlTransaction MyTrans;


    //============================================================
    protected void Page_Load(object sender, EventArgs e)
    {
        // Without a user code the page cannot query notes, so the user is sent to the login page.
        if (UserInfo.Code == null)
            Response.Redirect("plogin.aspx?ID=20");
        
        //--------------------------------------------    
        Response.Cache.SetCacheability(HttpCacheability.NoCache);
        try
        {
            // Only the first request logs the entry, fills the combos and draws the grid.
            // Postbacks skip all of this.
            if (Page.IsPostBack == false)
            {
                // *** OutLog Report ***
                Automation.GlUtils.RegLog("Entrance", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "");      
            
                //---------------------------     
                for (int cy = 1370; cy <= int.Parse(UserSession.CurrentYear); cy++)
                    cmdYear.Items.Add(new Telerik.Web.UI.RadComboBoxItem(
                        Automation.GlUtils.Num2Farsi(cy.ToString())) { 
                            // The visible text uses Farsi digits, but the Value keeps Latin digits
                            // because it is used for lookups and for building date strings.
                            Value = cy.ToString() 
                        });

                // The years run from 1370 to the session's year, so the session's year is found.
                cmdYear.Items.FindItemByValue(UserSession.CurrentYear.ToString()).Selected = true;

                //---------------------------     
                cmdMonth.Items.Add(new Telerik.Web.UI.RadComboBoxItem { Text = "فروردين", Value = "01" });
                cmdMonth.Items.Add(new Telerik.Web.UI.RadComboBoxItem { Text = "ارديبهشت", Value = "02" });
                cmdMonth.Items.Add(new Telerik.Web.UI.RadComboBoxItem { Text = "خرداد", Value = "03" });
                cmdMonth.Items.Add(new Telerik.Web.UI.RadComboBoxItem { Text = "تير", Value = "04" });
                cmdMonth.Items.Add(new Telerik.Web.UI.RadComboBoxItem { Text = "مرداد", Value = "05" });
                cmdMonth.Items.Add(new Telerik.Web.UI.RadComboBoxItem { Text = "شهريور", Value = "06" });
                cmdMonth.Items.Add(new Telerik.Web.UI.RadComboBoxItem { Text = "مهر", Value = "07" });
                cmdMonth.Items.Add(new Telerik.Web.UI.RadComboBoxItem { Text = "آبان", Value = "08" });
                cmdMonth.Items.Add(new Telerik.Web.UI.RadComboBoxItem { Text = "آذر", Value = "09" });
                cmdMonth.Items.Add(new Telerik.Web.UI.RadComboBoxItem { Text = "دي", Value = "10" });
                cmdMonth.Items.Add(new Telerik.Web.UI.RadComboBoxItem { Text = "بهمن", Value = "11" });
                cmdMonth.Items.Add(new Telerik.Web.UI.RadComboBoxItem { Text = "اسفند", Value = "12" });
 
                // The lookup finds an item only when the session month has the same two-digit form
                // as the values above, for example "07" rather than "7".
                cmdMonth.Items.FindItemByValue(UserSession.CurrentMonth.ToString()).Selected = true;

                //---------------------------     
                DoCalendar(cmdMonth.SelectedItem.Value, cmdYear.SelectedItem.Value);            
            }
        }
        catch (Exception) 
        {
            // Any failure during the first load shows this one generic message.
            MyMsg = "خطا!";
            Automation.GlUtils.ShowMsg(Master, "توجه", MyMsg, 350);
        }
    }

    //============================================================
    private void DoCalendar(string tMonth, string tYear)
    {
        // With month "07" and year "1402", the string passed is "1402/07/01", the first day of the
        // chosen month.
        DateTime firstDay = DateTimeUtil.ToDateTime(string.Format("{0}/{1}/01", tYear, tMonth));

        // The Persian calendar gives 31 days for months 1 to 6 and 30 days for months 7 to 11.
        // Month 12 has 29 days, or 30 in a leap year.
        int numberOfDays = new System.Globalization.PersianCalendar().GetDaysInMonth(int.Parse(tYear), int.Parse(tMonth));

        // The DayOfWeek value runs from 0 for Sunday to 6 for Saturday. It becomes the column
        // index of the month's first day.
        int dayOfWeek = (int)firstDay.DayOfWeek;
        byte startPos = (byte)dayOfWeek;
        if (dayOfWeek == 7)
            startPos = 0;

        System.Web.UI.WebControls.Table objTable = new System.Web.UI.WebControls.Table
        {
            BackColor = System.Drawing.Color.Green,
            GridLines = System.Web.UI.WebControls.GridLines.Both,
            HorizontalAlign = System.Web.UI.WebControls.HorizontalAlign.Center,
            CellPadding = 15,
            CellSpacing = 0,
            ForeColor = System.Drawing.Color.White,
            Height = System.Web.UI.WebControls.Unit.Pixel(160),
            Width = System.Web.UI.WebControls.Unit.Pixel(700),
            BorderWidth = System.Web.UI.WebControls.Unit.Pixel(1),
            BorderColor = System.Drawing.Color.Black,
        };
        objTable.Style.Add("font-size", "TAHOMA");
        objTable.Style.Add("float", "left");
        objTable.Style.Add("left", "200px");
        objTable.Style.Add("width", "429px");
        objTable.Style.Add("background-color", "#005FA1");

        //ایجاد جدول، و مقدار دهی پیش فرض تهی
        for (byte i = 0; i < 6; i++)
        {
            // Six rows of seven cells always fit a month. The latest start is column 6, and 6 + 31
            // days = 37 cells, which is under 42.
            System.Web.UI.WebControls.TableRow objRow = new System.Web.UI.WebControls.TableRow();
            for (byte j = 0; j < 7; j++)
            {
                System.Web.UI.WebControls.TableCell objCell = new System.Web.UI.WebControls.TableCell
                {
                    Wrap = false,
                    Width = System.Web.UI.WebControls.Unit.Pixel(71),
                    Height = System.Web.UI.WebControls.Unit.Pixel(24),
                    Text = "--",
                    ToolTip = ""
                };
                objCell.Attributes.Add("align", "center");
                objRow.Cells.Add(objCell);
            }
            objTable.Rows.Add(objRow);
        }

        //پر کردن جدول به ازای هر روز
        int start = startPos;
        int last = startPos + numberOfDays;
        for (int i = start; i < last; i++)
        {
            // Cell index i maps to a row and a column, and i - startPos + 1 gives the day number.
            // For example, with startPos 3, day 1 is at i = 3 (row 0, column 3), and day 5 is at i
            // = 7 (row 1, column 0).
            byte currentRow = (byte)(i / 7);
            byte currentColumn = (byte)(i % 7);
            objTable.Rows[currentRow].Cells[currentColumn].Text = Automation.GlUtils.Num2Farsi((i - startPos + 1).ToString());
            // The ID holds the day in Latin digits, so the client handler gets a plain day number
            // while the cell text shows Farsi digits.
            objTable.Rows[currentRow].Cells[currentColumn].ID = (i - startPos + 1).ToString();
            // Each day runs its own query on its own connection, so a 31-day month makes 31 round
            // trips.
            objTable.Rows[currentRow].Cells[currentColumn].ToolTip = this.GetText(tYear, tMonth, (i - startPos + 1).ToString());
            // رنگ زرد برای روزهای دارای یادداشت
            if (!string.IsNullOrEmpty(objTable.Rows[currentRow].Cells[currentColumn].ToolTip.Trim()))
            {
                // A non-blank note turns the cell yellow with black text so that days with notes
                // stand out.
                objTable.Rows[currentRow].Cells[currentColumn].Style.Add("background-color", "#ffff99");
                objTable.Rows[currentRow].Cells[currentColumn].Style.Add("color", "black");
                objTable.Rows[currentRow].Cells[currentColumn].BorderColor = System.Drawing.Color.Black;
                objTable.Rows[currentRow].Cells[currentColumn].BorderWidth = System.Web.UI.WebControls.Unit.Pixel(1);
            }

            // Only the cells that hold a day get the click handler. It passes the cell id (the
            // day) and the title rendered from the tooltip (the note) to the client-side LoadText.
            // Cells still showing "--" get no handler.
            objTable.Rows[currentRow].Cells[currentColumn].Attributes.Add("onclick", "LoadText(this.id,this.title)");
            objTable.Rows[currentRow].Cells[currentColumn].Style.Add("cursor", "pointer");
        }        

        //---------------------------------------------
        //قراردادن جدول درقالب صفحه
        contentCal.Controls.Add(objTable);
    }

    //============================================================
    private string GetText(string textYear, string textMonth, string textDay)
    {
        // The day is padded to two digits, so day 5 becomes "1402/07/05". This matches the key
        // format that save and delete use.
        string MyDate = textYear + "/" + textMonth + "/" + textDay.PadLeft(2, '0');
        string MySql = "SELECT DSCR FROM CalDateTime WHERE User_code=@UserCode AND DDATE=@DDate";
        using (SqlConnection textConn = new SqlConnection(UserSession.ConnStr))
        using (SqlCommand textCmd = new SqlCommand(MySql, textConn))
        {
            textCmd.CommandTimeout = 15;
            textCmd.Parameters.AddWithValue("@UserCode", UserInfo.Code.ToString());
            textCmd.Parameters.AddWithValue("@DDate", MyDate);
            textConn.Open();
            // When no row exists, or DSCR is null, the result is null rather than text.
            return textCmd.ExecuteScalar() as string;
        }
    }


    //============================================================
    protected void btnSave_ServerClick(object sender, EventArgs e)
    {
        // Without a selected day nothing is written and only this message is shown.
        if (string.IsNullOrEmpty(txtDay.Text))
            MyMsg = "روز مشخص نيست";
        else
        {
            // The description is filtered before it is stored.
            txtDscr.Text = Automation.GlUtils.GetFilteredStr(txtDscr.Text);
            // This connection string comes from Session["ConnStr"], while GetText reads
            // UserSession.ConnStr.
            MyConn = new System.Data.SqlClient.SqlConnection(Session["ConnStr"].ToString());

            try 
            {
                MyConn.Open();
                // The delete and the insert run in one transaction, so any existing note for the
                // day is replaced as a unit. Either both steps happen or neither does.
                MyTrans = MyConn.BeginTransaction();

                string MyDate;
                // The date key is built from the selected year and month values plus the padded
                // day.
                MyDate = cmdYear.Items[cmdYear.SelectedIndex].Value + "/" + cmdMonth.Items[cmdMonth.SelectedIndex].Value + "/" + txtDay.Text.Trim().PadLeft(2,'0');

                strSql = "DELETE FROM CalDateTime WHERE User_code=@UserCode AND DDATE=@DDate";
                using (SqlCommand deleteCmd = new SqlCommand(strSql, MyConn, MyTrans))
                {
                    deleteCmd.CommandTimeout = 15;
                    deleteCmd.Parameters.AddWithValue("@UserCode", UserInfo.Code.ToString());
                    deleteCmd.Parameters.AddWithValue("@DDate", MyDate);
                    deleteCmd.ExecuteNonQuery();
                }

                // Each new or replaced note is stored with MailRead set to '0'.
                strSql = "INSERT INTO CalDateTime (User_code, DDATE, DSCR, MailRead) VALUES (@UserCode, @DDate, @Dscr, '0')";
                using (SqlCommand insertCmd = new SqlCommand(strSql, MyConn, MyTrans))
                {
                    insertCmd.CommandTimeout = 15;
                    insertCmd.Parameters.AddWithValue("@UserCode", UserInfo.Code.ToString());
                    insertCmd.Parameters.AddWithValue("@DDate", MyDate);
                    insertCmd.Parameters.AddWithValue("@Dscr", txtDscr.Text);
                    insertCmd.ExecuteNonQuery();
                }
 
                MyTrans.Commit();
                MyMsg = "ثبت يادداشت با موفقيت انجام شد";

                // The grid is rebuilt after the commit so the saved day appears highlighted.
                DoCalendar(cmdMonth.SelectedItem.Value, cmdYear.SelectedItem.Value);
            }
            catch (Exception) 
            {
                // MyTrans is still null if opening the connection failed, and then there is
                // nothing to roll back.
                if (MyTrans != null)
                    MyTrans.Rollback();
                MyMsg = "خطا!!!";
            }
            finally 
            {
                // Closing in finally releases the connection after both success and failure.
                MyConn.Close();
            }

        }
        // The message is shown on every path, whether no day was selected, the save succeeded or
        // it failed.
        Automation.GlUtils.ShowMsg(Master, "توجه", MyMsg, 350);        
    }
    //============================================================
    protected void btnDel_ServerClick(object sender, EventArgs e)
    {
        if (string.IsNullOrEmpty(txtDay.Text))
            MyMsg = "روز مشخص نيست";
        else
        {
            // Only the day text is filtered here, because this handler does not use the
            // description.
            txtDay.Text = Automation.GlUtils.GetFilteredStr(txtDay.Text);

            string MyDate;
            MyDate = cmdYear.Items[cmdYear.SelectedIndex].Value + "/" + cmdMonth.Items[cmdMonth.SelectedIndex].Value + "/" + txtDay.Text.Trim().PadLeft(2,'0');

            strSql = "DELETE FROM CalDateTime WHERE User_code=@UserCode AND DDATE=@DDate";
            // A single statement needs no transaction, and the using blocks dispose the connection
            // and the command.
            using (SqlConnection delConn = new SqlConnection(Session["ConnStr"].ToString()))
            using (SqlCommand deleteCmd = new SqlCommand(strSql, delConn))
            {
                deleteCmd.CommandTimeout = 15;
                deleteCmd.Parameters.AddWithValue("@UserCode", UserInfo.Code.ToString());
                deleteCmd.Parameters.AddWithValue("@DDate", MyDate);
                delConn.Open();
                // Deleting a day that has no note affects no rows, yet the success message below
                // is still shown.
                deleteCmd.ExecuteNonQuery();
            }
            MyMsg = "يادداشت مورد نظر حذف شد";

            // The grid is rebuilt so the deleted day loses its highlight.
            DoCalendar(cmdMonth.SelectedItem.Value, cmdYear.SelectedItem.Value);
        }
        Automation.GlUtils.ShowMsg(Master, "توجه", MyMsg, 350);        
    }
}
