/// <summary>
/// Code-behind for a page that edits the system's outgoing and incoming mail settings. On a page's
/// first request, Page_Load checks the session, fills the combo boxes with enum names and copies
/// current values from Automation.GlVariables into the form. btnTaeed_Click reads the form back
/// into a new Automation.SystemSetting, saves it with Update and then calls
/// GlVariables.SetSystemSetting. Password boxes are never pre-filled; leaving one blank keeps the
/// password already held in GlVariables. Each combo's selected index is used directly as the enum
/// value, both when filling the form and when saving.
/// </summary>
public class pSystemSetting : System.Web.UI.Page, System.Web.SessionState.IRequiresSessionState {
    protected System.Web.UI.WebControls.Button btnTaeed;
    
    protected System.Web.UI.WebControls.Label lblReceiveEmail;
    
    protected System.Web.UI.WebControls.Label lblSendEmail;
    
    protected System.Web.UI.WebControls.Label Label6;
    
    protected System.Web.UI.WebControls.TextBox txtSend_HostName;
    
    protected System.Web.UI.WebControls.Label Label1;
    
    protected System.Web.UI.WebControls.TextBox txtSendPortNumber;
    
    protected System.Web.UI.WebControls.Label Label2;
    
    protected System.Web.UI.WebControls.TextBox txtSendEmailAdd;
    
    protected System.Web.UI.WebControls.Label Label3;
    
    protected System.Web.UI.WebControls.TextBox txtSendEmailPass;
    
    protected System.Web.UI.WebControls.Label Label4;
    
    protected Telerik.Web.UI.RadComboBox cmbSendAuthentication;
    
    protected System.Web.UI.WebControls.Label Label5;
    
    protected Telerik.Web.UI.RadComboBox cmbSendIntractionType;
    
    protected System.Web.UI.WebControls.Label Label7;
    
    protected System.Web.UI.WebControls.Label Label8;
    
    protected System.Web.UI.WebControls.Label Label9;
    
    protected System.Web.UI.WebControls.TextBox txtRecvHostName;
    
    protected System.Web.UI.WebControls.Label Label10;
    
    protected System.Web.UI.WebControls.TextBox txtRecvPortNumber;
    
    protected System.Web.UI.WebControls.Label Label11;
    
    protected System.Web.UI.WebControls.TextBox txtRecvEmailAdd;
    
    protected System.Web.UI.WebControls.Label Label12;
    
    protected System.Web.UI.WebControls.TextBox txtRecvEmailPass;
    
    protected System.Web.UI.WebControls.Label Label13;
    
    protected Telerik.Web.UI.RadComboBox cmbRecvAuthentication;
    
    protected System.Web.UI.WebControls.Label Label14;
    
    protected Telerik.Web.UI.RadComboBox cmbRecvIntractionType;
    
    protected System.Web.UI.WebControls.Label Label15;
    
    protected Telerik.Web.UI.RadComboBox cmbRecvProtocol;

    protected System.Web.Profile.DefaultProfile Profile {
        get {
            return ((System.Web.Profile.DefaultProfile)(this.Context.Profile));
        }
    }

    protected ASP.global_asax ApplicationInstance {
        get {
            return ((ASP.global_asax)(this.Context.ApplicationInstance));
        }
    }

