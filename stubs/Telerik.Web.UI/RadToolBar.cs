// Stand-in for Telerik.Web.UI (Telerik UI for ASP.NET AJAX), written for this project from its callers.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    public class RadToolBarItem
    {
        public string Text { get; set; }
    }

    /// <summary>A button of a RadToolBar.</summary>
    public class RadToolBarButton : RadToolBarItem
    {
    }

    public class RadToolBarItemCollection : List<RadToolBarItem>
    {
    }

    public class RadToolBarEventArgs : EventArgs
    {
        public RadToolBarEventArgs(RadToolBarItem item)
        {
            Item = item;
        }

        public RadToolBarItem Item { get; private set; }
    }

    public delegate void RadToolBarEventHandler(object sender, RadToolBarEventArgs e);

    /// <summary>
    /// A row of buttons, each a submit button named after the toolbar; the clicked button's text
    /// comes back with the form and raises ButtonClick with that item.
    /// </summary>
    [ParseChildren(true), PersistChildren(false)]
    public class RadToolBar : WebControl, IPostBackDataHandler
    {
        readonly RadToolBarItemCollection items = new RadToolBarItemCollection();
        RadToolBarItem clicked;

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public RadToolBarItemCollection Items
        {
            get { return items; }
        }

        public event RadToolBarEventHandler ButtonClick;

        protected override HtmlTextWriterTag TagKey
        {
            get { return HtmlTextWriterTag.Div; }
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            foreach (RadToolBarItem item in items)
                writer.Write("<input type=\"submit\" name=\"" + UniqueID + "\" value=\"" + HttpUtility.HtmlAttributeEncode(item.Text) + "\" /> ");
        }

        public bool LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            clicked = items.Find(i => i.Text == postCollection[postDataKey]);
            return clicked != null;
        }

        public void RaisePostDataChangedEvent()
        {
            if (ButtonClick != null) ButtonClick(this, new RadToolBarEventArgs(clicked));
        }
    }
}
