/*
 * A web page lets the signed-in user keep their own list of description entries in the TypeOfDscr
 * table, with a list box to show them, a text box to edit one, and New, Save and Delete buttons.
 * Page_Init attaches the button and list handlers. Page_Load sends users without a code to the
 * login page and, on the first request only, logs the visit and fills the list through FillForm.
 * Save inserts or updates depending on whether a list item is selected. Save and Delete both call
 * FillForm afterwards so the list matches the table.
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
using Microsoft.VisualBasic;


public class ErjaOrder : System.Web.UI.Page
{
    protected ListBox lstOrg;
    protected TextBox txtName;
    protected Telerik.Web.UI.RadButton btnNew;
    protected Telerik.Web.UI.RadButton btnSave;
    protected Telerik.Web.UI.RadButton btnDel;
    protected HtmlInputHidden hdnShowMsg;

    private string ErrMsg;
    private string MyMsg;
    private string strSql;

    public ErjaOrder()
    {
        // Page_Init must run before postback events are raised, because it is what attaches the
        // control handlers.
        this.Load += new EventHandler(Page_Load);
        this.Init += new EventHandler(Page_Init);
    }

    private void Page_Init(object sender, EventArgs e)
    {
        lstOrg.SelectedIndexChanged += new EventHandler(lstOrg_SelectedIndexChanged);
        btnNew.Click += new EventHandler(btnNew_ServerClick);
        btnSave.Click += new EventHandler(btnSave_ServerClick);
        btnDel.Click += new EventHandler(btnDel_ServerClick);
    }

    protected void Page_Load(object sender, EventArgs e)
    {
        // If there is no user code, the visitor is redirected and the response ends, so nothing
        // below runs.
        if (Information.IsNothing(UserInfo.Code)) Response.Redirect("plogin.aspx?ID=20", true);
        Response.Cache.SetCacheability(HttpCacheability.NoCache);
        hdnShowMsg.Value = "";
        try
        {

            // The list is loaded only on the first request, so a postback keeps the user's current
            // selection instead of rebuilding the list.
            if (!IsPostBack)
            {
                Automation.GlUtils.RegLog("Entrance",
                System.IO.Path.GetFileName(Request.Path),
                "", "", "", "", "");

                FillForm();
            }

        }
        catch (Exception ex)
        {
        }
    }


    private void FillForm()
    {

        strSql = "SELECT * FROM TypeOfDscr WHERE User_Code=" + UserInfo.Code;
        lstOrg.Items.Clear();


        // Each row's dscr text becomes one item, and that text is also how Save and Delete find
        // the row again.
        foreach (DataRow MyRow in Automation.TypeOfDscr.GetDataTable(Automation.GlUtils.Cnv2Int(UserInfo.Code), UserSession.ConnStr,15).Rows)
        {
            lstOrg.Items.Add(MyRow["dscr"].ToString());
        }
    }

    protected void btnNew_Click(object sender, EventArgs e)
    {
        txtName.Text = "";
    }

    protected void lstOrg_SelectedIndexChanged(object sender, EventArgs e)
    {
        txtName.Text = lstOrg.SelectedItem.Text;
    }

    protected void btnSave_ServerClick(object sender, EventArgs e)
    {
        try
        {
            txtName.Text = Automation.GlUtils.GetFilteredStr(txtName.Text);

            // Spaces are removed on both sides, so "ab c" and " abc" both compare as "abc" and
            // count as a repeat. Saving the selected entry unchanged also stops here.
            strSql = "select count(*) from  TypeOfDscr WHERE ltrim(rtrim(replace(DSCR,' ',''))) ='" + Strings.Trim(Strings.Replace(txtName.Text, " ", "")).Replace("'", "''") + "' and User_Code = " + UserInfo.Code;
            int cnt = Automation.GlUtils.Cnv2Int(Automation.GlUtils.ExecuteScalar(strSql, (String)Session["ConnStr"]));
            if (cnt > 0)
            {
                MyMsg = "تکراری است ";
                Automation.GlUtils.ShowMsg(this.Master, "توجه", MyMsg, 350);
                return;
            }


            // A selected item makes this an update of that entry; with none selected, the text is
            // inserted as a new row.
            bool anySelected = false;
            for (int i = 0; i <= lstOrg.Items.Count - 1; i++)
            {
                if (lstOrg.Items[i].Selected)
                {
                    anySelected = true;
                    break;
                }
            }
            if (!anySelected)
            {
                this.strSql = string.Concat(new string[]
                {
                    "INSERT INTO TypeOfDscr (User_Code,DSCR) VALUES (",
                    UserInfo.Code.ToString(),
                    ",'",
                    Strings.Trim(txtName.Text).Replace("'", "''"),
                    "')"
                });

                Automation.GlUtils.ExecuteNonQuery(this.strSql, (String)Session["ConnStr"]);
            }
            else
            {
                //UPDATE

                this.strSql = string.Concat(new string[]
                {
                    "update TypeOfDscr set  DSCR  = '",
                    txtName.Text.Replace("'", "''"),
                    "'   WHERE ltrim(rtrim(DSCR))='",
                    lstOrg.SelectedItem.Text.Trim().Replace("'", "''"),
                    "' AND User_Code=",
                    UserInfo.Code.ToString()
                });

                Automation.GlUtils.ExecuteNonQuery(this.strSql, (String)Session["ConnStr"]);

            }
            FillForm();
            MyMsg = "ثبت شد";

        }
        catch (Exception ex)
        {

            MyMsg = "خطا!";
        }
        // This runs after both success and an exception; the duplicate case returned earlier with
        // its own message.
        Automation.GlUtils.ShowMsg(this.Master, "توجه", MyMsg, 350);

    }

    protected void btnDel_ServerClick(object sender, EventArgs e)
    {
        // SelectedIndex is -1 when nothing is chosen, so only the message is shown.
        if (lstOrg.SelectedIndex == -1)
        {
            MyMsg = "موردي براي حذف انتخاب نشده";
            Automation.GlUtils.ShowMsg(this.Master, "توجه", MyMsg, 350);
        }
        else
        {
             // Unlike the update, the text is not trimmed here, and every row of this user with
             // exactly this text is deleted.
             strSql =   "DELETE TypeOfDscr WHERE DSCR='" + lstOrg.SelectedItem.Text.Replace("'", "''") + "' AND User_Code=" + UserInfo.Code;


             Automation.GlUtils.ExecuteNonQuery(strSql, (String)Session["ConnStr"]);


            FillForm();
            txtName.Text = "";
        }
    }

    protected void btnNew_ServerClick(object sender, EventArgs e)
    {
        // Clearing the selection makes the next Save insert rather than update.
        lstOrg.ClearSelection();
        txtName.Text = "";
    }
}
