/*
 * Lets the signed-in user change their password. The first load is logged, and the old-password
 * box gets focus on every request. On submit, the old password is checked against
 * UserInfo.Password and the new one against its repeat, then it is saved through the session's
 * user record.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.IO;
using Automation;


public class ChangeUserPass : System.Web.UI.Page
{
    protected Button btnTaeed;
    protected TextBox txtOldPass;
    protected TextBox txtNewPass;
    protected TextBox txtReNewPass;

    protected void Page_Load(object sender, EventArgs e)
    {
        if (!IsPostBack)
            GlUtils.RegLog("Entrance", Path.GetFileName(Request.Path), "", "", "", "", "");
        txtOldPass.Focus();
    }
    protected void btnTaeed_Click(object sender, EventArgs e)
    {
        // Checks run in order, so a wrong old password is reported before any mismatch between the
        // new entries.
        if (txtOldPass.Text != UserInfo.Password)
            GlUtils.ShowMsg(Master, "توجه", "رمز تايب شده با رمز قبلي متفاوت است", 350);
        else if (txtNewPass.Text != txtReNewPass.Text)
            GlUtils.ShowMsg(Master, "توجه", "رمز تايب شده با تكرار آن متفاوت است", 350);
        else
        {
            // Changes the session's user object in place, so it holds the new password even if
            // Update below fails.
            j_Karbar karbar = (j_Karbar)UserSession.Karbar;
            karbar.Password = txtNewPass.Text;
            string strErr = karbar.Update(UserSession.ConnStr);
            // Only an empty string from Update counts as success, and only then is
            // UserInfo.Password synced for the next old-password check.
            if (strErr == String.Empty)
            {
                UserInfo.Password = karbar.Password;
                GlUtils.ShowMsg(Master, "توجه", "رمز موردنظر با موفقیت تغییر و ثبت شد", 350);
            }
        }
    }    
}
