/*
 * Backs a page that shows one outgoing letter, kept in UserSession.outputObj, in an embedded
 * document viewer and lets the user edit, sign, return, re-assign and manage its attachments. The
 * first GET builds the viewer markup and fills the side panels. Edited document bytes come back as
 * a separate post flagged with EDA_GETSTREAMDATA=EDA_YES; they are validated and then saved
 * through SaveToDB. Each button handler that writes to the database opens its own SqlConnection
 * and transaction, checks that the current user is still a signer, and then either commits or
 * rolls back. Results reach the client through UserSession.tmpMsg, startup scripts and the hidden
 * fields hdnNewOpen and hdnClosePage, while UserSession.uploadAction1DocByteArray holds the
 * working copy of the document between requests.
 */
#pragma warning disable 1591

using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Threading;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using Automation;

/// <summary>
/// WordContainerCustom class.
/// </summary>
public class WordContainerCustom : System.Web.UI.Page, System.Web.SessionState.IRequiresSessionState {
    
    /// <summary>
    /// Gets the Profile to be used in the page.
    /// </summary>
    /// <value>The profile.</value>
    new protected System.Web.Profile.DefaultProfile Profile => ((System.Web.Profile.DefaultProfile)(this.Context.Profile));
    
    /// <summary>
    /// Gets the ApplicationInstance to be used in the page.
    /// </summary>
    /// <value>The ApplicationInstance.</value>
    new protected global::ASP.global_asax ApplicationInstance => ((global::ASP.global_asax)(this.Context.ApplicationInstance));
    
    /// <summary>
    /// Head1 control.
    /// </summary>
    protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
    
    /// <summary>
    /// RadScriptManager1 control.
    /// </summary>
    protected global::Telerik.Web.UI.RadScriptManager RadScriptManager1;
    
    /// <summary>
    /// btnShowPayroAtfiList control.
    /// </summary>
    protected global::System.Web.UI.WebControls.Button btnShowPayroAtfiList;
    
    /// <summary>
    /// lstAtPay control.
    /// </summary>
    protected global::System.Web.UI.WebControls.ListBox lstAtPay;
    
    /// <summary>
    /// btnShowPayroAtfi control.
    /// </summary>
    protected global::System.Web.UI.WebControls.ImageButton btnShowPayroAtfi;
    
    /// <summary>
    /// divAtPayList control.
    /// </summary>
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl divAtPayList;
    
    /// <summary>
    /// Label10 control.
    /// </summary>
    protected global::System.Web.UI.WebControls.Label Label10;
    
    /// <summary>
    /// txtSigners control.
    /// </summary>
    protected global::System.Web.UI.WebControls.TextBox txtSigners;
    
    /// <summary>
    /// Label4 control.
    /// </summary>
    protected global::System.Web.UI.WebControls.Label Label4;
    
    /// <summary>
    /// txtGirande control.
    /// </summary>
    protected global::System.Web.UI.WebControls.TextBox txtGirande;
    
    /// <summary>
    /// Label5 control.
    /// </summary>
    protected global::System.Web.UI.WebControls.Label Label5;
    
    /// <summary>
    /// txtGirandeRoo control.
    /// </summary>
    protected global::System.Web.UI.WebControls.TextBox txtGirandeRoo;
    
    /// <summary>
    /// Label3 control.
    /// </summary>
    protected global::System.Web.UI.WebControls.Label Label3;
    
    /// <summary>
    /// cmbPriority control.
    /// </summary>
    protected global::System.Web.UI.WebControls.DropDownList cmbPriority;
    
    /// <summary>
    /// Label6 control.
    /// </summary>
    protected global::System.Web.UI.WebControls.Label Label6;
    
    /// <summary>
    /// txtSummary control.
    /// </summary>
    protected global::System.Web.UI.WebControls.TextBox txtSummary;
    
    /// <summary>
    /// Label8 control.
    /// </summary>
    protected global::System.Web.UI.WebControls.Label Label8;
    
    /// <summary>
    /// TextBox2 control.
    /// </summary>
    protected global::System.Web.UI.WebControls.TextBox TextBox2;
    
    /// <summary>
    /// Label9 control.
    /// </summary>
    protected global::System.Web.UI.WebControls.Label Label9;
    
    /// <summary>
    /// FilePayvast control.
    /// </summary>
    protected global::System.Web.UI.HtmlControls.HtmlInputFile FilePayvast;
    
    /// <summary>
    /// lstAttach control.
    /// </summary>
    protected global::System.Web.UI.WebControls.ListBox lstAttach;
    
    /// <summary>
    /// btnShowAttachedFile control.
    /// </summary>
    protected global::System.Web.UI.WebControls.ImageButton btnShowAttachedFile;
    
    /// <summary>
    /// btnAttach control.
    /// </summary>
    protected global::System.Web.UI.WebControls.Button btnAttach;
    
    /// <summary>
    /// btnDel control.
    /// </summary>
    protected global::System.Web.UI.WebControls.Button btnDel;
    
    /// <summary>
    /// pnlAttach control.
    /// </summary>
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlAttach;
    
    /// <summary>
    /// Literal1 control.
    /// </summary>
    protected global::System.Web.UI.WebControls.Literal Literal1;
    
    /// <summary>
    /// btnChange control.
    /// </summary>
    protected global::System.Web.UI.HtmlControls.HtmlInputButton btnChange;
    
    /// <summary>
    /// btnSave control.
    /// </summary>
    protected global::System.Web.UI.HtmlControls.HtmlInputButton btnSave;
    
    /// <summary>
    /// btnPreview control.
    /// </summary>
    protected global::System.Web.UI.HtmlControls.HtmlInputButton btnPreview;
    
    /// <summary>
    /// btnShowLetterLog control.
    /// </summary>
    protected global::System.Web.UI.HtmlControls.HtmlInputButton btnShowLetterLog;
    
    /// <summary>
    /// txtSharheErja control.
    /// </summary>
    protected global::System.Web.UI.HtmlControls.HtmlTextArea txtSharheErja;
    
    /// <summary>
    /// btnShowSignPanel control.
    /// </summary>
    protected global::System.Web.UI.HtmlControls.HtmlInputButton btnShowSignPanel;
    
    /// <summary>
    /// Img control.
    /// </summary>
    protected global::System.Web.UI.HtmlControls.HtmlImage Img;
    
    /// <summary>
    /// Label2 control.
    /// </summary>
    protected global::System.Web.UI.WebControls.Label Label2;
    
    /// <summary>
    /// Label27 control.
    /// </summary>
    protected global::System.Web.UI.WebControls.Label Label27;
    
    /// <summary>
    /// btnSign control.
    /// </summary>
    protected global::System.Web.UI.WebControls.Button btnSign;
    
    /// <summary>
    /// pnlEmza control.
    /// </summary>
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlEmza;
    
    /// <summary>
    /// btnBargasht control.
    /// </summary>
    protected global::System.Web.UI.HtmlControls.HtmlInputButton btnBargasht;
    
