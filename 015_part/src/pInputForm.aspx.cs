/*
 * Registers incoming letters and edits ones already registered. Page_Load checks access, binds the
 * lookup lists and resets the form. The letter being edited lives in UserSession (InputObj,
 * tmpImageArray, pInputForm_Girandeha and the InputObj_Old snapshot) across postbacks, while list
 * boxes hold receivers, Atfi and Payro entries and attachments. ViewState["New"] decides whether
 * SaveAndSend inserts a new record under a typed or newly allocated ShomSabt, or updates one
 * loaded by LoadMyDocument. Every write of a save runs in one SQL transaction that commits only if
 * all steps succeed. A client postback from btnReceiveECE prefills the form from an XML letter
 * held in Session.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using System.Xml;
using System.IO;
using System.Threading;
using Automation;
using Pririnex.Utility;


public partial class pInputForm : System.Web.UI.Page
{
    /// <summary>
    /// Message buffer shared by SaveAndSend, btnAttach_Click and btnFreeNo_Click; each of those
    /// resets or overwrites it before use.
    /// </summary>
    private string myMsg = string.Empty;

    /// <summary>
    /// Runs on every request, postbacks included. The handler wiring and client attributes are
    /// repeated each time because handlers added in code are not kept between requests, and they
    /// must be attached before the page raises postback events.
    /// </summary>
    protected void Page_Load(object sender, EventArgs e)
    {
       
        // Response.Redirect ends the request, so the remaining lines never run for a user without
        // a code.
        if (UserInfo.Code == null) Response.Redirect("plogin.aspx?ID=20");
        btnAddAtfi.ServerClick += new EventHandler(btnAddAtfi_ServerClick);
        btnAddPayro.ServerClick += new EventHandler(btnAddPayro_ServerClick);

        if (!UserInfo.AccessLimit.Contains('A')) { Response.Redirect("pMainPanel.aspx?ID=2"); } //ثبت نامه ندارد
        // Flags 'J' and 'K' only hide the view buttons here; LoadMyDocument also uses 'K' to lift
        // its ownership check.
        if (!UserInfo.AccessLimit.Contains('J')) btnShowAtfi.Visible = false;
        if (!UserInfo.AccessLimit.Contains('K')) btnShowPayro.Visible = false;

        cmdClass.Attributes.Add("onchange", "cmdClass_onChange()");
        txtClass.Attributes.Add("onchange", "txtClass_onchange()");

        // Rebuilds lstKarbar from the lstKarbarViewState hidden field on every request. Server
        // code that changes lstKarbar writes it back with ListBox2lstboxVeiwState (LoadMyDocument
        // and DropDownList1_SelectedIndexChanged).
        Automation.GlUtils.txtViewState2ListBox(this.lstKarbarViewState, ref lstKarbar);
        // Reads the raw postback target and argument that the page posts in its standard hidden
        // fields.
        string eventSource = Request.Params.Get(postEventSourceID);
        string eventArgument = Request.Params.Get(postEventArgumentID);
        // A client script posting target btnReceiveECE with argument "true" refills the form from
        // the received letter, and this happens before the first-load block.
        if (eventSource == "btnReceiveECE" && eventArgument == "true") GetEmail();

        if (!IsPostBack)
        {
            
            // Logged only on the first GET, not on postbacks.
            GlUtils.RegLog("Entrance", Path.GetFileName(this.Request.Path), "", "", "", "", "");

            UserSession.InputObj_Old = null;

            GlVariables.FreeNumberIsValid = true;
            if (GlVariables.FreeNumberIsValid)
            {
                btnFreeNo.Visible = true;
                this.btnFreeNumbers.Visible = true;
            }
            else
            {
                btnFreeNo.Visible = false;
                this.btnFreeNumbers.Visible = false;
            }

            UserSession.pInputForm_Input = null;

            lstAtfi.Attributes.Add("onclick", "SetCurrentAtfi()");
            lstPayro.Attributes.Add("onclick", "SetCurrentPayro()");

            txtShom_Sabt.Attributes.Add("onfocus", "changeFocus()");

            // One connection serves all lookup bindings, and the finally disposes it even if a
            // bind throws.
            SqlConnection _connection = new SqlConnection(Session["ConnStr"].ToString());
            try
            {
                _connection.Open();

                cmdClass.DataSource = j_clasman.GetDataTable(_connection, true, 15);
                cmdClass.DataTextField = "class_name";
                cmdClass.DataValueField = "class_code";
                cmdClass.DataBind();
               
                cmdNoName.DataSource = TypeMail.GetDataTable(_connection, 15);
                cmdNoName.DataTextField = "dscr";
                cmdNoName.DataValueField = "Code";
                cmdNoName.DataBind();

                cmdTypeSend.DataSource = TypeSend.GetDataTable(_connection, 15); ;
                cmdTypeSend.DataTextField = "send";
                cmdTypeSend.DataValueField ="Code";
                cmdTypeSend.DataBind();

                DropDnVazName.DataSource = VasiateNameh.GetDataTable(_connection, 15); ;
                DropDnVazName.DataTextField = "Dscr";
                DropDnVazName.DataValueField = "Code";
                DropDnVazName.DataBind();

                DrpDnErjaCmd.DataSource = TypeOfDscr.GetDataTable(GlUtils.Cnv2Int(UserInfo.Code), _connection, null, 15);
                DrpDnErjaCmd.DataTextField = "Dscr";
                DrpDnErjaCmd.DataValueField = "User_Code";
                DrpDnErjaCmd.DataBind();

                cmbGrpErja.DataSource = Grouping.GetDataTable(GlUtils.Cnv2Int(UserInfo.Code), _connection, null, 15);
                cmbGrpErja.DataTextField ="Group_Name";
                // Each Group_Users value is a comma-separated list of user codes, which
                // DropDownList1_SelectedIndexChanged splits on ','.
                cmbGrpErja.DataValueField = "Group_Users";
                cmbGrpErja.DataBind();

                // Must run after the bindings above. ClearForm selects items by index and value in
                // these lists and would fail on empty ones. It also sets ViewState["New"] to true,
                // so the first save inserts.
                btnNew_Click(null,null);
                txtShomMail.Focus();
            }
            finally
            {
                if (_connection != null) _connection.Dispose();
            }
        }
    }

    /// <summary>
    /// Fills the form from the DataRow stored in Session["LetterReseived_DataRow"]. Its eText
    /// column is parsed as XML into a DataSet with tables such as Letter, Sender, Origin and
    /// Attachment. Any exception in the outer try silently ends the fill, and fields set before the
    /// failing step keep their values.
    /// </summary>
    private void GetEmail()
    {
        // Clears the form, the temp image folder and the session images first, so nothing from a
        // previous letter mixes in.
        btnNew_Click(null, null);
        DataRow dr = (DataRow)Session["LetterReseived_DataRow"];
        // Send method "5" marks the letter as received this way; SaveAndSend tests SendMethod == 5
        // to delete the received record after a committed save.
        cmdTypeSend.SelectedValue = "5";
        string tmpDir;
        string xmlFormat = dr["eText"].ToString().Trim();
        try
        {
            XmlTextReader textReader = new XmlTextReader(new StringReader(xmlFormat));
            // With no resolver, the reader does not fetch external resources such as DTDs
            // referenced by the XML.
            textReader.XmlResolver = null;
            textReader.Read();
            DataSet ds = new DataSet();
            // Auto mode infers the schema. An element inferred as its own table keeps its text
            // content in a column named after it with a _Text suffix, which is the shape the
            // fallbacks below read.
            ds.ReadXml(textReader, XmlReadMode.Auto);
            try
            {
                // A missing Letter table or column throws, and the catch then tries the
                // alternative shape.
                txtShomMail.Text = ds.Tables["Letter"].Rows[0]["LetterNo"].ToString();
            }
            catch (Exception)
            {
                try
                {
                    // Alternative shape, where LetterNo became its own table.
                    txtShomMail.Text = ds.Tables["LetterNo"].Rows[0]["LetterNo_Text"].ToString();
                }
                catch (Exception)
                {
                    // Used when neither shape is present.
                    txtShomMail.Text = "نامشخص";
                }
            }

            try
            {
                txtSubject.Text = ds.Tables["Letter"].Rows[0]["Subject"].ToString();
            }
            catch(Exception)
            {
                try
                {
                    txtSubject.Text = ds.Tables["Subject"].Rows[0]["Subject_Text"].ToString();
                }
                catch (Exception)
                {
                    txtSubject.Text = "نامشخص";
                }
            }

            // Has no fallback. A missing LetterDateTime table throws to the outer catch, so
            // sender, images and attachments then stay empty.
            DateTime letterDate = Convert.ToDateTime(ds.Tables["LetterDateTime"].Rows[0]["LetterDateTime_Text"]);
            // Boxes 3, 2 and 1 take year, month and day, the same mapping LoadMyDocument uses for
            // TAR_NAMEH.
            Pririnex.Utility.DateTimeSuit.DateTimeUtil.Date_SetControls(ref txtDateMail3, ref txtDateMail2, ref txtDateMail1, Pririnex.Utility.DateTimeSuit.DateTimeUtil.GetPersianShortDateString(letterDate), true);
            txtInpSenderOrganization.Value = ds.Tables["Sender"].Rows[0]["Organization"].ToString();
            txtOrgCode.Text = ds.Tables["Sender"].Rows[0]["Code"].ToString();
            txtOrgCode.Text = "315";
            //give images
            if (ds.Tables["Origin"].Rows[0]["Extension"].ToString().ToUpper() == "TIFF" ||
                ds.Tables["Origin"].Rows[0]["ContentType"].ToString().ToUpper() == "IMAGE/TIFF")
            {
                // Origin_Text carries the letter body as Base64. Each branch decodes it and leaves
                // in hdnImgFiles the JPEG file names, separated by '|'.
                byte[] img = Convert.FromBase64String(ds.Tables["Origin"].Rows[0]["Origin_Text"].ToString());

                // Uses a fixed file name in the per-user pInputForm temp folder, which ClearForm
                // empties before each letter.
                GlUtils.CnvByteArrrayToFile(UserInfo.TmpDirectory + @"pInputForm\f_.tiff", img);
                // Splits the TIFF into JPEG pages. Only the file names are kept, because all pages
                // sit in the same folder and are reread from there below.
                string[] imgs = Automation.ImageUtil.CnvTiffToJpeg(UserInfo.TmpDirectory + @"pInputForm\f_.tiff");
                hdnImgFiles.Value = string.Empty;
                for (int i = 0; i <= imgs.Length - 1; i++)
                {
                    // Leaves a trailing '|'. For example, "f_0.jpg|f_1.jpg|" later splits into two
                    // names once RemoveEmptyEntries drops the empty last part.
                    hdnImgFiles.Value += Path.GetFileName(imgs[i]) + "|";
                }
            }
            else if (ds.Tables["Origin"].Rows[0]["Extension"].ToString().ToUpper() == "JPG" ||
                ds.Tables["Origin"].Rows[0]["ContentType"].ToString().ToUpper() == "IMAGE/JPEG")
            {
                byte[] img = Convert.FromBase64String(ds.Tables["Origin"].Rows[0]["Origin_Text"].ToString());
                // A single JPEG page is stored under the fixed name f_0.jpg.
                tmpDir = UserInfo.TmpDirectory + @"pInputForm\f_0.jpg";
                GlUtils.CnvByteArrrayToFile(tmpDir, img);
                hdnImgFiles.Value = "f_0.jpg";
            }
            else if (ds.Tables["Origin"].Rows[0]["Extension"].ToString().ToUpper() == "DOC" ||
                ds.Tables["Origin"].Rows[0]["Extension"].ToString().ToUpper() == "DOCX")
            {
                byte[] img = Convert.FromBase64String(ds.Tables["Origin"].Rows[0]["Origin_Text"].ToString());

                // Loads the decoded bytes from memory into a GemBox document without touching the
                // disk.
                GemBox.Document.DocumentModel document = GemBox.Document.DocumentModel.Load(new MemoryStream(img), GemBox.Document.LoadOptions.DocxDefault);

                //Set document background color to white.
                OpenXmlGemBox.SetSectionBackgroundColor(document, new GemBox.Document.Color(255, 255, 255));

                // The document is rendered as a multi-page TIFF and then split into JPEG pages,
                // like the TIFF branch.
                GemBox.Document.ImageSaveOptions tiffSaveOptions = new GemBox.Document.ImageSaveOptions(GemBox.Document.ImageSaveFormat.Tiff);
                // CreateDirectory does nothing if the folder already exists.
                Directory.CreateDirectory(UserInfo.TmpDirectory + "pInputForm");

                document.Save(UserInfo.TmpDirectory+"pInputForm\\f_.tiff", tiffSaveOptions);

                string[] imgs = Automation.ImageUtil.CnvTiffToJpeg(UserInfo.TmpDirectory+"pInputForm\\f_.tiff");
                hdnImgFiles.Value = string.Empty;
                for (int i = 0; i <= imgs.Length - 1; i++)
                {
                    hdnImgFiles.Value += System.IO.Path.GetFileName(imgs[i]) + "|";
                }
            }
            // The received pages are the letter's pages, as the scan window's uploads are.
            UserSession.tmpImageArray = hdnImgFiles.Value.Split(new[] { '|' }, StringSplitOptions.RemoveEmptyEntries).Select(f => GlUtils.ConvertFileToByteArray(UserInfo.TmpDirectory + @"pInputForm\" + f)).ToList();
            //give  Attachment
            Input objInp = (Input)UserSession.InputObj;
            // Attachment ids start at 1 and also form the file name. A first attachment with
            // Extension "pdf" becomes "1.pdf". btnAttach_Click later continues from
            // MAX(FileInputID)+1.
            int cnt = 1;
            // If the XML has no Attachment table, the lookup returns null and the exception ends
            // the method here, after the images are already stored.
            foreach (DataRow att in ds.Tables["Attachment"].Rows)
            {
                btnShowAttach.Enabled = true;
                DataRow dtRow = objInp.InpAttachedFiles.dtInpAttachedFiles.NewRow();
                dtRow["FileInputID"] = cnt;
                dtRow["FileName"] = cnt + "." + att["Extension"].ToString();
                dtRow["FileImage"] = Convert.FromBase64String(att["Attachment_Text"].ToString());
                // KarbarCode must stay an int, because SaveAndSend unboxes it with (int).
                dtRow["KarbarCode"] = objInp.USER_CODE;

                lstAttach.Items.Add(dtRow["FileName"].ToString());
                // The list value is the FileInputID, which btnShowAttach_Click and btnDel_Click
                // use to find the DataTable row.
                lstAttach.Items[lstAttach.Items.Count - 1].Value = dtRow["FileInputID"].ToString();

                objInp.InpAttachedFiles.dtInpAttachedFiles.Rows.Add(dtRow);
                cnt++;
            }

        }
        catch (Exception)
        {
             
        }
    }
    /// <summary>
    /// Resets every control and the session state for a new letter. Default selections are made by
    /// item index, so cmdTypeSend and DropDnVazName need at least two items and cmdNoName needs
    /// four when the secretariat name matches.
    /// </summary>
    private void ClearForm()
    {
        // Deletes every file in the per-user temp folder that holds page images from earlier
        // letters.
        GlUtils.ClearDirectory(UserInfo.TmpDirectory + "pinputForm", "*.*", SearchOption.AllDirectories);
         txtSearch.Text = string.Empty;
        hdnImgFiles.Value = string.Empty;
        txtAtfi.Text = string.Empty;
        txtPayro.Text = string.Empty;
        this.lstAttach.Items.Clear();
        txtSharheErja.Value = string.Empty;
        UserSession.pInputForm_ImgCnt = 0;
        Input obj = new Input();
        // A fresh empty Input becomes the working object. The attachment handlers cast
        // UserSession.InputObj, so it must be set before they run.
        UserSession.InputObj = obj;
        // A null snapshot means nothing was loaded from the database; LoadMyDocument sets it
        // again.
        UserSession.InputObj_Old = null;
        UserSession.tmpImageArray = null;
        UserSession.pInputForm_Girandeha = null;
        lstKarbarViewState.Value = string.Empty;
        this.txtInpSenderOrganization.Value = string.Empty;
        this.txtOrgCode.Text = string.Empty;
        lstKarbar.Items.Clear();
        this.lstAtfi.Items.Clear();
        this.lstPayro.Items.Clear();
        cmdNoName.ClearSelection();
        cmdClass.ClearSelection();
        cmdClass.SelectedValue="0";
        cmdTypeSend.ClearSelection();
        DropDnVazName.ClearSelection();
        txtGirande.Text = string.Empty;
        txtClass.Text = string.Empty;

        txtShomAtfi.Value = string.Empty;
        txtShomPayro.Value = string.Empty;
        // The Atfi date boxes default to today, and the Payro boxes copy them.
        txtAtfiDay.Text = UserSession.CurrentDay;
        txtAtfiMonth.Text = UserSession.CurrentMonth;
        txtAtfiYear.Text = UserSession.CurrentYear;
        txtPayroDay.Text = txtAtfiDay.Text;
        txtPayroMonth.Text = txtAtfiMonth.Text;
        txtPayroYear.Text = txtAtfiYear.Text;

        cmdTypeSend.ClearSelection();
        DropDnVazName.ClearSelection();
        // The second item of each list is the default selection.
        cmdTypeSend.Items[1].Selected = true;
        DropDnVazName.Items[1].Selected = true;

        // Which cmdNoName item is selected depends on whether DabirkhaneName contains the given
        // word.
        if (UserSession.DabirkhaneName.ToString().Contains("محرمانه"))
            this.cmdNoName.Items[3].Selected = true;
        else
             this.cmdNoName.Items[1].Selected = true;
        
        txtShom_Sabt.Text = string.Empty;
        txtShomMail.Text = string.Empty;
        txtDscrPay.Text = string.Empty;
        txtKeyword.Text = string.Empty;
        txtSubject.Text = string.Empty;
        txtSummary.Text = string.Empty;

        // The registration date and the letter date both start at FCurrentDate.
        DateTimeSuit.DateTimeUtil.Date_SetControls(ref txtDateSabtYear, ref txtDateSabtMonth, ref txtDateSabtDay, UserSession.FCurrentDate,true);
        DateTimeSuit.DateTimeUtil.Date_SetControls(ref txtDateMail3, ref txtDateMail2, ref txtDateMail1, UserSession.FCurrentDate, true);
        // Shows one past the current maximum; a maximum of 1520 displays 1521. The number actually
        // stored comes from txtShom_Sabt or InsertNewShomSabt in SaveAndSend.
        this.txtNewShomSabt.Text = (Input_ShomSabt.GetMaxShomSabt() + 1).ToString();
        btnShowAttach.Enabled = false;

        // Reloaded on every clear, so a free number used by the last save drops out of the list.
        LoadFreeNumbers();
    }

    /// <summary>
    /// Items show ShomSabt and carry SabtDate as their value. CheckShomSabt receives this list when
    /// a typed number is validated.
    /// </summary>
    private void LoadFreeNumbers()
    {
        this.lstFreeNumbers.DataSource = Input_ShomSabt.GetDataTable_FreeNumbers(15);
        this.lstFreeNumbers.DataTextField = "ShomSabt";
        this.lstFreeNumbers.DataValueField = "SabtDate";
        lstFreeNumbers.DataBind();
    }

    /// <summary>
    /// Also called with null arguments from Page_Load, GetEmail and after a successful save.
    /// ViewState["New"] = true routes the next save to the insert branch.
    /// </summary>
    protected void btnNew_Click(object sender, EventArgs e)
    {
         ClearForm();
        this.ViewState["New"] = true;
        // A checked chkMabda makes the Payro lookups search by letter number and date instead of
        // by ShomSabt.
        this.chkMabda.Checked = true;
        
        UserSession.InputObj_Old = null;
    }
    /// <summary>
    /// LoadMyDocument returns 0 on success, -1 when the letter is not found and -2 when access is
    /// denied. Any nonzero code other than -1 shows the access message.
    /// </summary>
    protected void btnSearch_Click(object sender, ImageClickEventArgs e)
    {
        if (txtSearch.Text.Trim() != string.Empty)
        {
            string msg = string.Empty; 
            int errorCode = LoadMyDocument(txtSearch.Text);
            if (errorCode != 0)
            {
                if (errorCode == -1)
                    msg = "نامه مورد نظر پیدا نشد!";
                else
                    msg = "دسترسی غیر مجاز!";
                GlUtils.ShowMsg(this.Master, "توجه", msg, 350);
            }
        }
    }

    /// <summary>
    /// Loads an existing letter for editing. It clears the form, sets ViewState["New"] to false,
    /// builds the Input and checks ownership. It then fills the controls, keeps a deep-cloned
    /// snapshot for the update calls in SaveAndSend, and reloads the Atfi and Payro rows.
    /// </summary>
    private int LoadMyDocument(string ShomSabt)
    {
        GlUtils.RegLog("LoadMyDocument", Path.GetFileName(this.Request.Path), ShomSabt, "", "", "", "");
        ClearForm();
        this.ViewState["New"] = false;

        int errorCode = 0;
        SqlConnection _connection = new SqlConnection(UserSession.ConnStr);
        try
        {
            _connection.Open();
            string sql;
            Input inp;
            try
            {
                // Any failure while building the Input is reported as not found.
                inp = new Input(ShomSabt, _connection, null, true);
            }
            catch (Exception)
            {
                return -1;
            }
            // Users without 'K' may open only letters whose first SharhErjaInput row for this
            // number carries their own user code. ExecuteScalar compares only that first row.
            if (!UserInfo.AccessLimit.Contains('K'))
            {
                // The trim on both sides makes stored padding around Shom_sabt irrelevant to the
                // match.
                sql = "SELECT User_Code from SharhErjaInput WHERE  ltrim(rtrim(Shom_sabt))=@shomSabt  ";
                object obj;
                using (SqlCommand command = new SqlCommand(sql, _connection))
                {
                    command.CommandTimeout = 15;
                    command.Parameters.AddWithValue("@shomSabt", inp.SHOM_SABT.ToString());
                    obj = command.ExecuteScalar();
                }
                if (obj == null || GlUtils.Cnv2Int(obj) != GlUtils.Cnv2Int(UserInfo.Code))
                    return -2;
            }

            UserSession.InputObj = inp;
            // The stored page images become the working set, and SaveAndSend zips and inserts them
            // again.
            UserSession.tmpImageArray = inp.InpMath.InpImageList;

            txtSharheErja.Visible = true;

            txtShom_Sabt.Text = inp.SHOM_SABT;

            UserSession.pInputForm_ShomSabt = inp.SHOM_SABT;

            txtDateSabtYear.Text = DateTimeSuit.DateTimeUtil.GetYear(inp.SABT_DATE);
            txtDateSabtMonth.Text = DateTimeSuit.DateTimeUtil.GetMonth(inp.SABT_DATE);
            txtDateSabtDay.Text = DateTimeSuit.DateTimeUtil.GetDay(inp.SABT_DATE);                   
            txtShomMail.Text = inp.SHOM_NAME;

            txtDateMail3.Text = DateTimeSuit.DateTimeUtil.GetYear(inp.TAR_NAMEH);
            txtDateMail2.Text = DateTimeSuit.DateTimeUtil.GetMonth(inp.TAR_NAMEH);
            txtDateMail1.Text = DateTimeSuit.DateTimeUtil.GetDay(inp.TAR_NAMEH);

            this.txtInpSenderOrganization.Value = inp.sender_name;
            this.txtOrgCode.Text = inp.SNDR_TYPE.ToString();


            txtDscrPay.Text = inp.SHARH_PAY;

            txtKeyword.Text = inp.KALEMAT;
            txtSubject.Text = inp.MOZOU1;
            txtSummary.Text = inp.KholaseMokatebe;
            cmdClass.ClearSelection();
            cmdClass.SelectedValue = inp.CLASS_COD;
            cmdNoName.SelectedValue = inp.NOE_NAMEH.ToString();
            DropDnVazName.SelectedValue = inp.VAZ_NAMEH.ToString();
            cmdTypeSend.SelectedValue = inp.SendMethod.ToString();
            // The receivers as loaded are kept in session. SaveAndSend compares lstKarbar against
            // them to decide whether each receiver is updated, inserted or deleted.
            UserSession.pInputForm_Girandeha = inp.dtGirande_All;
            lstKarbar.DataSource = inp.dtGirande_All;
            lstKarbar.DataTextField = "GirandeName";
            lstKarbar.DataValueField = "Girande";
            lstKarbar.DataBind();
            GlUtils.ListBox2lstboxVeiwState(lstKarbar, ref lstKarbarViewState);

            lstAttach.DataSource = inp.InpAttachedFiles.dtInpAttachedFiles;
            lstAttach.DataTextField = "FileName";
            lstAttach.DataValueField = "FileInputID";
            lstAttach.DataBind();
            if (inp.InpAttachedFiles.dtInpAttachedFiles.Rows.Count > 0)
                btnShowAttach.Enabled = true;
            
            Input OldInp = new Input();

            // A deep copy keeps the snapshot unchanged while GetInputObj_Filled later overwrites
            // fields on the session Input itself.
            UserSession.InputObj_Old = GlUtils.DeepClone<Input>(inp);
            hdnImgFiles.Value = UserSession.pInputFormScan_Files.ToString();
            txtSharheErja.Value = inp.SharheErjaIn.Sharh;

            lstPayro.Items.Clear();
            lstAtfi.Items.Clear();


            // Each Atfi item shows the number and carries DATE_ATFI as its value, the same layout
            // btnAddAtfi_ServerClick builds and SaveAndSend reads.
            sql = "SELECT SHOM_ATFI,DATE_ATFI FROM Atfi where ltrim(rtrim(SHOM_SABT))=@shomSabt";
            DataTable dt = FillTableWithParams(_connection, "Atfi", sql, new SqlParameter("@shomSabt", inp.SHOM_SABT.ToString()));
            foreach (DataRow r in dt.Rows)
            {
                lstAtfi.Items.Add(r["SHOM_ATFI"].ToString());
                lstAtfi.Items[lstAtfi.Items.Count - 1].Value = r["DATE_ATFI"].ToString();
            }

            sql = "SELECT SHOM_PAYR,DATE_PAYR,Payro_ShomSabt, Payro_SabtDate  FROM PAYRo where ltrim(rtrim(SHOM_SABT))=@shomSabt";
             dt = FillTableWithParams(_connection, "PAYRo", sql, new SqlParameter("@shomSabt", inp.SHOM_SABT.ToString()));
            foreach (DataRow r in dt.Rows)
            {
                lstPayro.Items.Add(r["SHOM_PAYR"].ToString());
                // Packs three fields as date|ShomSabt|SabtDate. For example, "A|1234|B" splits in
                // SaveAndSend into Date_Payro A, Payro_ShomSabt 1234 and Payro_SabtDate B.
                lstPayro.Items[lstPayro.Items.Count - 1].Value = r["DATE_PAYR"].ToString() + '|' + r["Payro_ShomSabt"].ToString() + '|' + r["Payro_SabtDate"].ToString();
            }


        }
        finally
        {
            if (_connection != null)
                _connection.Dispose();
        }

        // Stays 0 here. The nonzero codes come from the early returns, and the finally still
        // disposes the connection on those paths.
        return errorCode;
    }

 
    protected void btnSave_Click(object sender, EventArgs e)
    {
        // The message is shown whether the save failed validation, threw an error or succeeded.
        string msg = SaveAndSend();
        GlUtils.ShowMsg(this.Master, "توجه", msg, 350);
    }


    /// <summary>
    /// Validates the form, then writes the whole letter in one transaction. New letters get a
    /// number, plus one Input row per receiver. Edits update, insert or delete receivers against
    /// the loaded snapshot. Atfi, Payro, the zipped images and the attachments are written in both
    /// cases. Returns the message to show.
    /// </summary>
    private  string SaveAndSend()
    {
        // Null when no pages were scanned or received.
        List<byte[]> imgs = UserSession.tmpImageArray as List<byte[]>;
        myMsg = string.Empty;

        // Saving is refused when the working year differs from the current year, unless
        // GrantOldYearSabt is set.
        if (UserSession.WorkingYear.ToString() != UserSession.CurrentYear.ToString()
            && !GlVariables.GrantOldYearSabt)
        {
                 myMsg = "اعمال تغيير در سال قبل امكان پذير نيست!";
        }

        // Each failing check overwrites myMsg, so only the last failing one is reported. With no
        // receivers and no sender, the sender message is returned.
        if (!GlVariables.InputSabtWithoutImage && (imgs == null || imgs.Count() == 0) && lstAttach.Items.Count == 0)
        {
            myMsg = "تصویر نامه وجود ندارد !";
        }

        if (lstKarbar.Items.Count == 0)
        {
            myMsg = "هیچ گیرنده ای انتخاب نشده!";
        }
        if (this.txtInpSenderOrganization.Value.Trim() == string.Empty)
        {
            myMsg = "فرستنده نامه مشخص نشده است";
        }
        
        
        // Returns before any connection is opened.
        if (myMsg != string.Empty)
            return myMsg;
        bool newSabt = false;
        
        Input inp = (Input)UserSession.InputObj;
        SqlConnection _connection = new SqlConnection(UserSession.ConnStr);
        try
        {
            _connection.Open();
            SqlTransaction trn = _connection.BeginTransaction("");
            try
            {
                // Set by btnNew_Click on first load or by LoadMyDocument, so it holds a bool
                // before any save postback.
                if ((bool)this.ViewState["New"] == true)
                {
                    // Mutates and returns the same session object, so the number and receiver
                    // fields assigned later land on it too.
                    inp = GetInputObj_Filled(inp);
                    if (txtShom_Sabt.Text.Trim() != string.Empty)
                    {
                        inp.SHOM_SABT = txtShom_Sabt.Text;

                        // A typed number must pass CheckShomSabt against lstFreeNumbers. On
                        // success it is marked used inside the same transaction; on failure the
                        // transaction is rolled back and the message returned, while the finally
                        // still disposes the connection.
                        myMsg = Automation.Input.CheckShomSabt(txtShom_Sabt.Text, lstFreeNumbers, _connection, trn);
                        if (myMsg == string.Empty)
                            Input_ShomSabt.UpdateFreeShomSabt(GlUtils.Cnv2Long(txtShom_Sabt.Text), _connection, trn);
                        else
                        {
                        trn.Rollback();
                        return myMsg;
                        }
                    }
                    else
                        inp.SHOM_SABT = Input_ShomSabt.InsertNewShomSabt(string.Empty, _connection, trn);

                    // The same inp is reused for every receiver, and InsetToInput overwrites its
                    // receiver-specific fields before each insert.
                    for (int i = 0; i < lstKarbar.Items.Count; i++)
                    {
                        int reciverCode = GlUtils.Cnv2Int( lstKarbar.Items[i].Value);
                        string receiverName = lstKarbar.Items[i].Text;
                        InsetToInput(inp,  reciverCode, receiverName,  _connection,  trn);
                    }

                    myMsg = "با شماره < " + inp.SHOM_SABT + " >ثبت شد";
                    GlUtils.RegLog(myMsg, Path.GetFileName(this.Request.Path), inp.SHOM_SABT, "", "", "", "");
                }
                else
                {
                    // Runs before the Atfi and Payro loops below, which insert every current list
                    // entry again on each edit.
                    Input.DeleteAtfiPayroMailInputHistory(inp.SHOM_SABT, _connection, trn);
                    inp = GetInputObj_Filled(inp);
                    DataTable dt = (DataTable)UserSession.pInputForm_Girandeha;
                    for (int i = 0; i < lstKarbar.Items.Count; i++)
                    {
                        // Receivers present at load are updated, and new ones are inserted. The
                        // loop at 546 then deletes loaded receivers missing from the list. Loaded
                        // {10,20} with list {20,30} updates 20, inserts 30 and deletes 10.
                        DataRow[] rows = dt.Select(string.Format("Girande={0}", GlUtils.Cnv2Int(lstKarbar.Items[i].Value)));
                        if (rows.Length > 0)
                        {
                            inp.GIRANDE = GlUtils.Cnv2Int( lstKarbar.Items[i].Value);
                            inp.UpdateInDabirkhane(_connection, trn, (Input)UserSession.InputObj_Old, true);
                        }
                        else
                        {
                            int reciverCode = GlUtils.Cnv2Int( lstKarbar.Items[i].Value);
                            string receiverName = lstKarbar.Items[i].Text;
                            InsetToInput(inp,  reciverCode, receiverName, _connection, trn);

                        }
                    }
                    foreach (DataRow row in dt.Rows)
                    {
                        if (lstKarbar.Items.FindByValue(row["Girande"].ToString()) == null)
                            Input.DeleteThisGirande(inp.SHOM_SABT, GlUtils.Cnv2Int(row["Girande"]), _connection, trn);
                    }

                    myMsg = "نامه شما اصلاح گرديد";
                    GlUtils.RegLog(myMsg, Path.GetFileName(this.Request.Path), inp.SHOM_SABT, "", "", "", "");
                }
                // Each Atfi entry is inserted for this letter, and the matching Output number is
                // marked through SetResponsed.
                for (int i = 0; i < lstAtfi.Items.Count; i++)
                {
                    Input_Atfi obj = new Input_Atfi(inp);
                    obj.Shom_Atfi = lstAtfi.Items[i].Text;
                    obj.Date_Atfi = lstAtfi.Items[i].Value;
                    obj.Insert( _connection, trn);
                    Output.SetResponsed(obj.Shom_Atfi, _connection, trn);
                }

                for (int i = 0; i < lstPayro.Items.Count; i++)
                {
                    // Requires the two '|' separators written by LoadMyDocument or
                    // btnAddPayro_ServerClick; otherwise arr[1] or arr[2] throws and the save
                    // rolls back.
                    string[] arr = lstPayro.Items[i].Value.Split('|');
                    Input_Payro obj = new Input_Payro();
                    obj.Shom_Sabt = inp.SHOM_SABT;
                    obj.Shom_Payro = lstPayro.Items[i].Text;
                    obj.Date_Payro = arr[0];
                    obj.Payro_ShomSabt = arr[1];
                    obj.Payro_SabtDate = arr[2];
                    obj.Insert(_connection, trn);
                }

                //img
                inp.InpMath.SHOM_SABT = inp.SHOM_SABT;

                // All pages are stored together as one zip under this file name.
                inp.InpMath.FileName = "zipjpgs";


                List<byte[]> images = UserSession.tmpImageArray as List<byte[]>;
                if (images != null && images.Count > 0)
                {
                // Stamps the registration number and date, in Farsi digits, onto the first page
                // only. The stamped page replaces images[0] in the session list itself.
                images[0] = ImageUtil.PaintShomSabtVaTarikhOnImage(images[0], "شماره ثبت : " + GlUtils.Num2Farsi(inp.SHOM_SABT).Trim(), "تاریخ ثبت : " + Automation.GlUtils.Num2Farsi(inp.SABT_DATE).Trim());

                inp.InpMath.Img = Zip.CreateZip(images);
                inp.InpMath.Insert(_connection, trn);
                }

                //save  Attachment
                foreach (DataRow dtRow in inp.InpAttachedFiles.dtInpAttachedFiles.Rows)
                {
                    Automation.Input_AttachedFiles att = new Automation.Input_AttachedFiles();
                    att.ShomSabt = inp.SHOM_SABT;
                    att.FileName = dtRow["FileName"].ToString();
                    att.FileImage = (byte[])dtRow["FileImage"];
                    // The cast requires a boxed int. Any other type throws, which rolls back the
                    // whole save.
                    att.KarbarCode = (int)dtRow["KarbarCode"];
                    att.Insert(_connection,trn);
                }

                // Runs after all inserts, passing the snapshot taken at load.
                if ((bool)this.ViewState["New"] == false)
                    inp.ModifyInDabirkhane(_connection, trn, (Input)UserSession.InputObj_Old, true);

                // Reached only when every step above succeeded.
                trn.Commit();

                // Set only after commit, so the received-record deletion below never follows a
                // failed save.
                newSabt = true;

                // Clears the form and session state for the next letter, while the local inp still
                // holds the saved object used below.
                btnNew_Click(null, null);
            }
            catch (Exception ex)
            {
                myMsg = "خطا .. ثبت نشد" + ex.Message;
                trn.Rollback();
            }
        }
        finally
        {
            if (_connection != null)
                _connection.Dispose();
        }
        // Removes the received record only after a committed save of a letter sent by method 5.
        // This runs through a separate connection string, outside the transaction.
        if (newSabt && inp.SendMethod == 5 && Session["LetterReseived_DataRow"] != null)
        {
            DataRow dr = (DataRow)Session["LetterReseived_DataRow"];
            Input_ReceivedECE.Delete(GlUtils.Cnv2Int(dr["eID"]), UserSession.SecurityConnectionString);
        }
        return myMsg;

    }
    /// <summary>
    /// Inserts one Input row for a receiver, plus its SharhErja and SharhErjaIn history rows, all
    /// on the caller's transaction.
    /// </summary>
    private void InsetToInput(Input inp, int reciverCode, string receiverName, SqlConnection _connection, SqlTransaction trn)
    {
        // The receiver becomes both GIRANDE and LOCATION.
        inp.GIRANDE = inp.LOCATION = reciverCode;
        // reciverCode is an int, so the formatted SQL text carries only its digits.
        object obj = GlUtils.ExecuteScalar(string.Format("SELECT UNIT_CODE FROM j_karbar WHERE Code={0}", reciverCode.ToString()), _connection, trn, 15);

        if (obj != null && obj != DBNull.Value)
            inp.Unit_Code = obj.ToString();
        // Records the path from the current user to the receiver; user 7 and receiver 12 give
        // "7,12".
        inp.TotalErjaCode = UserInfo.Code.ToString() + "," + reciverCode.ToString();
        inp.Insert(_connection, trn);

        Input_SharhErja sh = new Input_SharhErja();
        sh.SHOM_SABT = inp.SHOM_SABT;
        sh.USER_CODE2 = reciverCode;
        sh.TYPE = GlUtils.Cnv2Byte(DropDnVazName.SelectedValue);
        sh.DSCR="ثبت";
        sh.Girande = inp.GIRANDE;
        sh.Insert(_connection, trn);

        Input_SharhErjaIn shIn = new Input_SharhErjaIn();
        shIn.SHOM_SABT = inp.SHOM_SABT;
        shIn.Girande = reciverCode;
        // Builds a history note from a marker line, then registrant, receiver, date and time
        // lines, ending with a blank line.
        shIn.Sharh = "(*)" + Environment.NewLine +
                                   " ثبت كننده:  " + UserInfo.FullName + Environment.NewLine +
                                   " گيرنده:  " + receiverName + Environment.NewLine +
                                   " تاريخ ثبت:  " + UserSession.FCurrentDate + Environment.NewLine +
                                   " ساعت ثبت:  " + DateTimeSuit.DateTimeUtil.GetTime() + Environment.NewLine + Environment.NewLine;
        shIn.Insert(_connection, trn);
        

    }


    /// <summary>
    /// Copies the control values into the given Input and returns the same object.
    /// </summary>
    private Input GetInputObj_Filled(Input inp)
    {
        // An empty organization code is stored as 0.
        inp.SNDR_TYPE = this.txtOrgCode.Text.Trim() == string.Empty ? 0 : GlUtils.Cnv2Int(txtOrgCode.Text);
        inp.sender_name = GlUtils.GetFilteredStr(txtInpSenderOrganization.Value);
        inp.TAR_NAMEH = DateTimeSuit.DateTimeUtil.BuildDateFormat_long(txtDateMail3.Text, txtDateMail2.Text, txtDateMail1.Text, true);
        // Removes every space, including inner ones, so "12 34" becomes "1234".
        inp.SHOM_NAME = GlUtils.GetFilteredStr(txtShomMail.Text).Replace(" ", "").Trim();
        // SelectedItem is always set here, because ClearForm and LoadMyDocument both select an
        // item.
        inp.SendMethod = GlUtils.Cnv2Byte(cmdTypeSend.SelectedItem.Value);

        inp.SHARH_PAY = GlUtils.GetFilteredStr(txtDscrPay.Text);

        inp.NOE_NAMEH = GlUtils.Cnv2Byte(cmdNoName.SelectedItem.Value);


        // The code depends only on which of the two lists have entries.
        inp.ATPAY = GetNoeMokatebe(lstAtfi,  lstPayro);

        inp.KALEMAT = GlUtils.GetFilteredStr(txtKeyword.Text);
        inp.MOZOU1 = GlUtils.GetFilteredStr(txtSubject.Text);
        inp.KholaseMokatebe = GlUtils.GetFilteredStr(txtSummary.Text);


        inp.CLASS_COD = cmdClass.SelectedValue;
        inp.SABT_DATE = DateTimeSuit.DateTimeUtil.BuildDateFormat_long(txtDateSabtYear.Text,txtDateSabtMonth.Text,txtDateSabtDay.Text,true);
        // IN_DATE is always the current date, whatever registration date the boxes show.
        inp.IN_DATE = UserSession.FCurrentDate;
        inp.VAZ_NAMEH = GlUtils.Cnv2Byte(DropDnVazName.SelectedValue);
        return inp;
    }


    /// <summary>
    /// Adds the uploaded file to the attachment DataTable of the session Input. A file name already
    /// in lstAttach is rejected. The new id is MAX(FileInputID)+1, or 1 for an empty table, so ids
    /// 1, 2 and 5 give 6.
    /// </summary>
    protected void btnAttach_Click(object sender, EventArgs e)
    {
        if (FilePayvast.PostedFile.ContentLength > 0)
        {
            string fileName = Path.GetFileName(FilePayvast.PostedFile.FileName);

            if (lstAttach.Items.FindByText(fileName) == null)
            {
                Input inp = (Input)UserSession.InputObj;
                DataRow dtRow = inp.InpAttachedFiles.dtInpAttachedFiles.NewRow();

                if (inp.InpAttachedFiles.dtInpAttachedFiles.Rows.Count > 0)
                {
                    object obj = inp.InpAttachedFiles.dtInpAttachedFiles.Compute("MAX(FileInputID)", "");
                    dtRow["FileInputID"] = GlUtils.Cnv2Long(obj) + 1;
                }
                else
                    dtRow["FileInputID"] = 1;

                lstAttach.Items.Add(fileName);
                lstAttach.Items[lstAttach.Items.Count - 1].Value = dtRow["FileInputID"].ToString();


                // The buffer is sized to the whole stream, which a single Read call then fills.
                byte[] buffer = new byte[FilePayvast.PostedFile.InputStream.Length];
                FilePayvast.PostedFile.InputStream.Read(buffer, 0, (int)FilePayvast.PostedFile.InputStream.Length);
                dtRow["FileImage"] = buffer;
                
                dtRow["FileName"] = Path.GetFileName(FilePayvast.PostedFile.FileName);
                // Stays 0 here; SaveAndSend sets ShomSabt on each Input_AttachedFiles object it
                // builds.
                dtRow["ShomSabt"] = 0;
                dtRow["KarbarCode"] = inp.USER_CODE;
                inp.InpAttachedFiles.dtInpAttachedFiles.Rows.Add(dtRow);
                UserSession.InputObj = inp;
                btnShowAttach.Enabled = true;
                myMsg = "الحاق شد";
                GlUtils.RegLog(myMsg, Path.GetFileName(this.Request.Path), "", "", "", "", "");
                GlUtils.ShowMsg(this.Master, "توجه", myMsg, 350);
            }
            else
                GlUtils.ShowMsg(this.Master, "توجه", "تکراری است", 350);
        }

    }
    /// <summary>
    /// Finds the selected attachment by FileInputID and hands its bytes to the viewer page through
    /// UserSession.tmpObject. The file name travels in the query string. rows[0] assumes the id
    /// exists in the table.
    /// </summary>
    protected void btnShowAttach_Click(object sender, ImageClickEventArgs e)
    {
        if (lstAttach.SelectedValue != string.Empty)
        {
            Input inp = (Input)UserSession.InputObj;
            DataRow[] rows = inp.InpAttachedFiles.dtInpAttachedFiles.Select(string.Format("FileInputID = {0}", lstAttach.SelectedValue));
            string fileName = rows[0]["FileName"].ToString();
            byte[] buf = (byte[])rows[0]["FileImage"];
            UserSession.tmpObject = buf;
            ScriptManager.RegisterStartupScript(this, typeof(Page), "", GlUtils.GetWinOpenScript("pFileViewer.aspx?ID=" + fileName, UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), false);
        }


    }


    /// <summary>
    /// Deletes the table row and the list item for the selected id, keeping both in step.
    /// </summary>
    protected void btnDel_Click(object sender, EventArgs e)
    {
        if (lstAttach.SelectedIndex != -1)
        {
            Input inp = (Input)UserSession.InputObj;
            DataTable attachments= inp.InpAttachedFiles.dtInpAttachedFiles;
            Automation.CSCode.DBManager.TableHandler.DeleteDatatableRowsByCondition(ref attachments, string.Format("FileInputID = {0}", lstAttach.SelectedValue.ToString()));
            lstAttach.Items.RemoveAt(lstAttach.SelectedIndex);
            GlUtils.RegLog(" حذف فایل پیوستی", Path.GetFileName(this.Request.Path), "", "", "", "", "");
        }
    }

      
    /// <summary>
    /// Returns 1 when both lists are empty, 2 for Atfi only, 3 for Payro only and 4 when both have
    /// entries.
    /// </summary>
    private byte GetNoeMokatebe(ListBox lstAtfi, ListBox lstPayro)
    {
        byte result = 1;

        if (lstPayro.Items.Count > 0 && lstAtfi.Items.Count > 0)
            return 4;
        else if (lstPayro.Items.Count > 0)
            result = 3;
        else if (lstAtfi.Items.Count > 0)
            result = 2;

        return result;
    }
    /// <summary>
    /// Reserves a new number dated today in its own short transaction. After commit it refreshes
    /// lstFreeNumbers, so the number can later be typed into txtShom_Sabt and accepted by
    /// CheckShomSabt.
    /// </summary>
    protected void btnFreeNo_Click(object sender, EventArgs e)
    {
        #region
        myMsg = string.Empty;
        if (UserSession.WorkingYear.ToString() != UserSession.CurrentYear.ToString()
           && !GlVariables.GrantOldYearSabt)
        {
            myMsg = "اعمال تغيير در سال قبل امكان پذير نيست";

        }
        else
        {
            SqlConnection _connection = new SqlConnection(UserSession.ConnStr);
            try
            {
                _connection.Open();
                SqlTransaction trn = _connection.BeginTransaction("");
                try
                {
                    string shomSabtAzad = Input_ShomSabt.InsertNewShomSabt(UserSession.FCurrentDate, _connection, trn);
                    trn.Commit();

                    myMsg = "شماره آزاد " + shomSabtAzad + "ثبت شد";
                    GlUtils.RegLog(myMsg, Path.GetFileName(this.Request.Path), string.Empty, string.Empty, "", "", "");
                    LoadFreeNumbers();
                }
                catch (Exception ex)
                {
                    trn.Rollback();
                    myMsg = "خطا " + ex.Message;
                }
            }
            finally
            {
                if (_connection != null)
                    _connection.Dispose();
            }
        }
        #endregion
        Automation.GlUtils.ShowMsg(this.Master, "توجه!", myMsg, 350);
    }
    /// <summary>
    /// Checks in master that the database for the Atfi year exists. It then counts OUTPUT rows with
    /// the typed number and date in that database. A match is added with the date as its value.
    /// </summary>
    protected void btnAddAtfi_ServerClick(object sender, EventArgs e)
    {
        string msg = string.Empty;
        try
        {
            string connStr = "uid=<db-user>;pwd=<db-password>;Connection Timeout=15;Max Pool Size = 2000;Initial Catalog= master;Data Source=" + UserSession.DatabaseServerAdd;
            string sql = "SELECT name FROM sysdatabases WHERE name = @name";

            object objExist = ExecuteScalarWithParams(sql, connStr, new SqlParameter("@name", Dabirkhaneha.GetNewDatabaseName(UserSession.DatabaseName, DateTimeSuit.DateTimeUtil.GetYearFixed(txtAtfiYear.Text))));
            if (objExist == null)
            {
                msg = "نامه عطفي مورد نظر وجود ندارد";
                GlUtils.ShowMsg(this.Master, "توجه", msg, 350);
            }
            else
            {
                string AtfiDate = DateTimeSuit.DateTimeUtil.BuildDateFormat_long(txtAtfiYear.Text, txtAtfiMonth.Text, txtAtfiDay.Text, true);

                connStr = "uid=<db-user>;pwd=<db-password>;;Connection Timeout=15;Max Pool Size = 2000;Initial Catalog= " + Dabirkhaneha.GetNewDatabaseName(UserSession.DatabaseName, DateTimeSuit.DateTimeUtil.GetYearFixed(txtAtfiYear.Text)) + ";Data Source=" + UserSession.DatabaseServerAdd;
                sql = "SELECT count(*)  FROM OUTPUT WHERE ltrim(rtrim(SHOM_SABT))=@shomSabt AND SABT_DATE = @sabtDate";
                // count(*) comes back as int, so the cast holds whenever the query runs.
                if ((int)ExecuteScalarWithParams(sql, connStr, new SqlParameter("@shomSabt", txtShomAtfi.Value.Trim()), new SqlParameter("@sabtDate", AtfiDate)) != 0)
                {
                    // A number already in the list is ignored without a message.
                    if (lstAtfi.Items.FindByText(txtShomAtfi.Value) == null)
                    {
                        lstAtfi.Items.Add(txtShomAtfi.Value);
                        lstAtfi.Items[lstAtfi.Items.Count - 1].Value = AtfiDate.Trim();

                    }
                }
                else
                {
                    msg = "نامه عطفي مورد نظر وجود ندارد";
                    GlUtils.ShowMsg(this.Master, "توجه", msg, 350);
                }
            }
        }
        catch (Exception ex)
        {
            msg = ex.Message;
            GlUtils.ShowMsg(this.Master, "توجه", msg, 350);
        }
    }
    /// <summary>
    /// Resolves the Payro letter in its year database. With chkMabda checked, the typed value is
    /// matched as letter number plus date and the matching SHOM_SABT is returned. Unchecked, it
    /// must itself be an existing SHOM_SABT. The item value then packs date|SHOM_SABT|SABT_DATE.
    /// </summary>
    protected void btnAddPayro_ServerClick(object sender, EventArgs e)
    {
        string msg = string.Empty;
        try
        {
            string connStr = "uid=<db-user>;pwd=<db-password>;Connection Timeout=15;Max Pool Size = 2000;Initial Catalog= master;Data Source=" + UserSession.DatabaseServerAdd;
            string sql = "SELECT name FROM sysdatabases WHERE name = @name";

            object objExist = ExecuteScalarWithParams(sql, connStr, new SqlParameter("@name", Dabirkhaneha.GetNewDatabaseName(UserSession.DatabaseName, DateTimeSuit.DateTimeUtil.GetYearFixed(txtPayroYear.Text))));
            if (objExist == null)
            {
                msg = "نامه پیرو مورد نظر وجود ندارد";
                GlUtils.ShowMsg(this.Master, "توجه", msg, 350);
            }
            else
            {
                string PayroDate = DateTimeSuit.DateTimeUtil.BuildDateFormat_long(txtPayroYear.Text, txtPayroMonth.Text, txtPayroDay.Text, true);

                connStr = "uid=<db-user>;pwd=<db-password>;;Connection Timeout=15;Max Pool Size = 2000;Initial Catalog= " + Dabirkhaneha.GetNewDatabaseName(UserSession.DatabaseName, DateTimeSuit.DateTimeUtil.GetYearFixed(txtPayroYear.Text)) + ";Data Source=" + UserSession.DatabaseServerAdd;
                object objShomSabt = null;
                if (this.chkMabda.Checked)
                {
                    sql = "SELECT SHOM_SABT FROM INPUT WHERE ltrim(rtrim(SHOM_NAME))=@shomName AND TAR_NAMEH = @tarNameh";
                    objShomSabt = ExecuteScalarWithParams(sql, connStr, new SqlParameter("@shomName", txtShomPayro.Value.Trim()), new SqlParameter("@tarNameh", PayroDate));
                }
                else
                {
                    sql = "SELECT count(*)  FROM INPUT WHERE ltrim(rtrim(SHOM_SABT))=@shomSabt ";
                    if ((int)ExecuteScalarWithParams(sql, connStr, new SqlParameter("@shomSabt", txtShomPayro.Value.Trim())) != 0)
                        objShomSabt = txtShomPayro.Value.Trim();
                }
                // Null means no matching letter was found.
                if (objShomSabt != null)
                {
                    if (lstPayro.Items.FindByText(txtShomPayro.Value) == null)
                    {
                        lstPayro.Items.Add(txtShomPayro.Value);
                        sql = "SELECT SABT_DATE FROM INPUT WHERE ltrim(rtrim(SHOM_SABT))=@shomSabt ";
                        // If no row comes back, the null concatenates as empty text, giving
                        // "D|1234|", which still splits into three parts.
                        object SabtDate = ExecuteScalarWithParams(sql, connStr, new SqlParameter("@shomSabt", objShomSabt.ToString()));
                        lstPayro.Items[lstPayro.Items.Count - 1].Value = PayroDate + '|' + objShomSabt + '|' + SabtDate;

                    }
                }
                else
                {
                    msg = "نامه پیرو مورد نظر وجود ندارد";
                    GlUtils.ShowMsg(this.Master, "توجه", msg, 350);
                }
            }
        }
        catch (Exception ex)
        {
            msg = ex.Message;
            GlUtils.ShowMsg(this.Master, "توجه", msg, 350);
        }
    }
    /// <summary>
    /// Loads the outgoing letter from the Atfi year database and renders it to docx bytes in
    /// session for WordContainerCustomShow1. Any failure is reported as not found, with the
    /// exception text.
    /// </summary>
    protected void btnShowAtfi_Click(object sender, ImageClickEventArgs e)
    {
        if (txtShomAtfi.Value.Trim() != string.Empty)
        {
            try
            {

                string dataBaseName = Dabirkhaneha.GetNewDatabaseName(UserSession.DatabaseName, DateTimeSuit.DateTimeUtil.GetYearFixed(txtAtfiYear.Text));
                SqlConnection _connection = new SqlConnection(Automation.GlUtils.GetConnStr(dataBaseName));
                try
                {
                    _connection.Open();
                    Output outOld = new Output(txtShomAtfi.Value, _connection, null, true);
                    outOld.PrintWithEmzaImage = true;
                    UserSession.uploadAction1DocByteArray = OpenXmlGemBox.CreateDocXReplacedFile_OpenXML(outOld);
                    ClientScript.RegisterStartupScript(typeof(Page), "", GlUtils.GetWinOpenScript("WordContainerCustomShow1.aspx?ID=build|show|pInputForm1", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), false);
                }
                finally
                {
                    if (_connection != null)
                        _connection.Dispose();
                }
            }
            catch (Exception ex)
            {
                Automation.GlUtils.ShowMsg(this.Master, "توجه", "نامه عطفی مورد نظر وجود ندارد" + ex.Message, 350);
            }
        }
    }
    /// <summary>
    /// Resolves SHOM_SABT the same way as btnAddPayro_ServerClick, then loads the Input into
    /// UserSession.tmpInpObject for the modal InputViewer. If the checked search finds nothing,
    /// ToString on null throws and the catch reports not found.
    /// </summary>
    protected void btnShowPayro_Click(object sender, ImageClickEventArgs e)
    {
        try
        {
            string payroDate = DateTimeSuit.DateTimeUtil.BuildDateFormat_long(txtPayroYear.Text, txtPayroMonth.Text, txtPayroDay.Text, true);
            string dataBaseName = Dabirkhaneha.GetNewDatabaseName(UserSession.DatabaseName, DateTimeSuit.DateTimeUtil.GetYearFixed(txtPayroYear.Text));
            string sql;
            object objShomSabt;
            if (this.chkMabda.Checked)
            {
                sql = "SELECT SHOM_SABT FROM INPUT WHERE ltrim(rtrim(SHOM_NAME))=@shomName AND TAR_NAMEH = @tarNameh";
                objShomSabt = ExecuteScalarWithParams(sql, Automation.GlUtils.GetConnStr(dataBaseName), new SqlParameter("@shomName", txtShomPayro.Value.Trim()), new SqlParameter("@tarNameh", payroDate));
            }
            else
                objShomSabt = txtShomPayro.Value.Trim();
            
                UserSession.tmpInpObject = new Automation.Input(objShomSabt.ToString(), GlUtils.GetConnStr(dataBaseName), -1, -1, true);
                ClientScript.RegisterStartupScript(typeof(Page), "", GlUtils.GetWinModalScript("InputViewer.aspx", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), false);

        }
        catch (Exception ex)
        {
                Automation.GlUtils.ShowMsg(this.Master, "توجه", "نامه پیرو مورد نظر وجود ندارد" + ex.Message, 350);
        }
    }
   
    /// <summary>
    /// Also clears the entry box so the removed number is not resubmitted by accident.
    /// </summary>
    protected void btnRemovePayro_Click(object sender, ImageClickEventArgs e)
    {
        if (lstPayro.SelectedIndex != -1)
        {
            lstPayro.Items.RemoveAt(lstPayro.SelectedIndex);
            txtShomPayro.Value = string.Empty;
        }

    }
    protected void btnRemoveAtfi_Click(object sender, ImageClickEventArgs e)
    {
        if (lstAtfi.SelectedIndex != -1)
        {
            lstAtfi.Items.RemoveAt(lstAtfi.SelectedIndex);
            txtShomAtfi.Value = string.Empty;
        }

    }
     
    protected void DropDownList1_SelectedIndexChanged(object sender, EventArgs e)
    {
        SqlConnection _connection = new SqlConnection(Session["ConnStr"].ToString());
        try
        {
            _connection.Open();
            string[] s = cmbGrpErja.SelectedValue.ToString().Split(',');
            foreach (string str in s)
            {
                ListItem item = new ListItem(Automation.j_Karbar.GetUserFulName(GlUtils.Cnv2Int(str), _connection), str.ToString());
                lstKarbar.Items.Add(item);
            }
            GlUtils.ListBox2lstboxVeiwState(lstKarbar, ref lstKarbarViewState);
        }
        finally
        {
            if (_connection != null)
                _connection.Dispose();
        }
        
    }
    /// <summary>
    /// Opens the scan window only once a sender has been entered.
    /// </summary>
    protected void btnScan_Click(object sender, EventArgs e)
    {
        #region new
        if (this.txtInpSenderOrganization.Value.Trim() == string.Empty)
        {
            GlUtils.ShowMsg(this.Master, "توجه", "فرستنده نامه مشخص نشده است", 350);
            return;
        }
        ScriptManager.RegisterStartupScript(this, typeof(Page), "modal", GlUtils.GetWinOpenScript("SabteVarede.aspx", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), false);
        #endregion
    }
    /// <summary>
    /// Looks for another registration with the same letter number, in any of three digit forms, and
    /// the same letter date. The current database is searched first, then the database for the
    /// letter's year. Returns a message naming it, or empty when none is found.
    /// </summary>
    private string CheckIfAlreadyExit()
    {
        string alreadyExists = string.Empty;
        //from this year

        string shomSabt = txtShom_Sabt.Text.Trim();
        
            // The three spellings cover whichever digit form the stored SHOM_NAME uses.
            string mNameNoZero = Automation.GlUtils.NumFarzin2Latin(txtShomMail.Text).Trim();
            string mNameYesZero = Automation.GlUtils.Num2Farsi(txtShomMail.Text).Trim();
            string mNameOldFormat = Automation.GlUtils.NumLatin2Farzin(txtShomMail.Text).Trim();
            string year = txtDateMail3.Text;
            // Pads month and day to two digits, so 5 and 9 become 05 and 09, joined as year/05/09.
            string month = txtDateMail2.Text.Trim().PadLeft(2, '0');
            string day = txtDateMail1.Text.Trim().PadLeft(2, '0');
            string shomNameDate = year + "/" + month + "/" + day;

            string sql =
                "select (Shom_Sabt+ 'و  فرستنده ' +Sender_name) as Sender from  Input  WHERE  ltrim(rtrim(SHOM_SABT)) <> @shomSabt AND (ltrim(rtrim(SHOM_NAME))= @name1 OR ltrim(rtrim(SHOM_NAME))= @name2  OR ltrim(rtrim(SHOM_NAME))= @name3) AND  TAR_NAMEH = @tarNameh ";

            // Only the Sender column of the first matching row is returned.
            object BackObj = ExecuteScalarWithParams(sql, UserSession.ConnStr,
                new SqlParameter("@shomSabt", shomSabt), new SqlParameter("@name1", mNameNoZero), new SqlParameter("@name2", mNameYesZero),
                new SqlParameter("@name3", mNameOldFormat), new SqlParameter("@tarNameh", shomNameDate));
        
        if (BackObj != null)
            alreadyExists = "این نامه قبلا باشماره " + BackObj.ToString() + " ثبت شده است";
        else
        {
        //check from arzf shodeh
            string arzfConnStr = "uid=<db-user>;pwd=<db-password>;Connection Timeout=15;Max Pool Size = 2000;Initial Catalog= master;Data Source=" + UserSession.DatabaseServerAdd;
            string arzfSQL = "SELECT name FROM sysdatabases WHERE name = @name";

            // The year database is queried only if master lists it.
            object objExist = ExecuteScalarWithParams(arzfSQL, arzfConnStr, new SqlParameter("@name", Dabirkhaneha.GetNewDatabaseName(UserSession.DatabaseName, year)));
            if (objExist != null)
            {
               arzfConnStr = "uid=<db-user>;pwd=<db-password>;Connection Timeout=15;Max Pool Size = 2000;Initial Catalog= " + Dabirkhaneha.GetNewDatabaseName(UserSession.DatabaseName, year) + ";Data Source=" + UserSession.DatabaseServerAdd;
               sql =
               "select (Shom_Sabt+ 'و  فرستنده ' +Sender_name) as Sender from  Input  WHERE  ltrim(rtrim(SHOM_SABT)) <> @shomSabt AND (ltrim(rtrim(SHOM_NAME))= @name1 OR ltrim(rtrim(SHOM_NAME))= @name2  OR ltrim(rtrim(SHOM_NAME))= @name3)  AND  TAR_NAMEH = @tarNameh ";

                BackObj = ExecuteScalarWithParams(sql, arzfConnStr,
                    new SqlParameter("@shomSabt", shomSabt), new SqlParameter("@name1", mNameNoZero), new SqlParameter("@name2", mNameYesZero),
                    new SqlParameter("@name3", mNameOldFormat), new SqlParameter("@tarNameh", shomNameDate));

                    if (BackObj != null)
                alreadyExists = "این نامه قبلا باشماره " + BackObj.ToString() + " ثبت شده است";
            }
        }
        return alreadyExists;
    }

    /// <summary>
    /// Runs on the caller's open connection without a transaction, with a 15-second command
    /// timeout, and returns a table named tableName.
    /// </summary>
    private static DataTable FillTableWithParams(SqlConnection connection, string tableName, string sql, params SqlParameter[] parameters)
    {
        using (SqlCommand command = new SqlCommand(sql, connection))
        using (SqlDataAdapter adapter = new SqlDataAdapter(command))
        {
            command.CommandTimeout = 15;
            command.Parameters.AddRange(parameters);
            DataTable table = new DataTable(tableName);
            adapter.Fill(table);
            return table;
        }
    }

    /// <summary>
    /// Opens and disposes its own connection per call. ExecuteScalar returns null when there are no
    /// rows, which callers read as not found.
    /// </summary>
    private static object ExecuteScalarWithParams(string sql, string connStr, params SqlParameter[] parameters)
    {
        using (SqlConnection connection = new SqlConnection(connStr))
        using (SqlCommand command = new SqlCommand(sql, connection))
        {
            command.CommandTimeout = 15;
            command.Parameters.AddRange(parameters);
            connection.Open();
            return command.ExecuteScalar();
        }
    }

}
