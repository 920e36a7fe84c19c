using System.Collections.Generic;
using System.Web;
using System.Web.SessionState;

/// <summary>
/// Serves an image the page put in the session: UserSession.tmpImageArray (a byte[], or a list of
/// them of which ?ID=n picks one).
/// </summary>
public class GetImage : IHttpHandler, IRequiresSessionState
{
    public bool IsReusable
    {
        get { return true; }
    }

    public void ProcessRequest(HttpContext context)
    {
        byte[] image = UserSession.tmpImageArray as byte[];
        IList<byte[]> list = UserSession.tmpImageArray as IList<byte[]>;
        int index = GlUtils.Cnv2Int(context.Request.QueryString["ID"]);
        if (list != null && index >= 0 && index < list.Count) image = list[index];
        context.Response.Cache.SetCacheability(HttpCacheability.NoCache);
        if (image == null)
        {
            context.Response.StatusCode = 404;
            return;
        }
        context.Response.ContentType = "image/jpeg";
        context.Response.BinaryWrite(image);
    }
}