    /// <summary>
    /// txtOrder control.
    /// </summary>
    protected global::System.Web.UI.WebControls.TextBox txtOrder;
    
    /// <summary>
    /// Label13 control.
    /// </summary>
    protected global::System.Web.UI.WebControls.Label Label13;
    
    /// <summary>
    /// Label1 control.
    /// </summary>
    protected global::System.Web.UI.WebControls.Label Label1;
    
    /// <summary>
    /// cmdReciver control.
    /// </summary>
    protected global::System.Web.UI.WebControls.ListBox cmdReciver;
    
    /// <summary>
    /// btnReturn control.
    /// </summary>
    protected global::System.Web.UI.WebControls.Button btnReturn;
    
    /// <summary>
    /// btnChngPosition control.
    /// </summary>
    protected global::System.Web.UI.HtmlControls.HtmlInputButton btnChngPosition;
    
    /// <summary>
    /// btnSetNewPosition control.
    /// </summary>
    protected global::System.Web.UI.WebControls.Button btnSetNewPosition;
    
    /// <summary>
    /// txtCurrenPosition control.
    /// </summary>
    protected global::System.Web.UI.WebControls.TextBox txtCurrenPosition;
    
    /// <summary>
    /// cmbNewPosition control.
    /// </summary>
    protected global::System.Web.UI.WebControls.DropDownList cmbNewPosition;
    
    /// <summary>
    /// btnExit control.
    /// </summary>
    protected global::System.Web.UI.HtmlControls.HtmlInputButton btnExit;
    
    /// <summary>
    /// hdnHttpPost control.
    /// </summary>
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden hdnHttpPost;
    
    /// <summary>
    /// hdnHttpPost1 control.
    /// </summary>
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden hdnHttpPost1;
    
    /// <summary>
    /// hdnTmpFolderName control.
    /// </summary>
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden hdnTmpFolderName;
    
    /// <summary>
    /// hdnNewOpen control.
    /// </summary>
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden hdnNewOpen;
    
    /// <summary>
    /// hdnClosePage control.
    /// </summary>
    protected global::System.Web.UI.HtmlControls.HtmlInputHidden hdnClosePage;
    
    /// <summary>
    /// form1 control.
    /// </summary>
    protected global::System.Web.UI.HtmlControls.HtmlForm form1;

    /// <summary>
    /// Runs on every request, including the document upload posts, so everything before the first
    /// branch applies to all of them. The order matters: the session check comes first because
    /// every later step dereferences UserSession.outputObj.
    /// </summary>
    protected void Page_Load(object sender, EventArgs e)
    {
        // Without a letter in session there is nothing to show. Response.Redirect with a single
        // argument ends the response, so the code below is not reached in that case.
        if (UserSession.outputObj == null)
        {
            btnSave.Disabled = true;
            btnPreview.Disabled = true;
            btnAttach.Enabled = false;
            btnBargasht.Disabled = true;
            btnChange.Disabled = true;
            btnDel.Enabled = false;
            btnSign.Enabled = false;
            Response.Redirect("pOutputCartable.aspx");
        }
        // Change rights depend only on whether UserInfo.AccessLimit contains "Y". ShowOutpLetter
        // applies the same test again when it re-enables the button for Docx letters.
        if (!UserInfo.AccessLimit.Contains("Y"))
            btnChange.Disabled = true;
        // The handlers are attached here because server click events are raised after Load. Wiring
        // them on every request makes the postback handlers fire.
        btnChange.ServerClick += btnChange_ServerClick;
        btnPreview.ServerClick += btnPreview_ServerClick;
        // Marks the response as non-cacheable so each open or refresh fetches the current letter
        // state.
        Response.Cache.SetCacheability(HttpCacheability.NoCache);
        // Cleared on every request. Each path below that needs the viewer to reload sets it back
        // to "1".
        hdnNewOpen.Value = string.Empty;
        // Absolute http URLs built from UserSession.WebServerAdd, handed to client script as post
        // targets for the upload page and for this page.
        hdnHttpPost.Value = "http://" + UserSession.WebServerAdd + "/UploadAction.aspx";
        hdnHttpPost1.Value = "http://" + UserSession.WebServerAdd + "/WordContainerCustom.aspx";
        string message = string.Empty;
        Output output = UserSession.outputObj;

        // This flag marks a post whose first uploaded file is the edited document, as opposed to a
        // normal control postback. Such a request skips the first-load block below.
        if (Request.Params["EDA_GETSTREAMDATA"] == "EDA_YES")
        {
            if (Request.Files.Count > 0)
            {
                try
                {
                    // Reads the whole uploaded stream into a buffer sized to its length. The cast
                    // to int limits the handled size to int.MaxValue bytes.
                    byte[] data = new byte[Request.Files[0].InputStream.Length];
                    Request.Files[0].InputStream.Read(data, 0, (int)Request.Files[0].InputStream.Length);
                    // DocxIsValid signals acceptance with an empty string; any other text counts
                    // as a rejection.
                    string validation = OpenXmlGemBox.DocxIsValid(data, eMatnType.Docx);
                    if (validation == string.Empty)
                    {
                        // The bytes go into session before the save because SaveToDB reads them
                        // from UserSession rather than taking a parameter.
                        UserSession.uploadAction1DocByteArray = data;
                        message = SaveToDB();
                    }
                    else
                    {
                        // Clears the working copy so that a rejected document cannot later be
                        // previewed or saved, then logs and shows a message and stops processing
                        // this request.
                        UserSession.uploadAction1DocByteArray = null;
                        GlUtils.RegLog(message, Path.GetFileName(Request.Path) + " / Line : 85", string.Empty, output.SHOM_SABT, output.TYPE_CODE.ToString(), output.TYPE_DATE, output.TYPE_TIME);
                        GlUtils.ShowMsg(Master, "توجه", "خطای متن نامعتبر", 350);
                        return;
                    }
                }
                catch (Exception)
                {
                    // Any exception from reading, validating or saving ends here. The working copy
                    // is dropped and UserSession.MatnError is set to a fixed marker text.
                    UserSession.uploadAction1DocByteArray = null;
                    UserSession.MatnError = "uploadAction1DocByteArrayIsNull";
                    GlUtils.RegLog("uploadAction1DocByteArrayIsNull", Path.GetFileName(Request.Path) + " / Line : 98", string.Empty, output.SHOM_SABT, output.TYPE_CODE.ToString(), output.TYPE_DATE, output.TYPE_TIME);
                }
            }
            else
            {
                // The upload flag arrived without a file. The same error state is recorded and a
                // timed message is registered as a startup script.
                UserSession.uploadAction1DocByteArray = null;
                UserSession.MatnError = "uploadAction1DocByteArrayIsNull";
                GlUtils.RegLog("uploadAction1DocByteArrayIsNull", Path.GetFileName(Request.Path) + " / Line : 109", string.Empty, output.SHOM_SABT, output.TYPE_CODE.ToString(), output.TYPE_DATE, output.TYPE_TIME);
                ScriptManager.RegisterStartupScript(Page, typeof(Page), "", GlUtils.GetMsgReadyToShow("خطا -> ذخیره نشد، هیچ فایلی باز نیست", 5000), false);
            }
        }

        // First plain GET only: logs the entrance, sets ViewState["mainDoc"], asks the client to
        // load the viewer, and keeps Save and Preview off until something changes.
        if (!Page.IsPostBack && Request.Params["EDA_GETSTREAMDATA"] != "EDA_YES")
        {
            GlUtils.RegLog("Entrance", Path.GetFileName(Request.Path), string.Empty, output.SHOM_SABT, output.TYPE_CODE.ToString(), output.TYPE_DATE, output.TYPE_TIME);
            ViewState["mainDoc"] = true;
            hdnNewOpen.Value = "1";
            btnSave.Disabled = true;
            btnPreview.Disabled = true;
            if (Page.Request.QueryString["ID"] != null)
            {
                // The ID query value has the form "encrypted mode|name". The first part is
                // decrypted to choose the viewer mode. The second is kept in hdnTmpFolderName,
                // which FillOtherInfo compares against "pOutputCartable" and "SearchTypeResult".
                string[] parts = Page.Request.QueryString["ID"].Split('|');
                string mode = Cryptographer.Decrypt(parts[0], "315");
                hdnTmpFolderName.Value = parts[1];
                string viewerHtml = string.Empty;
                // In "change" mode the viewer gets toolbars ("1"). In "view" mode the editing
                // buttons are hidden and the viewer has none ("0"). Any other mode leaves
                // viewerHtml empty, so no viewer is rendered, yet the letter panels are still
                // filled.
                if (mode == "change")
                {
                    viewerHtml = GetOfficeViewerObject("1");
                }
                else if (mode == "view")
                {
                    btnChange.Visible = false;
                    btnPreview.Visible = false;
                    btnSave.Visible = false;
                    btnShowSignPanel.Visible = false;
                    viewerHtml = GetOfficeViewerObject("0");
                }
                Literal1.Text = viewerHtml;
                ShowOutpLetter(UserSession.outputObj);
            }
        }
    }

