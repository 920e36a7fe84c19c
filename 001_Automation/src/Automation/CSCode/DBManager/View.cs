using System;
using System.Data;
using System.Data.SqlClient;
using System.ComponentModel;
using System.Collections.Generic;

namespace Automation.CSCode.DBManager
{
    /// <summary>
    /// Named wrapper around a DataView. Every View built on the same DataTable sees and edits the
    /// same rows, each through its own filter and sort.
    /// </summary>
    public class View
    {
        #region Declarations

        private string name;
        private DataView dv;
        private int index;

        #endregion

        #region Properties

        /// <summary>
        /// Read/Write - Get or Set for Name of View
        /// </summary>
        public string Name
        {
            get { return name; }
            set { name = value; }
        }
        /// <summary>
        /// Read Only - Get for DataView object
        /// </summary>
        [Bindable(true)]
        public DataView Data
        {
            get { return dv; }
        }
        /// <summary>
        /// Read/Write - Get or Set for DataView's RowFilter Property
        /// </summary>
        public string RowFilter
        {
            get { return dv.RowFilter; }
            // Setting the filter re-evaluates the view at once, which can change Count and every
            // position used by Find, IndexOf and RecordIsExist.
            set { dv.RowFilter = value; }
        }
        /// <summary>
        /// Read/Write - Get or Set for DataView's RowStateFilter Property
        /// </summary>
        public DataViewRowState RowStateFilter
        {
            get { return dv.RowStateFilter; }
            set { dv.RowStateFilter = value; }
        }
        /// <summary>
        /// Read/Write - Get or Set for DataView's Sort Property
        /// </summary>
        public string SortColumns
        {
            get { return dv.Sort; }
            set { dv.Sort = value; }
        }
        /// <summary>
        /// Read/Internal Write - Get or Set for DataView's Index Property, Called internally from List
        /// </summary>
        public int Index
        {
            get { return index; }
            // Equals this view's position in its ViewCollection. Only the collection sets it, and
            // it renumbers after removals.
            internal set { index = value; }
        }
        /// <summary>
        /// Read Only - Get for DataView's Count Property
        /// </summary>
        public int Count
        {
            get { return dv.Count; }
        }
        /// <summary>
        /// Read Only - Get for DataView's this[rowIndex as Integer] Property
        /// </summary>
        /// <param name="rowIndex"></param>
        /// <returns></returns>
        public DataRowView this[int rowIndex]
        {
            get
            {
                // rowIndex is a position in the filtered, sorted view. An out-of-range value
                // throws.
                return dv[rowIndex];
            }
        }
        public bool AllowEdit
        {
            get { return dv.AllowEdit; }
            // AllowEdit, AllowRemove and AllowNew restrict only changes made through this view.
            // The DataTable and other views are unaffected.
            set { dv.AllowEdit = value; }
        }
        public bool AllowRemove
        {
            get { return dv.AllowDelete; }
            set { dv.AllowDelete = value; }
        }
        public bool AllowNew
        {
            get { return dv.AllowNew; }
            set { dv.AllowNew = value; }
        }
        #endregion

        #region Constructors
        /// <summary>
        /// Instantiate View object based on DataView, ApplyDefaultSort set to false
        /// </summary>
        /// <param name="dvTable"></param>
        /// <param name="name"></param>
        internal View(System.Data.DataTable dvTable, string name)
        {
            dv = new DataView();
            dv.Table = dvTable;
            this.name = name;
        }

        /// <summary>
        /// Instantiate View object based on DataView, add filter, ApplyDefaultSort set to false
        /// </summary>
        /// <param name="dvTable"></param>
        /// <param name="name"></param>
        /// <param name="filter"></param>
        internal View(System.Data.DataTable dvTable, string name, string filter)
        {
            dv = new DataView();
            dv.Table = dvTable;
            this.name = name;
            // A malformed filter expression throws here, so no View is created.
            dv.RowFilter = filter;
        }

        /// <summary>
        /// Instantiate View object based on DataView, add filter, sort ascending or descending
        /// </summary>
        /// <param name="dvTable"></param>
        /// <param name="name"></param>
        /// <param name="filter"></param>
        /// <param name="sortColumns"></param>
        internal View(System.Data.DataTable dvTable, string name, string filter, string sortColumns)
        {
            dv = new DataView();
            dv.Table = dvTable;
            this.name = name;
            dv.RowFilter = filter;
            // Sort is a comma-separated list of column names, each with optional ASC or DESC, e.g.
            // "DATE_PAYR DESC, SHOM_PAYR".
            dv.Sort = sortColumns;
        }
        #endregion

