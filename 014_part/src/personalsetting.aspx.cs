/*
 * Lets the signed-in user choose a replacement user: the first load lists active users and
 * preselects the stored choice, and the button saves the selection.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Web.SessionState;
using Automation;
using Telerik.Web.UI;

public class PersonalSetting : System.Web.UI.Page, IRequiresSessionState
{
    protected Button btnTaeed;
    protected RadComboBox DrpDnReplacement;

    protected void Page_Load(object sender, EventArgs e)
    {
        // Only on the first request, so postbacks keep the user's pick instead of rebinding and
        // resetting it.
        if (!IsPostBack)
        {
            GlUtils.RegLog("Entrance", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "");
            DrpDnReplacement.DataSource = j_Karbar.GetDatatable_Active(true);
            DrpDnReplacement.DataTextField = "full_name";
            DrpDnReplacement.DataValueField = "Code";
            DrpDnReplacement.DataBind();
            // Runs after DataBind so the stored value matches an item already in the list.
            LoadSetting();
        }
    }
  
    private void LoadSetting()
    {
        int replacementCode = j_Karbar.GeMyReplacementUserCode();
        // Zero or less leaves the combo on its default item.
        if (replacementCode > 0)
            DrpDnReplacement.SelectedValue = replacementCode.ToString();

    }


    protected void btnTaeed_Click(object sender, EventArgs e)
    {
        j_Karbar karbar = new j_Karbar(GlUtils.Cnv2Int(UserInfo.Code));
        // Item values are user Codes, so this stores the chosen user's Code.
        karbar.ReplacementCode = GlUtils.Cnv2Int(DrpDnReplacement.SelectedItem.Value);
        karbar.Update(UserSession.ConnStr);
        GlUtils.ShowMsg(Master, "توجه", "ثبت شد", 350);
    }

}
