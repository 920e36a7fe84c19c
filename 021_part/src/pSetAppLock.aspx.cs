/*
 * Registration page: each load fills txtShenase from temp.GetVolumeSerial("C"), and the button
 * accepts the serial only if it equals temp.encryptpass of that value. On a match
 * AppKeyControl.SetDll decides success, which sets Application["Registred"] and redirects to
 * pLogin.aspx.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

public partial class pSetAppLock : System.Web.UI.Page, System.Web.SessionState.IRequiresSessionState
{
    protected System.Web.Profile.DefaultProfile Profile
    { get { return (System.Web.Profile.DefaultProfile)Context.Profile; } }
    protected ASP.global_asax ApplicationInstance
    { get { return (ASP.global_asax)Context.ApplicationInstance; } }

    static GetInfo temp;
    protected void Page_Load(object sender, EventArgs e)
    {
        if (!IsPostBack) Automation.GlUtils.RegLog("Entrance", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "");
        // Reassigned on every request, postbacks included, because Page_Load runs before
        // btnOk_Click, so the handler uses the instance from that same request.
        temp = new GetInfo();
        txtShenase.Text = temp.GetVolumeSerial("C");
    }
    protected void btnOk_Click(object sender, EventArgs e)
    {
        if (txtSerial.Text == string.Empty)
        {
            lblMessage.Text = "شماره سریال صحیح نیست.";
            return;
        }

        // Both sides are lowercased, so letter case is ignored.
        if (temp.encryptpass(txtShenase.Text).ToLower() == txtSerial.Text.ToLower())
        {
            string ret = AppKeyControl.SetDll(txtShenase.Text);
            // An empty string means success, and any other returned text is shown as the error.
            if (ret == string.Empty)
            {
                Application["Registred"] = true;
                lblMessage.Text = "ثبت نرم افزار با موفقیت انجام شد.";
                Response.Redirect("pLogin.aspx");
            }
            else lblMessage.Text = ret;
        }
        else
        {
            lblMessage.Text = "سریال وارد شده صحیح نمی باشد.";
        }
    }
}
