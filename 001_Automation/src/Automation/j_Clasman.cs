/*
 * Maps the j_clasman table of class codes and names. An instance holds one code and name pair,
 * either loaded by code or set by the caller, and can insert or update it. The static methods
 * return the whole table, check for a duplicate name, compute the highest numeric code and delete
 * by code. Code lookups trim the stored class_code in SQL, so padded values still match. Some
 * methods open their own connection from a connection string, others use the caller's open
 * connection with an optional transaction, and NameAlreadyExist and GetMaxCode go through
 * GlUtils.ExecuteScalar.
 */
using System;
using System.Data;
using System.Linq;
using System.Data.SqlClient;

#region  ______ class j_clasman____
/// <summary>
/// this class is used to extract and insert value of j_clasman from the database
/// </summary>
namespace Automation 
{
  // Declare j_clasman class
  [Serializable ]
  public class j_clasman 
  {
      #region ________constant definitions _______
      // Constant Definitions 
      public const string fld_class_code = "class_code";
      public const string fld_class_name = "class_name";
      /// <summary>
      /// Table name used to build the lookup queries in the constructors.
      /// </summary>
      public const string tbl_j_clasman="j_clasman";

      #endregion  --- constant definitions --- 


       #region ________Private Members _______
      // Declare Private Members
      private string class_name ;
      private string class_code;
      #endregion --- Private Members --- 

      /// <summary>
      /// Both setters trim, so assigning null throws NullReferenceException. The database
      /// constructors assign the fields directly and bypass this trimming.
      /// </summary>
      public string Class_name
      {
          get { return class_name; }
          set { class_name = value.Trim(); }
      }

      public string Class_code
      {
          get { return class_code; }
          set { class_code = value.Trim(); }
      }

      #region ________ Contstructors _______

      /// <summary>
      /// Empty strings rather than null, so Insert sends '' for anything not set.
      /// </summary>
      public j_clasman()
      {
          // Initilize Data Memebers
          this.class_name = string.Empty;
          this.class_code = string.Empty;
      }
      //_ Constructor 2
      public j_clasman(string ConnectionString, string ClassCode)
      {
          // Opens and closes its own connection. If no row matches, Read returns false and the
          // column read below throws InvalidOperationException, which reaches the caller.
          // ClassCode must not be null, because it is trimmed.
          string sqlCommand = string.Format("select * from {0} where ltrim(rtrim(class_code)) = @Code",
                                           j_clasman.tbl_j_clasman);
          using (SqlConnection connection = new SqlConnection(ConnectionString))
          {
              connection.Open();
              using (SqlCommand sqlCmd = new SqlCommand(sqlCommand, connection))
              {
                  sqlCmd.Parameters.AddWithValue("@Code", ClassCode.Trim());
                  using (SqlDataReader reader = sqlCmd.ExecuteReader(CommandBehavior.SingleRow))
                  {
                      reader.Read();
                      // The field keeps ClassCode exactly as passed, spaces included, even though
                      // the lookup used the trimmed value.
                      class_code = ClassCode;
                      class_name = reader[j_clasman.fld_class_name].ToString();
                  }
              }
          }

      }

