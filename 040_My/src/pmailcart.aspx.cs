/*
 * Shows the signed-in user's unarchived messages in a Telerik grid and acts on the row the user
 * picks. Clicking a row (ItemCommand) loads that message into UserSession.msgObj, marks it visited
 * and fills the text and attachment controls. The archive, view and attachment buttons then act on
 * that stored object and on ViewState["MailCartableIndex"], so a row must be picked before they do
 * anything. Sorting, paging and archiving all rebuild the grid through FillGrid, using the sort
 * field kept in ViewState.
 */
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

using Telerik.Web.UI;

public partial class pMailCart : System.Web.UI.Page
{
	protected global::System.Web.UI.WebControls.TextBox txtCount;
	protected global::Telerik.Web.UI.RadButton btnMatn;
	protected global::Telerik.Web.UI.RadButton btnSharhErja;
	protected global::Telerik.Web.UI.RadButton btnBayegani;
	protected global::Telerik.Web.UI.RadButton btnSendMsg;
	protected global::System.Web.UI.HtmlControls.HtmlGenericControl grdTitle;
	protected global::Telerik.Web.UI.RadGrid grdCartable;
	protected global::System.Web.UI.WebControls.TextBox txtMatn;
	protected global::System.Web.UI.WebControls.ListBox lstAttach;
	protected global::System.Web.UI.WebControls.ImageButton btnShowAttach;
	protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlFilePayvast;
	protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlMatn;
	protected global::Telerik.Web.UI.RadAjaxPanel RadAjaxPanel1;
	protected global::System.Web.UI.HtmlControls.HtmlTextArea txtSharheErja;
	protected global::System.Web.UI.HtmlControls.HtmlGenericControl pnlSharhErja;
	protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblUnVisited;
	protected global::System.Web.UI.HtmlControls.HtmlInputHidden hdnGrdSelect;

	private string ErrMsg;
	private string strSql;
	/// <summary>
	/// Holds the notice text that the archive and view handlers pass to GlUtils.ShowMsg.
	/// </summary>
	private string MyMsg;
	private string PageParam;
	private string OutputShomSabt;
	private string OutputSabtDate;
	private string strGirande;
	private string strGirandeRoo;
	private string strEmza;
	private string MyCondition;
	private SqlTransaction MyTrans;

	public pMailCart()
	{
		// Page_Init attaches the control handlers; postback events are raised after Load, so they
		// are in place by then.
		Init += new EventHandler(Page_Init);
		Load += new EventHandler(Page_Load);
	}

	/// <summary>
	/// Required method for Designer support - do not modify
	/// the contents of this method with the code editor.
	/// </summary>
	private void InitializeComponent()
	{
	}

	#region " Web Form Designer Generated Code "
	private void Page_Init(System.Object sender, System.EventArgs e)
	{
		// CODEGEN: This method call is required by the Web Form Designer
		// Do not modify it using the code editor.
		InitializeComponent();
		btnMatn.Click += btnMatn_ServerClick;
		btnBayegani.Click += btnBayegani_ServerClick;
		btnSendMsg.Click += btnSendMsg_ServerClick;
		grdCartable.SortCommand += grdCartable_SortCommand;
		grdCartable.ItemCommand += grdCartable_ItemCommand;
		grdCartable.PageIndexChanged += grdCartable_PageIndexChanged;
		btnShowAttach.Click += btnShowAttach_Click;
	}

	#endregion

	private void Page_Load(System.Object sender, System.EventArgs e)
	{
		// Response.Redirect with one argument ends the response, so a visitor with no user code
		// goes no further.
		if (Information.IsNothing(UserInfo.Code))
			Response.Redirect("plogin.aspx?ID=20");
		Response.Cache.SetCacheability(HttpCacheability.NoCache);
        ScriptManager RadScriptManager1 = (ScriptManager)Master.FindControl("RadScriptManager1");
		// These two buttons cause full postbacks; ClientScript.RegisterStartupScript, which
		// btnSendMsg uses, only reaches the browser in a full page render.
		RadScriptManager1.RegisterPostBackControl(btnSendMsg);
		RadScriptManager1.RegisterPostBackControl(btnShowAttach);
		try
		{
			if (!IsPostBack)
			{
				Automation.GlUtils.RegLog("Entrance", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "");
				ViewState["MailCartableIndex"] =null;
				// The default sort joins date and time text; FillGrid appends DESC, so the newest
				// messages come first.
				ViewState["SortField"] = "A.dDate+A.tTime";
				FillGrid(Conversions.ToString(ViewState["SortField"]));
			} //if (!IsPostBack) then
			// This is reset on every request; ItemCommand runs after Load and sets it to "1" again
			// when a row is clicked in this postback.
			hdnGrdSelect.Value = "";
			pnlFilePayvast.Attributes["title"] = "";
		}
		catch (Exception Exp)
		{
		}
	}