    /// <summary>
    /// Returns the HTML object tag for the embedded viewer control, one line per parameter. Only
    /// the Toolbars parameter varies between calls, taking the given toolbars string.
    /// </summary>
    private static string GetOfficeViewerObject(string toolbars)
    {
        return string.Join(Environment.NewLine, new[]
        {
            "<object id='OA1'  width='100%' height='100%' classid='CLSID:6BA21C22-53A5-463F-BBE8-5CF7FFA0132B' codebase='officeviewer.ocx'>",
            "<param name='_ExtentX' value='6350' />",
            " <param name='_ExtentY' value='6350' />",
            " <param name='BorderColor' value='-2147483632' />",
            " <param name='BackColor' value='-2147483643' />",
            " <param name='ForeColor' value='-2147483640' />",
            " <param name='TitlebarColor' value='-2147483635' />",
            " <param name='TitlebarTextColor' value='-2147483634' />",
            " <param name='BorderStyle' value='1' />",
            " <param name='Titlebar' value='0' />",
            " <param name='Toolbars' value='" + toolbars + "' />",
            " <param name='LicenseName' value='LICENSE_NAME_PLACEHOLDER' />",
            " <param name='LicenseKey' value='LICENSE_KEY_PLACEHOLDER' />",
            " <param name='Menubar' value='0' />",
            " <param name='ActivationPolicy' value='0' />",
            " <param name='FrameHookPolicy' value='0' />",
            " <param name='MenuAccelerators' value='0' />",
            " </object>"
        });
    }

    /// <summary>
    /// Starts an edit. The stored document bytes become the session working copy and Save is
    /// enabled. Change and Preview are disabled until a save happens, and ViewState["DocChanged"]
    /// is set.
    /// </summary>
    protected void btnChange_ServerClick(object sender, EventArgs e)
    {
        GlUtils.RegLog(" btnChange_ServerClick ", Path.GetFileName(Request.Path), "", "", "", "", "");
        Output output = UserSession.outputObj;
        UserSession.uploadAction1DocByteArray = output.OutMatn.matn;
        btnSave.Disabled = false;
        btnChange.Disabled = true;
        btnPreview.Disabled = true;
        ViewState["DocChanged"] = true;
        hdnNewOpen.Value = "1";
    }

    /// <summary>
    /// Copies the working copy into the in-memory letter only; nothing is written to the database
    /// here. ShowOutpLetter then rebuilds the displayed document, and with it the session bytes,
    /// from that letter.
    /// </summary>
    protected void btnPreview_ServerClick(object sender, EventArgs e)
    {
        GlUtils.RegLog(" btnPreview_ServerClick ", Path.GetFileName(Request.Path), "", "", "", "", "");
        Output output = UserSession.outputObj;
        output.OutMatn.matn = UserSession.uploadAction1DocByteArray;
        ShowOutpLetter(output);
        hdnNewOpen.Value = "1";
    }

    /// <summary>
    /// Fills every panel and regenerates the session document that the viewer loads. Save and
    /// Preview are always switched off here, so both re-enable only through the edit and save
    /// paths.
    /// </summary>
    private void ShowOutpLetter(Output outP)
    {
        // When nomok is 1 or less, the linked-letter list gets one placeholder entry and its
        // button and list controls are disabled.
        if (outP.nomok <= 1)
        {
            lstAtPay.Items.Add("عطفی/پیروی ندارد");
            btnShowPayroAtfiList.Enabled = false;
            lstAtPay.Enabled = false;
            btnShowPayroAtfi.Enabled = false;
        }
        btnPreview.Disabled = true;
        btnSave.Disabled = true;
        FillOtherInfo(outP);
        // Docx letters are rendered with their fields replaced and may be changed if the user has
        // "Y" access. Any other text shape is rendered from images, and Change stays disabled.
        if (outP.OutMatn.TextShape == eMatnType.Docx)
        {
            btnChange.Disabled = !UserInfo.AccessLimit.Contains("Y");
            UserSession.uploadAction1DocByteArray = OpenXmlGemBox.CreateDocXReplacedFile_OpenXML(outP);
        }
        else
        {
            UserSession.uploadAction1DocByteArray = OpenXmlGemBox.CreateOutputDocFromImages_OpenXML(outP);
            btnChange.Disabled = true;
        }
    }

