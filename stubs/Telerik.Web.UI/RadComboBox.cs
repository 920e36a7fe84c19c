// Stand-in for Telerik.Web.UI (Telerik UI for ASP.NET AJAX), written for this project from its callers.
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    /// <summary>An item of a RadComboBox; like a ListItem, its Value is its Text until one is set.</summary>
    public class RadComboBoxItem
    {
        string value;

        public RadComboBoxItem()
        {
        }

        public RadComboBoxItem(string text)
        {
            Text = text;
        }

        public RadComboBoxItem(string text, string value)
        {
            Text = text;
            this.value = value;
        }

        public string Text { get; set; }

        public string Value
        {
            get { return value ?? Text; }
            set { this.value = value; }
        }

        public bool Selected { get; set; }
    }

    public class RadComboBoxSelectedIndexChangedEventArgs : System.EventArgs
    {
        public RadComboBoxSelectedIndexChangedEventArgs(string text, string value)
        {
            Text = text;
            Value = value;
        }

        public string Text { get; private set; }
        public string Value { get; private set; }
    }

    public delegate void RadComboBoxSelectedIndexChangedEventHandler(object sender, RadComboBoxSelectedIndexChangedEventArgs e);

    public class RadComboBoxItemCollection : List<RadComboBoxItem>
    {
        public RadComboBoxItem FindItemByValue(string value)
        {
            return Find(i => i.Value == value);
        }
    }

    /// <summary>
    /// A drop-down list (an HTML select). Items come from markup, Items.Add or DataBind; they and
    /// the selection are kept in view state, and a post-back selects the item whose value the
    /// browser sent.
    /// </summary>
    [ParseChildren(true), PersistChildren(false)]
    public class RadComboBox : WebControl, IPostBackDataHandler
    {
        readonly RadComboBoxItemCollection items = new RadComboBoxItemCollection();

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public RadComboBoxItemCollection Items
        {
            get { return items; }
        }

        /// <summary>A change of selection posts the page back at once.</summary>
        public bool AutoPostBack { get; set; }

        /// <summary>Raised on a post-back that changed the selection.</summary>
        public event RadComboBoxSelectedIndexChangedEventHandler SelectedIndexChanged;

        public object DataSource { get; set; }
        public string DataTextField { get; set; }
        public string DataValueField { get; set; }

        /// <summary>Replaces the items by the data source's rows (or values).</summary>
        public override void DataBind()
        {
            items.Clear();
            IEnumerable rows = DataSource is IListSource ? ((IListSource)DataSource).GetList() : (IEnumerable)DataSource;
            foreach (object row in rows)
            {
                string text = string.IsNullOrEmpty(DataTextField) ? row.ToString() : DataBinder.GetPropertyValue(row, DataTextField, null);
                string value = string.IsNullOrEmpty(DataValueField) ? text : DataBinder.GetPropertyValue(row, DataValueField, null);
                items.Add(new RadComboBoxItem(text, value));
            }
        }

        /// <summary>The first selected item's index; with none selected the first item's (as the browser shows it), or -1 when empty.</summary>
        public int SelectedIndex
        {
            get { return items.Count == 0 ? -1 : System.Math.Max(0, items.FindIndex(i => i.Selected)); }
            set
            {
                ClearSelection();
                if (value >= 0 && value < items.Count) items[value].Selected = true;
            }
        }

        public RadComboBoxItem SelectedItem
        {
            get { return SelectedIndex < 0 ? null : items[SelectedIndex]; }
        }

        /// <summary>The selected item's text.</summary>
        public string Text
        {
            get { return SelectedItem == null ? string.Empty : SelectedItem.Text; }
        }

        /// <summary>The selected item's value; setting it selects the item with that value, if any.</summary>
        public string SelectedValue
        {
            get { return SelectedItem == null ? string.Empty : SelectedItem.Value; }
            set
            {
                RadComboBoxItem item = items.FindItemByValue(value);
                if (item == null) return;
                ClearSelection();
                item.Selected = true;
            }
        }

        public void ClearSelection()
        {
            foreach (RadComboBoxItem item in items) item.Selected = false;
        }

        protected override object SaveViewState()
        {
            List<string> state = new List<string>();
            foreach (RadComboBoxItem item in items) state.AddRange(new[] { item.Text, item.Value, item.Selected ? "1" : "" });
            return new Pair(base.SaveViewState(), state.ToArray());
        }

        protected override void LoadViewState(object savedState)
        {
            Pair pair = (Pair)savedState;
            base.LoadViewState(pair.First);
            string[] state = (string[])pair.Second;
            items.Clear();
            for (int i = 0; i + 2 < state.Length; i += 3)
                items.Add(new RadComboBoxItem(state[i], state[i + 1]) { Selected = state[i + 2] == "1" });
        }

        protected override HtmlTextWriterTag TagKey
        {
            get { return HtmlTextWriterTag.Select; }
        }

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
            if (AutoPostBack) writer.AddAttribute(HtmlTextWriterAttribute.Onchange, Page.ClientScript.GetPostBackEventReference(this, ""));
            base.AddAttributesToRender(writer);
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            int selected = SelectedIndex;
            for (int i = 0; i < items.Count; i++)
                writer.Write("<option value=\"" + HttpUtility.HtmlAttributeEncode(items[i].Value ?? "") + "\"" + (i == selected ? " selected=\"selected\"" : "") + ">"
                    + HttpUtility.HtmlEncode(items[i].Text ?? "") + "</option>");
        }

        public bool LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            string posted = postCollection[postDataKey];
            if (posted == null || posted == SelectedValue) return false;
            SelectedValue = posted;
            return true;
        }

        public void RaisePostDataChangedEvent()
        {
            SelectedIndexChanged?.Invoke(this, new RadComboBoxSelectedIndexChangedEventArgs(SelectedItem == null ? "" : SelectedItem.Text, SelectedValue));
        }
    }
}