      /// <summary>
      /// Uses the caller's connection, which must be open. If that connection has a pending local
      /// transaction, the overload that takes trn is needed instead.
      /// </summary>
      public j_clasman(string ClassCode, SqlConnection _connection, int cmdTimeout = 15)
      {
          string sqlCommand = string.Format("select * from {0} where ltrim(rtrim(class_code)) = @class_code",
                                           j_clasman.tbl_j_clasman);
          using (SqlCommand sqlCmd = new SqlCommand(sqlCommand, _connection))
          {
              sqlCmd.CommandTimeout = cmdTimeout;
              sqlCmd.Parameters.AddWithValue("@class_code", ClassCode.Trim());
              using (SqlDataReader reader = sqlCmd.ExecuteReader(CommandBehavior.SingleRow))
              {
                  reader.Read();
                  class_code = ClassCode;
                  // Unlike the other lookups, a missing row is caught here and leaves class_name
                  // empty. An unknown code therefore yields an object with that code and an empty
                  // name.
                  try
                  {
                      class_name = reader[j_clasman.fld_class_name].ToString();
                  }
                  catch (Exception  )
                  {
                      class_name = string.Empty;
                  }
              }
          }

      }
      //_ Constructor 4
      public j_clasman(string ClassCode, SqlConnection _connection, SqlTransaction trn, int cmdTimeout = 15)
      {
          // Runs the same lookup inside trn, which may be null. As in the connection-string
          // constructor, a missing row throws from the column read.
          string sqlCommand = string.Format("select * from {0} where ltrim(rtrim(class_code)) = @Code",
                                           j_clasman.tbl_j_clasman);
          using (SqlCommand sqlCmd = new SqlCommand(sqlCommand, _connection))
          {
              sqlCmd.CommandTimeout = cmdTimeout;
              sqlCmd.Transaction = trn;
              sqlCmd.Parameters.AddWithValue("@Code", ClassCode.Trim());
              using (SqlDataReader reader = sqlCmd.ExecuteReader(CommandBehavior.SingleRow))
              {
                  reader.Read();
                  class_code = ClassCode;
                  class_name = reader[j_clasman.fld_class_name].ToString();
              }
          }

      }
      #endregion --- Constructor ----

      #region __________ Methodes ________
      //_ Get DataTable...
      public static DataTable GetDataTable(string ConnectionString)
      {
          // Create the DataTable.
          DataTable dt = new DataTable();
          // Leaves out rows whose code is '0' and sorts by name. This overload opens and closes
          // its own connection.
          string SQLCmd = "SELECT  * FROM  j_clasman WHERE class_code<>'0' order by CLASS_NAME";

          using (SqlConnection connection = new SqlConnection(ConnectionString))
          {
              connection.Open();
              using (SqlCommand cmd = new SqlCommand(SQLCmd, connection))
              {
                  using (SqlDataReader reader = cmd.ExecuteReader())
                  {
                      dt.Load(reader);
                  }
              }
          }
          return dt;
      }


    public static DataTable GetDataTable( SqlConnection _connection, bool WithBlankRecord, int cmdTimeout = 15)
    {
        // Create the DataTable.
        DataTable dt = new DataTable();
        // Unlike the connection-string overload, this one trims the codes in the result and keeps
        // code '0'.
        string SQLCmd = "SELECT  ltrim(rtrim(class_code)) as class_code, class_name  FROM  j_clasman order by class_name";

        using (SqlCommand cmd = new SqlCommand(SQLCmd, _connection))
        {
            cmd.CommandTimeout = cmdTimeout;
            using (SqlDataReader reader = cmd.ExecuteReader())
            {
                dt.Load(reader);
            }
        }
        // With Blank Cells........
        if (WithBlankRecord)
        {
            // Insert Blank rOW
            DataRow Newdr = dt.NewRow();
            // The placeholder row goes to index 0 with class_name 0 and an empty code, so a list
            // bound to the table starts with that entry.
            Newdr[j_clasman.fld_class_name] = 0;
            Newdr[j_clasman.fld_class_code] = string.Empty;
            dt.Rows.InsertAt(Newdr, 0);
        }
        return dt;
    }

    public static DataTable GetDataTable(SqlConnection _connection, SqlTransaction trn , bool WithBlankRecord,int cmdTimeout = 15)
    {
        // Create the DataTable.
        DataTable dt = new DataTable();
         // Selects every column with no filter, trimming or ORDER BY. Codes come back untrimmed
         // and in whatever order the server returns them.
         string SQLCmd = "SELECT  *  FROM  j_clasman ";

        using (SqlCommand cmd = new SqlCommand(SQLCmd, _connection))
        {
            cmd.CommandTimeout = cmdTimeout;
            cmd.Transaction = trn;
            using (SqlDataReader reader = cmd.ExecuteReader())
            {
                dt.Load(reader);
            }
        }
        // With Blank Cells........
        if (WithBlankRecord)
        {
            // Insert Blank rOW
            DataRow Newdr = dt.NewRow();
            Newdr[j_clasman.fld_class_name] = 0;
            Newdr[j_clasman.fld_class_code] = string.Empty;
            dt.Rows.InsertAt(Newdr, 0);
        }
        return dt;
    }