    /// <summary>
    /// Fills the non-document panels from the letter. It also relies on hdnTmpFolderName already
    /// holding the page context set during the first load.
    /// </summary>
    private void FillOtherInfo(Output outP)
    {
        txtSharheErja.Value = outP.outSharhErja.sharherja_All;
        // A final signer sees the signature image. Its bytes are put in session just before the
        // image source is pointed at GetImage.ashx. Any other user has the image hidden and the
        // sign controls relabelled.
        if (j_Karbar.IsFinalSigner(GlUtils.Cnv2Int(UserInfo.Code), UserSession.ConnStr))
        {
            UserSession.tmpImageArray = outP.JKarbar_Signer.EmzaImg;
            Img.Src = "GetImage.ashx";
        }
        else
        {
            Img.Visible = false;
            pnlEmza.Attributes.Add("height", "200");
            btnShowSignPanel.Value = "پاراف";
            btnSign.Text = "تایید";
        }
        // Appends one signer name per line to whatever txtSigners already holds; the box is not
        // cleared first.
        foreach (Output_ParafTable paraf in outP.OutParafTable.OutParafCollection)
            txtSigners.Text = txtSigners.Text + paraf.SignerName + Environment.NewLine;

        txtGirande.Text = outP.Girande_all;
        txtGirandeRoo.Text = outP.GirandeRoo_all;
        // The priority list is bound from TypeMail with Dscr as text and Code as value.
        // SelectedValue is set after binding, so outP.Priority must match one of the bound codes.
        cmbPriority.DataSource = TypeMail.GetDataTable(UserSession.ConnStr);
        cmbPriority.DataTextField = "Dscr";
        cmbPriority.DataValueField = "Code";
        cmbPriority.DataBind();
        cmbPriority.SelectedValue = outP.Priority.ToString();
        txtSummary.Text = outP.KholaseMokatebe;

        // The page context decides what is available. "pOutputCartable" gets the return-recipient
        // list and attachment editing. Every other context hides the return button and attachment
        // editing.
        if (hdnTmpFolderName.Value == "pOutputCartable")
        {
            cmdReciver.DataSource = outP.GetReturnUserList(GlUtils.Cnv2Int(UserInfo.Code));
            cmdReciver.DataTextField = "Name";
            cmdReciver.DataValueField = "Code";
            cmdReciver.DataBind();
            btnAttach.Visible = true;
            btnDel.Visible = true;
        }
        else
        {
            btnBargasht.Visible = false;
            btnAttach.Visible = false;
            btnDel.Visible = false;
        }

        // An empty attachment table hides both viewing and deleting. This also overrides the
        // visibility set for the "pOutputCartable" context above.
        if (outP.OutAttachedFiles.dtOutAttachedFiles.Rows.Count > 0)
        {
            lstAttach.DataSource = outP.OutAttachedFiles.dtOutAttachedFiles;
            lstAttach.DataTextField = "AttachedFileName";
            lstAttach.DataValueField = "FileOutputAttachID";
            lstAttach.DataBind();
        }
        else
        {
            btnShowAttachedFile.Visible = false;
            btnDel.Visible = false;
        }

        // Re-positioning is offered only from "SearchTypeResult", only when the letter's TYPE_CODE
        // equals the current user code, and only while EMZA is 0.
        btnChngPosition.Visible = false;
        if (hdnTmpFolderName.Value == "SearchTypeResult" && outP.TYPE_CODE == GlUtils.Cnv2Int(UserInfo.Code) && outP.EMZA == 0)
        {
            txtCurrenPosition.Text = outP.CurrentOutDocPositionName;
            btnChngPosition.Visible = true;
            // A position code of -1 leaves the candidate list unbound and disables both
            // re-position controls.
            if (outP.CurrentOutDocPositionCode != -1)
            {
                // Candidates are all users minus everyone already in the paraf chain. Each
                // signer's row is removed with the filter "Code = n", so the letter cannot be
                // moved to someone already on it.
                DataTable users = j_Karbar.GetDatatable(false);
                foreach (Output_ParafTable paraf in outP.OutParafTable.OutParafCollection)
                    Automation.CSCode.DBManager.TableHandler.DeleteDatatableRowsByCondition(ref users, string.Format("Code = {0}", paraf.SignerCode.ToString()));
                cmbNewPosition.DataSource = users;
                cmbNewPosition.DataTextField = "full_name";
                cmbNewPosition.DataValueField = "Code";
                cmbNewPosition.DataBind();
            }
            else
            {
                cmbNewPosition.Enabled = false;
                btnSetNewPosition.Enabled = false;
            }
        }
    }

    /// <summary>
    /// Writes the session working copy into the letter's text and returns an empty string on
    /// success or an error message on failure. Runs without a transaction, because null is passed
    /// to Update.
    /// </summary>
    private string SaveToDB()
    {
        string message = string.Empty;
        Output output = UserSession.outputObj;
        using (SqlConnection connection = new SqlConnection(UserSession.ConnStr))
        {
            connection.Open();
            // Holds the open connection and blocks the request thread for 1500 ms before comparing
            // and writing.
            Thread.Sleep(1500);
            // The comparison must happen before the assignment on the next line; afterwards both
            // sides would be identical, and the change would never be logged.
            bool changed = !GlUtils.ByteArrayCompare(output.OutMatn.matn, UserSession.uploadAction1DocByteArray);
            output.OutMatn.matn = UserSession.uploadAction1DocByteArray;
            try
            {
                output.OutMatn.Update(output, connection, null);
                // The change note is added only when the bytes actually differ. An unchanged
                // upload updates the text but leaves no history entry.
                if (changed)
                    output.SetSharhErja_Output("محتویات متن توسط این کاربر در کارتابل صادره تغییر کرده", "اصلاح", connection, null, null);
                UserSession.outputObj = output;
                GlUtils.RegLog(" SaveToDB() / محتویات متن توسط این کاربر تغییر کرده ", Path.GetFileName(Request.Path), "", "", "", "", "");
                btnSave.Disabled = true;
                btnPreview.Disabled = false;
                hdnNewOpen.Value = "1";
            }
            catch (Exception)
            {
                // On failure Save stays available so the user can retry, and the message is also
                // kept in UserSession.tmpMsg.
                btnSave.Disabled = false;
                btnPreview.Disabled = true;
                message = "خطا ! : لطفا از برنامه خارج شوید و مجددا وارد شوید";
                UserSession.tmpMsg = message;
            }
        }
        return message;
    }

