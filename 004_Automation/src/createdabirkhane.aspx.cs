/*
 * Serves a password-protected setup page: Page_Load prepares first-visit state (log entry, session
 * message, registration check, current Farsi date and working year), and btnOk_Click1 uses the
 * current year from that state. When the typed password matches the CreateDabirkhanePassword app
 * setting, it calls Dabirkhaneha.CreateDabirkhane, transfers data and runs both database repair
 * routines. The outcome is reported in lblMessage.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using Pririnex;
using Pririnex.Utility.DateTimeSuit;
using Pririnex.Utility;

namespace Automation
{
	public partial class CreateDabirkhane : System.Web.UI.Page
	{
		/// <summary>
		/// Re-types Context.Profile as DefaultProfile; the cast throws if the profile is of another
		/// type.
		/// </summary>
		protected new System.Web.Profile.DefaultProfile Profile
		{
			get
			{
				return (System.Web.Profile.DefaultProfile)Context.Profile;
			}
		}
		protected new ASP.global_asax ApplicationInstance
		{
			get
			{
				return (ASP.global_asax)Context.ApplicationInstance;
			}
		}
		
		//*******  Events  *******
		//------------------------
		
		protected void Page_Load(object sender, System.EventArgs e)
		{
			
			// This check runs on every request, postbacks included, so the button stays disabled
			// for as long as UserInfo.Code is set.
			if (UserInfo.Code != null)
			{
				// در صورت ورود همزمان با کاربر دیگر اجازه ورود ندارد
				lblMessage.Text = "امکان ورود همزمان وجود ندارد";
				btnOk.Enabled = false;
			}
			if (!IsPostBack)
			{
				GlUtils.RegLog("Entrance", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "");
				
				//-- Focus on inputText
				txtPassword.Focus();
				
				//-- Init Session
				Session["MyMsg"] = string.Empty;
				
				//-- Check for application registration
				if (Application["Registred"] == null)
				{
					// Redirect ends the request here, so the date setup below only runs for a
					// registered application.
					Response.Redirect("pSetAppLock.aspx");
				}
				
				try
				{
					//-- Init parameters
					UserSession.FCurrentDate = DateTimeUtil.GetCurrentFarsiDate();
				}
				catch (Exception)
				{
					// A failure to read the current Farsi date is reported as a bad database
					// server address.
					Response.Redirect("Messages.aspx?ID=plogin.aspx;Invalid DatabaseServerAddress");
				}
				// The working year starts out equal to the current year on first load.
				UserSession.WorkingYear = UserSession.CurrentYear;
			}
		}
		
		protected void btnOk_Click1(object sender, System.EventArgs e)
		{
			// The trimmed input is compared with the setting; if the key is missing the setting is
			// null and no input can match.
			if (txtPassword.Text.Trim() == System.Configuration.ConfigurationManager.AppSettings["CreateDabirkhanePassword"])
			{
				lblMessage0.Visible = true;
				GlVariables.SetGlobalVariables();
				UserInfo.TmpDirectory = GlVariables.ServerTmpPath;
				try
				{
					// Any exception in these steps skips the rest, and its message replaces the
					// text in lblMessage.
					Dabirkhaneha.CreateDabirkhane(GlUtils.Cnv2Int(UserSession.CurrentYear));
					GlUtils.TransferData();
					UserInfo.TmpDirectory = GlVariables.ServerTmpPath;
					RepairDatabase.RepairDB();
					RepairDatabase.RepairDB_CurrentYear();
					
					string ErrorList = string.Empty;
					foreach (DataRow Rw in Dabirkhaneha.GetDataTable_ByYear(UserSession.CurrentYear).Rows)
					{
						string ConnStr = string.Format("uid=<db-user>;pwd=<db-password>;Connection Timeout=15;Max Pool Size = 2000;Initial Catalog= {0};Data Source={1}", Rw["DatabaseName"].ToString(), UserSession.DatabaseServerAdd);
						if (CSCode.DBManager.TableHandler.DB_IfExist(Rw["DatabaseName"].ToString()))
						{
						}
					}
					
					lblMessage.Text = "کلیه دبیرخانه ها ایجاد شد";
				}
				catch (Exception exp)
				{
					lblMessage.Text = exp.Message;
				}
			}
			else
			{
				lblMessage.Text = " رمز اشتباه وارد شده است.";
			}
		}
		
		//*******  Operational Functions  *******
		//----------------------------------------
		private void ChangeToZip(string ConnStr)
		{
			// The using block disposes the connection whether the transaction commits or rolls
			// back.
			using (SqlConnection sqlcon = new SqlConnection(ConnStr))
			{
				sqlcon.Open();
				
				SqlTransaction Transaction = sqlcon.BeginTransaction();
				try
				{
					//-- Commit
					Transaction.Commit();
				}
				catch (Exception exp)
				{
					Transaction.Rollback();
					lblMessage.Text = "تبدیل فایلها انجام نشد" + exp.Message;
				}
			}
		}
		
	}
}
