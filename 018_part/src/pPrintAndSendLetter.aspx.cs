/*
 * Drives a page for printing or electronically sending an outgoing letter. Page_Load checks the
 * session and access rights, and can load a letter whose number arrives in the query string.
 * LoadDoc reads recipients, attachments and signer data from the database and stores the loaded
 * Output in UserSession.outputObj. The print and send handlers read that same session object back.
 * They pass it to PrepairToPrintOrEmail, which copies the checked recipients and options onto it
 * and, for sending, builds an Email_Send and a SendXML in the session. A popup window then opens
 * to do the printing or sending.
 */
using System;
using System.IO;
using System.Web;
using System.Web.UI;
using Automation;

public partial class pPrintAndSendLetter : System.Web.UI.Page
{
    protected Telerik.Web.UI.RadButton btnPrint;
    protected System.Web.UI.WebControls.Label Label1;
    /// <summary>
    /// Holds the registration number that LoadDoc, the recipient queries and SendXML.LetterNo all
    /// use as the letter key.
    /// </summary>
    protected System.Web.UI.WebControls.TextBox txtShom_Sabt;
    protected System.Web.UI.WebControls.ImageButton btnSearch;
    protected System.Web.UI.WebControls.Label Label2;
    protected System.Web.UI.WebControls.TextBox txtSabt_date;
    protected System.Web.UI.WebControls.Label Label4;
    protected Telerik.Web.UI.RadListBox lstGirande;
    protected System.Web.UI.WebControls.Label Label5;
    protected Telerik.Web.UI.RadListBox lstGirandeRoo;
    protected System.Web.UI.WebControls.Label Label3;
    /// <summary>
    /// Each item's value is a FileOutputAttachID, matched against rows of
    /// OutAttachedFiles.dtOutAttachedFiles when attaching or opening files.
    /// </summary>
    protected System.Web.UI.WebControls.CheckBoxList chkListAttached;
    protected System.Web.UI.WebControls.ImageButton btnShowAttachedFile;
    protected System.Web.UI.WebControls.CheckBox chkPrintParafkonande;
    /// <summary>
    /// Item 1 is the option to print with the signature image; Page_Load disables it unless the
    /// user's AccessLimit contains "X".
    /// </summary>
    protected System.Web.UI.WebControls.RadioButtonList rdoEmza;
    protected System.Web.UI.WebControls.Label lblEmza;
    protected System.Web.UI.WebControls.TextBox txtEmza;
    protected System.Web.UI.WebControls.Label lblZirEmza;
    protected System.Web.UI.WebControls.TextBox txtZirEmza;
    protected System.Web.UI.WebControls.Label lblSlogan1;
    protected System.Web.UI.WebControls.TextBox txtSlogan;
    protected System.Web.UI.WebControls.Label lblSlogan0;
    protected System.Web.UI.WebControls.TextBox txtDeptCode;
    protected Telerik.Web.UI.RadListBox lstGirande_Sent;
    protected Telerik.Web.UI.RadButton btnSend_ECE;
    protected System.Web.UI.WebControls.TextBox txtSendStatus;
    protected Telerik.Web.UI.RadListBox lstGirandeRoo_Sent;

    #region PublicProperties
    /// <summary>
    /// Receives the "ID" query-string value in Page_Load; when present, that letter is loaded at
    /// once.
    /// </summary>
    private string MySetting = string.Empty;
    private string myMsg = string.Empty;
    #endregion
    #region FormMethod

