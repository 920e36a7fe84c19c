using System;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Windows;

 

namespace Automation.CSCode.DBManager
{
	/// <summary>
	/// This class provides methods for accessing SQL Servers. It also provides mthods
	/// for searching in its dataset and other usefull functions implementing for database
	/// purposes.
	/// </summary>
	public class TableHandler
	{
		#region Instance members
		string connString;
		string tableName;
		string selectCmdString;
		SqlDataAdapter sqlDap;
		DataSet dSet;
		bool enableUndoDeletedRows;
		DataView dvUndeleted;
		DataView dvDeleted;
		bool hasDeletedRows;
		bool hasChangedRows;
		ViewCollection addedViews;
		#region Events
		public event DataRowDeletedEventHandler DataRowDeleted;
		public event DataRowDeletingEventHandler DataRowDeleting;
		public event DataRowChangedEventHandler DataRowChanged;
		public event DataRowChangingEventHandler DataRowChanging;
		public event DataColumnChangedEventHandler DataColumnChanged;
		public event DataColumnChangingEventHandler DataColumnChanging;
		#endregion
		#endregion
		#region Public Instance Properties
		/// <summary>
		/// Gets the DataView instance of table's members.
		/// </summary>
		public DataView DefaultView
		{
			get { return dSet.Tables[tableName].DefaultView; }
		}
		/// <summary>
		/// Gets a list of added views.
		/// </summary>
		public ViewCollection AddedViews
		{
			get { return addedViews; }
		}
		/// <summary>
		/// Gets extracted DataSet from database.
		/// </summary>
		public DataSet DataSet
		{
			get { return this.dSet; }
		}
		/// <summary>
		/// Gets number of records in table's DataSet.
		/// </summary>
		public int Count
		{
			get { return this.dvUndeleted.Count; }
		}
		/// <summary>
		/// Gets the count of all rows including deleted ones.
		/// </summary>
		public int TotalCount
		{
			get { return this.dSet.Tables[tableName].Rows.Count; }
		}
		/// <summary>
		/// Gets or sets the row filter expression.
		/// </summary>
		public string RowFilter
		{
			get { return this.dvUndeleted.RowFilter; }
			set { 
                // A null or empty filter falls back to "Deleted = 0" rather than showing every
                // row. Clearing the filter therefore still hides soft-deleted rows, and it
                // requires a Deleted column.
                if (value == null || value == "")
                    {
                    this.dvUndeleted.RowFilter = "Deleted = 0";
                    }
                    else
                    {
                    this.dvUndeleted.RowFilter = value; 
                    }
                    }
		}
		/// <summary>
		/// Gets a DataView of undeleted rows.
		/// </summary>
		public DataView UndeletedView
		{
			get { return this.dvUndeleted; }
		}
		/// <summary>
		/// Gets a DataView of deleted rows.
		/// </summary>
		public DataView DeletedView
		{ 
			get { return this.dvDeleted; }
		}
		/// <summary>
		/// Gets or sets a ByValue indicating wether or not to enable undo deleted row facility.
		/// </summary>
		public bool EnableUndoDeletedRows
		{
			get { return this.enableUndoDeletedRows; }
			set { this.enableUndoDeletedRows = value; }
		}
		/// <summary>
		/// Gets the extracted DataTable.
		/// </summary>
		public DataTable Table
		{
			get { return this.dSet.Tables[tableName]; }
		}
		/// <summary>
		/// Gets the name of table to which this class is dedicated. 
		/// </summary>
		public string TableName
		{
			get { return tableName; }
		}
		#endregion

		#region Constructors
		/// <summary>
		/// Extracts data from a stored procedure.
		/// </summary>
		/// <param name="connectionString">
		/// A connection string to the table where the stored procedure is. It must
		/// be provided in 'server=[server name]; database=[database name];
		/// uid=[user id]; pwd=[password]' form.
		/// </param>
		/// <param name="tblName">
		/// Name of the table defined in the stored procdure.
		/// </param>
		/// <param name="storedProcedure">
		/// A stored procedure with all of its parameters attached.
		/// </param>
		public TableHandler(string connectionString, string tblName, StoredProcedure storedProcedure)
		{
			connString = connectionString;
			tableName = tblName;
			dSet = new DataSet();
			InitializeDataAdapter(storedProcedure);
			enableUndoDeletedRows = false;
			// This runs before the first load, so the table may not exist yet. InitializeViews
			// builds the collection again once the data is loaded.
			addedViews = new ViewCollection(dSet.Tables[tableName]);
			// The order matters. The adapter must exist before LoadData, and the table must exist
			// before events are attached and views are built on it.
			LoadData();
			AttacheEvents();
			InitializeViews();
		}
		/// <summary>
		/// Extracts data from a stored procedure.
		/// </summary>
		/// <param name="connectionString">
		/// A connection string to the to the table where the stored procedure is. It must
		/// be provided in 'server=[server name]; database=[database name];
		/// uid=[user id]; pwd=[password]' form.
		/// </param>
		/// <param name="tblName">
		/// Name of the table defined in the stored procdure.
		/// </param>
		/// <param name="storedProcedure">
		/// A stored procedure with all of its parameters attached.
		/// </param>
		/// <param name="enableUndoDeletes">
		/// Determines if marking a row as deleted rather than actually deleting that in a DataSet
		/// is enabled or not. This method is intended to guarantee backout rule of erroneous operation of 
		/// deleting a row from DataSet.
		/// </param>
		public TableHandler(string connectionString, string tblName, StoredProcedure storedProcedure, bool enableUndoDeletes)
		{
			connString = connectionString;
			tableName = tblName;
			dSet = new DataSet();
			InitializeDataAdapter(storedProcedure);
			enableUndoDeletedRows = false;
			addedViews = new ViewCollection(dSet.Tables[tableName]);
			enableUndoDeletedRows = enableUndoDeletes;
			LoadData();
			AttacheEvents();
			InitializeViews();
		}
		/// <summary>
		/// Extracts data from a stored procedure.
		/// </summary>
		/// <param name="connectionString">
		/// A connection string to the to the table where the stored procedure is. It must
		/// be provided in 'server=[server name]; database=[database name];
		/// uid=[user id]; pwd=[password]' form.
		/// </param>
		/// <param name="tblName">
		/// Name of the table defined in the stored procdure.
		/// </param>
		/// <param name="storedProcedure">
		/// A stored procedure with all of its parameters attached.
		/// </param>
		/// <param name="dataSet">A DataSet that will hold extracted data.</param>
		/// <param name="enableUndoDeletes">
		/// Determines if marking a row as deleted rather than actually deleting that in a DataSet
		/// is enabled or not. This method is intended to guarantee backout rule of erroneous operation of 
		/// deleting a row from DataSet.
		/// </param>
		public TableHandler(string connectionString, string tblName, StoredProcedure storedProcedure, DataSet dataSet, bool enableUndoDeletes)
		{
			connString = connectionString;
			tableName = tblName;
			dSet = dataSet;
			InitializeDataAdapter(storedProcedure);
			enableUndoDeletedRows = false;
			addedViews = new ViewCollection(dSet.Tables[tableName]);
			enableUndoDeletedRows = enableUndoDeletes;
			LoadData();
			AttacheEvents();
			InitializeViews();
		}
		/// <summary>
		/// Extracts data from a stored procedure of a specified table.
		/// </summary>
		/// <param name="connectionString">
		/// A connection string to the to the table where the SELECT command is based on. It must
		/// be provided in 'server=[server name]; database=[database name];
		/// uid=[user id]; pwd=[password]' form.
		/// </param>
		/// <param name="tblName">Name of the table from which this class is to extract records.</param>
		/// <param name="selectCommandString">
		/// A SELECT T-SQL command which retrives records from specified tables. The command
		/// must be provided in pure T-SQL switches not with variables and parameters.
		/// </param>
		public TableHandler(string connectionString, string tblName, string selectCommandString)
		{
            connString = connectionString;
            tableName = tblName;
            selectCmdString = selectCommandString;
            dSet = new DataSet();
            InitializeDataAdapter();
			enableUndoDeletedRows = false;
			addedViews = new ViewCollection(dSet.Tables[tableName]);
			LoadData();
			AttacheEvents();
			InitializeViews();
        }
		public TableHandler(SqlConnection sqlConn, string tblName, string selectCommandString, SqlTransaction transaction)
		{

            tableName = tblName;
			selectCmdString = selectCommandString;
			dSet = new DataSet();
			SqlCommand sqlCmd = new SqlCommand(selectCmdString, sqlConn);
            // A shared connection used with a transaction must have the transaction set on every
            // command run against it.
            sqlCmd.CommandTimeout = 500;
			sqlCmd.Transaction = transaction;
			sqlDap = new SqlDataAdapter(sqlCmd);
			// The command builder attaches itself to the adapter and generates the INSERT, UPDATE
			// and DELETE commands that Update needs. It derives them from the SELECT, which must
			// return a key column.
			SqlCommandBuilder builder = new SqlCommandBuilder(sqlDap);
			enableUndoDeletedRows = false;
			LoadData();
			AttacheEvents();
			InitializeViews();
		}
        public TableHandler(SqlConnection sqlConn, string tblName, string selectCommandString)
        {
            tableName = tblName;
            selectCmdString = selectCommandString;
            dSet = new DataSet();
            SqlCommand sqlCmd = new SqlCommand(selectCmdString, sqlConn);
            sqlCmd.CommandTimeout = 5000;
            sqlDap = new SqlDataAdapter(sqlCmd);
            enableUndoDeletedRows = false;
			addedViews = new ViewCollection(dSet.Tables[tableName]);
			LoadData();
            AttacheEvents();
            InitializeViews();
        }
        
