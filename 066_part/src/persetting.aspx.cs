/*
 * A per-user settings page for the current row in j_karbar. Every request redirects users without
 * a code to plogin.aspx and stores their code in MyCode. On first load it fills the replacement
 * combo from j_karbar and the theme combo from App_Themes subfolders, then LoadSetting selects the
 * saved values. Saving writes the three selected values back with a parameterized update, copies
 * the report format into session and shows a message.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using System.Web;
using System.Web.UI.HtmlControls;
using Telerik.Web.UI;
using Automation;
using Automation.CSCode.DBManager;
using System.IO;
public class PerSetting : System.Web.UI.Page, System.Web.SessionState.IRequiresSessionState
{
    private RadButton _btnSave;
    string MyMsg;
    string ErrMsg ;
    string MyCode;
    string strSql;

    [System.Diagnostics.DebuggerNonUserCode()]
    public PerSetting()
    {
        this.Init += new System.EventHandler(this.Page_Init);
        this.Load += new System.EventHandler(this.Page_Load);
    }

    protected void Page_Init(object sender, EventArgs e)
    {
        InitializeComponent();
    }

    protected void Page_Load(object sender, EventArgs e)
    {
        // Redirect with true ends the response here, so nothing below runs for a user without a
        // code.
        if (UserInfo.Code == null) Response.Redirect("plogin.aspx?ID=20", true);
        Response.Cache.SetCacheability(HttpCacheability.NoCache);
        // This runs on postbacks too, and Load fires before the button's Click handler, so MyCode
        // is already set when btnSave_ServerClick uses it.
        MyCode = Convert.ToString(UserInfo.Code);
        try
        {
            if (!IsPostBack)
            {
                GlUtils.RegLog("Entrance", Path.GetFileName(Request.Path), "", "", "", "", "");
                strSql = "select  * from j_karbar order by full_name  ";
                // A property can't be passed by ref, so the combo goes through a local and is
                // assigned back afterwards.
                RadComboBox replacementCombo = DrpDnReplacement;
                GlUtils.Bind2DropDownList((string)Session["ConnStr"], ref replacementCombo, strSql, "full_name", "code", true);
                DrpDnReplacement = replacementCombo;
                // Each subfolder of App_Themes becomes one item named after its last path segment,
                // for example "...\App_Themes\Blue" gives "Blue".
                string[] UserThemes = Directory.GetDirectories(Server.MapPath("") + @"\App_Themes\");
                for (int I = 0; I <= UserThemes.Length - 1; I++)
                    DrpDnThems.Items.Add(new RadComboBoxItem(Path.GetFileName(UserThemes[I])));
                // This runs after the combos are filled, because it can only select items that
                // already exist.
                LoadSetting();
            }
        }
        catch (Exception Ex)
        {
        }
    }

    private void ClearAllCombo()
    {
        DrpDnReplacement.ClearSelection();
        DrpDnOutFormat.ClearSelection();
    }
    private void LoadSetting()
    {
        ClearAllCombo();
        strSql = "SELECT ReportFormat,ReplacementCode, UserTheme FROM j_karbar WHERE CODE=" + UserInfo.Code;
        // If no row matches the user's code, the loop doesn't run and the combos stay as
        // ClearAllCombo left them.
        foreach (DataRow myRow in TableHandler.GetDataTable(strSql, UserSession.ConnStr, 15).Rows)
        {
            // A stored value that matches no item (FindItemByValue gives null) leaves its combo
            // unselected, and the later combos still get theirs.
            RadComboBoxItem item = DrpDnOutFormat.Items.FindItemByValue(myRow["ReportFormat"].ToString().Trim());
            if (item != null) item.Selected = true;
            item = DrpDnReplacement.Items.FindItemByValue(myRow["ReplacementCode"].ToString());
            if (item != null) item.Selected = true;
            item = DrpDnThems.Items.FindItemByValue(myRow["UserTheme"].ToString());
            if (item != null) item.Selected = true;
        }
    }

    protected void btnSave_ServerClick(object sender, EventArgs e)
    {
        // The connection string comes from session here, while LoadSetting reads
        // UserSession.ConnStr; the finally block closes the connection on every path.
        SqlConnection conn = new SqlConnection((string)Session["ConnStr"]);
        try
        {
            conn.Open();
            strSql = "update  j_karbar set ReplacementCode = @ReplacementCode, ReportFormat = @ReportFormat, UserTheme = @UserTheme where Code = @Code";
            using (SqlCommand cmd = new SqlCommand(strSql, conn))
            {
                cmd.CommandTimeout = 15;
                // If a combo has no selection, SelectedItem is null and the exception lands in the
                // catch, so the failure message is shown.
                cmd.Parameters.AddWithValue("@ReplacementCode", DrpDnReplacement.SelectedItem.Value);
                cmd.Parameters.AddWithValue("@ReportFormat", DrpDnOutFormat.SelectedItem.Value);
                cmd.Parameters.AddWithValue("@UserTheme", DrpDnThems.SelectedItem.Value);
                cmd.Parameters.AddWithValue("@Code", MyCode);
                cmd.ExecuteNonQuery();
            }
            // This is reached only after the update succeeded; " pdf" would be stored as "PDF".
            Session["ReportFormat"] = DrpDnOutFormat.SelectedItem.Value.ToUpper().Trim();
            MyMsg = "ثبت شد";
        }
        catch ( Exception Err)
        {
            MyMsg = "ثبت نشد";    
        }
        finally
        {
            conn.Close();
        }
        // The message is shown after either branch, holding the success or the failure text.
        GlUtils.ShowMsg(Master, "توجه", MyMsg, 350);
    }

    protected virtual RadComboBox DrpDnOutFormat
    {
        get;
        set;
    }

    protected virtual RadComboBox DrpDnReplacement
    {
        get;
        set;
    }

    protected virtual RadComboBox DrpDnThems
    {
        get;
        set;
    }

    protected virtual RadButton btnSave
    {
        [System.Diagnostics.DebuggerNonUserCode()]
        get
        {
            return _btnSave;
        }

        [System.Diagnostics.DebuggerNonUserCode()]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        set
        {
            // Delegates compare by target and method, so this new instance still removes the
            // handler attached by an earlier set.
            EventHandler clickHandler = new EventHandler(this.btnSave_ServerClick);
            if ((this._btnSave != null))
            {
                this._btnSave.Click -= clickHandler;
            }
            this._btnSave = value;
            if ((this._btnSave != null))
            {
                this._btnSave.Click += clickHandler;
            }
        }
    }

    protected virtual HtmlInputHidden hdnShowMsg
    {
        get;
        set;
    }

    /// <summary>
    /// Typed accessor for the request's profile.
    /// </summary>
    protected System.Web.Profile.DefaultProfile Profile
    {
        get
        {
            return ((System.Web.Profile.DefaultProfile)(Context.Profile));
        }
    }

    /// <summary>
    /// Typed accessor for the running application instance.
    /// </summary>
    protected ASP.global_asax ApplicationInstance
    {
        get
        {
            return ((ASP.global_asax)(Context.ApplicationInstance));
        }
    }

    [System.Diagnostics.DebuggerStepThrough()]
    private void InitializeComponent()
    {
    }
}
