/*
 * Lets a user pull mail from the configured mailbox into the incoming-letter form. Only the first
 * request fetches: it builds Email_Receive from GlVariables, receives over POP3 or IMAP, adds each
 * fetched message to Received_ECE, and then binds the whole table, so earlier fetches stay listed
 * beside new ones. A pick reloads that one row by eID from the same database, leaves it in
 * session, and hands control back to the opening window.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using Automation;

/// <summary>
/// The ECE intake window of the incoming-letter form (pInputForm's btnReceiveECE): reads the
/// mailbox of the mail settings with Email_Receive (POP3 or IMAP, by GlVariables.Receive_Protocol),
/// keeps the letters in Received_ECE, lists them, and on a pick puts the row in
/// Session["LetterReseived_DataRow"] and posts pInputForm back with btnReceiveECE / true.
/// </summary>
public partial class ReceiveECE : System.Web.UI.Page
{
    protected global::System.Web.UI.WebControls.Label lblMsg;
    protected global::System.Web.UI.WebControls.ListBox lstReceived;
    protected global::System.Web.UI.WebControls.Button btnSelect;

    protected void Page_Load(object sender, EventArgs e)
    {
        if (UserInfo.Code == null) Response.Redirect("plogin.aspx?ID=20", true);
        Response.Cache.SetCacheability(HttpCacheability.NoCache);
        // A postback from btnSelect stops here, so the mailbox is not read and the messages are
        // not stored a second time.
        if (IsPostBack) return;
        Email_Receive mail = new Email_Receive
        {
            HostName = GlVariables.Receive_HostName, UserName = GlVariables.Receive_EmailAddress, Password = GlVariables.Receive_EmailPassword,
            Port = (ushort)GlVariables.Receive_Port, AuthenticationType = GlVariables.Receive_Authentication,
            InteractionType = GlVariables.Receive_InteractionType, AttachmentDirectory = UserInfo.TmpDirectory + "ReceiveECE\\"
        };
        try
        {
            if (GlVariables.Receive_Protocol == eProtocol.POP3)
            {
                mail.GetUnreadCnt_Pop3();
                lblMsg.Text = mail.retValue + " - ";
                mail.StartToReceive_Pop3(int.MaxValue);
            }
            else
                mail.StartToReceive_IMAP();
            lblMsg.Text += mail.retValue;
        }
        catch (Exception ex)
        {
            // A failed fetch puts only the exception text in the label; the code still goes on to
            // store and list.
            lblMsg.Text = ex.Message;
        }
        using (SqlConnection conn = new SqlConnection(UserSession.SecurityConnectionString))
        {
            conn.Open();
            // Each fetched row is inserted with eRegistred set to '0'. The values are passed as
            // parameters, not joined into the SQL.
            foreach (DataRow row in mail.ReseivedMessages.Rows)
            {
                SqlCommand cmd = new SqlCommand("INSERT INTO Received_ECE (eDate, eTime, eFrom_Name, eFrom_Add, eSubject, eText, eRegistred, eAttachFiles) VALUES (@eDate, @eTime, @eFrom_Name, @eFrom_Add, @eSubject, @eText, '0', @eAttachFiles)", conn);
                foreach (string column in new[] { "eDate", "eTime", "eFrom_Name", "eFrom_Add", "eSubject", "eText", "eAttachFiles" })
                    cmd.Parameters.AddWithValue("@" + column, row[column]);
                cmd.ExecuteNonQuery();
            }
        }
        // Titles read "date time - sender address - subject", and the list value is eID, which
        // btnSelect_Click looks up.
        lstReceived.DataSource = Automation.CSCode.DBManager.TableHandler.GetDataTable("SELECT eID, eDate + ' ' + eTime + ' - ' + eFrom_Add + ' - ' + eSubject AS Title FROM Received_ECE ORDER BY eID", UserSession.SecurityConnectionString);
        lstReceived.DataTextField = "Title";
        lstReceived.DataValueField = "eID";
        lstReceived.DataBind();
    }

    protected void btnSelect_Click(object sender, EventArgs e)
    {
        // With nothing selected the click does nothing.
        if (lstReceived.SelectedIndex < 0) return;
        SqlCommand cmd = new SqlCommand("SELECT * FROM Received_ECE WHERE eID = @eID", new SqlConnection(UserSession.SecurityConnectionString));
        cmd.Parameters.AddWithValue("@eID", GlUtils.Cnv2Int(lstReceived.SelectedValue));
        DataTable dt = new DataTable();
        // The adapter opens and closes the connection itself.
        new SqlDataAdapter(cmd).Fill(dt);
        Session["LetterReseived_DataRow"] = dt.Rows[0];
        // The row is already in session before the opener posts back as btnReceiveECE, so the
        // opening page can read it. This window then closes.
        ClientScript.RegisterStartupScript(GetType(), "pick", "window.opener.__doPostBack('btnReceiveECE', 'true'); window.close();", true);
    }
}