    /// <summary>
    /// Signs or parafs the letter in one transaction. The current user must still be listed as a
    /// signer; otherwise the transaction is rolled back and a position-changed message is set.
    /// </summary>
    protected void btnSign_Click(object sender, EventArgs e)
    {
        Output output = UserSession.outputObj;
        using (SqlConnection connection = new SqlConnection(UserSession.ConnStr))
        {
            connection.Open();
            SqlTransaction transaction = connection.BeginTransaction();
            try
            {
                if (Output_ParafTable.ExistSigner(GlUtils.Cnv2Int(UserInfo.Code), output.TYPE_CODE, output.TYPE_DATE, output.TYPE_TIME, connection, transaction))
                {
                    // Only the user whose code equals EMZA_CODE sets EMZA to 1 with the current
                    // date and time. Any other listed signer just updates its paraf row, which
                    // counts as a paraf.
                    if (output.EMZA_CODE == GlUtils.Cnv2Int(UserInfo.Code))
                    {
                        output.EMZA = 1;
                        output.EMZA_DATE = UserSession.FCurrentDate;
                        output.EMZA_TIME = Pririnex.Utility.DateTimeSuit.DateTimeUtil.GetTime();
                    }
                    output.Update(connection, transaction, false);
                    output.OutParafTable.Update(GlUtils.Cnv2Int(UserInfo.Code), true, output, connection, transaction);
                    output.SetSharhErja_Output("", "امضا", connection, transaction, null);
                    transaction.Commit();
                    // Repeats the EMZA_CODE test after the commit to choose between the signed and
                    // paraf messages. Both messages are left in UserSession.tmpMsg.
                    if (output.EMZA_CODE == GlUtils.Cnv2Int(UserInfo.Code))
                        UserSession.tmpMsg = "نامه مورد نظر امضا شد";
                    else
                        UserSession.tmpMsg = "نامه مورد نظر پاراف شد";
                    GlUtils.RegLog(" btnSign_Click / " + UserSession.tmpMsg, Path.GetFileName(Request.Path), "", "", "", "", "");
                }
                else
                {
                    transaction.Rollback();
                    UserSession.tmpMsg = "خطا ! : موقعیت امضاءکننده تغییر کرده";
                }
                // Asks the client to close the page on both the success and the rollback path. On
                // an exception the page stays open and shows the error instead.
                hdnClosePage.Value = "1";
            }
            catch (Exception ex)
            {
                transaction.Rollback();
                ClientScript.RegisterStartupScript(typeof(Page), "", GlUtils.GetMsgReadyToShow("خطا ! : مجددا سعی کنید", 3000), false);
                GlUtils.ShowMsg(Master, "خطا ! : مجددا سعی کنید", ex.Message, 350);
            }
        }
    }

    protected void btnSetResponseFlag_Click(object sender, EventArgs e)
    {
    }

    /// <summary>
    /// Returns the letter to the user chosen in cmdReciver. Without a selection, nothing is written
    /// and an error message is shown.
    /// </summary>
    protected void btnReturn_Click(object sender, EventArgs e)
    {
        if (cmdReciver.SelectedIndex >= 0)
        {
            Output output = UserSession.outputObj;
            using (SqlConnection connection = new SqlConnection(UserSession.ConnStr))
            {
                connection.Open();
                SqlTransaction transaction = connection.BeginTransaction();
                try
                {
                    if (Output_ParafTable.ExistSigner(GlUtils.Cnv2Int(UserInfo.Code), output.TYPE_CODE, output.TYPE_DATE, output.TYPE_TIME, connection, transaction))
                    {
                        // Both the list position and the selected user code go to ResetSignCycle.
                        // The order of items bound from GetReturnUserList is therefore
                        // significant.
                        output.ResetSignCycle(cmdReciver.SelectedIndex, GlUtils.Cnv2Int(cmdReciver.SelectedValue), connection, transaction);
                        // txtOrder is passed through GetFilteredStr before it is stored as the
                        // history note for the return.
                        output.SetSharhErja_Output(GlUtils.GetFilteredStr(txtOrder.Text), "ارجاع نامه", connection, transaction, null);
                        output.Update(connection, transaction, false);
                        transaction.Commit();
                        UserSession.tmpMsg = "نامه مورد نظر موجوع شد";
                    }
                    else
                    {
                        transaction.Rollback();
                        UserSession.tmpMsg = "خطا ! : موقعیت امضاءکننده تغییر کرده";
                    }
                    hdnClosePage.Value = "1";
                    GlUtils.RegLog(" btnReturn_Click / " + UserSession.tmpMsg, Path.GetFileName(Request.Path), "", "", "", "", "");
                }
                catch (Exception ex)
                {
                    transaction.Rollback();
                    string error = "خطا ! : مجددا سعی کنید" + ex.Message;
                    ScriptManager.RegisterStartupScript(Page, typeof(Page), "", GlUtils.GetMsgReadyToShow(error, 5000), false);
                    hdnNewOpen.Value = "1";
                    GlUtils.RegLog(" btnReturn_Click / " + error, Path.GetFileName(Request.Path), "", "", "", "", "");
                }
            }
        }
        else
        {
            ScriptManager.RegisterStartupScript(Page, typeof(Page), "", GlUtils.GetMsgReadyToShow("خطا ! ارجاع شونده انتخاب نشده است  ", 5000), false);
            hdnNewOpen.Value = "1";
            GlUtils.RegLog(" btnReturn_Click / خطا ! ارجاع شونده انتخاب نشده است  ", Path.GetFileName(Request.Path), "", "", "", "", "");
        }
    }

    /// <summary>
    /// Opens the selected attachment from the in-memory table, not from the database. An empty
    /// selection does nothing.
    /// </summary>
    protected void btnShowAttachedFile_Click(object sender, ImageClickEventArgs e)
    {
        if (lstAttach.SelectedValue != string.Empty)
        {
            Output output = UserSession.outputObj;
            // Looks up the row by FileOutputAttachID using the list item's value, then takes the
            // first match.
            DataRow[] rows = output.OutAttachedFiles.dtOutAttachedFiles.Select(string.Format("FileOutputAttachID = {0}", lstAttach.SelectedValue));
            string fileName = rows[0]["AttachedFileName"].ToString();
            byte[] content = (byte[])rows[0]["AttachedFile"];
            GlUtils.OpenFile(fileName, content);
        }
    }

