/*
 * Manages a table of downloadable files: it lists the Downloads rows in a Telerik grid, uploads a
 * new file into a server folder and inserts its row, deletes the checked rows, and edits each
 * file's UsersCode as a comma-separated list of j_karbar codes. Page_Load checks access and fills
 * the grid on the first request, and FillGrid rebinds it after every change. Clicking a grid row
 * loads the user list and that file's current members, and btnSel and btnDelMem then rewrite
 * UsersCode for the grid's selected row. All handlers read grid cells by position (3 file name, 4
 * checkbox, 5 image button, 6 the "-1" test, 7 id), so the column order in the markup must stay
 * fixed.
 */
using System;
using System.Data;
using System.Linq;
using Telerik.Web.UI;
using System.Web;
using System.Web.Security;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.IO;
using Microsoft.VisualBasic.CompilerServices;

using DBManager = Automation.CSCode.DBManager;
using Automation;


public partial class DownloadsManage : System.Web.UI.Page
    {
        /// <summary>
        /// Backing fields for the control properties in the designer region, whose setters also
        /// attach the event handlers.
        /// </summary>
        private Telerik.Web.UI.RadGrid _grdCartable;
        private System.Web.UI.WebControls.ListBox _lstKarbar;
        private System.Web.UI.HtmlControls.HtmlInputButton _btnSel;
        private System.Web.UI.HtmlControls.HtmlInputButton _btnDelMem;
        private System.Web.UI.WebControls.ListBox _lstMembers;
        private Telerik.Web.UI.RadButton _btnSave;
        private Telerik.Web.UI.RadButton _btnDel;
        private System.Web.UI.WebControls.Button _btnTaeedUpLoad;
        private System.Web.UI.HtmlControls.HtmlInputFile _File1;
        private System.Web.UI.WebControls.TextBox _txtOnvan;
        private System.Web.UI.WebControls.Label _lblOnvan;
        private System.Web.UI.HtmlControls.HtmlInputHidden _hdnShowMsg;

        /// <summary>
        /// strSql is shared scratch space: each handler builds its SQL text here and then
        /// overwrites it with the string result of GlUtils.ExecuteNonQuery.
        /// </summary>
        private string ErrMsg;
        private string MyMsg;        
        private string strSql; 
        
        /// <summary>
        /// Runs on every request. Both access checks come before any grid work.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            // Response.Redirect with true ends the response, so nothing below runs for a user who
            // has no code.
            if (Microsoft.VisualBasic.Information.IsNothing(UserInfo.Code)) //* if log in is failed
                Response.Redirect("plogin.aspx?ID=20", true);
            Response.Cache.SetCacheability(HttpCacheability.NoCache);

            // InStr with a binary compare is case-sensitive and returns 0 when "O" is absent. For
            // example, AccessLimit "ABC" is redirected and "AOB" continues. The single-argument
            // Redirect also ends the response.
            if (Microsoft.VisualBasic.Strings.InStr(UserInfo.AccessLimit, "O", Microsoft.VisualBasic.CompareMethod.Binary) == 0)
                Response.Redirect("pMainPanel.aspx?ID=2");

            // The hidden field is cleared on each request because btnDel_ServerClick uses it as a
            // flag for whether any row was deleted.
            hdnShowMsg.Value = "";
            try
            {
                // The entrance log entry and the first grid fill happen once per visit. Postbacks
                // rebind only through the handlers that call FillGrid.
                if (!IsPostBack)
                {
                    GlUtils.RegLog("Entrance", System.IO.Path.GetFileName(this.Request.Path), "", "", "", "", "");
                    FillGrid();          
                }

            }
            catch (Exception ex)
            {

            }
        }

        /// <summary>
        /// Doubles single quotes so the value can sit inside a quoted SQL literal, and maps null to
        /// an empty string. For example, O'Neil becomes O''Neil.
        /// </summary>
        private static string SqlText(string value)
        {
            return value == null ? "" : value.Replace("'", "''");
        }

        /// <summary>
        /// Binds every Downloads row to the grid, then sets each row's image and tooltip from the
        /// text of cell 6.
        /// </summary>
        private void FillGrid()
        {
            // right(Title,60) keeps only the last 60 characters, so a longer title shows without
            // its start.
            this.strSql = "SELECT  right(Title,60)as Title ,FileName ,UsersCode, DownLoadsID" +
                          " FROM Downloads ";
            grdCartable.DataSource = DBManager.TableHandler.GetDataTable(strSql, UserSession.ConnStr);
            grdCartable.DataBind();

            // When Session["DownloadsIndex"] holds a row index, that row is selected and
            // highlighted in the same pale yellow used by grdCartable_ItemCommand.
            if (grdCartable.Items.Count > 0)
            {
                if (Session["DownloadsIndex"] != null)
                {
                    grdCartable.SelectedIndexes.Add(System.Convert.ToInt32(Session["DownloadsIndex"]));
                    ((TableRow)grdCartable.Items[grdCartable.SelectedIndexes[0]]).BackColor = System.Drawing.Color.FromArgb(255, 255, 153);
                }
            }
            // The text "-1" is the same marker that btnDelMem_ServerClick writes into UsersCode
            // when no members remain. Any other text, including an empty cell, gets the filter
            // image and the other tooltip. Controls[1] assumes the image button is the second
            // control in cell 5.
            for (int i = 0; i <= grdCartable.Items.Count - 1; i++)
                if (((TableRow)grdCartable.Items[i]).Cells[6].Text.Trim() == "-1")
                {
                    ((ImageButton)((TableRow)grdCartable.Items[i]).Cells[5].Controls[1]).ImageUrl = "images/All.png";
                     ((TableRow)grdCartable.Items[i]).Cells[2].ToolTip = "دریافت فایل برای همه آزاد است";
                }
                else
                {
                    ((ImageButton)((TableRow)grdCartable.Items[i]).Cells[5].Controls[1]).ImageUrl = "images/Filter.png";
                    ((TableRow)grdCartable.Items[i]).Cells[2].ToolTip = "دریافت فایل برای همه آزاد نیست";
                }


        }

        /// <summary>
        /// The checks run in order (empty upload, name already in the table, blocked extension),
        /// and only the first one that matches shows its message.
        /// </summary>
        protected void btnTaeedUpLoad_Click(object sender, System.EventArgs e)
        {
            // ContentLength is 0 when no file was chosen. The duplicate and extension checks use
            // only the file name, because Path.GetFileName drops the client path, so C:\docs\a.pdf
            // is tested as a.pdf. The extension is lowered first, so "x.ASPX" is blocked like
            // ".aspx".
            if (File1.PostedFile.ContentLength == 0)
            {
                MyMsg = "مسیر فایل صحیح نیست!!";
                GlUtils.ShowMsg(this.Master, "توجه", MyMsg);
            }
            else if (DownloadExists(Path.GetFileName(File1.PostedFile.FileName)))
                GlUtils.ShowMsg(this.Master, "توجه", "تکراری است");
            else if (new[] { ".aspx", ".asmx", ".ashx", ".axd", ".soap", ".rem", ".svc", ".config" }.Contains(Path.GetExtension(File1.PostedFile.FileName).ToLower()))
                GlUtils.ShowMsg(this.Master, "توجه", "نوع فایل مجاز نیست");
            else
            {
                // ServerDownloadPath is joined by plain concatenation, so it has to end with a
                // path separator. The file is written to disk before SaveFile inserts the row.
                File1.PostedFile.SaveAs(GlVariables.ServerDownloadPath + Path.GetFileName(File1.PostedFile.FileName));
                SaveFile(Path.GetFileName(File1.PostedFile.FileName));
            }
        }


        private static bool DownloadExists(string DownloadFileName)
        {
            using (System.Data.SqlClient.SqlConnection connection = new System.Data.SqlClient.SqlConnection(UserSession.ConnStr))
            using (System.Data.SqlClient.SqlCommand command = new System.Data.SqlClient.SqlCommand("select count(*) from Downloads where ltrim(rtrim(FileName)) = @FileName", connection))
            {
                command.Parameters.AddWithValue("@FileName", DownloadFileName);
                connection.Open();
                // The stored FileName is trimmed on both sides before the comparison, so "a.pdf "
                // in the table still counts as a match for "a.pdf". The using blocks close the
                // connection once the count is read.
                return Conversions.ToInteger(command.ExecuteScalar()) > 0;
            }
        }

        /// <summary>
        /// Inserts a row with the title typed in txtOnvan and the given file name, then rebinds the
        /// grid. UsersCode is not set in this insert.
        /// </summary>
        private void SaveFile(string DownloadFileName)
        {
            // Only the file name literal carries the N prefix for Unicode text. The title is sent
            // as a plain literal.
            strSql = "INSERT INTO Downloads (Title,FileName) " +
                     "VALUES ('" + SqlText(txtOnvan.Text) + "',N'" + SqlText(DownloadFileName) + "')"; 
            try
            {
                // The ExecuteNonQuery result is stored but not checked here. An exception skips
                // FillGrid and shows no message.
                this.strSql = Conversions.ToString(GlUtils.ExecuteNonQuery(strSql, Session["ConnStr"]));
                FillGrid();
            }
            catch (Exception ex)
            {

            }
        }

        /// <summary>
        /// Deletes the Downloads row of every checked grid item on the current page and reports
        /// whether anything was deleted. Only the table row is deleted here; the file in the
        /// download folder is not touched.
        /// </summary>
        protected void btnDel_ServerClick(object sender, System.EventArgs e)
        {
            hdnShowMsg.Value = "";
            try
            {
                // grdCartable.Items holds only the rows of the page now shown, so checked boxes on
                // other pages are never seen.
                for (int i = 0; i <= grdCartable.Items.Count - 1; i++)
                {
                    // The checkbox is taken as the second control of cell 4, and the file name as
                    // the text of cell 3.
                    System.Web.UI.WebControls.CheckBox ch = (System.Web.UI.WebControls.CheckBox)(((TableRow)grdCartable.Items[i]).Cells[4].Controls[1]);
                    string MyFileName = ((TableRow)grdCartable.Items[i]).Cells[3].Text;
                    if (ch.Checked)
                    {
                        // Rows are matched on trimmed FileName, so every row whose name trims to
                        // the same text is removed.
                        this.strSql = "delete Downloads where ltrim(rtrim(FileName)) = '" + SqlText(MyFileName.Trim()) + "'";
                        this.strSql = Conversions.ToString(GlUtils.ExecuteNonQuery(strSql, Session["ConnStr"]));
                        hdnShowMsg.Value = "1";
                    }
                }
                // FillGrid runs before the message so the grid no longer shows the deleted rows.
                if (hdnShowMsg.Value == "1")
                {
                    MyMsg = " موارد انتخاب شده حذف شد ";
                    FillGrid();
                    GlUtils.ShowMsg(this.Master, "توجه", MyMsg);
                }
                else
                {
                    MyMsg = "موردی انتخاب نشده";
                    GlUtils.ShowMsg(this.Master, "توجه", MyMsg);
                }
            }
            catch (Exception ex)
            {
                // Any failure stops the loop, so rows checked after the failing one stay in the
                // table.
                MyMsg = ex.Message + "خطا !!! .......";
                GlUtils.ShowMsg(this.Master, "توجه", MyMsg);

                
            }
        }

        /// <summary>
        /// Handles any grid command raised on a data row. ItemIndex -1 marks items that are not
        /// data rows, and those are ignored.
        /// </summary>
        protected void grdCartable_ItemCommand(object source, GridCommandEventArgs e)
        {
            if (e.Item != null && e.Item.ItemIndex != -1)
            {
                    try
                    {
                        int i;
                             
                        strSql = "select full_name,Code from j_karbar  order by full_name";
                        // A property cannot be passed by ref, so the list goes through a local and
                        // is assigned back afterwards.
                        System.Web.UI.WebControls.ListBox lst = lstKarbar;
                        GlUtils.Bind2ListBox(System.Convert.ToString(Session["ConnStr"]), ref lst, strSql, "full_name", "code", false);
                        this.lstKarbar = lst;


                        // Every row is reset to white before the clicked row is highlighted, so
                        // only one row looks selected.
                        for (i = 0; i <= grdCartable.Items.Count - 1; i++)
                            ((TableRow)grdCartable.Items[i]).BackColor = System.Drawing.Color.White;
                       ((TableRow)grdCartable.Items[e.Item.ItemIndex]).BackColor = System.Drawing.Color.FromArgb(255, 255, 153);
                        // Loads the clicked file's members into lstMembers, using the trimmed name
                        // from cell 3.
                        string MyFileName=((TableRow)grdCartable.Items[e.Item.ItemIndex]).Cells[3].Text;
                        FullMembers(MyFileName.Trim());
                        // Cell 7 is stored under the session key "DownLoadsID", a different key
                        // from the "DownloadsIndex" that FillGrid reads.
                        Session["DownLoadsID"] = ((TableRow)grdCartable.Items[e.Item.ItemIndex]).Cells[7].Text;
                    }

                    catch (Exception ex)
                    {


                    }
            }
        }

        /// <summary>
        /// Adds the users selected in lstKarbar to lstMembers and saves the whole member list into
        /// UsersCode of the grid's selected file.
        /// </summary>
        protected void btnSel_ServerClick(object sender, System.EventArgs e)
        {
            // Without a selected grid row there is no file to update, so the click does nothing.
            if (grdCartable.SelectedIndexes.Count <= 0)
                return;
            string MyKarbarMoeen = "";
            // Items are appended without a duplicate check, so adding the same user twice lists
            // their code twice.
            for (int i = 0; i <= lstKarbar.Items.Count - 1; i++)
            {
                if (lstKarbar.Items[i].Selected)
                {
                    lstMembers.Items.Add(lstKarbar.Items[i].Text);
                    lstMembers.Items[lstMembers.Items.Count - 1].Value = lstKarbar.Items[i].Value;
                }
            }
            MyKarbarMoeen = "";
            // Joins the member values with commas and no trailing comma. For example, codes 12 and
            // 7 become "12,7". An empty list gives "", not the "-1" that btnDelMem_ServerClick
            // writes.
            for (int i = 0; i <= lstMembers.Items.Count - 1; i++)
            {
                MyKarbarMoeen = MyKarbarMoeen + lstMembers.Items[i].Value;
                if (i < lstMembers.Items.Count - 1)
                    MyKarbarMoeen = MyKarbarMoeen + ",";
            }
            string MyFileName = ((TableRow)grdCartable.Items[grdCartable.SelectedIndexes[0]]).Cells[3].Text;
            // The file name comes from the row in SelectedIndexes[0], not from the row last
            // clicked.
            this.strSql = "update  Downloads  set UsersCode = '" + SqlText(MyKarbarMoeen) + "' WHERE  ltrim(rtrim(FileName)) = '" + SqlText(MyFileName.Trim()) + "'";
            try
            {
                strSql = Conversions.ToString(GlUtils.ExecuteNonQuery(strSql, Session["ConnStr"]));
                // A non-empty string from ExecuteNonQuery is treated as error text and shown to
                // the user.
                if (strSql != string.Empty)
                {
                    MyMsg = strSql + "خطا !!! .......";
                    GlUtils.ShowMsg(this.Master, "توجه", MyMsg);
                }
                lstKarbar.ClearSelection();
            }
            catch (Exception ex)
            {
            }
            finally
            {
                // The grid is rebound whether or not the update succeeded, so the icons reflect
                // the new UsersCode.
                FillGrid();
            }         
        }

        /// <summary>
        /// Removes the selected entries from lstMembers and writes the remaining codes into
        /// UsersCode of the grid's selected file.
        /// </summary>
        protected void btnDelMem_ServerClick(object sender, System.EventArgs e)
        {
            if (lstMembers.SelectedIndex == -1)
            {
                MyMsg = "موردي براي حذف انتخاب نشده";
                GlUtils.ShowMsg(this.Master, "توجه", MyMsg);
                return;
            }

            // This check comes after the member-selection message, so a click with no grid
            // selection returns silently.
            if (grdCartable.SelectedIndexes.Count <= 0)
                return;
            int i = 0;
            // i does not advance after a removal because the next item shifts into slot i. For
            // example, with A and B selected and C not: A is removed, B is removed, then C is kept
            // and i becomes 1.
            while (i <= lstMembers.Items.Count - 1)
            {
                if (lstMembers.Items[i].Selected)
                    lstMembers.Items.RemoveAt(i);
                else
                    i = i + 1;
            }
            
            string MyKarbarMoeen = "";
            for (i = 0; i <= lstMembers.Items.Count - 1; i++)
            {
                MyKarbarMoeen = MyKarbarMoeen + lstMembers.Items[i].Value;
                if (i < lstMembers.Items.Count - 1)
                    MyKarbarMoeen = MyKarbarMoeen + ",";
            }
            // An empty member list is stored as "-1", which FillGrid turns into the all-users
            // image and tooltip.
            if (MyKarbarMoeen == "")
                MyKarbarMoeen = "-1";
            string MyFileName = ((TableRow)grdCartable.Items[grdCartable.SelectedIndexes[0]]).Cells[3].Text;
            // The grid is not rebound after this update, so the row icon changes only on the next
            // FillGrid.
            this.strSql = "update  Downloads  set UsersCode = '" + SqlText(MyKarbarMoeen) + "' WHERE  ltrim(rtrim(FileName)) = '" + SqlText(MyFileName.Trim()) + "'";
            try
            {
                strSql = Conversions.ToString(GlUtils.ExecuteNonQuery(strSql, Session["ConnStr"]));
                if (strSql != string.Empty)
                {
                    MyMsg = strSql + "خطا !!! .......";
                    GlUtils.ShowMsg(this.Master, "توجه", MyMsg);
                }
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// Reads the file's UsersCode and fills lstMembers with the names of the j_karbar rows
        /// whose codes it lists.
        /// </summary>
        private void FullMembers(object MyFileName)
        {
            // Unlike the other queries, FileName is compared without trimming, so a stored name
            // with extra spaces finds no row.
            this.strSql = "select UsersCode from  Downloads WHERE  FileName = '" + SqlText(Conversions.ToString(MyFileName)) + "'";
            string MyKarbarMoeen = Conversions.ToString(GlUtils.ExecuteScalar(strSql, UserSession.ConnStr));
            // CompareString with false compares in binary mode. When UsersCode is empty,
            // lstMembers is left as it was and not cleared.
            if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(MyKarbarMoeen, "", false) != 0)
            {
                // UsersCode is placed directly inside IN (...), so it must be a comma-separated
                // list of codes such as "12,7".
                this.strSql = "SELECT Full_Name,Code FROM j_karbar WHERE Code in (" + MyKarbarMoeen + ")";
                lstMembers.Items.Clear();
                foreach (DataRow rw in DBManager.TableHandler.GetDataTable(strSql, UserSession.ConnStr).Rows)
                {
                    lstMembers.Items.Add(Conversions.ToString(rw["Full_Name"]));
                    lstMembers.Items[lstMembers.Items.Count - 1].Value = Conversions.ToString(rw["Code"]);
                }
            }

        }

        #region Web Form Designer generated code

        /// <summary>
        /// Assigning a grid moves the PageIndexChanged and ItemCommand handlers from the old
        /// instance to the new one. Assigning the same grid again still leaves a single copy of
        /// each handler.
        /// </summary>
        protected virtual Telerik.Web.UI.RadGrid grdCartable
        {
            get
            {
                return this._grdCartable;
            }
            set
            {
                if ((this._grdCartable != null))
                {
                    this._grdCartable.PageIndexChanged -= new Telerik.Web.UI.GridPageChangedEventHandler(this.grdCartable_PageIndexChanged);
                    this._grdCartable.ItemCommand -= new Telerik.Web.UI.GridCommandEventHandler(this.grdCartable_ItemCommand);
                }
                this._grdCartable = value;
                if ((this._grdCartable != null))
                {
                    this._grdCartable.PageIndexChanged += new Telerik.Web.UI.GridPageChangedEventHandler(this.grdCartable_PageIndexChanged);
                    this._grdCartable.ItemCommand += new Telerik.Web.UI.GridCommandEventHandler(this.grdCartable_ItemCommand);
                }
            }
        }
             
        
        protected virtual System.Web.UI.WebControls.ListBox lstKarbar
        {
            get
            {
                return this._lstKarbar;
            }
            set
            {
                this._lstKarbar = value;
            }
        }

        protected virtual System.Web.UI.HtmlControls.HtmlInputButton btnSel
        {
            get
            {
                return this._btnSel;
            }
            set
            {
                if ((this._btnSel != null))
                {
                    this._btnSel.ServerClick -= new System.EventHandler(this.btnSel_ServerClick);
                }
                this._btnSel = value;
                if ((this._btnSel != null))
                {
                    this._btnSel.ServerClick += new System.EventHandler(this.btnSel_ServerClick);
                }
            }
        }
      
        protected virtual System.Web.UI.HtmlControls.HtmlInputButton btnDelMem
        {
            get
            {
                return this._btnDelMem;
            }
            set
            {
                if ((this._btnDelMem != null))
                {
                    this._btnDelMem.ServerClick -= new System.EventHandler(this.btnDelMem_ServerClick);
                }
                this._btnDelMem = value;
                if ((this._btnDelMem != null))
                {
                    this._btnDelMem.ServerClick += new System.EventHandler(this.btnDelMem_ServerClick);
                }
            }
        }

        protected virtual System.Web.UI.WebControls.ListBox lstMembers
        {
            get
            {
                return this._lstMembers;
            }
            set
            {
                this._lstMembers = value;
            }
        }

        /// <summary>
        /// Unlike the other buttons, this setter attaches no event handler.
        /// </summary>
        protected virtual Telerik.Web.UI.RadButton btnSave
        {
            get
            {
                return this._btnSave;
            }
            set
            {
                this._btnSave = value;                
            }
        }
             

        /// <summary>
        /// The Telerik button's Click event is routed to btnDel_ServerClick, and it is unhooked
        /// from the previous instance on reassignment.
        /// </summary>
        protected virtual Telerik.Web.UI.RadButton btnDel
        {
            get
            {
                return this._btnDel;
            }
            set
            {
                if ((this._btnDel != null))
                {
                    this._btnDel.Click -= new System.EventHandler(this.btnDel_ServerClick);
                }
                this._btnDel = value;
                if ((this._btnDel != null))
                {
                    this._btnDel.Click += new System.EventHandler(this.btnDel_ServerClick);
                }
            }
        }

        protected virtual System.Web.UI.WebControls.Button btnTaeedUpLoad
        {
            get
            {
                return this._btnTaeedUpLoad;
            }
            set
            {
                if ((this._btnTaeedUpLoad != null))
                {
                    this._btnTaeedUpLoad.Click -= new System.EventHandler(this.btnTaeedUpLoad_Click);
                }
                this._btnTaeedUpLoad = value;
                if ((this._btnTaeedUpLoad != null))
                {
                    this._btnTaeedUpLoad.Click += new System.EventHandler(this.btnTaeedUpLoad_Click);
                }
            }
        }

        protected virtual System.Web.UI.HtmlControls.HtmlInputFile File1
        {
            get
            {
                return this._File1;
            }
            set
            {
                this._File1 = value;
            }
        }
        
        protected virtual System.Web.UI.WebControls.TextBox txtOnvan  
        {
            get
            {
                return this._txtOnvan;
            }
            set
            {
                this._txtOnvan = value;
            }
        }

        protected virtual System.Web.UI.WebControls.Label lblOnvan
        {
            get
            {
                return this._lblOnvan;
            }
            set
            {
                this._lblOnvan = value;
            }
        }

        protected virtual System.Web.UI.HtmlControls.HtmlInputHidden hdnShowMsg
        {
            get
            {
                return this._hdnShowMsg;
            }
            set
            {
                this._hdnShowMsg = value;
            }
        }


        /// <summary>
        /// The grid's data source is set by hand in FillGrid, so moving to a new page needs an
        /// explicit rebind to show that page's rows.
        /// </summary>
        private void grdCartable_PageIndexChanged(object source, Telerik.Web.UI.GridPageChangedEventArgs e)
        {
            grdCartable.CurrentPageIndex = e.NewPageIndex;
            FillGrid();
        }
        #endregion

    }
