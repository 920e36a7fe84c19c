/*
 * Signs a user in to one secretariat of the current year. Every request sets the current Farsi
 * date and the common connection string in UserSession. The first request also logs the visit and
 * fills the secretariat list. The login click checks its inputs and stores the chosen database and
 * connection string. It then builds j_Karbar from the credentials over an open connection and, on
 * success, saves the user and goes to pMainForm.aspx.
 */
using System;
using System.Data.SqlClient;
using Pririnex.Utility.DateTimeSuit;

/// <summary>
/// Login: the secretariat of this year, the user's name and password. Fills the session the pages
/// read and opens the main form.
/// </summary>
public partial class pLogin : System.Web.UI.Page
{
    protected void Page_Load(object sender, EventArgs e)
    {
        // These run on every request, the login postback included, so they are set before
        // btnLogin_Click runs.
        UserSession.FCurrentDate = DateTimeUtil.GetCurrentFarsiDate();
        UserSession.SecurityConnectionString = GlUtils.GetConnStr("CommonPDabir");
        if (!IsPostBack)
        {
            GlUtils.RegLog("Entrance", System.IO.Path.GetFileName(Request.Path));
            // Each item shows DSCR and carries DatabaseName, which btnLogin_Click turns into the
            // connection string.
            cmbDabirkhane.DataSource = Dabirkhaneha.GetDataTable_ByYear(UserSession.CurrentYear);
            cmbDabirkhane.DataTextField = "DSCR";
            cmbDabirkhane.DataValueField = "DatabaseName";
            cmbDabirkhane.DataBind();
        }
    }

    protected void btnLogin_Click(object sender, EventArgs e)
    {
        // Only the emptiness check trims. The user name and password are passed to j_Karbar
        // exactly as typed.
        if (cmbDabirkhane.SelectedValue == string.Empty || txtUserName.Text.Trim() == string.Empty || txtPassword.Text.Trim() == string.Empty)
        {
            lblMessage.Text = "دبیرخانه، نام کاربری و رمز عبور را وارد کنید.";
            return;
        }
        // These session values are set before the credentials are checked, so they stay set after
        // a failed login.
        UserSession.DatabaseName = cmbDabirkhane.SelectedValue;
        UserSession.DabirkhaneName = cmbDabirkhane.SelectedItem.Text;
        UserSession.ConnStr = GlUtils.GetConnStr(UserSession.DatabaseName);
        UserSession.WorkingYear = UserSession.CurrentYear;
        UserSession.WindowAvailHeight = hdnWindowHeight.Value;
        j_Karbar karbar;
        try
        {
            using (SqlConnection conn = new SqlConnection(UserSession.ConnStr))
            {
                conn.Open();
                karbar = new j_Karbar(txtUserName.Text, txtPassword.Text, conn);
            }
        }
        catch (InvalidOperationException)
        {
            lblMessage.Text = "نام کاربری یا رمز عبور اشتباه است.";
            return;
        }
        UserSession.Karbar = karbar;
        // Karbar_Janeshinkonande is reset to null on every successful login.
        UserSession.Karbar_Janeshinkonande = null;
        karbar.SaveUserInfo();
        Response.Redirect("pMainForm.aspx");
    }
}

public partial class pLogin
{
    protected global::System.Web.UI.WebControls.DropDownList cmbDabirkhane;
    protected global::System.Web.UI.WebControls.TextBox txtUserName;
    protected global::System.Web.UI.WebControls.TextBox txtPassword;
    protected global::System.Web.UI.WebControls.Label lblMessage;
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden hdnWindowHeight;
}