    /// <summary>
    /// Attaches an uploaded file. The file name must not already appear in lstAttach, and the user
    /// must still be a signer when the insert runs.
    /// </summary>
    protected void btnAttach_Click(object sender, EventArgs e)
    {
        hdnNewOpen.Value = "1";
        string message = string.Empty;
        // A zero-length post, which is also what arrives when no file was chosen, is reported as
        // nothing selected.
        if (FilePayvast.PostedFile.ContentLength > 0)
        {
            string fileName = Path.GetFileName(FilePayvast.PostedFile.FileName);
            // Duplicates are detected by file name only, compared against the visible list items.
            if (lstAttach.Items.FindByText(fileName) == null)
            {
                Output output = UserSession.outputObj;
                DataRow row = output.OutAttachedFiles.dtOutAttachedFiles.NewRow();
                // Provisional id is one more than the largest id in memory. For example, with ids
                // 3 and 7 the new row gets 8; an empty table gives 1. The long cast requires the
                // column to hold Int64 values.
                if (output.OutAttachedFiles.dtOutAttachedFiles.Rows.Count > 0)
                    row["FileOutputAttachID"] = (long)output.OutAttachedFiles.dtOutAttachedFiles.Compute("MAX(FileOutputAttachID)", "") + 1L;
                else
                    row["FileOutputAttachID"] = 1;
                lstAttach.Items.Add(fileName);
                lstAttach.Items[lstAttach.Items.Count - 1].Value = row["FileOutputAttachID"].ToString();
                row["AttachedFileName"] = Path.GetFileName(FilePayvast.PostedFile.FileName);
                byte[] content = new byte[FilePayvast.PostedFile.InputStream.Length];
                FilePayvast.PostedFile.InputStream.Read(content, 0, (int)FilePayvast.PostedFile.InputStream.Length);
                row["AttachedFile"] = content;
                // ShomareSabt is set to 0 for a newly added attachment row.
                row["ShomareSabt"] = 0;
                // The row is added to the in-memory table before the database insert runs.
                output.OutAttachedFiles.dtOutAttachedFiles.Rows.Add(row);
                using (SqlConnection connection = new SqlConnection(UserSession.ConnStr))
                {
                    connection.Open();
                    SqlTransaction transaction = connection.BeginTransaction();
                    try
                    {
                        if (Output_ParafTable.ExistSigner(GlUtils.Cnv2Int(UserInfo.Code), output.TYPE_CODE, output.TYPE_DATE, output.TYPE_TIME, connection, transaction))
                        {
                            Output_AttachedFiles attachment = new Output_AttachedFiles(output);
                            attachment.AttachedFileName = row["AttachedFileName"].ToString();
                            attachment.AttachedFile = content;
                            attachment.Insert(connection, transaction);
                            // After the insert, the attachment table is reloaded from the database
                            // inside the same transaction. This replaces the provisional row with
                            // stored ids.
                            output.OutAttachedFiles = new Output_AttachedFiles(output.TYPE_CODE, output.TYPE_DATE, output.TYPE_TIME, connection, transaction);
                            // The new list item takes the largest FileOutputAttachID from the
                            // reloaded table as its id, so later show or delete actions address
                            // the stored row.
                            lstAttach.Items[lstAttach.Items.Count - 1].Value = output.OutAttachedFiles.dtOutAttachedFiles.Compute("MAX(FileOutputAttachID)", "").ToString();
                            output.SetSharhErja_Output("فایل پیوست توسط این کاربر اضافه شد", "اصلاح", connection, transaction, null);
                            UserSession.outputObj = output;
                            transaction.Commit();
                            message = "الحاق شد";
                            btnDel.Visible = true;
                            btnShowAttachedFile.Visible = true;
                        }
                        else
                        {
                            transaction.Rollback();
                            message = "خطا ! : موقعیت امضاءکننده تغییر کرده";
                        }
                    }
                    catch (Exception ex)
                    {
                        transaction.Rollback();
                        message = ex.Message;
                    }
                }
            }
            else
            {
                message = "تکراری است";
            }
            GlUtils.RegLog(" btnAttach_Click / " + message, Path.GetFileName(Request.Path), "", "", "", "", "");
        }
        else
        {
            message = "هیچ فایلی انتخاب نشده است";
        }
        ScriptManager.RegisterStartupScript(Page, typeof(Page), "", GlUtils.GetMsgReadyToShow(message, 5000), false);
    }

    /// <summary>
    /// Deletes the selected attachment. The row is removed from the in-memory table first; the
    /// database row, the history note and the list item follow inside the transaction.
    /// </summary>
    protected void btnDel_Click(object sender, EventArgs e)
    {
        hdnNewOpen.Value = "1";
        string message = string.Empty;
        if (lstAttach.SelectedIndex != -1)
        {
            Output output = UserSession.outputObj;
            DataTable attachments = output.OutAttachedFiles.dtOutAttachedFiles;
            // The row filter is "FileOutputAttachID = value", built from the selected list value.
            Automation.CSCode.DBManager.TableHandler.DeleteDatatableRowsByCondition(ref attachments, string.Format("FileOutputAttachID = {0}", lstAttach.SelectedValue.ToString()));
            using (SqlConnection connection = new SqlConnection(UserSession.ConnStr))
            {
                connection.Open();
                SqlTransaction transaction = connection.BeginTransaction();
                try
                {
                    if (Output_ParafTable.ExistSigner(GlUtils.Cnv2Int(UserInfo.Code), output.TYPE_CODE, output.TYPE_DATE, output.TYPE_TIME, connection, transaction))
                    {
                        Output_AttachedFiles.Delete(GlUtils.Cnv2Long(lstAttach.SelectedValue), connection, transaction);
                        output.SetSharhErja_Output("فایل پیوست توسط این کاربر حذف شد", "اصلاح", connection, transaction, null);
                        // The list item is removed before the commit, using the index read at that
                        // moment.
                        lstAttach.Items.RemoveAt(lstAttach.SelectedIndex);
                        message = "حذف شد";
                        transaction.Commit();
                        // When the last attachment goes, the show and delete buttons are hidden to
                        // match the empty list.
                        if (lstAttach.Items.Count == 0)
                        {
                            btnDel.Visible = false;
                            btnShowAttachedFile.Visible = false;
                        }
                    }
                    else
                    {
                        transaction.Rollback();
                        message = "خطا ! : موقعیت امضاءکننده تغییر کرده";
                    }
                }
                catch (Exception ex)
                {
                    transaction.Rollback();
                    message = ex.Message;
                }
            }
            GlUtils.RegLog(" btnDel_Click / " + message, Path.GetFileName(Request.Path), string.Empty, output.SHOM_SABT, "", "", "");
        }
        else
        {
            message = "هیچ موردی انتخاب نشده است";
        }
        ScriptManager.RegisterStartupScript(Page, typeof(Page), "", GlUtils.GetMsgReadyToShow(message, 5000), false);
    }

    /// <summary>
    /// Moves the current paraf or sign position to the user chosen in cmbNewPosition. This is
    /// allowed only while the signer at the current position has not yet signed.
    /// </summary>
    protected void btnSetNewPosition_Click(object sender, EventArgs e)
    {
        Output output = UserSession.outputObj;
        using (SqlConnection connection = new SqlConnection(UserSession.ConnStr))
        {
            connection.Open();
            SqlTransaction transaction = connection.BeginTransaction();
            try
            {
                // Every GetMyParafObj call keyed by CurrentOutDocPositionCode must run before
                // SetOutDocPosition, because that call recomputes the position.
                if (!Output_ParafTable.Signed(output.OutParafTable.GetMyParafObj(output.CurrentOutDocPositionCode).SignerCode, output.TYPE_CODE, output.TYPE_DATE, output.TYPE_TIME, connection, transaction))
                {
                    // The old name is read before the update so that the history note can name
                    // both people.
                    string oldName = output.OutParafTable.GetMyParafObj(output.CurrentOutDocPositionCode).SignerName;
                    output.OutParafTable.GetMyParafObj(output.CurrentOutDocPositionCode).Update(GlUtils.Cnv2Int(cmbNewPosition.SelectedValue), connection, transaction);
                    // If the position being moved holds the signing role, the role moves too. For
                    // example, with EMZA_CODE 12 at position 12 and user 20 chosen, EMZA_CODE
                    // becomes 20.
                    if (output.EMZA_CODE == output.CurrentOutDocPositionCode)
                        output.EMZA_CODE = GlUtils.Cnv2Int(cmbNewPosition.SelectedValue);
                    output.Update(connection, transaction, false);
                    // Reloads the paraf table from the database within the transaction, so the new
                    // user's name and the new position come from stored data.
                    output.OutParafTable = new Output_ParafTable(output.TYPE_CODE, output.TYPE_DATE, output.TYPE_TIME, output, connection, transaction);
                    output.SetOutDocPosition(connection, transaction);
                    string newName = output.OutParafTable.GetMyParafObj(GlUtils.Cnv2Int(cmbNewPosition.SelectedValue)).SignerName;
                    string description;
                    // The check uses the recomputed position. If it now equals EMZA_CODE, the note
                    // describes a signer change; otherwise it describes a paraf change.
                    if (output.CurrentOutDocPositionCode != output.EMZA_CODE)
                        description = " تغییر پارافکننده از : " + oldName + " به : " + newName;
                    else
                        description = " تغییر امضاکننده از : " + oldName + " به : " + newName;
                    output.SetSharhErja_Output(description, "اصلاح", connection, transaction, null);
                    transaction.Commit();
                    UserSession.tmpMsg = " نامه مورد نظر به < " + newName + " >  تغییر موقعیت پیدا کرد ";
                }
                else
                {
                    transaction.Rollback();
                    UserSession.tmpMsg = "خطا ! : امکان تغییر موقعیت وجود ندارد، نامه قبلا امضا شده";
                }
                hdnClosePage.Value = "1";
                GlUtils.RegLog(" btnSetNewPosition_Click / " + UserSession.tmpMsg, Path.GetFileName(Request.Path), "", "", "", "", "");
            }
            catch (Exception ex)
            {
                transaction.Rollback();
                hdnNewOpen.Value = "1";
                ScriptManager.RegisterStartupScript(Page, typeof(Page), "", GlUtils.GetMsgReadyToShow(ex.Message, 5000), false);
            }
        }
    }

