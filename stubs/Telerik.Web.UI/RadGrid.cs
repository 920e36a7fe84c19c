// Stand-in for Telerik.Web.UI (Telerik UI for ASP.NET AJAX), written for this project from its callers:
// a data grid rendering a plain HTML table, with data keys, paging, sorting and item commands.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Telerik.Web.UI
{
    public abstract class GridColumn
    {
        public string UniqueName { get; set; }
        public string HeaderText { get; set; }
        public string SortExpression { get; set; }
        public bool Visible { get; set; } = true;

        internal virtual void InitializeCell(TableCell cell, GridDataItem item, object dataItem) { }
        internal virtual string CellText(object dataItem) { return null; }
    }

    /// <summary>The column of Telerik's expand and row-indicator cells, which lead every row.</summary>
    internal class GridHiddenColumn : GridColumn
    {
    }

    /// <summary>A column showing one field of the row.</summary>
    public class GridBoundColumn : GridColumn
    {
        public string DataField { get; set; }
        public string DataFormatString { get; set; }

        internal override string CellText(object dataItem)
        {
            object value = DataBinder.GetPropertyValue(dataItem, DataField);
            if (value == null || value == DBNull.Value || value.ToString() == "") return "&nbsp;";
            return string.IsNullOrEmpty(DataFormatString) ? value.ToString() : string.Format(DataFormatString, value);
        }
    }

    /// <summary>A column whose cells hold the controls of its ItemTemplate.</summary>
    public class GridTemplateColumn : GridColumn
    {
        [PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(GridDataItem))]
        public ITemplate ItemTemplate { get; set; }

        internal override void InitializeCell(TableCell cell, GridDataItem item, object dataItem)
        {
            if (ItemTemplate != null) ItemTemplate.InstantiateIn(cell);
        }
    }

    public enum GridButtonColumnType { LinkButton, PushButton, ImageButton }

    /// <summary>A column of buttons raising the grid's ItemCommand with CommandName.</summary>
    public class GridButtonColumn : GridColumn
    {
        public string CommandName { get; set; }
        public string Text { get; set; }
        public string DataTextField { get; set; }
        public string ImageUrl { get; set; }
        public GridButtonColumnType ButtonType { get; set; }

        internal override string CellText(object dataItem)
        {
            return string.IsNullOrEmpty(DataTextField) ? Text : Convert.ToString(DataBinder.GetPropertyValue(dataItem, DataTextField));
        }

        internal override void InitializeCell(TableCell cell, GridDataItem item, object dataItem)
        {
            string text = ((GridTableCell)cell).SavedText;
            if (ButtonType == GridButtonColumnType.ImageButton)
                cell.Controls.Add(new ImageButton { ImageUrl = ImageUrl, AlternateText = text, CommandName = CommandName });
            else if (ButtonType == GridButtonColumnType.PushButton)
                cell.Controls.Add(new Button { Text = text, CommandName = CommandName });
            else
                cell.Controls.Add(new LinkButton { Text = text, CommandName = CommandName });
        }
    }

    /// <summary>A column of links: the address from DataNavigateUrlFields (its first field), the text from DataTextField.</summary>
    public class GridHyperLinkColumn : GridColumn
    {
        public string[] DataNavigateUrlFields { get; set; }
        public string DataTextField { get; set; }

        internal override string CellText(object dataItem)
        {
            return Convert.ToString(DataBinder.GetPropertyValue(dataItem, DataNavigateUrlFields[0])) + "\n" + Convert.ToString(DataBinder.GetPropertyValue(dataItem, DataTextField));
        }

        internal override void InitializeCell(TableCell cell, GridDataItem item, object dataItem)
        {
            string[] parts = (((GridTableCell)cell).SavedText ?? "\n").Split('\n');
            cell.Controls.Add(new HyperLink { NavigateUrl = parts[0], Text = parts[1] });
        }
    }

    public class GridColumnCollection : List<GridColumn>
    {
    }

    /// <summary>A cell of a grid row, knowing its column.</summary>
    public class GridTableCell : TableCell
    {
        public GridColumn Column { get; internal set; }
        internal string SavedText { get; set; }
    }

    public enum GridItemType { Item, AlternatingItem }

    public class GridItem : TableRow, INamingContainer
    {
        public int ItemIndex { get; internal set; }
        public GridItemType ItemType { get; internal set; }
        public object DataItem { get; internal set; }
        public GridTableView OwnerTableView { get; internal set; }

        protected override bool OnBubbleEvent(object source, EventArgs args)
        {
            CommandEventArgs command = args as CommandEventArgs;
            if (command == null) return false;
            RaiseBubbleEvent(this, new GridCommandEventArgs(this, source, command));
            return true;
        }
    }

    /// <summary>A row of data; its cells are found by their column's UniqueName.</summary>
    public class GridDataItem : GridItem
    {
        public TableCell this[string uniqueName]
        {
            get
            {
                foreach (GridTableCell cell in Cells)
                    if (cell.Column.UniqueName == uniqueName) return cell;
                // A name that matches no cell's column gives null in this stub, unlike Telerik,
                // which throws an exception saying it cannot find a cell bound to that column
                // name.
                return null;
            }
        }

        public object GetDataKeyValue(string keyName)
        {
            return OwnerTableView.DataKeyValues[ItemIndex][keyName];
        }
    }

    /// <summary>Row indexes, kept as text.</summary>
    public class GridIndexCollection : List<string>
    {
        public void Add(int index)
        {
            Add(index.ToString());
        }
    }

    public class GridDataItemCollection : List<GridDataItem>
    {
        /// <summary>The row of that index, given as text (as SelectedIndexes holds them).</summary>
        public GridDataItem this[string index]
        {
            get { return this[int.Parse(index)]; }
        }
    }

    /// <summary>The data keys of the rows shown, one Hashtable (key name to value) per row.</summary>
    public class GridDataKeyArray : List<Hashtable>
    {
    }

    /// <summary>The caption shown above the grid.</summary>
    public class GridGroupPanel
    {
        public string Text { get; set; }
    }

    public class GridClientSettings
    {
        /// <summary>A click on a row posts back and raises ItemCommand "RowClick".</summary>
        public bool EnablePostBackOnRowClick { get; set; }
    }

    /// <summary>The grid's table: its columns, data key names and the rows shown.</summary>
    [ParseChildren(true), PersistChildren(false)]
    public class GridTableView
    {
        readonly GridColumnCollection columns = new GridColumnCollection();

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public GridColumnCollection Columns
        {
            get { return columns; }
        }

        [TypeConverter(typeof(StringArrayConverter))]
        public string[] DataKeyNames { get; set; } = new string[0];

        public GridDataKeyArray DataKeyValues { get; } = new GridDataKeyArray();

        /// <summary>Columns made from the data source: none, since the grids declare theirs.</summary>
        public GridColumn[] AutoGeneratedColumns { get; } = new GridColumn[0];

        /// <summary>The columns as rendered: the two hidden leading ones, then Columns.</summary>
        public GridColumn[] RenderColumns
        {
            get
            {
                List<GridColumn> all = new List<GridColumn>(RadGrid.HiddenColumns);
                all.AddRange(columns);
                return all.ToArray();
            }
        }
        public GridDataItemCollection Items { get; } = new GridDataItemCollection();
        public bool AllowPaging { get; set; }
        public int PageSize { get; set; }
        /// <summary>
        /// Here this defaults to null, so an empty grid renders no message row, unlike Telerik,
        /// whose default text is "No records to display.".
        /// </summary>
        public string NoMasterRecordsText { get; set; }
    }

    public class GridCommandEventArgs : CommandEventArgs
    {
        public GridCommandEventArgs(GridItem item, object commandSource, CommandEventArgs command) : base(command)
        {
            Item = item;
            CommandSource = commandSource;
        }

        public GridItem Item { get; private set; }
        public object CommandSource { get; private set; }
        public bool Canceled { get; set; }
    }

    public class GridSortCommandEventArgs : GridCommandEventArgs
    {
        public GridSortCommandEventArgs(string sortExpression) : base(null, null, new CommandEventArgs("Sort", sortExpression))
        {
            SortExpression = sortExpression;
        }

        public string SortExpression { get; private set; }
    }

    public class GridPageChangedEventArgs : GridCommandEventArgs
    {
        public GridPageChangedEventArgs(int newPageIndex) : base(null, null, new CommandEventArgs("Page", newPageIndex))
        {
            NewPageIndex = newPageIndex;
        }

        public int NewPageIndex { get; private set; }
    }

    public class GridNeedDataSourceEventArgs : EventArgs
    {
    }

    public delegate void GridCommandEventHandler(object sender, GridCommandEventArgs e);
    public delegate void GridSortCommandEventHandler(object sender, GridSortCommandEventArgs e);
    public delegate void GridPageChangedEventHandler(object sender, GridPageChangedEventArgs e);
    public delegate void GridNeedDataSourceEventHandler(object sender, GridNeedDataSourceEventArgs e);

    /// <summary>
    /// A data grid: DataSource and DataBind (or NeedDataSource, raised when the grid has no rows yet
    /// or after a page change or sort) fill its rows; the rows' texts and data keys are kept in view
    /// state, so a post-back rebuilds them, template controls included. Headers sort, the pager
    /// pages, buttons in the rows raise ItemCommand.
    /// </summary>
    [ParseChildren(true), PersistChildren(false)]
    public class RadGrid : WebControl, INamingContainer, IPostBackEventHandler
    {
        readonly GridTableView master = new GridTableView();
        readonly GridClientSettings clientSettings = new GridClientSettings();
        internal static readonly GridColumn[] HiddenColumns = { new GridHiddenColumn { UniqueName = "ExpandColumn" }, new GridHiddenColumn { UniqueName = "RowIndicator" } };
        ArrayList rowState;
        bool bound, rebind;
        int pageCount = 1;

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public GridTableView MasterTableView
        {
            get { return master; }
        }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public GridClientSettings ClientSettings
        {
            get { return clientSettings; }
        }

        public GridGroupPanel GroupPanel { get; } = new GridGroupPanel();

        /// <summary>The master table's columns.</summary>
        public GridColumnCollection Columns
        {
            get { return master.Columns; }
        }

        public object DataSource { get; set; }
        public bool AllowPaging { get; set; }
        public bool AllowSorting { get; set; }
        public int PageSize { get; set; } = 10;

        public int CurrentPageIndex
        {
            get { return ViewState["CurrentPageIndex"] == null ? 0 : (int)ViewState["CurrentPageIndex"]; }
            set { ViewState["CurrentPageIndex"] = value; }
        }

        /// <summary>The indexes (as text) of the rows the page marked selected.</summary>
        public GridIndexCollection SelectedIndexes { get; } = new GridIndexCollection();

        public GridDataItemCollection Items
        {
            get
            {
                EnsureChildControls();
                return master.Items;
            }
        }

        public event GridNeedDataSourceEventHandler NeedDataSource;
        public event GridCommandEventHandler ItemCommand;
        public event GridSortCommandEventHandler SortCommand;
        public event GridPageChangedEventHandler PageIndexChanged;
        public event EventHandler DataBound;

        /// <summary>Asks for the data again (NeedDataSource) before the grid is shown.</summary>
        public void Rebind()
        {
            rebind = true;
        }

        public override void DataBind()
        {
            OnDataBinding(EventArgs.Empty);
            List<object> rows = new List<object>();
            IEnumerable source = DataSource is IListSource ? ((IListSource)DataSource).GetList() : DataSource as IEnumerable;
            if (source != null) foreach (object row in source) rows.Add(row);
            int pageSize = master.PageSize > 0 ? master.PageSize : PageSize;
            bool paging = AllowPaging || master.AllowPaging;
            pageCount = paging ? Math.Max(1, (rows.Count + pageSize - 1) / pageSize) : 1;
            if (CurrentPageIndex >= pageCount) CurrentPageIndex = pageCount - 1;
            int first = paging ? CurrentPageIndex * pageSize : 0;
            int count = paging ? Math.Min(pageSize, rows.Count - first) : rows.Count;

            rowState = new ArrayList { pageCount };
            Controls.Clear();
            ClearItems();
            for (int i = 0; i < count; i++)
            {
                object dataItem = rows[first + i];
                Hashtable keys = new Hashtable();
                foreach (string key in master.DataKeyNames) keys[key] = DataBinder.GetPropertyValue(dataItem, key);
                string[] texts = new string[master.Columns.Count];
                for (int c = 0; c < texts.Length; c++) texts[c] = master.Columns[c].CellText(dataItem);
                rowState.Add(new object[] { keys, texts });
                AddItem(i, keys, texts, dataItem);
            }
            ChildControlsCreated = true;
            bound = true;
            DataBound?.Invoke(this, EventArgs.Empty);
        }

        void ClearItems()
        {
            master.Items.Clear();
            master.DataKeyValues.Clear();
        }

        void AddItem(int index, Hashtable keys, string[] texts, object dataItem)
        {
            GridDataItem item = new GridDataItem { ItemIndex = index, DataItem = dataItem, OwnerTableView = master, ItemType = index % 2 == 0 ? GridItemType.Item : GridItemType.AlternatingItem };
            foreach (GridColumn hidden in HiddenColumns) item.Cells.Add(new GridTableCell { Column = hidden, Visible = false });
            for (int c = 0; c < master.Columns.Count; c++)
            {
                GridColumn column = master.Columns[c];
                GridTableCell cell = new GridTableCell { Column = column, SavedText = texts[c], Visible = column.Visible };
                if (column is GridBoundColumn) cell.Text = texts[c];
                item.Cells.Add(cell);
                column.InitializeCell(cell, item, dataItem);
            }
            if (clientSettings.EnablePostBackOnRowClick)
                item.Attributes["onclick"] = Page.ClientScript.GetPostBackEventReference(this, "RowClick$" + index);
            master.Items.Add(item);
            master.DataKeyValues.Add(keys);
            Controls.Add(item);
        }

        protected override void CreateChildControls()
        {
            Controls.Clear();
            ClearItems();
            if (rowState == null) return;
            pageCount = (int)rowState[0];
            for (int i = 1; i < rowState.Count; i++)
            {
                object[] row = (object[])rowState[i];
                AddItem(i - 1, (Hashtable)row[0], (string[])row[1], null);
            }
        }

        protected override object SaveViewState()
        {
            ViewState["SelectedIndexes"] = SelectedIndexes.ToArray();
            return new Pair(base.SaveViewState(), rowState);
        }

        protected override void LoadViewState(object savedState)
        {
            Pair pair = (Pair)savedState;
            base.LoadViewState(pair.First);
            if (ViewState["SelectedIndexes"] is string[] selected) SelectedIndexes.AddRange(selected);
            rowState = (ArrayList)pair.Second;
            ChildControlsCreated = false;
            EnsureChildControls();
        }

        protected override void OnPreRender(EventArgs e)
        {
            if (rebind || (!bound && rowState == null))
            {
                NeedDataSource?.Invoke(this, new GridNeedDataSourceEventArgs());
                DataBind();
            }
            base.OnPreRender(e);
        }

        protected override bool OnBubbleEvent(object source, EventArgs args)
        {
            GridCommandEventArgs command = args as GridCommandEventArgs;
            if (command == null) return false;
            // The Select command marks its row selected, as Telerik does.
            if (command.CommandName == "Select" && command.Item != null)
            {
                SelectedIndexes.Clear();
                SelectedIndexes.Add(command.Item.ItemIndex);
            }
            ItemCommand?.Invoke(this, command);
            return true;
        }

        public void RaisePostBackEvent(string eventArgument)
        {
            string[] parts = eventArgument.Split(new[] { '$' }, 2);
            if (parts[0] == "Sort")
            {
                // This stub keeps no sort expression or sort order and never orders the rows
                // itself. It only raises SortCommand and then asks for the data again, unlike
                // Telerik, which applies the clicked column's sort to the data it binds.
                GridSortCommandEventArgs sort = new GridSortCommandEventArgs(parts[1]);
                SortCommand?.Invoke(this, sort);
                if (!sort.Canceled && !bound) rebind = true;
            }
            else if (parts[0] == "Page")
            {
                CurrentPageIndex = int.Parse(parts[1]);
                PageIndexChanged?.Invoke(this, new GridPageChangedEventArgs(CurrentPageIndex));
                if (!bound) rebind = true;
            }
            else if (parts[0] == "RowClick")
                ItemCommand?.Invoke(this, new GridCommandEventArgs(Items[int.Parse(parts[1])], this, new CommandEventArgs("RowClick", parts[1])));
        }

        protected override HtmlTextWriterTag TagKey
        {
            get { return HtmlTextWriterTag.Table; }
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            if (!string.IsNullOrEmpty(GroupPanel.Text)) writer.Write("<caption>" + HttpUtility.HtmlEncode(GroupPanel.Text) + "</caption>");
            writer.Write("<tr>");
            foreach (GridColumn column in master.Columns)
            {
                if (!column.Visible) continue;
                writer.Write("<th>");
                if ((AllowSorting) && !string.IsNullOrEmpty(column.SortExpression))
                    writer.Write("<a href=\"javascript:" + HttpUtility.HtmlAttributeEncode(Page.ClientScript.GetPostBackEventReference(this, "Sort$" + column.SortExpression)) + "\">" + HttpUtility.HtmlEncode(column.HeaderText) + "</a>");
                else
                    writer.WriteEncodedText(column.HeaderText ?? "");
                writer.Write("</th>");
            }
            writer.Write("</tr>");
            if (master.Items.Count == 0 && !string.IsNullOrEmpty(master.NoMasterRecordsText))
                writer.Write("<tr><td colspan=\"" + master.Columns.Count + "\">" + HttpUtility.HtmlEncode(master.NoMasterRecordsText) + "</td></tr>");
            foreach (GridDataItem item in master.Items) item.RenderControl(writer);
            if (pageCount > 1)
            {
                writer.Write("<tr><td colspan=\"" + master.Columns.Count + "\">");
                for (int p = 0; p < pageCount; p++)
                    writer.Write(p == CurrentPageIndex ? " <b>" + (p + 1) + "</b> " : " <a href=\"javascript:" + HttpUtility.HtmlAttributeEncode(Page.ClientScript.GetPostBackEventReference(this, "Page$" + p)) + "\">" + (p + 1) + "</a> ");
                writer.Write("</td></tr>");
            }
        }
    }
}
