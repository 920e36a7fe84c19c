// Stand-in for Telerik.Web.UI (Telerik UI for ASP.NET AJAX), written for this project from its callers.
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    public class RadTab
    {
        public string Text { get; set; }
        public string Value { get; set; }
        public string PageViewID { get; set; }
    }

    public class RadTabCollection : List<RadTab>
    {
    }

    public class RadTabStripEventArgs : EventArgs
    {
        public RadTabStripEventArgs(RadTab tab)
        {
            Tab = tab;
        }

        public RadTab Tab { get; private set; }
    }

    public delegate void RadTabStripEventHandler(object sender, RadTabStripEventArgs e);

    /// <summary>A row of tabs, each a link posting back; a click selects the tab and raises TabClick.</summary>
    [ParseChildren(true), PersistChildren(false)]
    public class RadTabStrip : WebControl, IPostBackEventHandler
    {
        readonly RadTabCollection tabs = new RadTabCollection();

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public RadTabCollection Tabs
        {
            get { return tabs; }
        }

        /// <summary>The RadMultiPage whose view follows the selected tab.</summary>
        public string MultiPageID { get; set; }

        public int SelectedIndex
        {
            get { return ViewState["SelectedIndex"] == null ? 0 : (int)ViewState["SelectedIndex"]; }
            set { ViewState["SelectedIndex"] = value; }
        }

        public event RadTabStripEventHandler TabClick;

        public void RaisePostBackEvent(string eventArgument)
        {
            SelectedIndex = int.Parse(eventArgument);
            RadMultiPage multiPage = string.IsNullOrEmpty(MultiPageID) ? null : NamingContainer.FindControl(MultiPageID) as RadMultiPage;
            if (multiPage != null) multiPage.SelectedIndex = SelectedIndex;
            TabClick?.Invoke(this, new RadTabStripEventArgs(tabs[SelectedIndex]));
        }

        protected override HtmlTextWriterTag TagKey
        {
            get { return HtmlTextWriterTag.Div; }
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            for (int i = 0; i < tabs.Count; i++)
                writer.Write(i == SelectedIndex ? " <b>" + HttpUtility.HtmlEncode(tabs[i].Text) + "</b> "
                    : " <a href=\"javascript:" + HttpUtility.HtmlAttributeEncode(Page.ClientScript.GetPostBackEventReference(this, i.ToString())) + "\">" + HttpUtility.HtmlEncode(tabs[i].Text) + "</a> ");
        }
    }

    /// <summary>Shows one of its RadPageViews, the selected one; the others are rendered hidden, so their fields post back too.</summary>
    [ParseChildren(false), PersistChildren(true)]
    public class RadMultiPage : WebControl
    {
        public int SelectedIndex
        {
            get { return ViewState["SelectedIndex"] == null ? 0 : (int)ViewState["SelectedIndex"]; }
            set { ViewState["SelectedIndex"] = value; }
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            int index = 0;
            foreach (Control child in Controls)
            {
                RadPageView view = child as RadPageView;
                if (view != null && index++ != SelectedIndex) view.Style["display"] = "none";
                child.RenderControl(writer);
            }
        }
    }

    public class RadPageView : Panel
    {
    }

    /// <summary>A panel whose post-backs the browser makes without reloading the page; here a plain panel.</summary>
    public class RadAjaxPanel : Panel
    {
    }
}
