/*
 * Page_Load logs a first visit, disables caching and puts two post-back URLs in hidden fields.
 * When the request's EDA_GETSTREAMDATA parameter equals EDA_YES, it reads the first uploaded file
 * into a byte array. If OpenXmlGemBox.DocxIsValid returns an empty string, the bytes go to
 * UserSession.uploadAction1DocByteArray and become the HTM text of UserSession.outputObj. A
 * non-empty result, an exception or a missing file instead sets UserSession.MatnError, logs
 * through GlUtils.RegLog and shows a message. UserSession.outputObj must already be set, since its
 * fields are read on every path.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Automation;
using System.IO;

public partial class TypeWordContainer : System.Web.UI.Page
{
  protected void Page_Load(object sender, EventArgs e)
  {
    Output send_OutPutObj = UserSession.outputObj;
    // Only the initial load logs an entrance; post-backs skip it.
    if (!IsPostBack)
      GlUtils.RegLog("Entrance", Path.GetFileName(Request.Path), string.Empty,
         send_OutPutObj.SHOM_SABT, send_OutPutObj.TYPE_CODE.ToString(), send_OutPutObj.TYPE_DATE, send_OutPutObj.TYPE_TIME);

    Response.Cache.SetCacheability(HttpCacheability.NoCache);
    hdnHttpPost.Value = "http://" + UserSession.WebServerAdd + "/UploadAction.aspx";
    hdnHttpPost1.Value = "http://" + UserSession.WebServerAdd + "/TypeWordContainer.aspx";

    if (Request.Params["EDA_GETSTREAMDATA"] == "EDA_YES")
    {
      if (Request.Files.Count > 0)
      {
        try
        {
          byte[] FileByteArray = new byte[Request.Files[0].InputStream.Length];
          Request.Files[0].InputStream.Read(FileByteArray,0, (int)Request.Files[0].InputStream.Length);
          // An empty return string means the bytes passed validation; any other text is logged as
          // the error.
          string ret = OpenXmlGemBox.DocxIsValid(FileByteArray, eMatnType.HTM);
          if (ret == string.Empty)
          {
            UserSession.uploadAction1DocByteArray = FileByteArray;

            send_OutPutObj.OutMatn.matn = FileByteArray;
            send_OutPutObj.OutMatn.TextShape = eMatnType.HTM;
            // The changed output object is stored back in the session so later requests see the
            // new text.
            UserSession.outputObj = send_OutPutObj;
          }
          else
          {
            UserSession.MatnError = ("Output doc content failed");
            GlUtils.RegLog(ret, Path.GetFileName(Request.Path) + " / Line : 57", string.Empty,
                     send_OutPutObj.SHOM_SABT, send_OutPutObj.TYPE_CODE.ToString(), send_OutPutObj.TYPE_DATE, send_OutPutObj.TYPE_TIME);
            GlUtils.ShowMsg(this.Master, "توجه", "خطای متن نامعتبر", 350);
            return;
          }
        }
        catch (Exception)
        {
          // Any read or validation exception clears the stored document, records the error, logs
          // and shows a message.
          UserSession.uploadAction1DocByteArray = null;
          UserSession.MatnError = ("uploadAction1DocByteArrayIsNull");
          GlUtils.RegLog("uploadAction1DocByteArrayIsNull", Path.GetFileName(Request.Path) + " / Line : 73", string.Empty,
            send_OutPutObj.SHOM_SABT, send_OutPutObj.TYPE_CODE.ToString(), send_OutPutObj.TYPE_DATE, send_OutPutObj.TYPE_TIME);
          GlUtils.ShowMsg(this.Master, "توجه", "خطای متن نامعتبر", 350);
        }
      }
      else
      {
        // With the flag set but no file posted, the stored document is cleared and the message is
        // sent as a startup script instead of through the master page.
        UserSession.uploadAction1DocByteArray = null;
        UserSession.MatnError = ("uploadAction1DocByteArrayIsNull");
        GlUtils.RegLog("uploadAction1DocByteArrayIsNull", Path.GetFileName(Request.Path) + " / Line : 84", string.Empty,
          send_OutPutObj.SHOM_SABT, send_OutPutObj.TYPE_CODE.ToString(), send_OutPutObj.TYPE_DATE, send_OutPutObj.TYPE_TIME);
        ScriptManager.RegisterStartupScript(Page, typeof(Page), "",
                GlUtils.GetMsgReadyToShow("خطا -> ذخیره نشد، هیچ فایلی باز نیست", 5000), false);
        return;
      }
    }
  }
}