        #region Find Methods - Find, IndexOf, RecordIsExist with overloaded versions
        /// <summary>
        /// Find first record in the DataView in which the criteria (columnName-valueToSearch pair) matches and return the DataRowView object
        /// </summary>
        /// <param name="columnName"></param>
        /// <param name="valueToSearch"></param>
        /// <returns></returns>
        public DataRowView Find(string columnName, object valueToSearch)
        {
            //You cannot use IndexOf as the DataView has rows
            foreach (DataRowView drV in dv)
            {
                // Compares string forms, so 5 matches "5". A DBNull cell gives "", so an
                // empty-string search also matches nulls. The comparison is ordinal and
                // case-sensitive, and a null valueToSearch throws.
                if (drV[columnName].ToString() == valueToSearch.ToString()) return drV;
            }
            return null;
        }
        /// <summary>
        /// Finds the first record in the DataView that matches the criteria (ColumnName-ValueToSearch pair) and is not equal to the DataRowView at the skipIndex and return the DataRowView object.
        /// </summary>
        /// <param name="columnName"></param>
        /// <param name="valueToSearch"></param>
        /// <param name="skipIndex"></param>
        /// <returns></returns>
        public DataRowView Find(string columnName, object valueToSearch, int skipIndex)
        {
            //You cannot use IndexOf as the DataView has rows
            int i = -1;
            foreach (DataRowView drV in dv)
            {
                i++;
                // i counts positions in the view's current filtered and sorted order, not the
                // table's row order. A skipIndex of -1 or past the end skips nothing.
                if (drV[columnName].ToString() == valueToSearch.ToString() && i != skipIndex) return drV;
            }
            return null;
        }
        /// <summary>
        /// Find first record in the specified area defined by startIndex and endIndex of the DataView in which the criteria (columnName-valueToSearch pair) matches and return the DataRowView object
        /// </summary>
        /// <param name="columnName"></param>
        /// <param name="valueToSearch"></param>
        /// <param name="startIndex"></param>
        /// <param name="endIndex"></param>
        /// <returns></returns>

        public DataRowView Find(string columnName, object valueToSearch, int startIndex, int endIndex)
        {
            // Both bounds are inclusive view positions, and endIndex must be below Count or dv[i]
            // throws. Example: startIndex 2 and endIndex 4 check rows 2, 3 and 4.
            for (int i = startIndex; i <= endIndex; i++)
            {
                if (dv[i][columnName].ToString() == valueToSearch.ToString()) return dv[i];
            }
            return null;
        }
        /// <summary>
        /// Returns the index of the first record in the DataView in which the criteria (columnName-valueToSearch pair) matches. If no match, returns -1
        /// </summary>
        /// <param name="columnName"></param>
        /// <param name="valueToSearch"></param>
        /// <returns></returns>
        public int IndexOf(string columnName, object valueToSearch)
        {
            //You cannot use IndexOf as the DataView has rows
            int i = -1;
            foreach (DataRowView drV in dv)
            {
                i++;
                // The returned position holds only until the filter or sort changes or rows are
                // added or deleted.
                if (drV[columnName].ToString() == valueToSearch.ToString()) return i;
            }
            return -1;
        }
        /// <summary>
        /// Returns the index of the first record in the DataView that matches the criteria (ColumnName-ValueToSearch pair) and the matching record is not the specified skipIndex. If no match, returns -1
        /// </summary>
        /// <param name="columnName"></param>
        /// <param name="valueToSearch"></param>
        /// <param name="skipIndex"></param>
        /// <returns></returns>

        public int IndexOf(string columnName, object valueToSearch, int skipIndex)
        {
            //You cannot use IndexOf as the DataView has rows
            int i = -1;
            foreach (DataRowView drV in dv)
            {
                i++;
                if (drV[columnName].ToString() == valueToSearch.ToString() && i != skipIndex) return i;
            }
            return -1;
        }
        /// <summary>
        /// Returns the first record in the specified area defined by startIndex and endIndex of the DataView in which the criteria (columnName-valueToSearch pair) matches. If no match, returns -1
        /// </summary>
        /// <param name="columnName"></param>
        /// <param name="valueToSearch"></param>
        /// <param name="startIndex"></param>
        /// <param name="endIndex"></param>
        /// <returns></returns>