        /// <summary>
		/// Extracts data from a stored procedure of a specified table.
		/// </summary>
		/// <param name="connectionString">
		/// A connection string to the to the table where the SELECT command is based on. It must
		/// be provided in 'server=[server name]; database=[database name];
		/// uid=[user id]; pwd=[password]' form.
		/// </param>
		/// <param name="tblName">Name of the table from which this class is to extract records.</param>
		/// <param name="selectCommandString">
		/// A SELECT T-SQL command which retrives records from specified tables. The command
		/// must be provided in pure T-SQL switches not with variables and parameters.
		/// </param>
		/// <param name="enableUndoDeletes">
		/// Determines if marking a row as deleted rather than actually deleting that in a DataSet
		/// is enabled or not. This method is intended to guarantee backout rule of erroneous operation of 
		/// deleting a row from DataSet.
		/// </param>
		public TableHandler(SqlConnection sqlConn, string tblName, string selectCommandString, bool enableUndoDeletes)
		{

            tableName = tblName;
			selectCmdString = selectCommandString;
			dSet = new DataSet();
			SqlCommand sqlCmd = new SqlCommand(selectCmdString, sqlConn);
            sqlCmd.CommandTimeout = 5000;
			sqlDap = new SqlDataAdapter(sqlCmd);
			enableUndoDeletedRows = enableUndoDeletes;
			addedViews = new ViewCollection(dSet.Tables[tableName]);
			LoadData();
			AttacheEvents();
			InitializeViews();
		}
		/// <summary>
		/// Extracts data from a stored procedure of a specified table.
		/// </summary>
		/// <param name="connectionString">
		/// A connection string to the to the table where the SELECT command is based on. It must
		/// be provided in 'server=[server name]; database=[database name];
		/// uid=[user id]; pwd=[password]' form.
		/// </param>
		/// <param name="tblName">Name of the table from which this class is to extract records.</param>
		/// <param name="enableUndoDeletes">
		/// Determines if marking a row as deleted rather than actually deleting that in a DataSet
		/// is enabled or not. This method is intended to guarantee backout rule of erroneous operation of 
		/// deleting a row from DataSet.
		/// </param>
		/// <param name="selectCommandString">
		/// A SELECT T-SQL command which retrives records from specified tables. The command
		/// must be provided in pure T-SQL switches not with variables and parameters.
		/// </param>
		public TableHandler(string connectionString, string tblName, string selectCommandString, bool enableUndoDeletes)
		{
			connString = connectionString;
			tableName = tblName;
			selectCmdString = selectCommandString;
			dSet = new DataSet();
			InitializeDataAdapter();
			enableUndoDeletedRows = enableUndoDeletes;
			LoadData();
			AttacheEvents();
			InitializeViews();
		}
		/// <summary>
		/// Extracts data from a stored procedure of a specified table.
		/// </summary>
		/// <param name="connectionString"> 
		/// A connection string to the to the table where the SELECT command is based on. It must
		/// be provided in 'server=[server name]; database=[database name];
		/// uid=[user id]; pwd=[password]' form.
		/// </param>
		/// <param name="tblName">Name of the table from which this class is to extract records.</param>
		/// <param name="selectCommandString">
		/// A SELECT T-SQL command which retrives records from specified tables. The command
		/// must be provided in pure T-SQL switches not with variables and parameters.
		/// </param>
		/// <param name="dataSet">A DataSet that will hold extracted data.</param>
		public TableHandler(string connectionString, string tblName, string selectCommandString, DataSet dataSet)
		{
			connString = connectionString;
			tableName = tblName;
			selectCmdString = selectCommandString;
			dSet = dataSet;
			InitializeDataAdapter();
			enableUndoDeletedRows = false;
			LoadData();
			AttacheEvents();
			InitializeViews();
		}
		/// <summary>
		/// Extracts data from a stored procedure of a specified table.
		/// </summary>
		/// <param name="connectionString"> 
		/// A connection string to the to the table where the SELECT command is based on. It must
		/// be provided in 'server=[server name]; database=[database name];
		/// uid=[user id]; pwd=[password]' form.
		/// </param>
		/// <param name="tblName">Name of the table from which this class is to extract records.</param>
		/// <param name="selectCommandString">
		/// A SELECT T-SQL command which retrives records from specified tables. The command
		/// must be provided in pure T-SQL switches not with variables and parameters.
		/// </param>
		/// <param name="dataSet">A DataSet that will hold extracted data.</param>
		/// <param name="enableUndoDeletes">
		/// Determines if marking a row as deleted rather than actually deleting that in a DataSet
		/// is enabled or not. This method is intended to guarantee backout rule of erroneous operation of 
		/// deleting a row from DataSet.
		/// </param>
		public TableHandler(string connectionString, string tblName, string selectCommandString, DataSet dataSet, bool enableUndoDeletes)
		{
			connString = connectionString;
			tableName = tblName;
			selectCmdString = selectCommandString;
			dSet = dataSet;
			InitializeDataAdapter();
			enableUndoDeletedRows = enableUndoDeletes;
			LoadData();
			AttacheEvents();
			InitializeViews();
		}
        /// <summary>
		/// Extracts data from a stored procedure of a specified table.
		/// </summary>
		/// <param name="connectionString"> 
		/// A connection string to the to the table where the SELECT command is based on. It must
		/// be provided in 'server=[server name]; database=[database name];
		/// uid=[user id]; pwd=[password]' form.
		/// </param>
		/// <param name="tblName">Name of the table from which this class is to extract records.</param>
		/// <param name="selectCommandString">
		/// A SELECT T-SQL command which retrives records from specified tables. The command
		/// must be provided in pure T-SQL switches not with variables and parameters.
		/// </param>
		/// <param name="dataSet">A DataSet that will hold extracted data.</param>
		/// <param name="enableUndoDeletes">
		/// Determines if marking a row as deleted rather than actually deleting that in a DataSet
		/// is enabled or not. This method is intended to guarantee backout rule of erroneous operation of 
		/// deleting a row from DataSet.
		/// </param>
		public TableHandler(SqlConnection sqlConn, string tblName, string selectCommandString, DataSet dataSet,  bool enableUndoDeletes, SqlTransaction transaction)
		{
			tableName = tblName;
			selectCmdString = selectCommandString;
			dSet = dataSet;
			SqlCommand sqlCmd = new SqlCommand(selectCmdString, sqlConn);
			sqlCmd.CommandTimeout = 500;
			sqlCmd.Transaction = transaction;
			sqlDap = new SqlDataAdapter(sqlCmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(sqlDap);
			enableUndoDeletedRows = enableUndoDeletes;
			LoadData();
			AttacheEvents();
			InitializeViews();
		}
		#endregion
		#region Helper Instance Methods
		DataView GetSearchDataView(SearchMethod method)
		{
            // Any method other than AllRows or DeletedRows searches the undeleted view.
            switch (method)
            {
				case SearchMethod.AllRows:
					return this.Table.DefaultView;
				case SearchMethod.DeletedRows:
					return this.dvDeleted;
				default:
					return this.dvUndeleted;
            }
		}
		void InitializeViews()
		{
			// These views are new objects, so any filter set earlier through RowFilter is lost
			// when the views are initialized again.
			this.dvUndeleted = new DataView();
			this.dvDeleted = new DataView();
			this.dvUndeleted.Table = dSet.Tables[tableName];
			this.dvDeleted.Table = dSet.Tables[tableName];
			if (dSet.Tables[tableName].Columns.Contains("Deleted"))
			{
				this.dvUndeleted.RowFilter = "Deleted = 0";
				this.dvDeleted.RowFilter = "Deleted = 1";
			}
			addedViews = new ViewCollection(dSet.Tables[tableName]);
		}
		void AttacheEvents()
		{
			this.dSet.Tables[tableName].ColumnChanged += new DataColumnChangeEventHandler(DBHandler_ColumnChanged);
			this.dSet.Tables[tableName].ColumnChanging += new DataColumnChangeEventHandler(DBHandler_ColumnChanging);
			this.dSet.Tables[tableName].RowDeleted += new DataRowChangeEventHandler(DBHandler_RowDeleted);
			this.dSet.Tables[tableName].RowDeleting += new DataRowChangeEventHandler(DBHandler_RowDeleting);
			this.dSet.Tables[tableName].RowChanged += new DataRowChangeEventHandler(DBHandler_RowChanged);
			this.dSet.Tables[tableName].RowChanging += new DataRowChangeEventHandler(DBHandler_RowChanging);
		}
		void InitializeDataAdapter()
		{
			SqlConnection sqlConn = new SqlConnection(connString);
			SqlCommand sqlCmd = new SqlCommand(selectCmdString, sqlConn);
            sqlCmd.CommandTimeout = 500;
			sqlDap = new SqlDataAdapter(sqlCmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(sqlDap);
		}
		void InitializeDataAdapter(StoredProcedure storedProcedure)
		{
			SqlConnection sqlConn = new SqlConnection(connString);
			SqlCommand sqlCmd = new SqlCommand(storedProcedure.Name, sqlConn);
            sqlCmd.CommandTimeout = 5000;
			sqlCmd.CommandType = CommandType.StoredProcedure;
            if (storedProcedure.Parameters != null && storedProcedure.Parameters.Length > 0)
			    sqlCmd.Parameters.AddRange(storedProcedure.Parameters);
			sqlDap = new SqlDataAdapter(sqlCmd);
			SqlCommandBuilder builder = new SqlCommandBuilder(sqlDap);
		}
		void RemoveDeletetRowsFromChildTables(object pkValueOfParent, string[] relatedTables, string[] FKColumnNames)
		{
			SqlConnection sqlConn = new SqlConnection(connString);
			SqlCommand sqlCmd = new SqlCommand("", sqlConn);
			// The key is passed as a string, so SQL Server converts it to the column's type.
			sqlCmd.Parameters.AddWithValue("@pkValue", Convert.ToString(pkValueOfParent));
			for (int i = 0; i < relatedTables.Length; i++)
			{
				// Every child table gets its own statement. The same @pkValue parameter is reused,
				// and the connection is opened and closed once per table.
				sqlCmd.CommandText = "UPDATE " + relatedTables[i] +
					" SET Deleted = '1' WHERE " +
					FKColumnNames[i] + " = @pkValue ";
				sqlConn.Open();
				sqlCmd.ExecuteNonQuery();
				sqlConn.Close();
			}
		}
		void ReflectChangedRowsInChildTables(object oldValue, object newValue, string columnToChange, string[] relatedTables)
		{
			SqlConnection sqlConn = new SqlConnection(connString);
			SqlCommand sqlCmd = new SqlCommand("", sqlConn);
			sqlCmd.Parameters.AddWithValue("@newValue", Convert.ToString(newValue));
			sqlCmd.Parameters.AddWithValue("@oldValue", Convert.ToString(oldValue));
			for (int i = 0; i < relatedTables.Length; i++)
			{
				// A row is matched by its old value in the same column name that is being changed
				// in each child table.
				sqlCmd.CommandText = "UPDATE " + relatedTables[i] + " SET " +
					columnToChange + " = @newValue" +
					" WHERE " + columnToChange + " = @oldValue ";
				sqlConn.Open();
				sqlCmd.ExecuteNonQuery();
				sqlConn.Close();
			}
		}
		void ResetDeletedRowsInChilds(object pkValue, string FKColumnNameInChild, string childTable, string[] columnsToReset)
		{
			SqlConnection sqlConn = new SqlConnection(connString);
			SqlCommand sqlCmd = new SqlCommand("", sqlConn);
			string commandText = "UPDATE " + childTable + " SET ";
			// The loop adds every column except the last with a trailing comma, and the last one
			// closes the SET list. For a and b this gives "a= null ,b= null WHERE ...". An empty
			// array throws.
			for (int i = 0; i < columnsToReset.Length - 1; i++)
				commandText += columnsToReset[i] + "= null ,";
			commandText += columnsToReset[columnsToReset.Length - 1] +
				"= null WHERE " + FKColumnNameInChild + " = @pkValue ";
			sqlCmd.CommandText = commandText;
			sqlCmd.Parameters.AddWithValue("@pkValue", Convert.ToString(pkValue));
			sqlConn.Open();
			sqlCmd.ExecuteNonQuery();
			sqlConn.Close();
		}
		#endregion
		#region Public instance methods
		/// <summary>
		/// Extracts data from a table into a DataSet and make that accessible over DefaultView property.
		/// </summary>
		public void LoadData()
		{
			// Existing rows are cleared before the fill. Without this, a reload would add the
			// fetched rows again next to the old ones whenever the table has no primary key to
			// merge on.
			if (this.dSet.Tables.Contains(tableName))
				this.dSet.Tables[tableName].Rows.Clear();
			// Fill creates the table under tableName on the first load. Until then,
			// dSet.Tables[tableName] returns nothing.
			this.sqlDap.Fill(this.dSet, this.tableName);
		}

		/// <summary>
		/// Updates the database according to the change done on the DataSet's content.
		/// </summary>
		public void UpdateData()
		{
			// HasChanges looks at the whole DataSet, so a change in another table also triggers an
			// update of this one. Update itself writes only the changed rows of this table.
			if (dSet.HasChanges()) 
				sqlDap.Update(dSet.Tables[tableName]);
		}
		/// <summary>
		/// Updates the database according to the change done on the DataSet's content and removes deleted rows
		/// from database on the basis of relation between current table and relative tables.
		/// </summary>
		/// <param name="pkColumnNameOfParent">Name of the primary key column on parent table.</param>
		/// <param name="relatedTables">list of related tables (childs)</param>
		/// <param name="FKColumnNamesInChilds">Name of the Forigen key columns on child tables.</param>
		/// <param name="columnsToChange">Name of the columns to change in childs.</param>
		/// <param name="removeDeletedRowsFromChilds">True if deleitng corresponding records to this
		/// record (which deleted in current table), otherwise false.</param>
		public void UpdateData(string pkColumnNameOfParent, string[] relatedTables,
			string[] FKColumnNamesInChilds, string[] columnsToChange, bool removeDeletedRowsFromChilds)
		{
			if (dSet.HasChanges()) 
			{
				// After the update succeeds, the soft-delete flag is cleared. If Update throws,
				// the flag stays set.
				this.sqlDap.Update(this.dSet.Tables[this.tableName]);
				hasDeletedRows = false;
			}
		}
		/// <summary>
		/// Updates the database according to the change done on the DataSet's content and makes changes
		/// in its related tables (childs) on the basis of current table's values.
		/// </summary>
		/// <param name="columnsToChange">Name of the columns to change in childs.</param>
		/// <param name="relatedTables">list of related tables (childs)</param>
		public void UpdateData(string[] relatedTables , string[] columnsToChange)
		{
			if (dSet.HasChanges()) 
			{
				this.sqlDap.Update(this.dSet.Tables[this.tableName]);
				hasDeletedRows = false;
			}
		}
		/// <summary>
		/// Updates the database according to the change done on the DataSet's content and removes deleted rows
		/// from database on the basis of relation between current table and relative tables.
		/// </summary>
		/// <param name="pkColumnNameOfParent">Name of the primary key column on parent table.</param>
		/// <param name="relatedTables">list of related tables (childs)</param>
		/// <param name="FKColumnNamesInChilds">Name of the Forigen key columns on child tables.</param>
		public void UpdateData(string pkColumnNameOfParent, string[] relatedTables,
			string[] FKColumnNamesInChilds)
		{
			if (dSet.HasChanges()) 
			{
				this.sqlDap.Update(this.dSet.Tables[this.tableName]);
				hasDeletedRows = false;
			}
		}
		/// <summary>
		/// Finds a specified row in DataSet.
		/// </summary>
		/// <param name="columnName">Name of the column to search at</param>
		/// <param name="valueToSearch">Value to search for in the entire table</param>
		/// <returns>Returns the specified row if found; otherwise, null (Nothing in Visual Basic.NET).</returns>
		public DataRowView Find(string columnName, object valueToSearch, SearchMethod method)
		{
			DataView dv = GetSearchDataView(method); 
			foreach(DataRowView drv in dv)
			{
				// Values are compared as strings, so 5 and "5" match, and DBNull matches "". A
				// null valueToSearch throws.
				if (drv[columnName].ToString() == valueToSearch.ToString())
					return drv;
			}
			return null;
		}
		/// <summary>
		/// Finds a specified row skipping a certain index.
		/// </summary>
		/// <param name="columnName">Name of the column to search at</param>
		/// <param name="valueToSearch">Value to search for in the entire table</param>
		/// <param name="skipIndex">Index to be skipped</param>
		/// <returns>Returns the specified row if found; otherwise, null (Nothing in Visual Basic.NET).</returns>
		public DataRowView Find(string columnName, object valueToSearch, int skipIndex, SearchMethod method)
		{
			// The counter starts at -1 so that the first row gets index 0. skipIndex is a position
			// in the chosen view, not in the table.
			int ctr = -1;
			DataView dv = GetSearchDataView(method); 
			foreach(DataRowView drv in dv)
			{
				ctr++;
				if (drv[columnName].ToString() == valueToSearch.ToString() && ctr != skipIndex)
					return drv;
			}
			return null;
		}
		/// <summary>
		/// Finds a specified row in a certain range defined by two indexes.
		/// </summary>
		/// <param name="columnName">Name of the column to search at</param>
		/// <param name="valueToSearch">Value to search for in the entire table</param>
		/// <param name="startIndex">Index number at which search is initiated</param>
		/// <param name="endIndex">Index number at which search is removed</param>
		/// <returns>Returns the specified row if found; otherwise, null (Nothing in Visual Basic.NET).</returns>
		public DataRowView Find(string columnName, object valueToSearch, int startIndex, int endIndex, SearchMethod method)
		{
			DataView dv = GetSearchDataView(method); 
			// Both bounds are inclusive. For example, startIndex 2 and endIndex 4 check three
			// rows. An index outside the view throws instead of ending the search.
			for (int i = startIndex; i <= endIndex; i++)
			{
				if (dv[i][columnName].ToString() == valueToSearch.ToString())
					return dv[i];
			}
			return null;
		}
		/// <summary>
		/// Finds an ordering number of a specified row of a datatable.
		/// </summary>
		/// <param name="columnName">Name of the column to search at</param>
		/// <param name="valueToSearch">Value to search for in the entire table</param>
		/// <returns>ordering of specified row if found; otherwise, null (Nothing in Visual Basic.NET).</returns>
		public int IndexOf(string columnName, object valueToSearch, SearchMethod method)
		{
			// Returns a position in the chosen view, which shifts whenever the view's filter or
			// sort changes. Returns -1 if there is no match.
			int ctr = -1;
			DataView dv = GetSearchDataView(method); 
			foreach(DataRowView drv in dv)
			{
				ctr++;
				if (drv[columnName].ToString() == valueToSearch.ToString())
					return ctr;
			}
			return -1;
		}
		/// <summary>
		/// Finds and retrives an ordering number of a row skipping a certain index 
		/// in a DataSet.
		/// </summary>
		/// <param name="columnName">Name of the column to search at</param>
		/// <param name="valueToSearch">Value to search for in the entire table</param>
		/// <param name="skipIndex">Index to be skipped</param>
		/// <returns>Index number if a specified row is found; otherwise, null (Nothing in Visual Basic.NET).</returns>
		public int IndexOf(string columnName, object valueToSearch, int skipIndex, SearchMethod method)
		{
			int ctr = -1;
			DataView dv = GetSearchDataView(method); 
			foreach(DataRowView drv in dv)
			{
				ctr++;
				if (drv[columnName].ToString() == valueToSearch.ToString() && ctr != skipIndex)					
					return ctr;
			}
			return -1;
		}
		/// <summary>
		/// Finds an ordering number of a row out of a certain range defined by two indexes
		/// in a DataSet of this DbHandler.
		/// </summary>
		/// <param name="columnName">Name of the column to search at</param>
		/// <param name="valueToSearch">Value to search for in the entire table</param>
		/// <param name="startIndex">Index number at which search is initiated</param>
		/// <param name="endIndex">Index number at which search is removed</param>
		/// <returns>Ordering number of a searched record row if found; otherwise,
		/// null (Nothing in Visual Basic.NET).</returns>
		public int IndexOf(string columnName, object valueToSearch, int startIndex, int endIndex, SearchMethod method)
		{
			DataView dv = GetSearchDataView(method); 
			for (int i = startIndex; i <= endIndex; i++)
			{
				if (dv[i][columnName].ToString() == valueToSearch.ToString())
					return i;
			}
			return -1;
		}
		/// <summary>
		/// Checks for existence of a record in a table.
		/// </summary>
		/// <param name="columnName">Name of the column to search at</param>
		/// <param name="valueToSearch">Value to search for in the entire table</param>
		/// <returns>True if found; otherwise, false.</returns>
		public bool RecordIsExist(string columnName, object valueToSearch, SearchMethod method)
		{
			DataView dv = GetSearchDataView(method); 
			foreach (DataRowView drv in dv)
			{
				if (drv[columnName].ToString() == valueToSearch.ToString())
					return true;
			}
			return false;
		}
		/// <summary>
		/// Checks for existence of a specified record skipping a certain index
		/// through this DataView.
		/// </summary>
		/// <param name="columnName">Name of the column to search at</param>
		/// <param name="valueToSearch">Value to search for in the entire table</param>
		/// <param name="skipIndex">Index to be skipped</param>
		/// <returns>True if a specified record is found; otherwise,
		/// returns false</returns>
		public bool RecordIsExist(string columnName, object valueToSearch, int skipIndex, SearchMethod method)
		{
			// Unlike IndexOf, this counter starts at 0 and is incremented after the test. It gives
			// the same positions.
			int ctr = 0;
			DataView dv = GetSearchDataView(method); 
			foreach(DataRowView drv in dv)
			{
				if (valueToSearch.ToString() == drv[columnName].ToString() && ctr != skipIndex)
					return true;
				ctr++;
			}
			return false;
		}
		/// <summary>
		/// Checks for existence of a specified record in certain range of records
		/// defined by a start and an end indexes through this DataView.
		/// </summary>
		/// <param name="columnName">Name of the column to search at</param>
		/// <param name="valueToSearch">Value to search for in the entire table</param>
		/// <param name="startIndex">Index number at which search is initiated</param>
		/// <param name="endIndex">Index number at which search is removed</param>
		/// <returns>True if a searched record is found; otherwise, false</returns>
		public bool RecordIsExist(string columnName, object valueToSearch, int startIndex, int endIndex, SearchMethod method)
		{
			DataView dv = GetSearchDataView(method); 
			for (int i = startIndex; i <= endIndex; i++)
			{
				if (dv[i][columnName].ToString() == valueToSearch.ToString())
					return true;
			}
			return false;
		}
		/// <summary>
		/// Checks for existence of a specified record skipping a certain index
		/// in a certain range of records defined by a start and an end indexes
		/// through this DataView.
		/// </summary>
		/// <param name="columnName">Name of the column to search at</param>
		/// <param name="valueToSearch">Value to search for in the entire table</param>
		/// <param name="startIndex">Index number at which search is initiated</param>
		/// <param name="endIndex">Index number at which search is removed</param>
		/// <param name="skipIndex">Index to be skipped</param>
		/// <returns>True if a searched record is found; otherwise, false</returns>		
		public bool RecordIsExist(string columnName, object valueToSearch, int startIndex, int endIndex, int skipIndex, SearchMethod method)
		{
			DataView dv = GetSearchDataView(method); 
			for (int i = startIndex; i <= endIndex; i++)
			{
				// A matching row at skipIndex is ignored only if skipIndex lies within
				// startIndex..endIndex.
				if (dv[i][columnName].ToString() == valueToSearch.ToString() && i != skipIndex )
					return true;
			}
			return false;
		}
		/// <summary>
		/// Creates a relation between current element and a child element.
		/// </summary>
		/// <param name="relationName">Name of the relation</param>
		/// <param name="childTable">Name of the child table</param>
		/// <param name="pkColumnName">Name of primary key in the child table</param>
		/// <param name="fkColumnName">Foreign key in the parent table</param>
		/// <returns>newly established relation.</returns>
		public DataRelation SetChildRelations(string relationName, string childTable, string pkColumnName, string fkColumnName)
		{
			// The final argument, true, also creates the matching unique and foreign-key
			// constraints. Child rows must then refer to existing parent values.
			return dSet.Tables[tableName].ChildRelations.Add(
				relationName, dSet.Tables[tableName].Columns[pkColumnName],
				dSet.Tables[childTable].Columns[fkColumnName], true);
		}
		/// <summary>
		/// Set the deleted rows to Null in child tables.
		/// </summary>
		/// <param name="PKInParent">Primary key that is in parent table.</param>
		/// <param name="childTable">child table in which you want to set the attributes to Null.</param>
		/// <param name="FKColumnNameInChild">Name of the Foreign key column in child tables.</param>
		/// <param name="columnsToReset">columns that you want to reset to Null.</param>
		public void SetDeletedRowsToNullInChilds(string PKInParent, string childTable, string FKColumnNameInChild, string[] columnsToReset)
		{
			if (dSet.HasChanges()) 
			{
				if (hasChangedRows)
				{
					// Child rows are reset only while both flags are set. Every row must have a
					// non-null Deleted value, or the cast to bool throws.
					foreach (DataRow dr in dSet.Tables[tableName].Rows)
					{
						if (hasDeletedRows)
						{
							if ((bool)(dr["Deleted"]) == true) 
							{
								ResetDeletedRowsInChilds(dr[PKInParent], FKColumnNameInChild,
									childTable, columnsToReset);
							}
						}
					}
				}
			}
		}
		/// <summary>
		/// Returns a DataView on a relation.
		/// </summary>
		/// <param name="relationName">Name of the relation</param>
		/// <param name="indexOfCurrentRow">Current row in parent's table</param>
		/// <param name="columnNameToSortTheView">Name of the column to sort the result</param>
		/// <returns>a DataView</returns>
		public DataView GetDataViewOnRelation(string relationName, int indexOfCurrentRow, string columnNameToSortTheView)
		{
			DataView dv;
			// indexOfCurrentRow is a position in the undeleted view with its current filter, not a
			// row index in the table.
			DataRowView drv = dvUndeleted[indexOfCurrentRow];
			dv = drv.CreateChildView(dSet.Tables[tableName].ChildRelations[relationName]);
			dv.Sort = columnNameToSortTheView;
			// The child table must also have a Deleted column, because soft-deleted child rows are
			// hidden here.
			dv.RowFilter = "Deleted = 0";
			return dv;
		}
		/// <summary>
		/// Returns a DataView on a relation.
		/// </summary>
		/// <param name="relationName">Name of the relation</param>
		/// <param name="indexOfCurrentRow">Current row in parent's table</param>
		/// <returns>a DataView</returns>
		public DataView GetDataViewOnRelation(string relationName, int indexOfCurrentRow)
		{
			DataView dv;
			DataRowView drv = dvUndeleted[indexOfCurrentRow];
			dv = drv.CreateChildView(dSet.Tables[tableName].ChildRelations[relationName]);
			dv.RowFilter = "Deleted = 0";
			return dv;
		}
		/// <summary>
		/// Returns a DataView on a relation.
		/// </summary>
		/// <param name="relationName">Name of the relation</param>
		/// <param name="indexOfCurrentRow">Current row in parent's table</param>
		/// <param name="columnNameToSortTheView">Name of the column to sort the result</param>
		/// <returns>a DataView</returns>
		public DataView GetDataViewOnRelation(DataRelation relation, int indexOfCurrentRow, string columnNameToSortTheView)
		{
			DataView dv;
			DataRowView drv = dvUndeleted[indexOfCurrentRow];
			dv = drv.CreateChildView(relation);
			dv.Sort = columnNameToSortTheView;
			dv.RowFilter = "Deleted = 0";
			return dv;
		}
		/// <summary>
		/// Returns a DataView on a relation.
		/// </summary>
		/// <param name="relationName">Name of the relation</param>
		/// <param name="indexOfCurrentRow">Current row in parent's table</param>
		/// <returns>a DataView</returns>
		public DataView GetDataViewOnRelation(DataRelation relation, int indexOfCurrentRow)
		{
			DataView dv;
			DataRowView drv = dvUndeleted[indexOfCurrentRow];
			dv = drv.CreateChildView(relation);
			dv.RowFilter = "Deleted = 0";
			return dv;
		}
		/// <summary>
		/// Returns a view on a relation.
		/// </summary>
		/// <param name="relationName">Name of relation</param>
		/// <param name="currentRow">current row</param>
		/// <returns>a child view.</returns>
		public DataView GetDataViewOnRelation(string relationName, DataRowView currentRow)
		{
			// Unlike the other overloads, this view is neither filtered nor sorted, so
			// soft-deleted child rows are included.
			DataView dv = currentRow.CreateChildView(dSet.Tables[tableName].ChildRelations[relationName]);
			return dv;
		}
		/// <summary>
		/// Returns a maximum value of the primary key column of this table.
		/// </summary>
		/// <param name="PKColumnName">name of the primary key column</param>
		/// <returns>a value of type object.</returns>
		public object GetMaximiumPrimaryKey(string PKColumnName)
		{
			// An empty table returns the int 0. Otherwise Compute returns a value of the column's
			// type, or DBNull if every value is null.
			if (dSet.Tables[tableName].Rows.Count == 0)
				return 0;
			else
				return dSet.Tables[tableName].Compute("Max(" + PKColumnName + ")", "");
		}
		/// <summary>
		/// Returns the maximum value of a table column.
		/// </summary>
		/// <param name="ColumnName">Name of the column</param>
		/// <returns>a value of type object.</returns>
		public object GetMaximiumTableColumn(string ColumnName, string strFilter)
		{
			if (dSet.Tables[tableName].Rows.Count == 0)
				return 0;
			else
				return dSet.Tables[tableName].Compute("Max(" + ColumnName + ")", strFilter);
		}
		/// <summary>
		/// Runs a given non-select query against SQL database
		/// </summary>
		/// <param name="query">query to run</param>
		/// <returns>number of affected rows</returns>
		public int RunNonSelectQuery(string query)
		{
			SqlConnection sqlConn = new SqlConnection(connString);
			SqlCommand sqlCmd = new SqlCommand(query, sqlConn);
            sqlCmd.CommandTimeout = 500;
            sqlConn.Open();
			int count = sqlCmd.ExecuteNonQuery();
			sqlConn.Close();
			return count;
		}
		/// <summary>
		/// Runs a stored procedure query against SQL database
		/// </summary>
		/// <param name="storedProcedure">Stored pocedure with all of its parameters</param>
		public void RunStoredProcedure(StoredProcedure storedProcedure)
		{
			SqlConnection sqlConn = new SqlConnection(connString);
			SqlCommand sqlCmd = new SqlCommand(storedProcedure.Name, sqlConn);
			sqlCmd.CommandType = CommandType.StoredProcedure;
			// Unlike InitializeDataAdapter, this does not check for null, so Parameters must be at
			// least an empty array.
			if (storedProcedure.Parameters.Length > 0)
				sqlCmd.Parameters.AddRange(storedProcedure.Parameters);
			sqlConn.Open();
			sqlCmd.ExecuteNonQuery();
			sqlConn.Close();
		}
		/// <summary>
		/// Addes an expression colum to the current table.
		/// </summary>
		/// <param name="expression">expression for the corresponding column</param>
		/// <param name="columnType">type of the column</param>
		/// <returns>the name of the column</returns>
		public string AddExpressionColumn(string expression, Type columnType)
		{
			// The name comes from the current column count. For example, a table with 7 columns
			// gets "ExprCol7". It could collide if a column was already given that name.
			string colName = "ExprCol" + Convert.ToString(dSet.Tables[tableName].Columns.Count);
			DataColumn column = new DataColumn(colName, columnType, expression);
			dSet.Tables[tableName].Columns.Add(column);
			return colName;
		}
		/// <summary>
		/// Addes an expression colum to the current table.
		/// </summary>
		/// <param name="expression">expression for the corresponding column</param>
		/// <param name="columnType">type of the column</param>
		public void AddExpressionColumn(string expression, Type columnType, string columnName)
		{
			DataColumn column = new DataColumn(columnName, columnType, expression);
			dSet.Tables[tableName].Columns.Add(column);
		}
		/// <summary>
		/// Returns a seperate data view over the table of this DbHandler.
		/// </summary>
		/// <param name="condition">Condition to filter result</param>
		/// <returns>A conditional view over the DataSet of the table.</returns>
		public DataView GetConditionalView(string condition)
		{
			return new DataView()
			{
				Table = this.dSet.Tables[tableName],
				RowFilter = condition
			};
		}
		/// <summary>
		/// Returns a seperate data view over the table of this DbHandler.
		/// </summary>
		/// <param name="condition">Condition to filter result</param>
		/// <param name="sortMembers">Name of the columns to sort the result by</param>
		/// <returns>A sorted and conditional view over the DataSet of the table.</returns>
		public DataView GetConditionalView(string condition, string sortMembers)
		{
			return new DataView()
			{
				Table = this.dSet.Tables[tableName],
				RowFilter = condition,
				Sort = sortMembers
			};
		}
		/// <summary>
		/// Sets a value of a blob column of a table.
		/// </summary>
		/// <param name="blobColumnName">Name of the BLOB column</param>
		/// <param name="blobFilePath">Path of the file containing the BLOB</param>
		/// <param name="pkColumnName">Name of the primary key comumn</param>
		/// <param name="PKValue">Value of the primary key a code relevant to that row will be found with</param>
		public void SetBLOBColumn(string blobColumnName, string blobFilePath, string pkColumnName, object PKValue)
		{
			byte[] fileByteArray = GetFileFromDisk(blobFilePath);
			// Rows.Find works only on a table with a primary key, so the key is set on every call.
			// If no row matches, Find returns null.
			dSet.Tables[tableName].PrimaryKey = new DataColumn[] {dSet.Tables[tableName].Columns[pkColumnName]};
			DataRow drToUpdate = dSet.Tables[tableName].Rows.Find(PKValue);
			drToUpdate[blobColumnName] = fileByteArray;
			// EndEdit commits the pending edit so that the row shows as modified before UpdateData
			// runs.
			drToUpdate.EndEdit();
		}
		/// <summary>
		/// Sets a value of a blob column of a table.
		/// </summary>
		/// <param name="blobColumnName">Name of the BLOB column</param>
		/// <param name="blobFilePath">Path of the file containing the BLOB</param>
		/// <param name="drToUpdate">DataRow containing the destination blob column</param>
		public void SetBLOBColumn(string blobColumnName, string blobFilePath, DataRow drToUpdate)
		{
			byte[] fileByteArray = GetFileFromDisk(blobFilePath);
			drToUpdate[blobColumnName] = fileByteArray;
			drToUpdate.EndEdit();
		}
		/// <summary>
		/// Sets a value of a blob column of a table.
		/// </summary>
		/// <param name="blobColumnName">Name of the BLOB column</param>
		/// <param name="blobFilePath">Path of the file containing the BLOB</param>
		/// <param name="drToUpdate">DataRow containing the destination blob column</param>
		public void SetBLOBColumn(string blobColumnName, byte[] byteArray, DataRow drToUpdate)
		{
			drToUpdate[blobColumnName] = byteArray;
			drToUpdate.EndEdit();
		}
		/// <summary>
		/// Sets a value of a blob column of a table.
		/// </summary>
		/// <param name="blobColumnName">Name of the BLOB column</param>
		/// <param name="blobFilePath">Path of the file containing the BLOB</param>
		/// <param name="drViewToUpdate">DataRowView containing the destination blob column</param>
		public void SetBLOBColumn(string blobColumnName, string blobFilePath, DataRowView drViewToUpdate)
		{
			byte[] fileByteArray = GetFileFromDisk(blobFilePath);
			drViewToUpdate[blobColumnName] = fileByteArray;
			drViewToUpdate.EndEdit();
		}
		/// <summary>
		/// Sets a value of a blob column of a table in DataTable level.
		/// </summary>
		/// <param name="blobColumnName">Name of the BLOB column</param>
		/// <param name="blobFilePath">Path of the file containing the BLOB</param>
		/// <param name="whereClause">WHERE clause of the row(s) to set</param>
		public void SetBLOBColumn(string blobColumnName, string blobFilePath, string whereClause)
		{
			byte[] fileByteArray = GetFileFromDisk(blobFilePath);
			SqlConnection sqlConn = new SqlConnection(connString);
			DataView dv = new DataView();
			dv.Table = dSet.Tables[tableName];
			// The clause uses DataView filter syntax and is applied to the rows in memory. Nothing
			// is sent to the server here.
			dv.RowFilter = whereClause;
			foreach (DataRowView drv in dv)
			{
				drv[blobColumnName] = fileByteArray;
				drv.EndEdit();
			}
		}
		/// <summary>
		/// Extracts BLOB data from DataTable level and stores this data to file.
		/// </summary>
		/// <param name="blobColumnName">Name of the BLOB column</param>
		/// <param name="PKValue">Value of the primary key a code relevant to that row will be found with</param>
		/// <param name="tempFile">Destination file path</param>
		public void GetBLOBColumn(string blobColumnName, object PKValue, string tempFile)
		{
			// This overload does not set a primary key. Find needs one already set, for example by
			// a previous call to the pkColumnName overload.
			DataRow drToRetrive = dSet.Tables[tableName].Rows.Find(PKValue);
			// The cast throws if the column holds DBNull.
			byte[] blob = (byte[]) drToRetrive[blobColumnName];
			// FileMode.Create overwrites an existing file.
			FileStream tempStream = new FileStream(tempFile, FileMode.Create, FileAccess.Write);
			tempStream.Write(blob, 0, blob.Length);
			tempStream.Flush();
			tempStream.Close();
		}
		/// <summary>
		/// Extracts BLOB data from DataTable level and stores that in a byte array.
		/// </summary>
		/// <param name="blobColumnName">Name of the BLOB column</param>
		/// <param name="pkColumnName">Name of the primary key comumn</param>
		/// <param name="PKValue">Value of the primary key a code relevant to that row will be found with</param>
		/// <returns>Array containing BLOB data.</returns>
		public byte[] GetBLOBColumn(string blobColumnName, string pkColumnName, object PKValue)
		{
			dSet.Tables[tableName].PrimaryKey = new DataColumn[] {dSet.Tables[tableName].Columns[pkColumnName]};
			DataRow drToRetrive = dSet.Tables[tableName].Rows.Find(PKValue);
			byte[] blob = (byte[]) drToRetrive[blobColumnName];
			return blob;
		}
	/// <summary>
		/// Extracts BLOB data from DataTable level and stores this data to file.
		/// </summary>
		/// <param name="blobColumnName">Name of the BLOB column</param>
		/// <param name="PKValue">Value of the primary key a code relevant to that row will be found with</param>
		/// <param name="tempFile">Destination file path</param>
		public void GetBLOBColumn(string blobColumnName, DataRow drToRetrive, string tempFile)
		{
			byte[] blob = (byte[]) drToRetrive[blobColumnName];
			FileStream tempStream = new FileStream(tempFile, FileMode.Create, FileAccess.Write);
			tempStream.Write(blob, 0, blob.Length);
			tempStream.Flush();
			tempStream.Close();
		}
		/// <summary>
		/// Extracts BLOB data from DataTable level and stores that in a byte array.
		/// </summary>
		/// <param name="blobColumnName">Name of the BLOB column</param>
		/// <param name="pkColumnName">Name of the primary key comumn</param>
		/// <param name="PKValue">Value of the primary key a code relevant to that row will be found with</param>
		/// <returns>Array containing BLOB data.</returns>
		public byte[] GetBLOBColumn(string blobColumnName, DataRow drToRetrive)
		{
			byte[] blob = (byte[]) drToRetrive[blobColumnName];
			return blob;
		}
		/// <summary>
		/// Extracts BLOB data from DataTable level and stores this data to file.
		/// </summary>
		/// <param name="blobColumnName">Name of the BLOB column</param>
		/// <param name="PKValue">Value of the primary key a code relevant to that row will be found with</param>
		/// <param name="tempFile">Destination file path</param>
		public void GetBLOBColumn(string blobColumnName, DataRowView drViewToRetrive, string tempFile)
		{
			byte[] blob = (byte[]) drViewToRetrive[blobColumnName];
			FileStream tempStream = new FileStream(tempFile, FileMode.Create, FileAccess.Write);
			tempStream.Write(blob, 0, blob.Length);
			tempStream.Flush();
			tempStream.Close();
		}
		/// <summary>
		/// Extracts BLOB data from DataTable level and stores that in a byte array.
		/// </summary>
		/// <param name="blobColumnName">Name of the BLOB column</param>
		/// <param name="pkColumnName">Name of the primary key comumn</param>
		/// <param name="PKValue">Value of the primary key a code relevant to that row will be found with</param>
		/// <returns>Array containing BLOB data.</returns>
		public byte[] GetBLOBColumn(string blobColumnName, DataRowView drViewToRetrive)
		{
			byte[] blob;
			try
			{
				// A failed cast, for example on DBNull, is caught and turned into a null return.
				blob = (byte[]) drViewToRetrive[blobColumnName];
			}
			catch
			{
			blob = null;
			}
			return blob;
		}
		byte[] GetFileFromDisk(string filePath)
		{
			FileStream fs = new FileStream(filePath, FileMode.Open, FileAccess.Read);
			BinaryReader BR = new BinaryReader(fs);
			// The length is cast to int, so files of 2 GB or more cannot be read into one array.
			byte[] imgByte = BR.ReadBytes((int) fs.Length);
			BR.Close();
			fs.Close();
			return imgByte;
		}
		#endregion
		#region Handeled Events
		protected virtual void OnDataRowDeleted(DataRowChangeEventArgs e)
		{
			if (DataRowDeleted != null)
				DataRowDeleted(this, e);
		}
		protected virtual void OnDataRowDeleting(DataRowChangeEventArgs e)
		{
			if (DataRowDeleting != null)
				DataRowDeleting(this, e);
		}
		protected virtual void OnDataRowChanged(DataRowChangeEventArgs e)
		{
			if (DataRowChanged != null)
				DataRowChanged(this, e);
		}
		protected virtual void OnDataRowChanging(DataRowChangeEventArgs e)
		{
			if (DataRowChanging != null)
				DataRowChanging(this, e);
		}
		protected virtual void OnDataColumnChanged(DataColumnChangeEventArgs e)
		{
			if (DataColumnChanged != null)
				DataColumnChanged(this, e);
		}
		protected virtual void OnDataColumnChanging(DataColumnChangeEventArgs e)
		{
			if (DataColumnChanging != null)
				DataColumnChanging(this, e);
		}
		/// <summary>
		/// Soft delete. When undo is enabled, the row's delete is rolled back and the row is kept,
		/// with its Deleted column set to 1. It then appears in DeletedView instead of being
		/// removed from the database on the next update. This requires the table to have a Deleted
		/// column.
		/// </summary>
		void DBHandler_RowDeleted(object sender, DataRowChangeEventArgs e)
		{
			if (enableUndoDeletedRows)
			{
				try
				{
					// RejectChanges returns a deleted row to its last accepted state. Any failure
					// is ignored so that the Deleted flag below is still attempted.
					e.Row.RejectChanges();
				}
				catch{}
				// This must come after RejectChanges. On a row still marked as deleted, the column
				// could not be written.
				e.Row["Deleted"] = 1;
				// Both flags are checked together by SetDeletedRowsToNullInChilds before it
				// touches any child table.
				hasDeletedRows = true;
				hasChangedRows = true;
			}
			OnDataRowDeleted(e);
		}
		/// <summary>
		/// Only an in-place edit sets the flag. Any other row action, such as an add or a commit,
		/// clears it. So the flag reflects only the most recent row event.
		/// </summary>
		void DBHandler_RowChanged(object sender, DataRowChangeEventArgs e)
		{
			if (e.Action == DataRowAction.Change)
				hasChangedRows = true;
			else
				hasChangedRows = false;
			OnDataRowChanged(e);
		}
		void DBHandler_RowDeleting(object sender, DataRowChangeEventArgs e)
		{
			OnDataRowDeleting(e);
		}
		void DBHandler_RowChanging(object sender, DataRowChangeEventArgs e)
		{
			OnDataRowChanging(e);
		}
		void DBHandler_ColumnChanged(object sender, DataColumnChangeEventArgs e)
		{
			OnDataColumnChanged(e);
		}
		void DBHandler_ColumnChanging(object sender, DataColumnChangeEventArgs e)
		{
			OnDataColumnChanging(e);
		}
		#endregion
		#region Misc
		static string EscapeSqlLiteral(string value)
		{
			// Single quotes are doubled so that a value stays inside its T-SQL string literal. For
			// example, it's becomes it''s. A null value becomes "".
			return value == null ? "" : value.Replace("'", "''");
		}

		public static string RenameTableColumn(string tblName, string connectionString, string ColumnName_Old, string ColumnName_New)
		{
			// sp_rename takes the old name as 'table.column' and the new name as the column name
			// alone.
			string str = GlUtils.ExecuteNonQuery(string.Format(" EXECUTE sp_rename '{0}.{1}', '{2}'",
					EscapeSqlLiteral(tblName), EscapeSqlLiteral(ColumnName_Old), EscapeSqlLiteral(ColumnName_New)), connectionString);
			return str;
		}
	   
		public static DataTable GetDataTable(string CmdText, string StrConnection, int cmdTimeout = 15)
		{
			DataTable _retVal = new DataTable();

			using (SqlConnection _conn = new SqlConnection(StrConnection))
			{
				using (SqlCommand _cmd = new SqlCommand(CmdText, _conn))
				{
					_cmd.CommandTimeout = cmdTimeout;
					_conn.Open();

					using (SqlDataReader _rdr = _cmd.ExecuteReader())
					{
						_retVal.Load(_rdr);
					}
				}
			}

			// DataTable.Load may mark some columns read-only. The flag is cleared so that callers
			// can edit the returned rows.
			foreach (DataColumn c in _retVal.Columns)
				c.ReadOnly = false;

			return _retVal;
		}

		/// <summary>
		/// The caller owns the connection. It must already be open, and this method does not close
		/// it.
		/// </summary>
		public static DataTable GetDataTable(string CmdText, SqlConnection _connection, SqlTransaction trn, int cmdTimeout = 15)
		{
			DataTable _retVal = new DataTable();

			using (SqlCommand _cmd = new SqlCommand(CmdText, _connection))
			{
				_cmd.CommandTimeout = cmdTimeout;

				if (trn != null)
					_cmd.Transaction = trn;

				using (SqlDataReader _rdr = _cmd.ExecuteReader())
				{
					_retVal.Load(_rdr);
				}
			}
			return _retVal;
		}
	   
		public static void DeleteDatatableRowsByCondition(ref DataTable dtSource, string SelectCondition)
		{
			//*******************************************************************************************************************
			//This method deletes all the rows in the passed datatable that match the given Select Condition
			//
			//	Usage:  TableHandler.DeleteDatatableRowsByCondition(ref dt, "StepUniqueID >0");
			//			where dt is the datatable object
			//*******************************************************************************************************************
			DataRow[] drSel = dtSource.Select(SelectCondition);
			foreach (DataRow row in drSel)
			{
				row.Delete();
			}
			// AcceptChanges removes the deleted rows from the table for good, so no later adapter
			// update will delete them in the database.
			dtSource.AcceptChanges();
		}

		public static string GetDefaultConstraintName(string ConnStr, string tableName, string columnName)
		{
			string result = string.Empty;

			// If no default constraint exists, the scalar is null and an empty string is returned.
			// isnull yields " ", which Trim also reduces to "".
			string sql = string.Format("select isnull (name, ' ')  from sys.default_constraints   where parent_object_id = object_id('{0}')  AND type = 'D'  AND parent_column_id = (select column_id  from sys.columns  where object_id = object_id('{0}')  and name = '{1}'     )",
				EscapeSqlLiteral(tableName), EscapeSqlLiteral(columnName));

			object obj = GlUtils.ExecuteScalar(sql, ConnStr);
			if (obj != null)
				result = obj.ToString().Trim();

			return result;
		}

		public static bool DB_IfExist(string DbName)
		{
			bool bResult = false;
			// A database name matches whether or not it is given in brackets, so both "[Sales]"
			// and "Sales" find Sales.
			string sql = string.Format("SELECT COUNT(*) " +
				" FROM master.dbo.sysdatabases" +
				" WHERE ('[' + ltrim(rtrim(name)) + ']' = '{0}' OR ltrim(rtrim(name)) = '{0}')",
				EscapeSqlLiteral(DbName.Trim()));

			string strConn;
			// This connects to the master database on the session's server, where sysdatabases is
			// listed.
			strConn = "Data Source=" + UserSession.DatabaseServerAdd + ";Initial Catalog=master;persist Security info=True;" +
			  "User ID=<DB_USER>;password=<DB_PASSWORD>;;Connection Timeout=20000";

			object obj = GlUtils.ExecuteScalar(sql, strConn);
			if (obj != null)
			{
				// Any count above zero means the database exists.
				if (GlUtils.Cnv2Int(obj) > 0)
					bResult = true;
			}
			return bResult;
		}
		#endregion
	}
}