	/// <summary>
	/// Rebuilds the grid from the database on each call. SortField is pasted into ORDER BY as it
	/// is, so callers pass only the default or a value checked by IsGridSortExpression.
	/// </summary>
	private void FillGrid(string SortField)
	{

		DataSet DS = new DataSet();
		try
		{
			// Archive = 0 keeps archived messages out of the list. gg, the message id as text, is
			// the key later read from DataKeyValues.
			strSql = "SELECT A.SUBJECT,  A.dDate, A.tTime ,B.FULL_NAME AS NAME, (str(A.MsgID)) as gg , A.READMESS FROM EmailBox A,J_KARBAR B WHERE (A.FROM_CODE=B.CODE) AND (A.Archive = 0) AND  A.USER_CODE=" + UserInfo.Code.ToString();
			strSql = strSql + " order by " + SortField + " DESC";
			DataTable dt = (new Automation.CSCode.DBManager.TableHandler(UserSession.ConnStr, "EmailBox", strSql)).Table;

			// Date and time go through GlUtils.Num2Farsi after the query has sorted them, so the
			// ORDER BY works on the stored values.
			foreach (DataRow row in dt.Rows)
			{
				row["tTime"] = Automation.GlUtils.Num2Farsi(row["tTime"].ToString());
				row["dDate"] = Automation.GlUtils.Num2Farsi(row["dDate"].ToString());
			}
			dt.AcceptChanges();
			grdCartable.DataSource = dt;
			grdCartable.DataBind();

			Automation.GlUtils.SetGridIndex(ref grdCartable, Conversions.ToString(Session["MailCartableIndex"]));
			// This runs after DataBind because it styles the items that binding creates.
			grdCartable_Load();

			// For example, 10 rows with 3 marked ReadMess = true give "10 - 7": the total, then
			// the unread count.
			short ReadRecordCount = 0;
			int AllCount = 0;
			foreach (DataRow DR in dt.Rows)
			{
				if (!Information.IsDBNull(DR["ReadMess"]))
					if (Operators.ConditionalCompareObjectEqual(DR["ReadMess"], true, false))
						ReadRecordCount += 1;
				AllCount += 1;
			}
			txtCount.Text = AllCount.ToString() + " - " + (AllCount - ReadRecordCount).ToString();

			// With an empty list the action buttons are hidden, and this method never shows them
			// again.
			if (dt.Rows.Count == 0)
			{
				btnMatn.Visible = false;
				btnBayegani.Visible = false;
				btnSharhErja.Visible = false;
			}
			else
			{
				grdTitle.Visible = true;
			}
		}
		catch (Exception Exp)
		{
			Automation.GlUtils.ShowMsg(Master, "توجه", "خطا! نمایش پیغام‌ها انجام نشد", 350);
		}
	}

	private void grdCartable_PageIndexChanged(object source, GridPageChangedEventArgs e)
	{
		grdCartable.CurrentPageIndex = e.NewPageIndex;
		FillGrid(Conversions.ToString(ViewState["SortField"]));
	}