        public int IndexOf(string columnName, object valueToSearch, int startIndex, int endIndex)
        {
            for (int i = startIndex; i <= endIndex; i++)
            {
                if (dv[i][columnName].ToString() == valueToSearch.ToString()) return i;
            }
            return -1;
        }
        /// <summary>
        /// Returns a true if the criteria (columnName-valueToSearch pair) is matched in the DataView. 
        /// </summary>
        /// <param name="columnName"></param>
        /// <param name="valueToSearch"></param>
        /// <returns></returns>
        public bool RecordIsExist(string columnName, object valueToSearch)
        {
            foreach (DataRowView drV in dv)
            {
                if (drV[columnName].ToString() == valueToSearch.ToString()) return true;
            }
            return false;
        }
        /// <summary>
        /// Returns true if the criteria (ColumnName-ValueToSearch pair) is matched and the DataRowView does not match the skipIndex. 
        /// </summary>
        /// <param name="columnName"></param>
        /// <param name="valueToSearch"></param>
        /// <param name="skipIndex"></param>
        /// <returns></returns>
        public bool RecordIsExist(string columnName, object valueToSearch, int skipIndex)
        {
            // Starting at 0 and incrementing after the test gives the same positions as the -1 and
            // pre-increment counters in the other overloads.
            int i = 0;
            foreach (DataRowView drV in dv)
            {

                if (valueToSearch.ToString() == drV[columnName].ToString() && i != skipIndex) return true;
                i += 1;
            }
            return false;
        }
        /// <summary>
        /// Returns a true if the criteria (columnName-valueToSearch pair) is matched in the specified area defined by startIndex and endIndex of the DataView. 
        /// </summary>
        /// <param name="columnName"></param>
        /// <param name="valueToSearch"></param>
        /// <param name="startIndex"></param>
        /// <param name="endIndex"></param>
        /// <returns></returns>
        public bool RecordIsExist(string columnName, object valueToSearch, int startIndex, int endIndex)
        {
            for (int i = startIndex; i <= endIndex; i++)
            {
                if (dv[i][columnName].ToString() == valueToSearch.ToString()) return true;
            }
            return false;
        }
        /// <summary>
        /// Returns a true if the criteria (columnName-valueToSearch pair) is matched and the DataRowView does not match the skipIndex. Further specifies the search within the match using the startIndex and endIndex parameters.
        /// </summary>
        /// <param name="columnName"></param>
        /// <param name="valueToSearch"></param>
        /// <param name="startIndex"></param>
        /// <param name="endIndex"></param>
        /// <param name="skipIndex"></param>
        /// <returns></returns>
        public bool RecordIsExist(string columnName, object valueToSearch, int startIndex, int endIndex, int skipIndex)
        {
            for (int i = startIndex; i <= endIndex; i++)
            {
                // skipIndex is also a view position. One outside startIndex..endIndex has no
                // effect.
                if (dv[i][columnName].ToString() == valueToSearch.ToString() && i != skipIndex) return true;
            }
            return false;
        }
        #endregion

        #region Public Methods - AddRow, RemoveRow
        /// <summary>
        /// Adds a new record to underlying DataTable through the DataView object and returns the newly created DataRowView
        /// </summary>
        /// <returns></returns>
        public DataRowView AddRow()
        {
            // The returned row joins the table only when EndEdit is called on it. AddNew throws if
            // AllowNew is false.
            return dv.AddNew();
        }
        /// <summary>
        /// Deletes a record from underlying DataTable through the DataView object at the specified DataViewIndex
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        public void RemoveRow(int index)
        {
            // Delete marks the row Deleted. Under the default RowStateFilter it leaves the view,
            // and every later position shifts down by one.
            dv.Delete(index);
        }
        /// <summary>
        /// Gets the value of the specified Column in the DataView
        /// </summary>
        /// <param name="rowIndex"></param>
        /// <param name="columnName"></param>
        /// <returns>System.Object</returns>
        public object GetValue(int rowIndex, string columnName)
        {
            return dv[rowIndex][columnName];
        }
        /// <summary>
        /// Gets the value of the specified Column in the DataView
        /// </summary>
        /// <param name="rowIndex"></param>
        /// <param name="columnIndex"></param>
        /// <returns></returns>
        public object GetValue(int rowIndex, int columnIndex)
        {
            return dv[rowIndex][columnIndex];
        }
        /// <summary>
        /// Sets the value of the specified cell defined by columnName and rowIndex in the DataView
        /// </summary>
        /// <param name="rowIndex"></param>
        /// <param name="columnName"></param>
        /// <param name="value"></param>
        public void SetValue(int rowIndex, string columnName, object value)
        {
            // If the edited column is part of the sort or filter, the row can move to another
            // position or leave the view.
            dv[rowIndex][columnName] = value;
        }
        /// <summary>
        /// Sets the value of the specified cell defined by columnIndex and rowIndex in the DataView
        /// </summary>
        /// <param name="rowIndex"></param>
        /// <param name="columnIndex"></param>
        /// <param name="value"></param>
        public void SetValue(int rowIndex, int columnIndex, object value)
        {
            dv[rowIndex][columnIndex] = value;
        }
        #endregion
    }
}
