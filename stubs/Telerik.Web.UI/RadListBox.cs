// Stand-in for Telerik.Web.UI (Telerik UI for ASP.NET AJAX), written for this project from its callers.
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    /// <summary>An item of a RadListBox.</summary>
    public class RadListBoxItem
    {
        public string Text { get; set; }
        public string Value { get; set; }
        public bool Checked { get; set; }
        /// <summary>HTML attributes of the item (as a title), for this response only.</summary>
        public AttributeCollection Attributes { get; } = new AttributeCollection(new StateBag());
    }

    public class RadListBoxItemCollection : List<RadListBoxItem>
    {
    }

    /// <summary>
    /// A list of items, each with a check box when CheckBoxes is set. The items and their checks
    /// are kept in view state; a post-back sets each item's Checked from its check box.
    /// </summary>
    [ParseChildren(true), PersistChildren(false)]
    public class RadListBox : WebControl, IPostBackDataHandler
    {
        readonly RadListBoxItemCollection items = new RadListBoxItemCollection();

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public RadListBoxItemCollection Items
        {
            get { return items; }
        }

        public bool CheckBoxes { get; set; }

        public object DataSource { get; set; }
        public string DataTextField { get; set; }
        public string DataValueField { get; set; }

        /// <summary>The checked items.</summary>
        public List<RadListBoxItem> CheckedItems
        {
            get { return items.FindAll(i => i.Checked); }
        }

        /// <summary>Replaces the items by the data source's rows.</summary>
        public override void DataBind()
        {
            items.Clear();
            System.Collections.IEnumerable rows = DataSource is System.ComponentModel.IListSource ? ((System.ComponentModel.IListSource)DataSource).GetList() : (System.Collections.IEnumerable)DataSource;
            foreach (object row in rows)
                items.Add(new RadListBoxItem { Text = DataBinder.GetPropertyValue(row, DataTextField, null), Value = DataBinder.GetPropertyValue(row, DataValueField, null) });
        }

        public void ClearChecked()
        {
            foreach (RadListBoxItem item in items) item.Checked = false;
        }

        protected override object SaveViewState()
        {
            List<string> state = new List<string>();
            foreach (RadListBoxItem item in items) state.AddRange(new[] { item.Text, item.Value, item.Checked ? "1" : "" });
            return new Pair(base.SaveViewState(), state.ToArray());
        }

        protected override void LoadViewState(object savedState)
        {
            Pair pair = (Pair)savedState;
            base.LoadViewState(pair.First);
            string[] state = (string[])pair.Second;
            items.Clear();
            for (int i = 0; i + 2 < state.Length; i += 3)
                items.Add(new RadListBoxItem { Text = state[i], Value = state[i + 1], Checked = state[i + 2] == "1" });
        }

        protected override void OnPreRender(System.EventArgs e)
        {
            base.OnPreRender(e);
            Page.RegisterRequiresPostBack(this);
        }

        protected override HtmlTextWriterTag TagKey
        {
            get { return HtmlTextWriterTag.Div; }
        }

        /// <summary>
        /// Writes plain labels and check boxes, each named by the control's UniqueID, a $ and the
        /// item's index, with no client script. Telerik's control instead needs a ScriptManager on
        /// the page and renders a scripted list.
        /// </summary>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            for (int i = 0; i < items.Count; i++)
            {
                writer.Write("<label title=\"" + HttpUtility.HtmlAttributeEncode(items[i].Attributes["title"] ?? "") + "\">");
                if (CheckBoxes)
                    writer.Write("<input type=\"checkbox\" name=\"" + UniqueID + "$" + i + "\" value=\"" + HttpUtility.HtmlAttributeEncode(items[i].Value ?? "") + "\"" + (items[i].Checked ? " checked=\"checked\"" : "") + (IsEnabled ? "" : " disabled=\"disabled\"") + " /> ");
                writer.WriteEncodedText(items[i].Text ?? "");
                writer.Write("</label><br />");
            }
        }

        public bool LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            if (CheckBoxes)
                for (int i = 0; i < items.Count; i++)
                    items[i].Checked = postCollection[UniqueID + "$" + i] != null;
            return false;
        }

        public void RaisePostDataChangedEvent()
        {
        }
    }
}
