/*
 * Shows a document inside an embedded viewer object and lets the user open files attached to the
 * current output record. On every request, Page_Load turns off caching and rebuilds the upload URL
 * in hdnHttpPost. On the first, non-postback request only, it reads the "ID" query value and
 * splits it on '|'. The second segment picks the "print" or "show" object markup, which is written
 * into Literal1. The attachment button finds the selected id in the attached-files table of the
 * session's Output object and passes that file's name and bytes to GlUtils.OpenFile.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.Profile;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.IO;
using Automation;
using System.Data.SqlClient;
using System.Data;

public class WordContainerCustomShow1 : System.Web.UI.Page, System.Web.SessionState.IRequiresSessionState
{
    protected Label Label10;
    protected TextBox txtSigners;
    protected Label Label4;
    protected TextBox txtGirande;
    protected Label Label5;
    protected TextBox txtGirandeRoo;
    protected Label Label3;
    protected DropDownList cmbPriority;
    protected Label Label6;
    protected TextBox txtSummary;
    protected Label Label8;
    protected TextBox TextBox2;
    protected Label Label9;
    protected HtmlInputFile FilePayvast;
    /// <summary>
    /// Item values are expected to be numeric ids matching FileOutputAttachID in the session's
    /// attached-files table, because the click handler parses them as long.
    /// </summary>
    protected ListBox lstAttach;
    protected ImageButton btnShowAttachedFile;
    protected HtmlGenericControl pnlAttach;
    protected Literal Literal1;
    protected HtmlInputButton btnPrint;
    protected HtmlInputButton btnExit;
    /// <summary>
    /// Filled on every request, postbacks included, with the absolute upload URL for client-side
    /// use.
    /// </summary>
    protected HtmlInputHidden hdnHttpPost;
    protected HtmlInputHidden hdnTmpFolderName;
    protected HtmlInputHidden hdnNewOpen;
    protected HtmlForm form1;

    /// <summary>
    /// Strongly typed view of the request's profile, obtained by casting Context.Profile to
    /// DefaultProfile.
    /// </summary>
    protected DefaultProfile Profile { get { return (DefaultProfile)Context.Profile; } }
    protected ASP.global_asax ApplicationInstance
    {
        get
        {
            return (ASP.global_asax)Context.ApplicationInstance;
        }
    }

    protected void Page_Load(object sender, EventArgs e)
    {
        // No-cache makes the browser fetch the page again rather than reuse a stored copy of the
        // viewer markup.
        Response.Cache.SetCacheability(HttpCacheability.NoCache);

        hdnHttpPost.Value = "http://" + UserSession.WebServerAdd + "/UploadAction.aspx";

        string qString;

        // The viewer markup is built only on the initial request; postbacks such as the attachment
        // click skip this block.
        if (!IsPostBack)
        {
            GlUtils.RegLog("Entrance", Path.GetFileName(Request.Path), "", "", "", "", "");
            if (this.Page.Request.QueryString["ID"] != null)
            {
                qString = this.Page.Request.QueryString["ID"];
                // For ID "42|show", parts becomes {"42", "show"} and parts[1] selects the mode.
                // parts[0] is not read in this method.
                string[] parts = qString.Split('|');

                // The print variant differs from the show variant only in Toolbars, set to 1 here
                // so the viewer shows its toolbars.
                if (parts[1] == "print")
                {
                    string html =
                    @"<object id='OA1'  width='100%' height='100%' classid='CLSID:6BA21C22-53A5-463F-BBE8-5CF7FFA0132B' codebase='officeviewer.ocx'>" +
                    System.Environment.NewLine +

                    @"<param name='_ExtentX' value='6350' />" +
                    System.Environment.NewLine +

                    @" <param name='_ExtentY' value='6350' />" +
                    System.Environment.NewLine +

                    @" <param name='BorderColor' value='-2147483632' />" +
                    System.Environment.NewLine +

                    @" <param name='BackColor' value='-2147483643' />" +
                    System.Environment.NewLine +

                    @" <param name='ForeColor' value='-2147483640' />" +
                    System.Environment.NewLine +

                    @" <param name='TitlebarColor' value='-2147483635' />" +
                    System.Environment.NewLine +

                    @" <param name='TitlebarTextColor' value='-2147483634' />" +
                    System.Environment.NewLine +

                    @" <param name='BorderStyle' value='1' />" +
                    System.Environment.NewLine +

                    @" <param name='Titlebar' value='0' />" +
                    System.Environment.NewLine +

                    @" <param name='Toolbars' value='1' />" +
                    System.Environment.NewLine +

                    @" <param name='LicenseName' value='YOUR_LICENSE_NAME' />" +
                    System.Environment.NewLine +

                    @" <param name='LicenseKey' value='YOUR_LICENSE_KEY' />" +
                    System.Environment.NewLine +

                    @" <param name='Menubar' value='0' />" +
                    System.Environment.NewLine +

                    @" <param name='ActivationPolicy' value='0' />" +
                    System.Environment.NewLine +

                    @" <param name='FrameHookPolicy' value='0' />" +
                    System.Environment.NewLine +

                    @" <param name='MenuAccelerators' value='0' />" +

                    System.Environment.NewLine +
                    @" </object>";

                    // The markup is emitted as raw HTML through the Literal, so the object tag
                    // reaches the browser unencoded.
                    Literal1.Text = html;

                }

                // A separate check rather than an else; a mode other than "print" or "show" leaves
                // Literal1 unchanged.
                if (parts[1] == "show")
                {
                    // Same object and parameters as the print branch except Toolbars, which is 0
                    // so the viewer appears without toolbars.
                    string html =
                    @"<object id='OA1'  width='100%' height='100%' classid='CLSID:6BA21C22-53A5-463F-BBE8-5CF7FFA0132B' codebase='officeviewer.ocx'>" +
                    System.Environment.NewLine +

                    @"<param name='_ExtentX' value='6350' />" +
                    System.Environment.NewLine +

                    @" <param name='_ExtentY' value='6350' />" +
                    System.Environment.NewLine +

                    @" <param name='BorderColor' value='-2147483632' />" +
                    System.Environment.NewLine +

                    @" <param name='BackColor' value='-2147483643' />" +
                    System.Environment.NewLine +

                    @" <param name='ForeColor' value='-2147483640' />" +
                    System.Environment.NewLine +

                    @" <param name='TitlebarColor' value='-2147483635' />" +
                    System.Environment.NewLine +

                    @" <param name='TitlebarTextColor' value='-2147483634' />" +
                    System.Environment.NewLine +

                    @" <param name='BorderStyle' value='1' />" +
                    System.Environment.NewLine +

                    @" <param name='Titlebar' value='0' />" +
                    System.Environment.NewLine +

                    @" <param name='Toolbars' value='0' />" +
                    System.Environment.NewLine +

                    @" <param name='LicenseName' value='YOUR_LICENSE_NAME' />" +
                    System.Environment.NewLine +

                    @" <param name='LicenseKey' value='YOUR_LICENSE_KEY' />" +
                    System.Environment.NewLine +

                    @" <param name='Menubar' value='0' />" +
                    System.Environment.NewLine +

                    @" <param name='ActivationPolicy' value='0' />" +
                    System.Environment.NewLine +

                    @" <param name='FrameHookPolicy' value='0' />" +
                    System.Environment.NewLine +

                    @" <param name='MenuAccelerators' value='0' />" +

                    System.Environment.NewLine +
                    @" </object>";

                    Literal1.Text = html;

                }
            }
        }
    }
    /// <summary>
    /// Logs the click, then opens the attachment selected in lstAttach using the data already held
    /// in the session's Output object.
    /// </summary>
    protected void btnShowAttachedFile_Click(object sender, ImageClickEventArgs e)
    {
        GlUtils.RegLog("btnShowAttachedFile_Click", Path.GetFileName(Request.Path), "", "", "", "", "");

        long attachId;
        // An empty selection or a non-numeric value makes the handler do nothing after logging.
        if (lstAttach.SelectedValue != string.Empty && long.TryParse(lstAttach.SelectedValue, out attachId))
        {
            Output outObj = UserSession.outputObj;
            // The parsed id is formatted into a DataTable filter; id 17 gives "FileOutputAttachID
            // = 17". Only the first matching row is read below.
            DataRow[] row = outObj.OutAttachedFiles.dtOutAttachedFiles.Select(string.Format("FileOutputAttachID = {0}",
                                           attachId));
            string fName = row[0]["AttachedFileName"].ToString();
            // The AttachedFile column holds the file content as a byte array, which is cast
            // directly.
            Byte[] fCont = (Byte[])row[0]["AttachedFile"];
            // Hands the stored file name and its bytes to GlUtils.OpenFile, which works from that
            // name and content.
            GlUtils.OpenFile(fName , fCont);

        }
    }
}
