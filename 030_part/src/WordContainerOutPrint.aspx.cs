/*
 * Shows an outgoing letter's document in an embedded viewer object so it can be printed or
 * emailed, lets users with edit access change its text, and saves edited copies posted back to the
 * page. Page_Load has two paths: when the request carries EDA_GETSTREAMDATA=EDA_YES it validates
 * the first uploaded file and stores it through SaveToDB; on a first plain visit it reads the ID
 * query string, writes the viewer markup and builds the document through ShowOutpLetter. The
 * letter lives in UserSession.outputObj, and the current document bytes live in
 * UserSession.uploadAction1DocByteArray. ShowOutpLetter and btnChange write those bytes, SaveToDB
 * persists them, and btnSend_ECE renders them to TIFF and emails either that image or an XML
 * envelope that embeds it, then marks the letter as sent.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Data.SqlClient;
using System.IO;
using Automation;
using GemBox.Document;
using Telerik.Web.UI;



public partial class WordContainerOutPrint : System.Web.UI.Page
{

    protected void Page_Load(object sender, System.EventArgs e)
    {
       

        // Handlers are attached on every request, postbacks included, because ASP.NET raises the
        // ServerClick event after Page_Load and would find no handler otherwise.
        btnChange.ServerClick += btnChange_ServerClick;
        btnPreview.ServerClick += btnPreview_ServerClick;

        Response.Cache.SetCacheability(HttpCacheability.NoCache);
        // These hidden fields give client script absolute http URLs built from the session's
        // server address: the upload handler and this same page, which is where the edited
        // document comes back with EDA_GETSTREAMDATA.
        hdnHttpPost.Value = "http://" + UserSession.WebServerAdd + "/UploadAction.aspx";
        hdnHttpPost1.Value = "http://" + UserSession.WebServerAdd + "/WordContainerOutPrint.aspx";

        // Cleared on every request; only the first-load, change, preview and successful-save paths
        // set it back to "1".
        hdnNewOpen.Value = string.Empty;

        // Editing needs an access string that contains "Y"; without it the Change button stays
        // disabled for the rest of the request.
        if (!UserInfo.AccessLimit.Contains("Y"))
            btnChange.Disabled = true;

        string s = string.Empty;

        // The letter is read from session, not from the request; both branches below and all
        // logging calls dereference it.
        Output o = UserSession.outputObj;

        if (Request.Params["EDA_GETSTREAMDATA"] == "EDA_YES") // اين قسمت اطلاعات را از سی ئی ئی می گيرد
        {
            if (Request.Files.Count > 0)
            {
                try
                {
                    // The buffer is sized to the full stream length and filled with a single Read,
                    // with the length cast to int.
                    var requestStreamByteArray = new byte[Request.Files[0].InputStream.Length];
                    Request.Files[0].InputStream.Read(requestStreamByteArray, 0, (int)Request.Files[0].InputStream.Length);
                    // An empty return value means the bytes passed docx validation as a text
                    // document; any other value is an error text.
                    string validationError = OpenXmlGemBox.DocxIsValid(requestStreamByteArray, eMatnType.Text);

                    if (validationError == string.Empty)
                    {
                        // The bytes go into session before SaveToDB is called because SaveToDB
                        // reads them from there rather than taking a parameter.
                        UserSession.uploadAction1DocByteArray = requestStreamByteArray;
                        s = SaveToDB();
                    }
                    else
                    {
                        // A rejected file clears the session copy, logs the event and shows a
                        // message, then returns, so nothing else in Page_Load runs.
                        UserSession.uploadAction1DocByteArray = null;
                        GlUtils.RegLog(s, Path.GetFileName(Request.Path) + " / Line : 62", string.Empty, o.SHOM_SABT, o.TYPE_CODE.ToString(), o.TYPE_DATE, o.TYPE_TIME);
                        GlUtils.ShowMsg(Master, "توجه", "خطای متن نامعتبر", 350);
                        return;
                    }
                }
                catch (Exception)
                {
                    // Reaching this catch means reading or validating the upload threw, since
                    // SaveToDB handles its own exceptions; MatnError records the failure in
                    // session.
                    UserSession.uploadAction1DocByteArray = null;
                    UserSession.MatnError = "uploadAction1DocByteArrayIsNull";
                    GlUtils.RegLog("uploadAction1DocByteArrayIsNull", Path.GetFileName(Request.Path) + " / Line : 79", string.Empty, o.SHOM_SABT, o.TYPE_CODE.ToString(), o.TYPE_DATE, o.TYPE_TIME);
                }
            }
            else
            {
                // A flagged request with no file gets the same session flag and log entry, plus a
                // startup script that shows an error message on the client.
                UserSession.uploadAction1DocByteArray = null;
                UserSession.MatnError = "uploadAction1DocByteArrayIsNull";
                GlUtils.RegLog("uploadAction1DocByteArrayIsNull", Path.GetFileName(Request.Path) + " / Line : 90", string.Empty, o.SHOM_SABT, o.TYPE_CODE.ToString(), o.TYPE_DATE, o.TYPE_TIME);

                ScriptManager.RegisterStartupScript(Page, typeof(Page), "", GlUtils.GetMsgReadyToShow("خطا -> ذخیره نشد، هیچ فایلی باز نیست", 5000), false);
            }
        }

        // Only a first non-upload visit builds the viewer; postbacks from the buttons skip this
        // block and keep the controls' state.
        if (!Page.IsPostBack &&  Request.Params["EDA_GETSTREAMDATA"]!= "EDA_YES") //اين قسمت اجرا ميشود
        {
            GlUtils.RegLog("Entrance", Path.GetFileName(Request.Path), string.Empty, o.SHOM_SABT, o.TYPE_CODE.ToString(), o.TYPE_DATE, o.TYPE_TIME);
            hdnNewOpen.Value = "1";

            btnSave.Disabled = true;
            btnPreview.Disabled = true;

            if (Page.Request.QueryString["ID"] != null)       // آی دی بودن جستجو برای وجود یک 
            {

                // ID is expected as "mode|folder", for example "print|abc", which gives mode
                // "print" and folder "abc"; fewer than two parts makes parameters[1] throw.
                string tmp = Page.Request.QueryString["ID"];
                string[] parameters = tmp.Split('|');

                string mode = parameters[0];
                hdnTmpFolderName.Value = parameters[1];



                string ocxStr = string.Empty;

                // The print and email markup differ only in the Toolbars parameter, 1 here and 0
                // for email. Any other mode leaves ocxStr empty, so no viewer is written and the
                // panels keep their markup defaults.
                if (mode == "print")  //چاپ 
                {
                    ocxStr = "<object id='OA1'  width='100%' height='100%' classid='CLSID:6BA21C22-53A5-463F-BBE8-5CF7FFA0132B'"
                    + " codebase='officeviewer.ocx'>" + Environment.NewLine
                    + "<param name='_ExtentX' value='6350' />" + Environment.NewLine
                    + " <param name='_ExtentY' value='6350' />" + Environment.NewLine
                    + " <param name='BorderColor' value='-2147483632' />" + Environment.NewLine
                    + " <param name='BackColor' value='-2147483643' />" + Environment.NewLine
                    + " <param name='ForeColor' value='-2147483640' />" + Environment.NewLine
                    + " <param name='TitlebarColor' value='-2147483635' />" + Environment.NewLine
                    + " <param name='TitlebarTextColor' value='-2147483634' />" + Environment.NewLine
                    + " <param name='BorderStyle' value='1' />" + Environment.NewLine
                    + " <param name='Titlebar' value='0' />" + Environment.NewLine
                    + " <param name='Toolbars' value='1' />" + Environment.NewLine
                    + " <param name='LicenseName' value='LICENSE_NAME' />" + Environment.NewLine
                    + " <param name='LicenseKey' value='LICENSE_KEY' />" + Environment.NewLine
                    + " <param name='Menubar' value='0' />" + Environment.NewLine
                    + " <param name='ActivationPolicy' value='0' />" + Environment.NewLine
                    + " <param name='FrameHookPolicy' value='0' />" + Environment.NewLine
                    + " <param name='MenuAccelerators' value='0' />" + Environment.NewLine
                    + " </object>";

                    // Print mode hides the attachment and email-sending panels, while email mode
                    // shows both.
                    pnlAttach.Visible = false;
                    pnlSendEmail.Visible = false;
                }
                else if (mode == "email")  // ارسال 
                {
                    ocxStr = "<object id='OA1'  width='100%' height='100%' classid='CLSID:6BA21C22-53A5-463F-BBE8-5CF7FFA0132B'"
                    + " codebase='officeviewer.ocx'>" + Environment.NewLine
                    + "<param name='_ExtentX' value='6350' />" + Environment.NewLine
                    + " <param name='_ExtentY' value='6350' />" + Environment.NewLine
                    + " <param name='BorderColor' value='-2147483632' />" + Environment.NewLine
                    + " <param name='BackColor' value='-2147483643' />" + Environment.NewLine
                    + " <param name='ForeColor' value='-2147483640' />" + Environment.NewLine
                    + " <param name='TitlebarColor' value='-2147483635' />" + Environment.NewLine
                    + " <param name='TitlebarTextColor' value='-2147483634' />" + Environment.NewLine
                    + " <param name='BorderStyle' value='1' />" + Environment.NewLine
                    + " <param name='Titlebar' value='0' />" + Environment.NewLine
                    + " <param name='Toolbars' value='0' />" + Environment.NewLine
                    + " <param name='LicenseName' value='LICENSE_NAME' />" + Environment.NewLine
                    + " <param name='LicenseKey' value='LICENSE_KEY' />" + Environment.NewLine
                    + " <param name='Menubar' value='0' />" + Environment.NewLine
                    + " <param name='ActivationPolicy' value='0' />" + Environment.NewLine
                    + " <param name='FrameHookPolicy' value='0' />" + Environment.NewLine
                    + " <param name='MenuAccelerators' value='0' />" + Environment.NewLine
                    + " </object>";

                    pnlAttach.Visible = true;
                    pnlSendEmail.Visible = true;
                }

                // The object markup is emitted raw through the Literal, so the client receives the
                // viewer element exactly as built above.
                Literal1.Text = ocxStr;
                txtSharheErja.Value = o.outSharhErja.sharherja_All;
                txtAttachedFiles.Text = o.AttachedFilesName;
                // Runs for every mode, so the session always holds freshly generated bytes after a
                // first load that has an ID.
                ShowOutpLetter(o);
            }
        }
    }

    /// <summary>
    /// Regenerates the letter's document from the letter object and stores it as the current
    /// session bytes, replacing any earlier copy. Text letters are built from a template, and any
    /// other text shape is built from images. Save and Preview are left disabled, and Change is
    /// enabled only for text letters when the user has "Y" access.
    /// </summary>
    private void ShowOutpLetter(Output outP)
    {

        btnPreview.Disabled = true;
        btnSave.Disabled = true;
        btnExit.Disabled = false;

        // out.OutMatn.TextShape  قسمت متن به چه صورت می تواند باشد

        if (outP.OutMatn.TextShape == eMatnType.Text)
        {

            if (!UserInfo.AccessLimit.Contains("Y"))
                btnChange.Disabled = true;
            else
                btnChange.Disabled = false;


            // Template-based build; this result, not the raw stored text, is what the viewer and
            // btnSend_ECE use until Change or an upload replaces it.
            UserSession.uploadAction1DocByteArray = OpenXmlGemBox.CreateDocXReplacedFile_OpenXML(outP);// ساختن از روی تمپلت متنها
        }
        else
        {
            btnChange.Disabled = true;
            // Letters that are not text cannot be edited here, so Change is disabled before the
            // image-based document is built.
            UserSession.uploadAction1DocByteArray = OpenXmlGemBox.CreateOutputDocFromImages_OpenXML(outP);
        }
    }

    /// <summary>
    /// Puts the letter's stored text bytes into session in place of the generated document, so
    /// editing starts from the raw text. Only Save is left enabled, which requires the user to save
    /// before Preview, Change or Exit become usable again.
    /// </summary>
    protected void btnChange_ServerClick(object sender, EventArgs e)
    {
        Output o = UserSession.outputObj;
        GlUtils.RegLog("btnChange_ServerClick", Path.GetFileName(Request.Path), string.Empty, o.SHOM_SABT, o.TYPE_CODE.ToString(), o.TYPE_DATE, o.TYPE_TIME);
        UserSession.uploadAction1DocByteArray = o.OutMatn.matn;

        btnSave.Disabled = false;
        btnChange.Disabled = true;
        btnPreview.Disabled = true;
        btnExit.Disabled = true;

        ViewState["DocChanged"] = true;
        hdnNewOpen.Value = "1";
    }
    /// <summary>
    /// Rebuilds the document from the session letter, whose text SaveToDB may have just replaced,
    /// so the preview reflects saved edits and not the editing copy.
    /// </summary>
    protected void btnPreview_ServerClick(object sender, EventArgs e)
    {
        GlUtils.RegLog("btnPreview_ServerClick", Path.GetFileName(Request.Path), "", "", "", "", "");

        Output o = UserSession.outputObj;
        ShowOutpLetter(o);
        hdnNewOpen.Value = "1";
    }

    /// <summary>
    /// Writes the session document bytes into the letter's text and updates it in the database. It
    /// returns an empty string on success, or an error message that is also stored in
    /// UserSession.tmpMsg. A history note is added only when the bytes differ from what the letter
    /// held before.
    /// </summary>
    private string SaveToDB()
    {
        string rslt = string.Empty;

        Output o = UserSession.outputObj;
        using (SqlConnection conn = new SqlConnection(UserSession.ConnStr))
        {
            conn.Open();
            System.Threading.Thread.Sleep(1500);//don't remove  turtle.........
            // The comparison must come before the assignment on the next line, because afterwards
            // both sides are the same array and would always compare equal.
            bool same = GlUtils.ByteArrayCompare(o.OutMatn.matn, UserSession.uploadAction1DocByteArray);
            o.OutMatn.matn = UserSession.uploadAction1DocByteArray;
            try
            {
                // Passes null for the transaction argument, so the text update and the note below
                // are separate calls on the same open connection.
                o.OutMatn.Update(o, conn, null);
                // Identical bytes still trigger the update, but no note is written; for example,
                // re-saving an unchanged file changes only the stored text row.
                if (!same)
                    o.SetSharhErja_Output("محتویات متن توسط این کاربر در کارتابل صادره تغییر کرده", "اصلاح", conn, null, null);

                // Writes the modified letter back to session so later previews and sends see the
                // new text.
                UserSession.outputObj = o;

                GlUtils.RegLog(" SaveToDB() / محتویات متن توسط این کاربر تغییر کرده ", Path.GetFileName(Request.Path), "", "", "", "", "");
                btnSave.Disabled = true;
                btnPreview.Disabled = false;
                hdnNewOpen.Value = "1";

            }
            catch (Exception)
            {
                // On failure Save stays enabled so the user can retry, and Preview stays off so
                // the unsaved bytes are not regenerated over.
                btnSave.Disabled = false;
                btnPreview.Disabled = true;

                rslt = "خطا ! : لطفا از برنامه خارج شوید و مجددا وارد شوید";
                UserSession.tmpMsg = rslt;
            }
        }

        return rslt;
    }


    /// <summary>
    /// Renders the current session document as a TIFF and sends it by email, either as an image
    /// attachment or wrapped in an XML letter. On success it marks the letter as sent and persists
    /// that status.
    /// </summary>
    protected void btnSend_ECE_Click(object sender, EventArgs e)
    {
        Output o = UserSession.outputObj;
        GlUtils.RegLog("btnSend_ECE_Click", Path.GetFileName(Request.Path), string.Empty, o.SHOM_SABT, o.TYPE_CODE.ToString(), o.TYPE_DATE, o.TYPE_TIME);

        // Loads whatever bytes are in session as docx, meaning the generated document, the editing
        // copy or the last upload, depending on which step ran last.
        DocumentModel document = DocumentModel.Load(new MemoryStream(UserSession.uploadAction1DocByteArray), LoadOptions.DocxDefault);

        //تصوير تهيه
        if (!Directory.Exists(UserInfo.TmpDirectory + "pPrintAndSendLetter"))
            Directory.CreateDirectory(UserInfo.TmpDirectory + "pPrintAndSendLetter");


        // The section background is forced to white before rendering, so the image does not take
        // on the document's background color.
        OpenXmlGemBox.SetSectionBackgroundColor(document, new Color(255, 255, 255));  //Set the background color to White.

        var opt = new ImageSaveOptions(ImageSaveFormat.Tiff);
        document.Save(UserInfo.TmpDirectory + "pPrintAndSendLetter\\f_.tiff", opt);


        Email_Send emailSend = UserSession.emailToSendObj;

        // Value "1" sends the TIFF itself; any other selection builds the XML envelope and
        // attaches that instead.
        if (rdoList_SendType.SelectedValue == "1") //تصوير
            emailSend.AttachmentFiles.Add(UserInfo.TmpDirectory + "pPrintAndSendLetter\\f_.tiff");
        else
        {
            //sendXml file	
            SendXML sendXml = UserSession.sendXmlObj;

            // The image is embedded as base64 and appended to the Origins list of the session
            // object, which is not cleared here.
            Origin1 origin = new Origin1();
            string contentValue = string.Empty;
            origin.ContentType = eContentType.Image;
            origin.Content = Convert.ToBase64String(GlUtils.ConvertFileToByteArray(UserInfo.TmpDirectory + "pPrintAndSendLetter\\f_.tiff"));
            sendXml.Origins.Add(origin);

            // The element order written below is Protocol, Software, Sender, Receiver, optional
            // OtherReceivers, LetterNo, LetterDateTime, Subject, Priority, Classification,
            // optional Keywords, Origins and optional Attachments.
            using (System.Xml.XmlWriter xmlWriter = System.Xml.XmlWriter.Create(UserInfo.TmpDirectory + "pPrintAndSendLetter\\ECE.xml"))
            {
                xmlWriter.WriteStartDocument();
                xmlWriter.WriteStartElement("Letter");
                xmlWriter.WriteAttributeString("targetNamespace", "http://www.irica.com/ECE/1383-1F2/SendSchema");

                xmlWriter.WriteStartElement("Protocol");
                xmlWriter.WriteAttributeString("Name", sendXml.Protocol.Name);
                xmlWriter.WriteAttributeString("Version", sendXml.Protocol.Version);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("Software");
                xmlWriter.WriteAttributeString("SoftwareDeveloper", sendXml.Software.SoftwareDeveloper);
                xmlWriter.WriteAttributeString("Version", sendXml.Software.Version);
                xmlWriter.WriteAttributeString("GUID", sendXml.Software.GUID);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("Sender");
                xmlWriter.WriteAttributeString("Organization", sendXml.Sender.Organization);
                xmlWriter.WriteAttributeString("Department", sendXml.Sender.Department);
                xmlWriter.WriteAttributeString("Position", sendXml.Sender.Position);
                xmlWriter.WriteAttributeString("Name", sendXml.Sender.Name);
                xmlWriter.WriteAttributeString("Code", sendXml.Sender.Code);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("Receiver");
                xmlWriter.WriteAttributeString("Organization", sendXml.Receiver.Organization);
                xmlWriter.WriteAttributeString("Department", sendXml.Receiver.Department);
                xmlWriter.WriteAttributeString("Position", sendXml.Receiver.Position);
                xmlWriter.WriteAttributeString("Name", sendXml.Receiver.Name);
                xmlWriter.WriteAttributeString("Code", sendXml.Receiver.Code);
                xmlWriter.WriteAttributeString("ReceiveType", sendXml.Receiver.ReceiveType.ToString());
                xmlWriter.WriteEndElement();

                // OtherReceivers is written only when the list has entries, while Keywords below
                // is skipped only when null, so an empty keyword list still produces an empty
                // Keywords element.
                if (sendXml.OtherReceivers.Count > 0)
                {
                    xmlWriter.WriteStartElement("OtherReceivers");
                    foreach (var itemOtherRecivers in sendXml.OtherReceivers)
                    {
                        xmlWriter.WriteStartElement("Receiver");
                        xmlWriter.WriteAttributeString("Organization", itemOtherRecivers.Organization);
                        xmlWriter.WriteAttributeString("Department", itemOtherRecivers.Department);
                        xmlWriter.WriteAttributeString("Position", itemOtherRecivers.Position);
                        xmlWriter.WriteAttributeString("Name", itemOtherRecivers.Name);
                        xmlWriter.WriteAttributeString("Code", itemOtherRecivers.Code);
                        xmlWriter.WriteAttributeString("ReceiveType", itemOtherRecivers.ReceiveType.ToString());

                        xmlWriter.WriteEndElement();
                    }
                    xmlWriter.WriteEndElement();
                }

                xmlWriter.WriteStartElement("LetterNo");
                xmlWriter.WriteString(sendXml.LetterNo);
                // WriteFullEndElement writes an explicit closing tag, so an empty value gives
                // <LetterNo></LetterNo> rather than a self-closing element.
                xmlWriter.WriteFullEndElement();

                xmlWriter.WriteStartElement("LetterDateTime");
                xmlWriter.WriteAttributeString("ShowAs", "gregorian");
                // WriteRaw skips escaping, and DateTime.ToString uses the current culture's
                // format.
                xmlWriter.WriteRaw(sendXml.LetterDateTime.ToString());
                xmlWriter.WriteFullEndElement();

                xmlWriter.WriteStartElement("Subject");
                xmlWriter.WriteString(sendXml.Subject);
                xmlWriter.WriteFullEndElement();

                xmlWriter.WriteStartElement("Priority");
                xmlWriter.WriteAttributeString("Name", sendXml.Priority.Name);
                xmlWriter.WriteAttributeString("Code", sendXml.Priority.Code);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteStartElement("Classification");
                xmlWriter.WriteAttributeString("Name", sendXml.Classification.Name);
                xmlWriter.WriteAttributeString("Code", sendXml.Classification.Code);
                xmlWriter.WriteEndElement();

                if (sendXml.Keyword != null)
                {
                    xmlWriter.WriteStartElement("Keywords");
                    foreach (var itemKeyword in sendXml.Keyword)
                    {
                        xmlWriter.WriteStartElement("Keyword");
                        xmlWriter.WriteString(itemKeyword);
                        xmlWriter.WriteFullEndElement();
                    }
                    xmlWriter.WriteFullEndElement();
                }

                //عکس
                xmlWriter.WriteStartElement("Origins");
                foreach (var origin1 in sendXml.Origins)
                {
                    xmlWriter.WriteStartElement("Origin");
                    xmlWriter.WriteAttributeString("ContentType", origin1.ContentTypeString);
                    xmlWriter.WriteAttributeString("Extension", origin1.Extension);
                    xmlWriter.WriteAttributeString("Description", origin1.Description);
                    // Every origin is given the same fixed FileName attribute.
                    xmlWriter.WriteAttributeString("FileName", "d123");
                    // Written raw because the content is base64, which contains no characters that
                    // need XML escaping.
                    xmlWriter.WriteRaw(origin1.Content);
                    xmlWriter.WriteFullEndElement();

                }
                xmlWriter.WriteFullEndElement();

                if (sendXml.Attachments.Count > 0)
                {
                    xmlWriter.WriteStartElement("Attachments");

                    foreach (var itemSendXml in sendXml.Attachments)
                    {
                        xmlWriter.WriteStartElement("Attachment");
                        xmlWriter.WriteAttributeString("ContentType", itemSendXml.ContentTypeString);
                        xmlWriter.WriteAttributeString("Extension", itemSendXml.Extension);
                        xmlWriter.WriteAttributeString("Description", itemSendXml.Description);
                        // Attachment content is also written raw, so it must already be valid XML
                        // text.
                        xmlWriter.WriteRaw(itemSendXml.Content);
                        xmlWriter.WriteFullEndElement();
                    }
                    xmlWriter.WriteFullEndElement();
                }


                xmlWriter.Flush();
                xmlWriter.Close();

            }



            // The XML file is attached in place of the TIFF; the image reaches the recipient only
            // inside the envelope.
            emailSend.AttachmentFiles.Add(UserInfo.TmpDirectory + "pPrintAndSendLetter\\ECE.xml");
            //end sendXml file	
        }

        // An empty sendReturnString after sending means success; any other text is shown to the
        // user after the error prefix.
        emailSend.StartToSend();
        string sendReturnString = emailSend.sendReturnString;

        if (sendReturnString != string.Empty)
        {
            ScriptManager.RegisterStartupScript(Page, typeof(Page), "", GlUtils.GetMsgReadyToShow("خطا -> ارسال نشد، مجددا اقدام نمایید" + sendReturnString, 100000), false);
        }
        else
        {
            ScriptManager.RegisterStartupScript(Page, typeof(Page), "", GlUtils.GetMsgReadyToShow("ارسال ایمیل با موفقیت انجام شد", 100000), false);
            btnSend_ECE.Text = "ECE با موفقیت ارسال شد";
            // A successful send disables the button so the same page cannot send again.
            btnSend_ECE.Enabled = false;

            // The sent status and nosend value are saved with a new connection, and only on the
            // success path.
            o.SendStatus = EnumGeneral.eLetter_SendStatus.OK;
            o.nosend = 5;

            using (SqlConnection connL = new SqlConnection(UserSession.ConnStr))
            {
                connL.Open();
                o.Update(connL, null, false);
            }
        }

    }
}