	/// <summary>
	/// ItemIndex -1 marks non-data items, which are ignored. Any command on a data row makes it the
	/// current selection.
	/// </summary>
	private void grdCartable_ItemCommand(object source, GridCommandEventArgs e)
	{
		if (e.Item != null && e.Item.ItemIndex != -1)
		{
			for (int i = 0; i <= grdCartable.Items.Count - 1; i++)
			{
				grdCartable.Items[i].BackColor = System.Drawing.Color.White;
			}
			grdCartable.Items[e.Item.ItemIndex].BackColor = Color.FromArgb(255, 255, 153);
			hdnGrdSelect.Value = "1";

			// Par[0] is passed through GlUtils.Cnv2Long as the message id to load.
			string[] Par = Strings.Split(grdCartable.MasterTableView.DataKeyValues[e.Item.ItemIndex]["gg"].ToString(), ";", -1, CompareMethod.Binary);
			ViewState["MailCartableIndex"] = e.Item.ItemIndex;
			Session["MailCartablePageIndex"] = grdCartable.CurrentPageIndex;

			using (SqlConnection Conn = new SqlConnection(UserSession.ConnStr))
			{
				Conn.Open();
				Automation.Msg tObj = new Automation.Msg(Automation.GlUtils.Cnv2Long(Par[0]), Conn, null, true);
				// The archive and attachment handlers read this object on later postbacks.
				UserSession.msgObj = tObj;
				// Messages already read skip SetVisited.
				if (!tObj.ReadMess)
					tObj.SetVisited(true, Conn);
				txtSharheErja.Value = tObj.msgSharhErja.Sharh;
				txtMatn.Text = tObj.Message;

				lstAttach.DataSource = tObj.MsgAttachedFiles.dtMsgAttachedFiles;
				lstAttach.DataTextField = "FileName";
				lstAttach.DataValueField = "AttachID";
				lstAttach.DataBind();
				if (tObj.MsgAttachedFiles.dtMsgAttachedFiles.Rows.Count > 0)
					btnShowAttach.Enabled = true;
			}

		} //if (e.item <> null) ...
	}

	/// <summary>
	/// Styles each bound row by its READMESS text. "True", after trimming and ignoring case, gives
	/// black cells and the open-mail icon; anything else gives the closed icon. The cast needs the
	/// first control of the visitedImg cell to be an ImageButton.
	/// </summary>
	private void grdCartable_Load()
	{
		short x;
		short cnt = (Int16)grdCartable.Items.Count;
		for (x = 0; x <= cnt - 1; x++)
		{
			if (string.Equals(Automation.TelerikUtil.GetGridItemText(grdCartable.Items[x], "READMESS").Trim(), "True", StringComparison.OrdinalIgnoreCase))
			{
                short i;
                for (i = 0; i <= grdCartable.Items[x].Cells.Count - 1; i++)
				{
				    grdCartable.Items[x].Cells[i].ForeColor = Color.Black;
				}
				ImageButton btnImage = (ImageButton)grdCartable.Items[x]["visitedImg"].Controls[0];
                btnImage.ImageUrl = "Images/mail-open.png";

			}
			else
			{
				ImageButton btnImage = (ImageButton)grdCartable.Items[x]["visitedImg"].Controls[0];
                btnImage.ImageUrl = "Images/mail.png";

			}
		}
	}

	private void grdCartable_SortCommand(object source, GridSortCommandEventArgs e)
	{
		// An expression that fails the check leaves the earlier sort in place, and the grid is
		// rebound with it.
		if (IsGridSortExpression(e.SortExpression))
			ViewState["SortField"] = e.SortExpression;
		FillGrid(Conversions.ToString(ViewState["SortField"]));
	}

	/// <summary>
	/// Accepts only the default expression or the SortExpression of a rendered column, compared
	/// exactly; null or empty returns false. This limits what FillGrid can put into ORDER BY.
	/// </summary>
	private bool IsGridSortExpression(string sortExpression)
	{
		if (string.IsNullOrEmpty(sortExpression))
			return false;
		if (string.Equals(sortExpression, "A.dDate+A.tTime", StringComparison.Ordinal))
			return true;
		foreach (GridColumn column in grdCartable.MasterTableView.RenderColumns)
		{
			if (!string.IsNullOrEmpty(column.SortExpression) && string.Equals(column.SortExpression, sortExpression, StringComparison.Ordinal))
				return true;
		}
		return false;
	}

	private void btnSendMsg_ServerClick(System.Object sender, System.EventArgs e)
	{
		// Opens SendMail.aspx in a modal window of 860 by 500 pixels.
		ClientScript.RegisterStartupScript(GetType(), "modal", Automation.GlUtils.GetWinModalScript("SendMail.aspx", "860px", "500px"), false);
	}

