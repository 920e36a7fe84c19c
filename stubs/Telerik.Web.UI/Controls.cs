// Stand-in for Telerik.Web.UI (Telerik UI for ASP.NET AJAX), written for this project from its callers:
// the Rad controls built on ASP.NET's own controls, rendering plain HTML.
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    /// <summary>The page's script manager (ASP.NET's own, which UpdatePanel needs).</summary>
    public class RadScriptManager : ScriptManager
    {
    }

    /// <summary>Styles the page's form elements in the browser; here they keep the theme's styles.</summary>
    public class RadFormDecorator : Control
    {
    }

    /// <summary>A message box on the page.</summary>
    public class RadNotification : WebControl
    {
    }
}