    /// <summary>
    /// Rebuilds the linked-letter list on demand and asks the client to reload the viewer.
    /// </summary>
    protected void btnShowPayroAtfiList_Click(object sender, EventArgs e)
    {
        GlUtils.RegLog(" btnShowPayroAtfiList_Click / ", Path.GetFileName(Request.Path), "", "", "", "", "");
        hdnNewOpen.Value = "1";
        FullAtPayLst(UserSession.outputObj);
    }

    /// <summary>
    /// Opens the selected linked letter. Its value has the form "number;database;direction". With
    /// no selection, index -1 throws, and the error is shown through the catch block.
    /// </summary>
    protected void btnShowPayroAtfi_Click(object sender, ImageClickEventArgs e)
    {
        GlUtils.RegLog(" btnShowPayroAtfi_Click / ", Path.GetFileName(Request.Path), "", "", "", "", "");
        hdnNewOpen.Value = "1";
        try
        {
            string[] parts = lstAtPay.Items[lstAtPay.SelectedIndex].Value.Split(';');
            string number = parts[0].Trim();
            string databaseName = parts[1].Trim();
            string connStr = GlUtils.GetConnStr(databaseName);
            // "In" entries load an Input and open InputViewer.aspx in a modal window. Any other
            // direction loads an Output, builds its document into the session working copy and
            // opens WordContainerCustomShow1.aspx.
            if (parts[2] == "In")
            {
                UserSession.tmpInpObject = new Input(number, connStr, -1, -1, true);
                ScriptManager.RegisterStartupScript(this, GetType(), "modal", GlUtils.GetWinModalScript("InputViewer.aspx", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), false);
            }
            else
            {
                UserSession.tmpObject = new Output(number, connStr, true);
                UserSession.uploadAction1DocByteArray = OpenXmlGemBox.CreateDocXReplacedFile_OpenXML((Output)UserSession.tmpObject);
                ScriptManager.RegisterStartupScript(this, typeof(Page), "", GlUtils.GetWinOpenScript("WordContainerCustomShow1.aspx?ID=build|show|WordContainerCustom1", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), false);
            }
        }
        catch (Exception ex)
        {
            ScriptManager.RegisterStartupScript(this, typeof(Page), "", GlUtils.GetMsgReadyToShow(" ! خطا " + ex.Message, 3000), false);
        }
    }

    /// <summary>
    /// Doubles single quotes so that a value can sit inside an SQL string literal; for example a'b
    /// becomes a''b. A null value stays null.
    /// </summary>
    private static string SqlText(string value)
    {
        return value == null ? null : value.Replace("'", "''");
    }

    /// <summary>
    /// Runs a query on the given connection with no transaction, passing 15 as the last argument.
    /// </summary>
    private static DataTable GetTable(string sql, SqlConnection connection)
    {
        return Automation.CSCode.DBManager.TableHandler.GetDataTable(sql, connection, null, 15);
    }

    /// <summary>
    /// Adds one list item per row of the query result and queues a filter for the next search
    /// round. Returns true only if at least one row was added.
    /// </summary>
    private static bool AddLinkedLetters(DataTable table, ListBox target, List<string> nextFilters, string direction, string databaseName, bool resolveDatabase, bool useCurrentYear)
    {
        bool added = false;
        foreach (DataRow row in table.Rows)
        {
            // Value holds "number;year part;...". Rows with an empty number are skipped.
            string[] parts = row["Value"].ToString().Split(';');
            if (parts[0].Trim() == string.Empty)
                continue;
            // When resolving, the year part chooses the database through GetNewDatabaseName. If
            // the year part is empty and useCurrentYear is set, UserSession.CurrentYear is used.
            // The result overwrites databaseName for this row and for later rows in the same call.
            if (resolveDatabase)
            {
                if (useCurrentYear && parts[1].Trim() == string.Empty)
                    parts[1] = UserSession.CurrentYear;
                databaseName = Dabirkhaneha.GetNewDatabaseName(UserSession.DatabaseName, parts[1]);
            }
            // The stored direction comes from the direction argument, not from the row's own third
            // part. For example, Value "57;;Out" with resolveDatabase false becomes
            // "57;<databaseName>;Out" under the given direction.
            target.Items.Add(new ListItem(row["Text"].ToString(), parts[0] + ";" + databaseName + ";" + direction));
            // Each queued entry has the form "where clause;direction;database" and matches on
            // SHOM_SABT only, so later rounds search by number, not by the original key.
            nextFilters.Add(" where ltrim(rtrim(SHOM_SABT)) = '" + SqlText(parts[0].Trim()) + "';" + direction + ";" + databaseName);
            added = true;
        }
        return added;
    }