    /// <summary>
    /// Gives typed access to the current profile by casting Context.Profile.
    /// </summary>
    protected System.Web.Profile.DefaultProfile Profile
    {
        get { return (System.Web.Profile.DefaultProfile)Context.Profile; }
    }
    /// <summary>
    /// Gives typed access to the application by casting Context.ApplicationInstance to the
    /// generated global class.
    /// </summary>
    protected ASP.global_asax ApplicationInstance
    {
        get
        {
            return (ASP.global_asax)Context.ApplicationInstance;
        }
    }
    #endregion

        
    /// <summary>
    /// Runs the session and access checks on every request, before the early postback return, so
    /// they apply to button clicks as well.
    /// </summary>
    protected void Page_Load(object sender, EventArgs e)
    {
        #region Check Session and AccessLimit
        if (UserInfo.Code == null)
            Response.Redirect("plogin.aspx?ID=20", true);

        ScriptManager scriptMan = (ScriptManager)Master.FindControl("RadScriptManager1");
        scriptMan.RegisterPostBackControl(this.btnShowAttachedFile);

        // This is reapplied on each request because the page never re-enables the item.
        if (!UserInfo.AccessLimit.Contains("X"))//ExcludedMode
        {
            rdoEmza.Items[1].Enabled = false;
        }

        #endregion
        // Postbacks skip the rest of the setup unless UserSession.tmpMsg holds text, so the event
        // handlers see the controls as the user left them.
        if (IsPostBack && UserSession.tmpMsg == string.Empty)
            return;
        
        if (!IsPostBack)
            GlUtils.RegLog("Entrance", Path.GetFileName(Request.Path), "", "", "", "", "");
        // Users without "C" in AccessLimit are sent to the main panel. The login check above has
        // already ended the response for users with no code.
        if (!UserInfo.AccessLimit.Contains("C"))//Create Access
        {
            Response.Redirect("pMainPanel.aspx?ID=2");
        }

        MySetting = Request.QueryString["ID"];
        if(MySetting !=null)
        {
            txtShom_Sabt.Text = MySetting;
            txtSabt_date.Text = UserSession.FCurrentDate;
            // Loads the letter as if the search button were pressed. A number that converts to a
            // positive integer gets the first notice; zero, a negative or a non-numeric value gets
            // the second.
            btnSearch_Click(null, null);
            if (GlUtils.Cnv2Int(txtShom_Sabt.Text) > 0)
                myMsg = "با شماره <" + txtShom_Sabt.Text + ">ثبت شد";
            else
                myMsg = "با شماره <" + txtShom_Sabt.Text + ">ثبت موقت  شد";
            GlUtils.ShowAlert(Master, "توجه", myMsg, Telerik.Web.UI.NotificationPosition.TopRight, 350);
        }

        // Runs after LoadDoc, so it overrides the visibility LoadDoc gave this button on the first
        // load.
        btnShowAttachedFile.Visible = false;
        txtShom_Sabt.Focus();
    }

