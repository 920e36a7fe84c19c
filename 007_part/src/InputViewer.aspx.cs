/*
 * Shows an incoming letter held in the session as a set of page images with numbered page links,
 * along with its referral note, summary, subject, keywords, attachment description and attachment
 * list. On the first request, Page_Load logs the visit and passes UserSession.tmpInpObject to
 * ShowInpLetter. ShowInpLetter fills the text fields, then gets the pages from one of three
 * sources: JPEGs rendered from inp.Outp's text, inp.Outp's stored images, or the input's own
 * images. The page list is stored in the session as tmpImageArray2, which every GetImage.ashx link
 * refers to by index. The print and attachment buttons read the same session object again.
 */
using System;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Xml.Linq;
using Automation;
using System.IO;
using System.Collections.Generic;


using GemBox.Document;
using System.Drawing;


public partial class InputViewer : System.Web.UI.Page
{
    protected HtmlHead Head1;
    protected ImageButton btnPrint;
    protected System.Web.UI.WebControls.Label Label8;
    protected TextBox txtDscrPay;
    protected System.Web.UI.WebControls.Label Label9;
    protected ImageButton btnShowAttachedFile;
    protected ListBox lstAttach;
    protected HtmlGenericControl pnlAttach;
    protected HtmlGenericControl divZamayem;
    protected HtmlImage Img;
    protected HtmlInputButton btnShowLetterLog;
    protected HtmlTextArea txtSharheErja;
    protected HtmlInputButton btnShowDetails;
    protected TextBox txtClassman;
    protected TextBox txtKeyword;
    protected TextBox txtSubject;
    protected System.Web.UI.WebControls.Label Label19;
    protected System.Web.UI.WebControls.Label Label18;
    protected TextBox txtSummary;
    protected HtmlGenericControl dtlPanel;
    protected HtmlInputButton btnExit;
    protected HtmlInputHidden hdnDocHttpPath;
    protected HtmlInputHidden hdnHttpPost;
    protected HtmlInputHidden hdnTmpFolderName;
    protected HtmlInputHidden hdnNewOpen;
    protected HtmlInputHidden hdnClosePage;
    protected HtmlInputHidden txtCurrentImageID;
    protected HtmlInputHidden txtImageCount;
    protected HtmlForm form1;


    protected void Page_Load(object sender, EventArgs e)
    {

        // Turns off caching so the browser asks for the page again instead of showing a stored
        // copy.
        Response.Cache.SetCacheability(HttpCacheability.NoCache);

        // Only the first request logs the visit and builds the view. Postbacks from the buttons
        // skip this step and work from the session object.
        if (!this.Page.IsPostBack)
        {
            Automation.GlUtils.RegLog("", Path.GetFileName(Request.Path), "", "", "", "", "");

            ShowInpLetter(UserSession.tmpInpObject);

        }

    }

