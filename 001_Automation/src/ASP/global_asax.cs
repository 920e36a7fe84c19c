namespace ASP
{
    /// <summary>
    /// The site's application class, as the pages name it (Context.ApplicationInstance). Defined
    /// here once, so that every part can reference it; the site has no Global.asax.
    /// </summary>
    public class global_asax : System.Web.HttpApplication
    {
    }
}
