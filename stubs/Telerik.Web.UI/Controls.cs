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

    /// <summary>A message box on the page: Show() renders its title and text once, on this response.</summary>
    public class RadNotification : WebControl
    {
        bool shown;

        public string Title { get; set; }
        public string Text { get; set; }

        public void Show()
        {
            shown = true;
        }

        protected override HtmlTextWriterTag TagKey
        {
            get { return HtmlTextWriterTag.Div; }
        }

        protected override void Render(HtmlTextWriter writer)
        {
            if (shown) base.Render(writer);
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            writer.RenderBeginTag(HtmlTextWriterTag.B);
            writer.WriteEncodedText(Title ?? "");
            writer.RenderEndTag();
            writer.Write(" ");
            writer.WriteEncodedText(Text ?? "");
        }
    }

    /// <summary>A pop-up window in the browser; here an empty placeholder.</summary>
    public class RadWindow : WebControl
    {
    }

    /// <summary>Holds the page's pop-up windows; here an empty placeholder.</summary>
    public class RadWindowManager : WebControl
    {
    }

    /// <summary>A push button that posts the form back and raises Click.</summary>
    public class RadButton : Button
    {
    }

    /// <summary>A text box.</summary>
    public class RadTextBox : TextBox
    {
    }
}