    /// <summary>
    /// Compares trimmed names, with quotes doubled in the SQL text. class_name must not be null.
    /// Any count above zero returns true, for example 1 for an existing name or 2 when it is
    /// already duplicated.
    /// </summary>
    public static bool NameAlreadyExist(string class_name)
      {
          string SQLCmd = string.Format("SELECT COUNT(*) FROM  j_clasman  WHERE ltrim(rtrim(class_name)) = '{0}'",
                                        class_name.Trim().Replace("'", "''"));

          int Count = Convert.ToInt32(GlUtils.ExecuteScalar(SQLCmd));

          if (Count > 0)
              return true;
          else
              return false;
      }

      //_ get the MaxCode JClasman
      public static string GetMaxCode()
      {
          string MaxCode = string.Empty;
          // The maximum is read only when the Classman setting is "Auto"; otherwise the result is
          // empty. MAX over an empty table gives NULL, which arrives as DBNull and also leaves
          // MaxCode empty. Casting to int makes '12' beat '7', where a text MAX would pick '7'. A
          // non-numeric code makes the cast fail on the server.
          if (GlVariables.Classman == "Auto")
          {
              object Value = GlUtils.ExecuteScalar("SELECT MAX (cast(CLASS_CODE as int)) FROM  j_clasman ", UserSession.ConnStr.ToString());
              if (Value != DBNull.Value)
                  MaxCode = Value.ToString();
          }
          return MaxCode;
      }

      // insert ClassMan
      public void Insert( SqlConnection _connection, SqlTransaction trn, int cmdTimeout = 15)
      {
          // _connection must be open, and trn is attached only when it is not null. The fields are
          // inserted as held, so an object loaded by a database constructor inserts the caller's
          // untrimmed code.
          using (SqlCommand cmd = new SqlCommand())
          {
              cmd.CommandTimeout = cmdTimeout;
              if (trn != null)
                  cmd.Transaction = trn;
              cmd.Connection = _connection;
              cmd.CommandText = "INSERT INTO [dbo].[j_clasman] (class_code,  class_name)" +
                                    " VALUES (@class_code, @class_name)";
              cmd.Parameters.AddWithValue("@class_code", this.class_code);
              cmd.Parameters.AddWithValue("@class_name", this.class_name);
              // Execute the command
                cmd.ExecuteNonQuery();
          }
      }

      /// <summary>
      /// The stored code is trimmed but the parameter is compared as given. A code loaded with
      /// leading spaces, such as ' 5' against a stored '5', matches nothing and updates zero rows
      /// without any error.
      /// </summary>
      public void Update(SqlConnection _connection, SqlTransaction  trn, int cmdTimeout = 15)
      {
          using (SqlCommand cmd = new SqlCommand())
          {
              cmd.CommandTimeout = cmdTimeout;
              if (trn != null)
                  cmd.Transaction = trn;
              cmd.Connection = _connection;
              cmd.CommandText = "UPDATE  j_clasman SET class_name = @class_name" +
                                  " WHERE ltrim(rtrim(class_code)) = @class_code";
              cmd.Parameters.AddWithValue("@class_code", this.class_code);
              cmd.Parameters.AddWithValue("@class_name", this.class_name);

              // Execute the command
                cmd.ExecuteNonQuery();
          }
      }
    /// <summary>
    /// Opens its own connection and never throws. It returns an empty string on success and the
    /// exception message on failure. Deleting a code that does not exist also returns empty,
    /// because the affected-row count is not checked.
    /// </summary>
    public static string Delete(string class_code, string connStr)
      {
          string SqlErr = string.Empty;
          try
          {
              // Perform the delete operation
              using (SqlConnection connection = new SqlConnection(connStr))
              {
                      using (SqlCommand command = new SqlCommand())
                      {
                          command.CommandText = "DELETE  j_clasman WHERE ltrim(rtrim(class_code)) = @class_code";
                          command.Parameters.AddWithValue("@class_code", class_code);
                          command.Connection = connection;
                          command.Connection.Open();
                        // Execute the command
                        command.ExecuteNonQuery();
                      }
             }
         }
         catch (Exception ex)
         {
             SqlErr = ex.Message;
         }
         return SqlErr;
     }

    #endregion --------- Method Section -------

  }
}

#endregion _____ End of Class ____
