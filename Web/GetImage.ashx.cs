using System.Collections.Generic;
using System.Web;
using System.Web.SessionState;

/// <summary>
/// Serves an image the page put in the session: UserSession.tmpImageArray (a byte[], or a list of
/// them of which ?ID=n picks one); "?ID=n|key" picks from the session value of that name (tmpImageArray2).
/// </summary>
public class GetImage : IHttpHandler, IRequiresSessionState
{
    public bool IsReusable
    {
        get { return true; }
    }

    public void ProcessRequest(HttpContext context)
    {
        string[] id = (context.Request.QueryString["ID"] ?? "0").Split('|');
        object images = id.Length > 1 ? context.Session[id[1]] : UserSession.tmpImageArray;
        byte[] image = images as byte[];
        IList<byte[]> list = images as IList<byte[]>;
        int index = GlUtils.Cnv2Int(id[0]);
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