    /// <summary>
    /// Any exception from LoadDoc is shown as a message with the exception text, and the page stays
    /// as it is.
    /// </summary>
    protected void btnSearch_Click(object sender, EventArgs e)
    {
        try
        {
            LoadDoc();
        }
        catch (Exception ex)
        {
            GlUtils.ShowMsg(Master, "نامه مورد نظر وجود ندارد", ex.Message, 350);
        }
    }
    /// <summary>
    /// Resets the previous output state, then fills both recipient lists and the attachment list.
    /// It stores the Output in the session and turns printing and sending off when the text or the
    /// signature image is missing.
    /// </summary>
    private void LoadDoc()
    {
        // A blank number stops before anything is cleared, so the previously loaded letter remains
        // in the session.
        if (txtShom_Sabt.Text.Trim() == string.Empty)
        {
            GlUtils.ShowMsg(Master, "توجه", "شماره ثبت وارد نشده است", 350);
            return;
        }

        GlUtils.ClearAllOutputElements();
        UserSession.uploadAction1DocByteArray = null;
        // Empties this page's folder under the user's temp directory, including subfolders, so
        // files from an earlier letter do not linger.
        GlUtils.ClearDirectory(UserInfo.TmpDirectory + "pPrintAndSendLetter", "*.*", System.IO.SearchOption.AllDirectories);

        using (System.Data.SqlClient.SqlConnection cn = new System.Data.SqlClient.SqlConnection(UserSession.ConnStr.ToString()))
        {
            cn.Open();

            lstGirande.DataSource = Automation.j_Girande.GetDataTable_GirAsli(txtShom_Sabt.Text, cn);
            lstGirande.DataTextField = "GirandeAshkhas";
            lstGirande.DataValueField = "GirCode";
            lstGirande.DataBind();

            // Item values are '|'-separated, with the first part an organization code. That
            // organization's email becomes the item tooltip. A failed lookup is swallowed, so the
            // item simply has no tooltip.
            foreach (Telerik.Web.UI.RadListBoxItem myItem in lstGirande.Items)
            {
                char[] separator = { '|' };
                string[] strValues = myItem.Value.Split(separator);
                try
                {
                    OrgDefine mOrg = new OrgDefine(Automation.GlUtils.Cnv2Int(strValues[0]));
                    myItem.Attributes.Add("title", mOrg.Email);
                }
                catch (Exception)
                {
                }
            }


            lstGirandeRoo.DataSource = Automation.j_Girande.GetDataTable_GirRoonevesht(txtShom_Sabt.Text, cn);
            lstGirandeRoo.DataTextField = "GirandeAshkhas";
            lstGirandeRoo.DataValueField = "GirCode";
            lstGirandeRoo.DataBind();

            foreach (Telerik.Web.UI.RadListBoxItem myItem in lstGirandeRoo.Items)
            {
                char[] separator = { '|' };
                string[] strValues = myItem.Value.Split(separator);
                try
                {
                    OrgDefine mOrg = new OrgDefine(Automation.GlUtils.Cnv2Int(strValues[0]));
                    myItem.Attributes.Add("title", mOrg.Email);
                }
                catch (Exception)
                {
                }
            }

            // This session object is the only link to btnPrint_Click, btnSend_ECE_Click and
            // ImageButton1_Click, so those handlers need a successful search earlier in the same
            // session.
            Output outObj = new Output(txtShom_Sabt.Text, cn, (System.Data.SqlClient.SqlTransaction)null, true);
            UserSession.outputObj = outObj;

            if (outObj.SendStatus == EnumGeneral.eLetter_SendStatus.OK)
                txtSendStatus.Text = "ECE قبلا با موفقیت ارسال شده";

            // The attachment list is bound only when rows exist. Otherwise its items from an
            // earlier letter are not rebound here.
            if (outObj.OutAttachedFiles.dtOutAttachedFiles.Rows.Count > 0)
            {
                chkListAttached.DataSource = outObj.OutAttachedFiles.dtOutAttachedFiles;
                chkListAttached.DataTextField = "AttachedFileName";
                chkListAttached.DataValueField = "FileOutputAttachID";
                chkListAttached.DataBind();
                btnShowAttachedFile.Visible = true;
            }
            else
                btnShowAttachedFile.Visible = false;

            txtSabt_date.Text = outObj.SABT_DATE;
            txtEmza.Text = outObj.JKarbar_Signer.EmzaTitle;
            txtZirEmza.Text = outObj.JKarbar_Signer.ZirEmza;
         
            ViewState["DeptName"] = outObj.DepartmentName;

            // This early return, like the one below, leaves the using block before the slogan is
            // set, and the buttons stay disabled until a later search enables them.
            if (!outObj.OutMatn.MatnIsValid)
            {
                btnPrint.Enabled = btnSend_ECE.Enabled = false;
                GlUtils.ShowMsg(Master, "هشدار!", "متن نامه پیدا نشد", 350);
                return;
            }
            if (!outObj.JKarbar_Signer.HaveEmzaImage)
            {
                btnPrint.Enabled = btnSend_ECE.Enabled = false;
                GlUtils.ShowMsg(Master, "هشدار!", "کاربر امضاکننده، تصویر امضا ندارد", 350);
                return;
            }
        }
        txtSlogan.Text = new SystemSetting().OutputSlogan;
    }
    /// <summary>
    /// Prepares the session Output for printing. The action name written to the log has any error
    /// text appended. On success it opens the print container in a window sized to the user's
    /// screen.
    /// </summary>
    protected void btnPrint_Click(object sender, EventArgs e)
    {
        Output outObj = UserSession.outputObj;

        string Ret_Msg = PrepairToPrintOrEmail(outObj, false);

        if (outObj != null)
            GlUtils.RegLog("btnPrint_Click" + Ret_Msg, Path.GetFileName(Request.Path), string.Empty, outObj.SHOM_SABT, outObj.TYPE_CODE.ToString(), outObj.TYPE_DATE, outObj.TYPE_TIME);

        if (Ret_Msg == string.Empty)
        {
            ScriptManager.RegisterStartupScript(this.Page, typeof(System.Web.UI.Page), "", GlUtils.GetWinOpenScript("WordContainerOutPrint.aspx?ID=print|pPrintAndSendLetter", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), false);
        }
        else
            GlUtils.ShowMsg(Master, "خطا ! ", Ret_Msg, 450);

    }
    /// <summary>
    /// Works like btnPrint_Click, but prepares for sending so that the email and SendXML objects
    /// are also built. The container window opens in "email" mode.
    /// </summary>
    protected void btnSend_ECE_Click(object sender, EventArgs e)
    {
        Output outObj = UserSession.outputObj;

        string Ret_Msg = PrepairToPrintOrEmail(outObj, true);

        if (outObj != null)
            GlUtils.RegLog("btnSend_ECE_Click" + Ret_Msg, Path.GetFileName(Request.Path), string.Empty, outObj.SHOM_SABT, outObj.TYPE_CODE.ToString(), outObj.TYPE_DATE, outObj.TYPE_TIME);

        if (Ret_Msg == string.Empty)
            ScriptManager.RegisterStartupScript(this.Page, typeof(System.Web.UI.Page), "", GlUtils.GetWinOpenScript("WordContainerOutPrint.aspx?ID=email|pPrintAndSendLetter", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight),false);
        else
            GlUtils.ShowMsg(Master, "خطا ! ", Ret_Msg, 450);

    }
    /// <summary>
    /// Returns an empty string on success and an error text otherwise. Exceptions thrown inside the
    /// try block become their message, so callers only need to test for an empty result.
    /// </summary>
    private string PrepairToPrintOrEmail(Output outP, bool SendEmail)
    {
        string Error_Message = string.Empty;

        if (outP == null)
        {
            return "هیچ نامه ای انتخاب نشده است";
        }


        #region mMail config
        // Collects recipient addresses and the subject. When sending, it is stored in
        // UserSession.emailToSendObj.
        Email_Send mMail = new Email_Send();// this is not used by members , only for save tolist and cclist and other property.members is used
        mMail.Subject = GlVariables.CustomerInfo.OrganizationName + " - " + outP.MOZOU;
        mMail.Text = mMail.Subject;
        #endregion

        #region mSendXml config
        SendXML mSendXml = new SendXML();
        #endregion
       
        #region Girande&GirandeRoo
        string Girandes = string.Empty;
        try
        {
            int counter_for_receiver = 0;
            foreach (Telerik.Web.UI.RadListBoxItem item in lstGirande.CheckedItems)
            {
                // Writes the changed text back onto the list item itself, so each '/' also appears
                // as a line break in the list control.
                item.Text = item.Text.Replace("/", Environment.NewLine);
                Girandes = Girandes + item.Text + Environment.NewLine;
                if (SendEmail)
                {
                    try
                    {
                        char[] separator = { '|' };
                        string[] strValues = item.Value.Split(separator);
                        OrgDefine mOrg = new OrgDefine(Automation.GlUtils.Cnv2Int(strValues[0]));
                        mMail.ToList.Add(mOrg.Email);

                        // The first recipient whose lookup succeeds becomes the main Receiver. The
                        // counter rises only after a successful lookup, so if the first lookup
                        // throws, the next checked item takes that place.
                        if (counter_for_receiver == 0)
                        {
                            counter_for_receiver++;// in this case for first item nothing """Or"""(see MarkUp)
                            mSendXml.Receiver.Organization = mOrg.Name;
                            mSendXml.Receiver.Code = mOrg.Code.ToString();
                            mSendXml.Receiver.ReceiveType = Automation.eReceiveType.ToPublic;
                        }
                        else
                        {
                            Automation.Receiver1 mReceiver1 = new Receiver1();
                            mReceiver1.Organization = mOrg.Name;
                            mReceiver1.Code = mOrg.Code.ToString();
                            mReceiver1.ReceiveType = Automation.eReceiveType.ToPublic;
                            mSendXml.OtherReceivers.Add(mReceiver1);
                        }


                    }
                    catch (Exception)
                    {
                    }
                }
            }

            //Roonevesht
            string GirandeRoos = string.Empty;
            // Carbon-copy recipients always go to OtherReceivers with type AndCc, and their emails
            // are also added to ToList.
            foreach (Telerik.Web.UI.RadListBoxItem item in lstGirandeRoo.CheckedItems)
            {
                GirandeRoos = GirandeRoos + item.Text + Environment.NewLine;
                if (SendEmail)
                {
                    #region mMail config-Roo
                    try
                    {
                        char[] separator = { '|' };
                        string[] strValues = item.Value.Split(separator);
                        OrgDefine mOrg = new OrgDefine(Automation.GlUtils.Cnv2Int(strValues[0]));
                        mMail.ToList.Add(mOrg.Email);
                        #region mSendXml config-Roo
                        Automation.Receiver1 mReceiver1 = new Receiver1();
                        mReceiver1.Organization = mOrg.Name;
                        mReceiver1.Code = mOrg.Code.ToString();
                        mReceiver1.ReceiveType = Automation.eReceiveType.AndCc;
                        mSendXml.OtherReceivers.Add(mReceiver1);
                        #endregion
                    }
                    catch (Exception)
                    {
                    }
                    #endregion
                }
            }
            // When nothing is checked, only the error text is set and the method carries on. When
            // sending, the empty ToList then returns the no-address message instead.
            if (Girandes == string.Empty && GirandeRoos == string.Empty)
                Error_Message = "هیچ گیرنده و یا رونوشتی انتخاب نشده است";
            else
            {
                // Strips the trailing separator: "A\r\nB\r\n" becomes "A\r\nB" where NewLine is
                // "\r\n".
                if (Girandes != string.Empty)
                    Girandes = Girandes.Remove(Girandes.Length - Environment.NewLine.Length);//حذف آخرین اینتر
                if (GirandeRoos != string.Empty)
                    GirandeRoos = GirandeRoos.Remove(GirandeRoos.Length - Environment.NewLine.Length);//حذف آخرین اینتر

                outP.Girande_all = Girandes;
                outP.GirandeRoo_all = GirandeRoos;

                bool PrintWihEmzaImg = false;

                // The signature image is used when sending, when option 1 of rdoEmza is selected,
                // or when the session flag is true. A missing flag converts to false.
                if (SendEmail || rdoEmza.Items[1].Selected || Convert.ToBoolean(HttpContext.Current.Session["AllowDigitalSignature"]))
                    PrintWihEmzaImg = true;
                outP.PrintWithEmzaImage = PrintWihEmzaImg;

                //tamine chap
                outP.AllParafkonandeToPrint = string.Empty;
                // Adds each signer name followed by a line break, except the last entry in the
                // collection. With three entries, cnt runs 1, 2, 3 and only the first two names
                // are added.
                if (chkPrintParafkonande.Checked)
                {
                    int cnt = 1;
                    foreach (Output_ParafTable item in outP.OutParafTable.OutParafCollection)
                    {
                        if (cnt < outP.OutParafTable.OutParafCollection.Count)
                            outP.AllParafkonandeToPrint = outP.AllParafkonandeToPrint + item.SignerName + Environment.NewLine;
                        cnt++;
                    }
                    outP.AllParafkonandeToPrint = outP.AllParafkonandeToPrint;

                    
                }
            }
            #endregion
            

            #region mMail config-checkout
            if (SendEmail)
            {
                if (mMail.ToList.Count == 0 && mMail.CcList.Count == 0)
                {
                    return "هیچیک از گیرنده ها و یا رونوشتها آدرس ایمیل ندارد ";
                }
                UserSession.emailToSendObj = mMail;
                #region mSendXml config-checkout

                mSendXml.Sender.Department = outP.DepartmentName;
                mSendXml.Sender.Position = string.Empty;

                mSendXml.LetterNo = txtShom_Sabt.Text;
                #region حزمه تاریخ تبدیل کلامیک
                // The stored date and time are split into parts, read as Persian calendar values
                // and converted to a Gregorian DateTime; for example, 1400/01/01 gives 2021-03-21.
                int year = GlUtils.Cnv2Int(Pririnex.Utility.DateTimeSuit.DateTimeUtil.GetYear(outP.SABT_DATE));
                int month = GlUtils.Cnv2Int(Pririnex.Utility.DateTimeSuit.DateTimeUtil.GetMonth(outP.SABT_DATE));
                int day = GlUtils.Cnv2Int(Pririnex.Utility.DateTimeSuit.DateTimeUtil.GetDay(outP.SABT_DATE));
                int hour = GlUtils.Cnv2Int(Pririnex.Utility.DateTimeSuit.DateTimeUtil.GetHour(outP.SABT_TIME));
                int min = GlUtils.Cnv2Int(Pririnex.Utility.DateTimeSuit.DateTimeUtil.GetMinute(outP.SABT_TIME));
                int sec = GlUtils.Cnv2Int(Pririnex.Utility.DateTimeSuit.DateTimeUtil.GetSecond(outP.SABT_TIME));
                System.Globalization.PersianCalendar prsCalender = new System.Globalization.PersianCalendar();
                DateTime dt = Convert.ToDateTime(prsCalender.ToDateTime(year, month, day, hour, min, sec, 0).ToString());
                #endregion
                // Builds "yyyy-MM-dd" from the converted date with zero-padded month and day, then
                // appends "T" and the time text from GetTime.
                mSendXml.LetterDateTime = dt.Year + "-" + dt.Month.ToString().PadLeft(2, '0') + "-" + dt.Day.ToString().PadLeft(2, '0') + "T"
                    + Pririnex.Utility.DateTimeSuit.DateTimeUtil.GetTime();

                
                // The priority name is the enum member name with underscores turned into spaces,
                // and the code is its numeric value. The classification is always the fixed value
                // with code "1".
                mSendXml.Priority.Name = ((EnumGeneral.ePriority)outP.Priority).ToString().Replace('_', ' ');
                mSendXml.Priority.Code = outP.Priority.ToString();
                mSendXml.Classification.Name = EnumGeneral.eClassification.عادی.ToString().Replace('_', ' ');
                mSendXml.Classification.Code = "1";

                // Keywords are stored joined by '_'. For example, "a_b" adds "a" and "b", and a
                // blank value adds none.
                string[] KalamatToArray = outP.KALEMAT.Split('_');
                if (outP.KALEMAT.Trim() != string.Empty)
                {
                    for (int i = 0; i <= KalamatToArray.Length - 1; i++)
                    {
                        mSendXml.Keyword.Add(KalamatToArray[i]);
                    }
                }

                mSendXml.Subject = outP.MOZOU;
                #endregion
                #region Attachments
                outP.AttachedFilesName = string.Empty;

                string Ext = string.Empty;
                // Each selected attachment is mapped to a content type by its upper-cased
                // extension. Unknown extensions such as ".ZIP" set Extension to "ZIP" instead of a
                // content type.
                for (int i = 0; i <= chkListAttached.Items.Count - 1; i++)
                {
                    if (chkListAttached.Items[i].Selected)
                    {
                        Attachment1 mAttachment = new Attachment1();
                        Ext = Path.GetExtension(chkListAttached.Items[i].Text).ToUpper();
                        #region ContentType
                        if (Ext == ".DOC" || Ext == ".DOCX"){mAttachment.ContentType = Automation.eContentType.Word;}
                        else
                            if (Ext == ".PDF") { mAttachment.ContentType = Automation.eContentType.Pdf; }
                            else
                                if (Ext == ".JPG") { mAttachment.ContentType = Automation.eContentType.Jpeg; }
                                else
                                    if (Ext == ".TIF" || Ext == ".TIFF") { mAttachment.ContentType = Automation.eContentType.Tif; }
                                    else
                                        if (Ext == ".PNG") { mAttachment.ContentType = Automation.eContentType.Png; }
                                        else
                                            if (Ext == ".TXT") { mAttachment.ContentType = Automation.eContentType.Txt; }
                                            else
                                                mAttachment.Extension = Ext.Replace(".", "");
                        #endregion
                        System.Data.DataRow[] foundRows;
                        // Finds the attachment's bytes by its ID in the loaded table and
                        // base64-encodes them into the SendXML attachment. Each added file name
                        // also goes into AttachedFilesName, followed by a line break.
                        foundRows = outP.OutAttachedFiles.dtOutAttachedFiles.Select(string.Format("FileOutputAttachID = {0}", chkListAttached.Items[i].Value.ToString()));
                        mAttachment.Content = Convert.ToBase64String((byte[])foundRows[0]["AttachedFile"]);

                        mSendXml.Attachments.Add(mAttachment);
                        outP.AttachedFilesName = outP.AttachedFilesName + chkListAttached.Items[i].Text + Environment.NewLine;
                    }
                }
                #endregion
                UserSession.sendXmlObj = mSendXml;
            }
            #endregion

        }
        catch (Exception Err)
        {
            Error_Message = Err.Message;
        }
        return Error_Message;
    }

    /// <summary>
    /// Opens one attached file. SelectedValue is the first checked item's value, or empty when none
    /// is checked, in which case nothing happens. The file name and bytes come from the matching
    /// row of the letter in the session.
    /// </summary>
    protected void ImageButton1_Click(object sender, System.Web.UI.ImageClickEventArgs e)
    {
        #region OpenFile
        if (chkListAttached.SelectedValue != string.Empty)
        {
            Output outObj = UserSession.outputObj;

            GlUtils.RegLog("ImageButton1_Click", Path.GetFileName(Request.Path), string.Empty, outObj.SHOM_SABT, outObj.TYPE_CODE.ToString(), outObj.TYPE_DATE, outObj.TYPE_TIME);

            System.Data.DataRow[] foundRows;
            foundRows = outObj.OutAttachedFiles.dtOutAttachedFiles.Select(string.Format("FileOutputAttachID = {0}", chkListAttached.SelectedValue));

            string fileName = foundRows[0]["AttachedFileName"].ToString();
            byte[] bytes = (byte[])foundRows[0]["AttachedFile"];

            GlUtils.OpenFile(fileName, bytes);
        }
        #endregion

    }
}
