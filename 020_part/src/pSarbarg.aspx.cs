/*
 * Manages the stored document templates: it lists them, loads one for editing, starts new ones
 * from .docx files on the server or from a document built in code, and saves or deletes them.
 * Editing state is carried across postbacks in two session values: UserSession.tmpObject holds the
 * DocTemplate being edited, and UserSession.uploadAction1DocByteArray holds its document bytes.
 * Every handler that starts editing sets both values and registers a startup script that opens
 * WordContainer.aspx in a modal window. SaveTemplate later reads both values back, writes the
 * template to the database and then clears them.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Linq;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using Telerik.Web.UI;
using System.IO;
using System.Web.SessionState;
using Automation;
using GemBox.Document;

public class pSarbarg : System.Web.UI.Page, IRequiresSessionState
{
    protected TextBox txtDscr;
    protected ListBox lstSarbarg;
    protected RadButton btnNewSarbarg;
    protected RadButton btnNewECE;
    protected RadButton btnNewEceA5;
    protected RadButton btnSave;
    protected RadButton btnDel;
    protected RadButton Change2Docx;
    protected TextBox txtUpdateTag;
    protected HyperLink HyperOpenWord;
    protected HtmlInputHidden NameMachine;

    private string MyMsg;

    protected System.Web.Profile.DefaultProfile Profile
    {
        get { return (System.Web.Profile.DefaultProfile)Context.Profile; }
    }
    protected ASP.global_asax ApplicationInstance
    {
        get { return (ASP.global_asax)Context.ApplicationInstance; }
    }

    protected void Page_Load(object sender, EventArgs e)
    {
        // Passing true ends the response, so no later code runs for a user without a code.
        if (UserInfo.Code == null) Response.Redirect("plogin.aspx?ID=20", true); 
        string sessionID = System.Web.HttpContext.Current.Session.SessionID ;

        // The one-argument Redirect also ends the response, so only users whose AccessLimit
        // contains "L" get past this line.
        if( !UserInfo.AccessLimit.Contains("L")) Response.Redirect("pMainPanel.aspx?ID=2");
        Response.Cache.SetCacheability(HttpCacheability.NoCache);
        try
        {
            // This runs on the first load only. It drops any template left in the session by
            // earlier editing, so a save cannot pick up a stale object.
            if (!IsPostBack)
            {
                GlUtils.RegLog("Entrance", Path.GetFileName(Request.Path), "", "", "", "", "");
                UserSession.tmpObject = null; 
                FillGrid();
            }
        }
        catch (Exception)
        {
        }

    }

    /// <summary>
    /// Binds the list to the rows from DocTemplate.GetDataTable. Each row shows its "dscr" column
    /// and uses its "SERIAL" value as the item value, which the select and delete handlers convert
    /// to an int. The connection is closed when the using block ends.
    /// </summary>
    private void FillGrid()
    {
        using (SqlConnection conn1 = new SqlConnection(UserSession.ConnStr))
        {
            conn1.Open();
            lstSarbarg.DataSource = DocTemplate.GetDataTable(conn1, false, 15);
            lstSarbarg.DataTextField = "dscr";
            lstSarbarg.DataValueField = "SERIAL";
            lstSarbarg.DataBind();
        }
    }

    protected void btnSave_Click(object sender, EventArgs e)
    {
        SaveTemplate();
    }


    /// <summary>
    /// This needs a DocTemplate already placed in UserSession.tmpObject by one of the handlers that
    /// start editing. If there is none, the first assignment throws inside the try, and the
    /// exception text is shown.
    /// </summary>
    private void SaveTemplate()
    {
        DocTemplate tTemplate = (DocTemplate)UserSession.tmpObject;
        try
        {
            // The description always comes from the textbox at save time, so any value set when
            // editing began is overwritten here.
            tTemplate.Dscr = txtDscr.Text;
            // Paper is taken from the session byte array, not from the template object. The bytes
            // held in that array at save time are what get stored.
            tTemplate.Paper = UserSession.uploadAction1DocByteArray;

            // A Serial of 0 makes this an insert; any other value updates the existing row. For
            // example, a template loaded from the list with SERIAL 7 takes the Update path.
            if (tTemplate.Serial == 0)
            {
                MyMsg = tTemplate.Insert(UserSession.ConnStr);
            }
            else
            {
                MyMsg = tTemplate.Update(UserSession.ConnStr);
            }

            FillGrid();

            // Both session values are cleared only after a successful save. A failed save leaves
            // them in place, so it can be retried.
            UserSession.tmpObject = null;
            UserSession.uploadAction1DocByteArray = null;
        }
        catch (Exception ex)
        {
            GlUtils.ShowMsg(Master, "خطا", ex.Message, 350);
        }
        // This notice is shown whether or not the save threw, after any error message.
        GlUtils.ShowMsg(Master, "توجه", MyMsg, 350);
    }

    /// <summary>
    /// Loads the chosen template by its serial and copies it, and its bytes, into the session. Then
    /// it fills in the description and opens the editor window.
    /// </summary>
    protected void lstSarbarg_SelectedIndexChanged(object sender, EventArgs e)
    {
        DocTemplate tTemplate = new DocTemplate(
            GlUtils.Cnv2Int(lstSarbarg.SelectedValue), UserSession.ConnStr);
        UserSession.tmpObject = tTemplate;
        txtDscr.Text = tTemplate.Dscr;
        UserSession.uploadAction1DocByteArray = tTemplate.Paper; 
        ClientScript.RegisterStartupScript(GetType(), "modal", 
            GlUtils.GetWinModalScript("WordContainer.aspx", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), false);
        txtUpdateTag.Text = "1"; 
    }


    /// <summary>
    /// Does nothing when no item is selected. Otherwise it deletes by the item's serial value,
    /// reloads the list and shows the message that Delete returns.
    /// </summary>
    protected void btnDel_Click(object sender, EventArgs e)
    {
        if (lstSarbarg.SelectedItem == null) return;
        MyMsg= DocTemplate.Delete( GlUtils.Cnv2Int(lstSarbarg.SelectedItem.Value));
        FillGrid();
        GlUtils.ShowMsg(Master, "توجه", MyMsg, 350);
    }

    /// <summary>
    /// Starts a new template from the file sarbarg-ece.docx under the server path. The file's bytes
    /// go into both the template and the session array that SaveTemplate reads.
    /// </summary>
    protected void btnNewECE_Click(object sender, EventArgs e)
    {
        DocTemplate tTemplate = new DocTemplate();
        tTemplate.Dscr = txtDscr.Text;
        tTemplate.Paper = GlUtils.CnvFileToByteArray(GlVariables.ServerPath + "\\sarbarg-ece.docx");
        UserSession.tmpObject = tTemplate; 
        UserSession.uploadAction1DocByteArray = tTemplate.Paper; 
        ClientScript.RegisterStartupScript(GetType(), "modal",
            GlUtils.GetWinModalScript("WordContainer.aspx", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), false);
    }

    /// <summary>
    /// Same flow as the handler above, but it starts from the file sarbarg-ece-A5.docx.
    /// </summary>
    protected void btnNewEceA5_Click(object sender, EventArgs e)
    {
        DocTemplate tTemplate = new DocTemplate();
        tTemplate.Dscr = txtDscr.Text;
        tTemplate.Paper = GlUtils.CnvFileToByteArray(GlVariables.ServerPath + "\\sarbarg-ece-A5.docx");
        UserSession.tmpObject = tTemplate;
        UserSession.uploadAction1DocByteArray = tTemplate.Paper;
        ClientScript.RegisterStartupScript(GetType(), "modal",
            GlUtils.GetWinModalScript("WordContainer.aspx", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), false);
    }

    /// <summary>
    /// A description must be entered before any document is built. The local MyMsg hides the field
    /// of the same name.
    /// </summary>
    protected void btnNewSarbarg_Click(object sender, EventArgs e)
    {
        String MyMsg;
        if (String.IsNullOrEmpty(txtDscr.Text))
        {
            MyMsg = "عنوان سربرگ مشخص نشده";
            GlUtils.ShowMsg(Master, "توجه", MyMsg, 350);
        }
        else
        {
            try
            {
                byte[] tDocumentByteArray;
                // Builds a single-section document. Its default header holds two placeholder
                // paragraphs, and its body is a fixed order of placeholder runs and empty spacer
                // paragraphs, each with its own alignment.
                var document = new DocumentModel();

                Section section = new Section(document);
                document.Sections.Add(section);

                HeaderFooter header = new HeaderFooter(document, HeaderFooterType.HeaderDefault);
                section.HeadersFooters.Add(header);
                var par = new Paragraph(document);
                par.Inlines.Add(new Run(document, "@Shomare"));
                par.ParagraphFormat.Alignment = HorizontalAlignment.Left;
                header.Blocks.Add(par);

                par = new Paragraph(document);
                par.Inlines.Add(new Run(document, "@Tarikh"));
                header.Blocks.Add(par);

                par = new Paragraph(document);
                par.ParagraphFormat.Alignment = HorizontalAlignment.Center;
                section.Blocks.Add(par);
 
                par = new Paragraph(document);
                par.Inlines.Add(new Run(document, "@Onvan"));
                par.ParagraphFormat.Alignment = HorizontalAlignment.Center;
                section.Blocks.Add(par);

                par = new Paragraph(document);
                par.ParagraphFormat.Alignment = HorizontalAlignment.Center;
                section.Blocks.Add(par);

                par = new Paragraph(document);
                section.Blocks.Add(par);

                par = new Paragraph(document);
                par.Inlines.Add(new Run(document, "@Girande"));
                par.ParagraphFormat.Alignment = HorizontalAlignment.Right;
                section.Blocks.Add(par);

                par = new Paragraph(document);
                par.Inlines.Add(new Run(document, "@MatnS"));
                par.ParagraphFormat.Alignment = HorizontalAlignment.Right;
                section.Blocks.Add(par);

                // Adds three empty right-aligned paragraphs between the @MatnS and @MatnE
                // placeholders.
                for (int x = 0; x < 3; x++)
                {
                    par = new Paragraph(document);
                    par.ParagraphFormat.Alignment = HorizontalAlignment.Right;
                    section.Blocks.Add(par);
                }

                par = new Paragraph(document);
                par.Inlines.Add(new Run(document, "@MatnE"));
                par.ParagraphFormat.Alignment = HorizontalAlignment.Right;
                section.Blocks.Add(par); 
                
                par = new Paragraph(document);
                par.ParagraphFormat.Alignment = HorizontalAlignment.Right;
                section.Blocks.Add(par);

                par = new Paragraph(document);
                par.Inlines.Add(new Run(document, "@Emza"));
                par.ParagraphFormat.Alignment = HorizontalAlignment.Left;
                section.Blocks.Add(par);

                par = new Paragraph(document);
                par.Inlines.Add(new Run(document, "@Roonevesht"));
                par.ParagraphFormat.Alignment = HorizontalAlignment.Right;
                section.Blocks.Add(par);


                // Saves the document as DOCX into memory; ToArray returns a copy of the stream's
                // contents. These bytes then go down the same session path as a template loaded
                // from a file.
                using (var ms = new MemoryStream())
                {
                    document.Save(ms, new DocxSaveOptions());
                    tDocumentByteArray = ms.ToArray();
                }
                DocTemplate tTemplate = new DocTemplate();
                tTemplate.Dscr = txtDscr.Text;
                tTemplate.Paper = tDocumentByteArray;
                UserSession.tmpObject = tTemplate;
                UserSession.uploadAction1DocByteArray = tTemplate.Paper;
                ClientScript.RegisterStartupScript(GetType(), "modal",
                    GlUtils.GetWinModalScript("WordContainer.aspx", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), false);
            }
            catch (Exception ex)
            {
                // Any failure while building or saving is shown with an empty title. In that case
                // the session state is left unchanged.
                GlUtils.ShowMsg(Master, "", ex.Message, 350);
            }
        }
    }

 }