    protected void Page_Load(object sender, System.EventArgs e) {
        // No-cache keeps the browser from serving a stored copy of this settings page, for example
        // after logout.
        Response.Cache.SetCacheability(System.Web.HttpCacheability.NoCache);
        // With no UniqueCode in the session, the user is sent away; passing true ends the
        // response, so nothing below runs for them.
        if ((Session["UniqueCode"] == null)) {
            Response.Redirect("kmg.aspx?ID=war", true);
        }
        // Filling only on the first request stops a postback from overwriting what the user typed
        // before btnTaeed_Click reads the boxes.
        if ((this.Page.IsPostBack == false)) {
            Automation.GlUtils.RegLog("Entrance", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "");
            // Enum.GetNames returns names ordered by value, so item index N matches enum value N
            // only when the enum's values run 0, 1, 2 and so on; the SelectedIndex casts below and
            // in btnTaeed_Click rely on that.
            this.cmbSendAuthentication.DataSource = System.Enum.GetNames(typeof(Automation.eAuthentication));
            this.cmbSendAuthentication.DataBind();
            this.cmbSendIntractionType.DataSource = System.Enum.GetNames(typeof(Automation.eInteractionType));
            this.cmbSendIntractionType.DataBind();
            this.txtSend_HostName.Text = Automation.GlVariables.Send_HostName;
            this.txtSendPortNumber.Text = Automation.GlVariables.Send_Port.ToString();
            this.txtSendEmailAdd.Text = Automation.GlVariables.Send_EmailAddress;
            // The stored password is not sent to the browser; a blank box means "unchanged" when
            // saving.
            this.txtSendEmailPass.Text = string.Empty;
            // Selection has to come after DataBind, since the items must exist before an index can
            // point at one.
            this.cmbSendAuthentication.SelectedIndex = ((int)(Automation.GlVariables.Send_Authentication));
            this.cmbSendIntractionType.SelectedIndex = ((int)(Automation.GlVariables.Send_InteractionType));
            this.cmbRecvAuthentication.DataSource = System.Enum.GetNames(typeof(Automation.eAuthentication));
            this.cmbRecvAuthentication.DataBind();
            this.cmbRecvIntractionType.DataSource = System.Enum.GetNames(typeof(Automation.eInteractionType));
            this.cmbRecvIntractionType.DataBind();
            this.cmbRecvProtocol.DataSource = System.Enum.GetNames(typeof(Automation.eProtocol));
            this.cmbRecvProtocol.DataBind();
            this.txtRecvHostName.Text = Automation.GlVariables.Receive_HostName;
            this.txtRecvPortNumber.Text = Automation.GlVariables.Receive_Port.ToString();
            this.txtRecvEmailAdd.Text = Automation.GlVariables.Receive_EmailAddress;
            this.txtRecvEmailPass.Text = string.Empty;
            this.cmbRecvAuthentication.SelectedIndex = ((int)(Automation.GlVariables.Receive_Authentication));
            this.cmbRecvIntractionType.SelectedIndex = ((int)(Automation.GlVariables.Receive_InteractionType));
            this.cmbRecvProtocol.SelectedIndex = ((int)(Automation.GlVariables.Receive_Protocol));
        }
    }

    protected void btnTaeed_Click(object sender, System.EventArgs e) {
        // Every field of the new settings object is set from the form before Update, so the saved
        // record reflects the whole page rather than only the fields that changed.
        Automation.SystemSetting myUserSetting = new Automation.SystemSetting();
        myUserSetting.Send_HostName = this.txtSend_HostName.Text;
        myUserSetting.Send_Port = Automation.GlUtils.Cnv2Int(this.txtSendPortNumber.Text);
        myUserSetting.Send_EmailAddress = this.txtSendEmailAdd.Text;
        // Default to the password already in GlVariables; it is replaced only if the user typed
        // something. Whitespace-only input counts as blank, but a real entry is stored untrimmed.
        myUserSetting.Send_EmailPassword = Automation.GlVariables.Send_EmailPassword;
        if ((this.txtSendEmailPass.Text.Trim() != string.Empty)) {
            myUserSetting.Send_EmailPassword = this.txtSendEmailPass.Text;
        }
        // The combo index is converted to a byte and cast to the enum, for example index 1 becomes
        // the enum member whose value is 1.
        myUserSetting.Send_Authentication = ((Automation.eAuthentication)(Automation.GlUtils.Cnv2Byte(this.cmbSendAuthentication.SelectedIndex)));
        myUserSetting.Send_InteractionType = ((Automation.eInteractionType)(Automation.GlUtils.Cnv2Byte(this.cmbSendIntractionType.SelectedIndex)));
        myUserSetting.Receive_HostName = this.txtRecvHostName.Text;
        myUserSetting.Receive_Port = Automation.GlUtils.Cnv2Int(this.txtRecvPortNumber.Text);
        myUserSetting.Receive_EmailAddress = this.txtRecvEmailAdd.Text;
        // Same rule as for the send password: an empty or whitespace-only box keeps the current
        // receive password.
        myUserSetting.Receive_EmailPassword = Automation.GlVariables.Receive_EmailPassword;
        if ((this.txtRecvEmailPass.Text.Trim() != string.Empty)) {
            myUserSetting.Receive_EmailPassword = this.txtRecvEmailPass.Text;
        }
        myUserSetting.Receive_Authentication = ((Automation.eAuthentication)(Automation.GlUtils.Cnv2Byte(this.cmbRecvAuthentication.SelectedIndex)));
        myUserSetting.Receive_InteractionType = ((Automation.eInteractionType)(Automation.GlUtils.Cnv2Byte(this.cmbRecvIntractionType.SelectedIndex)));
        myUserSetting.Receive_Protocol = ((Automation.eProtocol)(Automation.GlUtils.Cnv2Byte(this.cmbRecvProtocol.SelectedIndex)));
        // Persists the collected settings; SetSystemSetting below is called only after this write
        // has run.
        myUserSetting.Update();
        Automation.GlVariables.SetSystemSetting();
        // Shows a message on the master page once both the save and the SetSystemSetting call have
        // returned.
        Automation.GlUtils.ShowMsg(this.Master, "توجه", "ثبت شد", 350);
    }
}
