/*
 * Shows the scanned pages of the letter held in UserSession.InputObj and manages the files
 * attached to it. On the first request, Page_Load builds one numbered label per page image and
 * fills the remark, description and attachment list from that Input. Later postbacks come from the
 * buttons: printing the pages to Word or PDF, opening an attachment, or adding and deleting one.
 * The add and delete handlers keep three copies in step: the Input's attachment DataTable in
 * session, the lstAttach items and the database rows. Each handler casts UserSession.InputObj to
 * Input, so that session object must already be an Input when the page runs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using Automation;
using System.Data.SqlClient;
using Automation.CSCode.DBManager;
using System.Data;
using Automation.CSCode;

public partial class InputFormViewer : System.Web.UI.Page, System.Web.SessionState.IRequiresSessionState
{
    //#########################################################################################
    protected void Page_Load(object sender, System.EventArgs e)
    {
        // No-cache makes the browser request the page again rather than reuse a stored copy, so it
        // always reflects the current session Input.
        Response.Cache.SetCacheability(HttpCacheability.NoCache);
        // Images and form fields are loaded only on the first request; button postbacks work from
        // the session Input.
        if (!this.Page.IsPostBack)
        {
            string inputClassID = Page.Request.QueryString["ID"];
            // The page images come from session, not the ID in the query string: Session["Images"],
            // else the pages of the letter in UserSession.InputObj.
            List<byte[]> lstBytes = Session["Images"] as List<byte[]> ?? ((Input)UserSession.InputObj).InpMath.InpImageList;
            ShowInpLetter(lstBytes);
            FillOtherInfo((Input)UserSession.InputObj);
        }
        string eventSourceID = Request.Params.Get(postEventSourceID);
        string eventArgumentID = Request.Params.Get(postEventArgumentID);
    }
    //##########################################################################################
    private void ShowInpLetter(List<byte[]> lstBytes)
    {
        // The hidden field passes the page count to client script, which has no other record of
        // how many labels were built.
        txtImageCount.Value = lstBytes.Count.ToString();
        divZamayem.Controls.Clear();
        // For example, three images give labels f_0, f_1 and f_2 with the Farsi digits for 1 to 3
        // as their text, and only f_0 is highlighted.
        for (int lIndex = 0; lIndex < lstBytes.Count; lIndex++)
        {
            Label lbl = new Label();
            lbl.CssClass = "btnClass";
            lbl.ForeColor = System.Drawing.Color.Black;
            lbl.Font.Size = FontUnit.Point(9);
            lbl.Width = Unit.Pixel(38);

            // The first label is highlighted because Img starts on image index 0.
            if (lIndex == 0)
                lbl.Style.Add("BACKGROUND-COLOR", "#ffff99");
            else
                lbl.Style.Add("BACKGROUND-COLOR", "white");
            lbl.Text = GlUtils.Num2Farsi((lIndex + 1).ToString());
            lbl.Style.Add("border", "thin solid #000000");
            lbl.Style.Add("margin-top", "4px");
            // tagName holds the handler URL for this page index, and the onclick passes the label
            // id to the client ShowImg function.
            lbl.Attributes.Add("tagName", "GetImage.ashx?ID=" + lIndex.ToString());
            
            lbl.ID = "f_" + lIndex.ToString();
            lbl.Attributes.Add("onclick", " return ShowImg(this.id)");
            lbl.ToolTip = "جهت نمايش تصوير، روي اين لينک کليک نماييد";
            divZamayem.Controls.Add(lbl);
        }
        // The image list is saved in UserSession.tmpImageArray, and the first page is requested
        // from GetImage.ashx by index 0.
        UserSession.tmpImageArray = lstBytes;
        Img.Src = "GetImage.ashx?ID=0";
    }
    //******************************************************
    private void FillOtherInfo(Input inp)
    {
        // The referral remark is also kept in UserSession.tmpShahreErjaInp in addition to the form
        // field.
        txtSharheErja.Value = inp.SharheErjaIn.Sharh;
        UserSession.tmpShahreErjaInp = inp.SharheErjaIn.Sharh;
        txtDscrPay.Text = inp.SHARH_PAY;
        // FileName is the visible text and FileInputID the value; the open, add and delete
        // handlers find rows by that value.
        lstAttach.DataSource = inp.InpAttachedFiles.dtInpAttachedFiles;
        lstAttach.DataTextField = "FileName";
        lstAttach.DataValueField = "FileInputID";
        lstAttach.DataBind();
    }
    //############################################################################		
    protected void btnPrint_Click(object sender, System.Web.UI.ImageClickEventArgs e)
    {
        Input inp = (Input)UserSession.InputObj;
        // The Word file is built from the Input and kept in session, then a modal window sized to
        // the stored screen width and height opens WordContainerCustomShow1.aspx to print it.
        UserSession.uploadAction1DocByteArray = OpenXmlGemBox.CreateDocxFromInputImages_OpenXML(inp);
        ScriptManager.RegisterStartupScript(this, this.GetType(), "modal",
                                               GlUtils.GetWinModalScript("WordContainerCustomShow1.aspx?ID=nobuild|print", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), false);
    }

    /// <summary>
    /// With no selection nothing happens; otherwise the first row whose FileInputID matches the
    /// selected value is sent out under its stored name.
    /// </summary>
    protected void DownloadFAttachedFile(int SelectedIdx)
    {
        if (lstAttach.SelectedValue != "")
        {
            Input inp = (Input)UserSession.InputObj;
            DataRow[] drArr = inp.InpAttachedFiles.dtInpAttachedFiles.Select(string.Format("FileInputID = {0}", lstAttach.SelectedValue));
            string fileName = drArr[0]["FileName"].ToString();
            byte[] bArray = (byte[])(drArr[0]["FileImage"]);
            GlUtils.OpenFile(fileName, bArray);
        }
    }

    /// <summary>
    /// This works the same way as DownloadFAttachedFile, using the row of the selected list item.
    /// </summary>
    protected void btnShowAttachedFile_Click(object sender, System.Web.UI.ImageClickEventArgs e)
    {
        if (lstAttach.SelectedValue != "")
        {
            Input inp = (Input)UserSession.InputObj;
            DataRow[] drArr = inp.InpAttachedFiles.dtInpAttachedFiles.Select(string.Format("FileInputID = {0}", lstAttach.SelectedValue));
            string fileName = drArr[0]["FileName"].ToString();
            byte[] bArray = (byte[])(drArr[0]["FileImage"]);
            GlUtils.OpenFile(fileName, bArray);
        }
    }

    protected void btnPrint2_Click(object sender, System.EventArgs e)
    {
        Input inp = (Input)UserSession.InputObj;
        // The PDF is built from the same Input images and sent under the fixed name
        // InputLetter.pdf.
        byte[] bArray = OpenXmlGemBox.CreatePdfFromInputImages_OpenXML(inp);
        GlUtils.OpenFile("InputLetter.pdf", bArray);
    }

    protected void btnAttach_Click(object sender, System.EventArgs e)
    {
        string errMsg;
        // An empty upload does nothing, and a name already in the list only sets the duplicate
        // message.
        if (FilePayvast.PostedFile.ContentLength > 0)
        {
            string fileName = System.IO.Path.GetFileName(FilePayvast.PostedFile.FileName);
            if (lstAttach.Items.FindByText(fileName) == null)
            {
                Input inp = (Input)UserSession.InputObj;
                DataRow dr = inp.InpAttachedFiles.dtInpAttachedFiles.NewRow();
                // A temporary ID is set to the current maximum plus one, so IDs 4 and 7 give 8, or
                // 1 when the table is empty. After the insert commits, the ID assigned by the
                // database replaces it.
                if (inp.InpAttachedFiles.dtInpAttachedFiles.Rows.Count > 0)
                {
                    object maxID = inp.InpAttachedFiles.dtInpAttachedFiles.Compute("MAX(FileInputID)", "");
                    dr["FileInputID"] = (GlUtils.Cnv2Long(maxID)) + 1;
                }
                else
                    dr["FileInputID"] = 1;

                // The list and the session table are updated before the database insert runs; a
                // failed insert removes the file from both again.
                lstAttach.Items.Add(fileName);
                lstAttach.Items[lstAttach.Items.Count - 1].Value = dr["FileInputID"].ToString();
                // The whole upload stream is read into an array sized to the stream length.
                byte[] bArray = new byte[FilePayvast.PostedFile.InputStream.Length];
                FilePayvast.PostedFile.InputStream.Read(bArray, 0, (int)FilePayvast.PostedFile.InputStream.Length);
                dr["FileImage"] = bArray;
                dr["FileName"] = System.IO.Path.GetFileName(FilePayvast.PostedFile.FileName);
                dr["ShomSabt"] = inp.SHOM_SABT;
                dr["KarbarCode"] = inp.LOCATION;
                inp.InpAttachedFiles.dtInpAttachedFiles.Rows.Add(dr);
                // add to DB
                using (SqlConnection cn = new SqlConnection(UserSession.ConnStr))
                {
                    cn.Open();
                    // The insert runs in a transaction. On commit, the row and the last list item
                    // get the FileInputID set by the insert.
                    SqlTransaction tr = cn.BeginTransaction();
                    try
                    {
                        Input_AttachedFiles file = new Input_AttachedFiles();
                        file.ShomSabt = inp.SHOM_SABT;
                        file.FileName = dr["FileName"].ToString();
                        file.FileImage = (byte[])(dr["FileImage"]);
                        file.KarbarCode = inp.LOCATION;
                        file.Insert(cn, tr);
                        tr.Commit();
                        dr["FileInputID"] = file.FileInputID;
                        lstAttach.Items[lstAttach.Items.Count - 1].Value = dr["FileInputID"].ToString();
                    }
                    catch (Exception ex)
                    {
                        // A rollback also removes the temporary row and the last list item, then
                        // shows the JavaScript-encoded error in an alert.
                        tr.Rollback();
                        errMsg = " خطا  " + ex.Message;
                        inp.InpAttachedFiles.dtInpAttachedFiles.Rows.Remove(dr);
                        lstAttach.Items.RemoveAt(lstAttach.Items.Count - 1);
                        ScriptManager.RegisterStartupScript(this, this.GetType(), "attachErr", "alert('" + HttpUtility.JavaScriptStringEncode(errMsg) + "');", true);
                    }
                }
            }
            else
                errMsg = " تکراری است  ";
        }
    }

    protected void btnDel_Click(object sender, System.EventArgs e)
    {
        string msg;
        // With no selected item nothing is deleted.
        if (lstAttach.SelectedIndex != -1)
        {
            Input inp = (Input)UserSession.InputObj;
            DataTable dt = inp.InpAttachedFiles.dtInpAttachedFiles;
            string fileInputID = lstAttach.SelectedValue.ToString();

            DataRow[] drArr = dt.Select(string.Format("FileInputID = {0}", fileInputID));
            // A file can be deleted only if its KarbarCode equals the Input's LOCATION; other
            // files are left unchanged without any message.
            if (((int)drArr[0]["KarbarCode"]) == inp.LOCATION)
            {
                bool deleted = false;

                // edit DB
                using (SqlConnection cn = new SqlConnection(UserSession.ConnStr))
                {
                    cn.Open();
                    SqlTransaction tr = cn.BeginTransaction();
                    try
                    {
                        // The database row is found by the trimmed SHOM_SABT together with the
                        // selected FileInputID.
                        Input_AttachedFiles.Delete(inp.SHOM_SABT.Trim(), fileInputID, cn, tr);
                        tr.Commit();
                        deleted = true;
                    }
                    catch (Exception ex)
                    {
                        tr.Rollback();
                        msg = " خطا  " + ex.Message;
                        ScriptManager.RegisterStartupScript(this, this.GetType(), "delErr", "alert('" + HttpUtility.JavaScriptStringEncode(msg) + "');", true);
                    }
                }
                // The row and the list item are removed only after the database delete commits.
                if (deleted)
                {
                    // The same FileInputID condition used in the lookup removes the row from the
                    // session table.
                    TableHandler.DeleteDatatableRowsByCondition(ref dt, string.Format("FileInputID = {0}", fileInputID));
                    lstAttach.Items.RemoveAt(lstAttach.SelectedIndex);
                }
            }
        }
    }
}
