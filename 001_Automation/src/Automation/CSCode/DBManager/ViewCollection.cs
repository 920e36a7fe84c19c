using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Automation.CSCode.DBManager
{
    /// <summary>
    /// Holds named views over one DataTable. Names are unique, compared case-sensitively with ==,
    /// and each View.Index equals its list position.
    /// </summary>
    public class ViewCollection
    {
        #region Declarations

        private List<View> views;
        private DataTable tblData;

        #endregion
        #region Constructors

        internal ViewCollection(DataTable tblData)
        {
            views = new List<View>();
            // All views share this table. Rows added or deleted through one view show up in every
            // other view whose filter they pass.
            this.tblData = tblData;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Read Only - Get for Count of View objects in the ViewCollection
        /// </summary>
        public int Count
        {
            get { return views.Count; }
        }

        #endregion

        #region Public Methods - Add/AddView, Contains, IndexOf, Remove/RemoveAt, Clear
        /// <summary>
        /// Adds a view based on a new DataView object to the ViewCollection
        /// </summary>
        /// <param name="name"></param>
        public void Add(string name)
        {
            // Duplicate names are rejected before the View is built, so the list is unchanged on
            // failure.
            if (Contains(name)) throw new Exception("List already contains the [" + name + "] View.");
            View vw = new View(tblData, name);
            // A new view takes the current Count as its Index, e.g. the third view added gets 2.
            vw.Index = views.Count;
            views.Add(vw);
        }

        /// <summary>
        /// Adds a view based on a new DataView object to the ViewCollection, with a filter
        /// </summary>
        /// <param name="name"></param>
        /// <param name="filter"></param>
        public void Add(string name, string filter)
        {
            if (Contains(name)) throw new Exception("List already contains the [" + name + "] View.");
            View vw = new View(tblData, name, filter);
            vw.Index = views.Count;
            views.Add(vw);
        }

        /// <summary>
        /// Adds a view based on a new DataView object to the ViewCollection, with a filter and sorted set to ascending or descending
        /// </summary>
        /// <param name="name"></param>
        /// <param name="filter"></param>
        /// <param name="sortColumns"></param>
        public void Add(string name, string filter, string sortColumns)
        {
            if (Contains(name)) throw new Exception("List already contains the [" + name + "] View.");

            View vw = new View(tblData, name, filter, sortColumns);
            vw.Index = views.Count;
            views.Add(vw);
        }

        /// <summary>
        /// Check whether a view with the given name exists already or not
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public bool Contains(string name)
        {
            foreach (View vw in views)
            {
                if (vw.Name == name) return true;
            }
            return false;
        }

        /// <summary>
        /// Returns the index of the specified view from the ViewCollection. If not found, returns -1.
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public int IndexOf(string name)
        {
            foreach (View vw in views)
            {
                // Returns the stored Index rather than the loop position, so it depends on
                // renumbering after every removal.
                if (vw.Name == name) return vw.Index;
            }
            return -1;
        }

        /// <summary>
        /// Removes the view from the ViewCollection with the given name
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public void Remove(string name)
        {
            int vwIndex = IndexOf(name);
            if (vwIndex == -1) throw new Exception("Can not find view " + name + ".");
            views.RemoveAt(vwIndex);
            // Renumbers only from the removed slot onward, since earlier views keep their
            // positions. Example: removing b from [a, b, c] leaves [a, c], with c going from 2 to
            // 1.
            for (int i = vwIndex; i < views.Count; i++) views[i].Index = i;
        }

        /// <summary>
        /// Removes the view from the ViewCollection with the given index
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        public void Remove(int index)
        {
            // An out-of-range index throws from the List before any renumbering.
            views.RemoveAt(index);
            for (int i = index; i < views.Count; i++) views[i].Index = i;
        }

        /// <summary>
        /// Removes the view from the ViewCollection with the given index
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        public void RemoveAt(int index)
        {
            views.RemoveAt(index);
            for (int i = index; i < views.Count; i++) views[i].Index = i;
        }

        /// <summary>
        /// Clears all Views in the ViewCollection 
        /// </summary>
        public void Clear()
        {
            // Clear does not reset Index on the removed View objects, so references held elsewhere
            // keep their old values.
            views.Clear();
        }
        #endregion
        #region Public Methods - this[viewName as string], this[viewIndex as integer]

        /// <summary>
        /// Gets the reference to the view present in the ViewCollection with the given name
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public View this[string name]
        {
            get
            {
                int vwIndex = IndexOf(name);
                if (vwIndex == -1) throw new Exception("Can not find view " + name + ".");
                // A name lookup is a linear scan over all views.
                return views[vwIndex];
            }
        }

        /// <summary>
        /// Gets the reference to the view present in the ViewCollection with the given index
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        public View this[int index]
        {
            get
            {
                return views[index];
            }
        }
        #endregion
    }
}