    private void ShowInpLetter(Input inp)
    {
        FillOtherInfo(inp);

        List<byte[]> theImages = new List<byte[]>();

        // When DakheliOutPutShomSabt is set, the pages come from inp.Outp rather than from the
        // input's own images.
        if (inp.DakheliOutPutShomSabt != string.Empty)
        {

            // Called before the DOCX is built from inp.Outp.
            inp.Outp.JKarbar_Signer.CreateEmzaImageInTmpFolder();

            string theImagesPath = inp.Outp.OutMatn.CreateDocOrImagesInUserTmpPath("InputViewer", false, false);
            if (inp.Outp.Text_Shape == eMatnType.Matn)
            {
                byte[] readyToConvertFile;

                readyToConvertFile = OpenXmlGemBox.CreateDocXReplacedFile_OpenXML(inp.Outp);

                DocumentModel document = DocumentModel.Load(new MemoryStream(readyToConvertFile), GemBox.Document.LoadOptions.DocxDefault);
                OpenXmlGemBox.SetSectionBackgroundColor(document, new GemBox.Document.Color(255, 255, 255));

                // Renders each page on its own, with PageNumber k and PageCount 1, so each page
                // gives one JPEG. For example, a 3-page document runs k = 0, 1, 2 and adds three
                // byte arrays in page order.
                for (int k = 0; k <= document.GetPaginator().Pages.Count - 1; k++)
                {
                    MemoryStream stream = new MemoryStream();
                    GemBox.Document.ImageSaveOptions opt = new GemBox.Document.ImageSaveOptions { Format = ImageSaveFormat.Jpeg, PageNumber = k, PageCount = 1 };

                    document.Save(stream, opt);
                    theImages.Add(stream.ToArray());
                }
            }
            else
            {
                theImages = inp.Outp.OutMatn.OutpImageList;
            }

        }
        else
            theImages = inp.InpMath.InpImageList;

        // Puts the page count in a hidden field so the browser can read it.
        txtImageCount.Value = theImages.Count.ToString();
        // Removes any page links already in the container before new ones are added.
        divZamayem.Controls.Clear();

        for (int i = 0; i < theImages.Count; i++)
        {
            System.Web.UI.WebControls.Label pageLink = new System.Web.UI.WebControls.Label();
            pageLink.CssClass = "btnClass";
            pageLink.ForeColor = System.Drawing.Color.Black;
            pageLink.Font.Size = FontUnit.Point(9);
            pageLink.Width = Unit.Pixel(38);
            // Highlights the first link because the viewer image starts on page 0.
            if (i == 0)
                pageLink.Style.Add("BACKGROUND-COLOR", "#ffff99");
            else
                pageLink.Style.Add("BACKGROUND-COLOR", "white");

            // The label shows a 1-based number in Farsi digits, while the ID and URL use the
            // 0-based index. For example, i = 2 shows 3, gets ID f_2 and points to
            // GetImage.ashx?ID=2|tmpImageArray2.
            pageLink.Text = Automation.GlUtils.Num2Farsi((i + 1).ToString());
            pageLink.Style.Add("border", "thin solid #000000");
            pageLink.Style.Add("margin-top", "4px");

            pageLink.Attributes.Add("tagName", "GetImage.ashx?ID=" + i.ToString() + "|tmpImageArray2");
            pageLink.ID = "f_" + i.ToString();
            pageLink.Attributes.Add("onclick", " return ShowImg(this.id)");
            pageLink.ToolTip = "جهت نمايش تصوير، روي اين لينک کليک نماييد";
            divZamayem.Controls.Add(pageLink);

        }


        // The session list must be the same list the links were built from, or their indexes would
        // point at the wrong pages.
        UserSession.tmpImageArray2 = theImages;
        Img.Src = "GetImage.ashx?ID=0|tmpImageArray2";
    }

    private void FillOtherInfo(Input inp)
    {
        txtSharheErja.Value = inp.SharheErjaIn.Sharh;

        #region اطلاعات تکميلي

        //ادامه مطلب
        txtSummary.Text = inp.KholaseMokatebe;
        //موضوع
        txtSubject.Text = inp.MOZOU1;
        // کليدواژه
        txtKeyword.Text = inp.KALEMAT;
        //شرح پيوست
        txtDscrPay.Text = inp.SHARH_PAY;

        // لیست پيوست ها
        lstAttach.DataSource = inp.InpAttachedFiles.dtInpAttachedFiles;
        // FileName is the text shown and FileInputID is the value. btnShowAttachedFile_Click uses
        // that value to find the attachment row.
        lstAttach.DataTextField = "FileName";
        lstAttach.DataValueField = "FileInputID";
        lstAttach.DataBind();

        #endregion
    }

    protected void btnPrint_Click(object sender, ImageClickEventArgs e)
    {

        Input tmpInput = UserSession.tmpInpObject;

        // Builds a DOCX from the input's images and keeps it in the session. The script registered
        // next opens WordContainerCustomShow1.aspx in a modal window sized to the user's screen.
        UserSession.uploadAction1DocByteArray = OpenXmlGemBox.CreateDocxFromInputImages_OpenXML(tmpInput);

        ScriptManager.RegisterStartupScript(this, GetType(), "modal", Automation.GlUtils.GetWinModalScript("WordContainerCustomShow1.aspx?ID=nobuild|print",
                                                                        UserSession.ScreenAvailWidth,
                                                                        UserSession.ScreenAvailHeight), false);

    }

    protected void btnShowAttachedFile_Click(object sender, ImageClickEventArgs e)
    {
        // Does nothing when no attachment is selected.
        if (lstAttach.SelectedValue != string.Empty)
        {
            Input tmpInput = UserSession.tmpInpObject;
            // Puts the selected FileInputID into the filter expression, then passes the first
            // matching row's file name and bytes to OpenFile.
            DataRow[] drs = tmpInput.InpAttachedFiles.dtInpAttachedFiles.Select(string.Format("FileInputID = {0}", lstAttach.SelectedValue));

            string theFileName = drs[0]["FileName"].ToString();
            byte[] theFileImage = (byte[])drs[0]["FileImage"];
            Automation.GlUtils.OpenFile(theFileName, theFileImage);

        }
    }
}
