using System;
using System.Web;

/// <summary>
/// Where the browser's Word editor control opens and saves the document a page prepared
/// (UserSession.uploadAction1DocByteArray): a GET returns it as .docx; a save (EDA_GETSTREAMDATA=EDA_YES
/// with the file) replaces it.
/// </summary>
public partial class UploadAction : System.Web.UI.Page
{
    protected void Page_Load(object sender, EventArgs e)
    {
        Response.Cache.SetCacheability(HttpCacheability.NoCache);
        if (Request.Params["EDA_GETSTREAMDATA"] == "EDA_YES" && Request.Files.Count > 0)
        {
            byte[] document = new byte[Request.Files[0].ContentLength];
            Request.Files[0].InputStream.Read(document, 0, document.Length);
            UserSession.uploadAction1DocByteArray = document;
            return;
        }
        Response.ContentType = "application/vnd.openxmlformats-officedocument.wordprocessingml.document";
        if (UserSession.uploadAction1DocByteArray != null) Response.BinaryWrite(UserSession.uploadAction1DocByteArray);
        Response.End();
    }
}
