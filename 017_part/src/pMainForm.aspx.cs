/*
 * Serves the main frame page. On first load it fills the working-year, position and replacement
 * drop-downs and the header labels. Each drop-down's change handler updates session state,
 * refreshes the labels through SetLabes, and reloads the content iframe. The iframe reloads with
 * the page held in hdnPageName, or with the main panel when that field is blank.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Automation;
using Pririnex.Utility.DateTimeSuit;

public partial class pMainForm : System.Web.UI.Page 
{
    protected void Page_Load(object sender, EventArgs e)
    {
        // Runs on every request, postbacks included, so hdnExit is reset to "1" each time.
        hdnExit.Value = "1";
        if (!Page.IsPostBack)
        {
            // Shows the year as text but keeps DatabaseName as the value, which the change handler
            // later stores in the session.
            cmbWorkingYear.DataSource = Automation.Dabirkhaneha.GetDataTable_Years();
            cmbWorkingYear.DataTextField = "Year";
            cmbWorkingYear.DataValueField = "DatabaseName";

            // Page-level DataBind binds every control, so it is repeated after each data source is
            // assigned.
            DataBind();

            cmbPosition.DataSource = Automation.j_Karbar.GetDatatable(UserInfo.Name.ToString());
            cmbPosition.DataTextField = "Full_Name";
            cmbPosition.DataValueField = "Code";

            DataBind();

            cmbReplacement.DataSource = Automation.j_Karbar.GetAll_Janeshinkonande();
            cmbReplacement.DataTextField = "Full_Name";
            cmbReplacement.DataValueField = "Code";

            DataBind();

            ifContent.Attributes.Add("height", UserSession.WindowAvailHeight);
            // Must follow the bindings, because SetLabes sets cmbWorkingYear.SelectedValue and
            // needs the items to exist.
            SetLabes();
        }

        try
        {
            // Assigned before the file read, so it is set even if the read below throws.
            srclayout.Value = "layouts/" + UserInfo.Code + ".txt";

            // Only the first line of the user's file in accactive is read. Any exception, such as
            // a missing file, is swallowed and actacc keeps its earlier value.
            System.IO.StreamReader srLines = System.IO.File.OpenText(Server.MapPath(".\\accactive\\") + UserInfo.Code + ".txt");
            actacc.Value = srLines.ReadLine();
            srLines.Close();
        }
        catch (Exception)
        {
        }
    }

    protected void Button1_Click(object sender, EventArgs e)
    {
        string t = string.Empty;
    }

    protected void cmbWorkingYear_SelectedIndexChanged(object sender, EventArgs e)
    {
        UserSession.WorkingYear = cmbWorkingYear.SelectedItem.Text;
        UserSession.DatabaseName = cmbWorkingYear.SelectedValue;
        // Later database access in this session uses this string, built from the chosen database
        // name and the session's server address.
        UserSession.ConnStr = string.Format("uid=DB_USER;pwd=DB_PASSWORD;Connection Timeout=15;Max Pool Size = 2000;Initial Catalog= {0};Data Source={1}"
                                       , UserSession.DatabaseName.ToString(), UserSession.DatabaseServerAdd);

        SetLabes();

        // Reloads the last page recorded in hdnPageName, or the main panel (ID=1) when none is
        // recorded.
        if (this.hdnPageName.Value.Trim() != string.Empty)
            this.ifContent.Attributes["src"] = this.hdnPageName.Value;
        else
            this.ifContent.Attributes["src"] = "pMainPanel.aspx?ID=1";
    }

    protected void cmbPosition_SelectedIndexChanged(object sender, EventArgs e)
    {
        j_Karbar karbar = new j_Karbar(Automation.GlUtils.Cnv2Int(cmbPosition.SelectedValue));
        karbar.SaveUserInfo();

        SetLabes();

        if (this.hdnPageName.Value.Trim() != string.Empty)
            this.ifContent.Attributes["src"] = this.hdnPageName.Value;
        else
            this.ifContent.Attributes["src"] = "pMainPanel.aspx?ID=1";
    }

    private void SetLabes()
    {

        this.lblOrgName.InnerText = GlVariables.CustomerInfo.OrganizationName;
        this.lblDate.InnerText = DateTimeUtil.ToWritten(UserSession.FCurrentDate);
        // Re-selects the year whose database name GetNewDatabaseName returns for the current
        // session values.
        this.cmbWorkingYear.SelectedValue = Automation.Dabirkhaneha.GetNewDatabaseName(UserSession.DatabaseName, UserSession.WorkingYear);
        this.lblWorkingYear.InnerText = GlUtils.Num2Farsi(UserSession.WorkingYear.ToString());
    }
    protected void btnRet_Click(object sender, EventArgs e)
    {
        // Puts the page stored in the session back into the iframe.
        this.ifContent.Attributes["src"] = UserSession.tmpPreviousPage.ToString();
    }
    protected void cmbReplacement_SelectedIndexChanged(object sender, EventArgs e)
    {
        j_Karbar karbarAsli = (j_Karbar)UserSession.Karbar;
        j_Karbar karbar = karbarAsli;

        // Choosing the user's own code clears Karbar_Janeshinkonande. Any other code stores that
        // j_Karbar instead. SaveUserInfo then runs on whichever one results.
        if (GlUtils.Cnv2Int(cmbReplacement.SelectedValue) == karbarAsli.Code)
        {
            UserSession.Karbar_Janeshinkonande = null;
        }
        else
        {
            karbar = new j_Karbar(Automation.GlUtils.Cnv2Int(cmbReplacement.SelectedValue));
            UserSession.Karbar_Janeshinkonande = karbar;
        }

        karbar.SaveUserInfo();

        if (this.hdnPageName.Value.Trim() != string.Empty)
            this.ifContent.Attributes["src"] = this.hdnPageName.Value;
        else
            this.ifContent.Attributes["src"] = "pMainPanel.aspx?ID=1";
    }
}