    /// <summary>
    /// Collects letters linked to this one through breadth-first rounds. Each round reads the
    /// entries queued by the previous round, and the search stops after a round that finds nothing
    /// or after three rounds.
    /// </summary>
    private void FullAtPayLst(Output Outp)
    {
        bool found = true;
        ListBox collected = new ListBox();
        List<string> current = new List<string>();
        List<string> next = new List<string>();
        // The first round matches on the letter's own TYPE_CODE, TYPE_DATE and TYPE_TIME in the
        // current database, with direction Out.
        string filter = string.Format("WHERE  TYPE_CODE = {0}  AND  TYPE_DATE = '{1}' AND  TYPE_TIME='{2}' ", Outp.TYPE_CODE.ToString(), SqlText(Outp.TYPE_DATE), SqlText(Outp.TYPE_TIME));
        current.Add(filter + ";Out;" + UserSession.DatabaseName);
        collected.Items.Clear();
        int round = 0;

        // found starts as true so the first round always runs.
        while (found && round < 3)
        {
            round++;
            found = false;
            foreach (string entry in current)
            {
                string[] parts = entry.Split(';');
                string where = parts[0];
                string direction = parts[1];
                string databaseName = parts[2];
                // Each entry opens its own connection to the database named in that entry. The
                // empty catch block drops just that entry on any error, so the remaining entries
                // still run.
                using (SqlConnection connection = new SqlConnection(GlUtils.GetConnStr(databaseName)))
                {
                    try
                    {
                        connection.Open();
                        string sql;
                        // For an Out letter, ATFI1 and PAYRO1 give the letters it refers to. ATFI
                        // and PAYRO1 keyed by its SHOM_SABT give the letters that refer to it.
                        if (direction == "Out")
                        {
                            sql = "SELECT  SHOM_ATFI, ('عطفي'+ltrim(rtrim(SHOM_ATFI))) as Text, (SHOM_ATFI + ';'+ left(DATE_ATFI,4)+';In') as Value  FROM ATFI1  " + where + " order by DATE_ATFI DESC";
                            found |= AddLinkedLetters(GetTable(sql, connection), collected, next, "In", databaseName, true, true);

                            sql = "SELECT  SHOM_PAYR, DATE_PAYR,  ('پيرو '+ltrim(rtrim(SHOM_PAYR))) as Text, (SHOM_PAYR + ';'+ left(DATE_PAYR,4)+';Out') as Value FROM PAYRO1 " + where + " order by DATE_PAYR DESC";
                            found |= AddLinkedLetters(GetTable(sql, connection), collected, next, "Out", databaseName, true, true);

                            string number = GlUtils.ExecuteScalar("select SHOM_SABT  from output " + where, connection, null, 15).ToString();
                            // An empty or "0" SHOM_SABT means there is no number to match, so the
                            // reverse lookup is skipped.
                            if (number.Trim() != "" && number.Trim() != "0")
                            {
                                string linkedWhere = " where ltrim(rtrim(SHOM_ATFI)) = '" + SqlText(number.Trim()) + "'";
                                sql = "SELECT  SHOM_ATFI,Text_Shape,   ('عطفي'+ltrim(rtrim(SHOM_SABT))) as Text , (SHOM_SABT + ';' + left(DATE_ATFI,4) + ';Out') as Value FROM ATFI " + linkedWhere + " order by DATE_ATFI DESC";
                                found |= AddLinkedLetters(GetTable(sql, connection), collected, next, "In", databaseName, true, true);
                            }

                            number = GlUtils.ExecuteScalar("select SHOM_SABT  from output " + where, connection, null, 15).ToString();
                            if (number.Trim() != "" && number.Trim() != "0")
                            {
                                string linkedWhere = " where ltrim(rtrim(SHOM_PAYR)) = '" + SqlText(number.Trim()) + "'";
                                sql = "SELECT  ('پيرو '+ltrim(rtrim(SHOM_SABT))) as Text, (SHOM_SABT + ';;Out') as Value  FROM PAYRO1 " + linkedWhere + " order by DATE_PAYR DESC";
                                found |= AddLinkedLetters(GetTable(sql, connection), collected, next, "Out", databaseName, false, false);
                            }
                        }
                        else
                        {
                            // For an In letter, ATFI and PAYRO give what it refers to. Its INPUT
                            // SHOM_SABT is then matched in ATFI1 and PAYRO.
                            sql = "SELECT  SHOM_ATFI,Text_Shape,   ('عطفي'+ltrim(rtrim(SHOM_ATFI))) as Text , (SHOM_ATFI + ';' + left(DATE_ATFI,4) + ';Out') as Value FROM ATFI " + where + " order by DATE_ATFI DESC";
                            found |= AddLinkedLetters(GetTable(sql, connection), collected, next, "Out", databaseName, true, true);

                            sql = "SELECT  SHOM_PAYR, DATE_PAYR,  ('پيرو  '+ltrim(rtrim(SHOM_PAYR))) as Text , (PAYRO_ShomSabt + ';' + left(Payro_SabtDate,4)+';In') as Value  FROM PAYRO  " + where + " order by DATE_PAYR DESC";
                            found |= AddLinkedLetters(GetTable(sql, connection), collected, next, "In", databaseName, true, true);

                            string number = GlUtils.ExecuteScalar("select SHOM_SABT  from INPUT " + where, connection, null, 15).ToString();
                            if (number.Trim() != "")
                            {
                                // The reverse matches also require the date's first four
                                // characters to equal the last four characters of the database
                                // name. A shorter name throws in Substring, and the empty catch
                                // block absorbs it.
                                string linkedWhere = " where ltrim(rtrim(SHOM_ATFI)) = '" + SqlText(number.Trim()) + "' AND left (DATE_ATFI,4) = '" + SqlText(databaseName.Substring(databaseName.Length - 4, 4)) + "'";
                                sql = "SELECT  SHOM_ATFI,Text_Shape,   ('عطفي'+ltrim(rtrim(SHOM_SABT))) as Text , (SHOM_SABT + ';;Out') as Value  FROM ATFI1 " + linkedWhere + " order by DATE_ATFI DESC";
                                found |= AddLinkedLetters(GetTable(sql, connection), collected, next, "Out", databaseName, true, false);
                            }
                            if (number.Trim() != "")
                            {
                                string linkedWhere = " where ltrim(rtrim(Payro_ShomSabt)) = '" + SqlText(number.Trim()) + "' AND left (DATE_PAYR,4) = '" + SqlText(databaseName.Substring(databaseName.Length - 4, 4)) + "'";
                                sql = "SELECT  SHOM_PAYR, DATE_PAYR,  ('پيرو '+ltrim(rtrim(SHOM_SABT))) as Text , (SHOM_SABT + ';;In') as Value FROM PAYRO  " + linkedWhere + " order by DATE_PAYR DESC";
                                found |= AddLinkedLetters(GetTable(sql, connection), collected, next, "In", databaseName, false, false);
                            }
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
            }
            // The entries queued this round become the next round's input.
            current.Clear();
            current.AddRange(next);
            next.Clear();
        }

        // lstAtPay is replaced only when something was found; otherwise the existing items stay.
        // Later duplicates of a Value are dropped, which keeps the first occurrence and the order
        // of discovery.
        if (collected.Items.Count > 0)
        {
            lstAtPay.Items.Clear();
            lstAtPay.Items.Add(collected.Items[0]);
            for (int index = 1; index < collected.Items.Count; index++)
            {
                if (lstAtPay.Items.FindByValue(collected.Items[index].Value) == null)
                    lstAtPay.Items.Add(collected.Items[index]);
            }
        }
    }
}