	private void btnBayegani_ServerClick(System.Object sender, System.EventArgs e)
	{
		if (ViewState["MailCartableIndex"] == null)
		{
			MyMsg = "موردی برای بایگانی وجود ندارد";
			Automation.GlUtils.ShowMsg(Master, "توجه", MyMsg, 350);
			return;
		}
		try
		{
			// The selection is cleared before archiving, so a second click without picking a new
			// row reports that there is nothing to archive, even when DoArchive fails.
			ViewState["MailCartableIndex"] = null;
			Automation.Msg tObj = UserSession.msgObj;
			using (SqlConnection Conn = new SqlConnection(UserSession.ConnStr))
			{
				Conn.Open();
				tObj.DoArchive(true, Conn);
				MyMsg = "پیغام مورد نظر بایگانی شد";
				// The refill lists only rows with Archive = 0.
				FillGrid(Conversions.ToString(ViewState["SortField"]));
			}
		}
		catch (Exception Exp)
		{
			MyMsg = "خطا! بایگانی نشد";
		}
		Automation.GlUtils.ShowMsg(Master, "توجه", MyMsg, 350);
	}

	private void btnMatn_ServerClick(System.Object sender, System.EventArgs e)
	{
		if (ViewState["MailCartableIndex"] == null)
		{
			MyMsg = "موردی برای بایگانی وجود ندارد";
			Automation.GlUtils.ShowMsg(Master, "توجه", MyMsg, 350);
			return;
		}
		// The stored row index is read against the grid's current DataKeyValues to rebuild the key
		// parts.
		string[] Par = Strings.Split(grdCartable.MasterTableView.DataKeyValues[Conversions.ToInteger(ViewState["MailCartableIndex"])]["gg"].ToString(), ";", -1, CompareMethod.Binary);

		// Nine parts send Par[4] to Par[8] and the current page index to OutputDocShow.aspx
		// through Session. Eight parts go to MsgInputDocView.aspx. Any other count shows pnlMatn
		// instead.
		if (Par.Length == 9)
		{
			Session["ReturnParam"] = Par[4] + ";" + Par[5] + ";" + Par[6] + ";" + Par[7] + ";" + Par[8] + ";MailCart.aspx;" + grdCartable.CurrentPageIndex.ToString();
			Session["CallerParam"] = Par[4] + ";" + Par[5] + ";" + Par[6] + ";MailCart.aspx;" + grdCartable.CurrentPageIndex.ToString();
			Session["CurrentDatabase"] = UserSession.DatabaseName;
			Response.Redirect("OutputDocShow.aspx");
		}
		else
		{
			if (Par.Length == 8)
			{
				Session["ReturnParam"] = Par[4] + ";" + Par[5] + ";" + Par[6] + ";MailCart.aspx;" + grdCartable.CurrentPageIndex.ToString();
				Session["CallerParam"] = Par[5] + ";" + Par[6] + ";" + Par[7] + ";MailCart.aspx;" + grdCartable.CurrentPageIndex.ToString();
				Session["CurrentDatabase"] = UserSession.DatabaseName;
				Response.Redirect("MsgInputDocView.aspx?ID=" + Par[4] + ";" + Par[5] + ";" + Par[6] + ";pMailCart.aspx?ID=" + PageParam);
			}
			else
            {
                ScriptManager.RegisterStartupScript(this, GetType(), "",Automation.GlUtils.GetDivReadyToShow("pnlMatn", 32, 124, true, ""), false);
    		}
		}
	}

	protected void btnShowAttach_Click(object sender, ImageClickEventArgs e)
	{
		// msgObj is the message last loaded by ItemCommand. The list values are its AttachID
		// values, so the filter searches the same attachment table.
		Automation.Msg tObj = UserSession.msgObj;

		if (lstAttach.SelectedValue == string.Empty)
			return;

		DataRow[] drs = tObj.MsgAttachedFiles.dtMsgAttachedFiles.Select(string.Format("AttachID = {0}", lstAttach.SelectedValue));
		byte[] fileImg;
		string fileName;
		fileName = drs[0]["FileName"].ToString();
		fileImg = (byte[])drs[0]["FileImage"];

		Automation.GlUtils.OpenFile(fileName, fileImg);
	}
}
