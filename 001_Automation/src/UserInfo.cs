/*
 * Gives static, typed access to per-user values kept in the ASP.NET session of the current
 * request, plus file names built from them inside the user's temporary directory. Each settable
 * property reads or writes HttpContext.Current.Session under a key equal to its own name, so it
 * works only during a request that has session state. Most getters call ToString on the stored
 * value and throw NullReferenceException when the key was never set. UniqueCode and TmpDirectory
 * return an empty string instead, Code returns the raw object, and ReplacementCode converts
 * through GlUtils.Cnv2Int.
 */
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data.SqlClient;
using Automation;

/// <summary>
/// extract UserInfo from User Session
/// </summary>
public class UserInfo
{
    // extract some propertys from  Session["xx"]
    public static string Name
    {
       get {  return HttpContext.Current.Session["Name"].ToString();  }
       set { HttpContext.Current.Session["Name"] = value ; }
    }
    public static string FullName
    {
        get { return HttpContext.Current.Session["FullName"].ToString(); }
        set { HttpContext.Current.Session["FullName"] = value; }
    }
    public static string DakheliName
    {
        get { return HttpContext.Current.Session["DakheliName"].ToString(); }
        set { HttpContext.Current.Session["DakheliName"] = value; }
    }
    public static string Password
    {
        get { return HttpContext.Current.Session["Password"].ToString(); }
        set { HttpContext.Current.Session["Password"] = value; }
    }
    /// <summary>
    /// Returned as the stored object with no conversion, so it may be null and callers convert it
    /// themselves.
    /// </summary>
    public static object  Code
    {
        get { return HttpContext.Current.Session["Code"]; }
        set { HttpContext.Current.Session["Code"] = value; }
    }
    public static int ReplacementCode
    {
        // The raw session value, possibly null, is handed to GlUtils.Cnv2Int instead of calling
        // ToString here.
        get { return GlUtils.Cnv2Int(HttpContext.Current.Session["ReplacementCode"]); }
        set { HttpContext.Current.Session["ReplacementCode"] = value; }
    }

    public static string UniqueCode
    {
        get
        {
           // The null check makes this return an empty string before a code has been assigned.
           if (HttpContext.Current.Session["UniqueCode"] != null)
               return HttpContext.Current.Session["UniqueCode"].ToString();
           else
               return string.Empty;
        }
        set { HttpContext.Current.Session["UniqueCode"] = value; }
    }
    //_ UnitCode
    public static string UnitCode
    {
        get { return HttpContext.Current.Session["UnitCode"].ToString(); }
        set { HttpContext.Current.Session["UnitCode"] = value; }
    }
    public static string AccessLimit
    {
        get { return HttpContext.Current.Session["AccessLimit"].ToString(); }
        set { HttpContext.Current.Session["AccessLimit"] = value; }
    }

    public static string EmzaTitle1
    {
        get { return HttpContext.Current.Session["EmzaTitle1"].ToString(); }
        set { HttpContext.Current.Session["EmzaTitle1"] = value; }
    }
    public static string EmzaTitle2
    {
        get { return HttpContext.Current.Session["EmzaTitle2"].ToString(); }
        set { HttpContext.Current.Session["EmzaTitle2"] = value; }
    }
    public static string TmpDirectory
    {
        get 
        {
            if (HttpContext.Current.Session["TmpDirectory"] != null)
                return HttpContext.Current.Session["TmpDirectory"].ToString();
            else
                return string.Empty;
        }
        set { HttpContext.Current.Session["TmpDirectory"] = value; }
    }

    public static string TmpDirectory_HttpPath 
    {
        get { return HttpContext.Current.Session["TmpDirectory_HttpPath"].ToString(); }
        set { HttpContext.Current.Session["TmpDirectory_HttpPath"] = value; }
    }

    public static string TmpDirectory_VirtualPath
    {
        get { return HttpContext.Current.Session["TmpDirectory_VirtualPath"].ToString(); }
        set { HttpContext.Current.Session["TmpDirectory_VirtualPath"] = value; }
    }

    public static string DocFileName
    {
        // Built by plain concatenation, so TmpDirectory must end with a path separator. For
        // example, TmpDirectory "T\" and UniqueCode "42" give "T\Doc42.docx". These names read the
        // UniqueCode session key directly and throw when it is missing, unlike the UniqueCode
        // property.
        get { return UserInfo.TmpDirectory  + "Doc" + HttpContext.Current.Session["UniqueCode"].ToString() + ".docx"; }
    }
    public static string ShowDocFileName_doc
    {
        // Same pattern with the ShowDoc prefix. The four ShowDoc names differ only in extension,
        // so each user gets one base name for all of them.
        get { return UserInfo.TmpDirectory + "ShowDoc" +  HttpContext.Current.Session["UniqueCode"].ToString() + ".docx"; }
    }
    public static string ShowDocFileName_html
    {
        get { return UserInfo.TmpDirectory + "ShowDoc" + HttpContext.Current.Session["UniqueCode"].ToString() + ".htm"; }
    }
    public static string ShowDocFileName_pdf
    {
        get { return UserInfo.TmpDirectory + "ShowDoc" + HttpContext.Current.Session["UniqueCode"].ToString() + ".pdf"; }
    }
    public static string ShowDocFileName_tiff
    {
        get { return UserInfo.TmpDirectory + "ShowDoc" + HttpContext.Current.Session["UniqueCode"].ToString() + ".tiff"; }
    }


    #region Functions

    /// <summary>
    /// Directory.Delete without the recursive flag succeeds only on an empty directory, so the
    /// ClearDirectory call must leave nothing behind, subfolders included. An empty TmpDirectory
    /// makes the delete fail on an empty path.
    /// </summary>
    public static void ClearTmpFiles() 
    {
        GlUtils.ClearDirectory( UserInfo.TmpDirectory, "*.*", System.IO.SearchOption.AllDirectories);
        System.IO.Directory.Delete(UserInfo.TmpDirectory);
    }
    #endregion Functions

}
