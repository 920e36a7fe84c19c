Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports Automation
Imports Automation.CSCode.DBManager
Imports Automation.GlUtils
Imports System.Drawing

''' <summary>
''' Lists messages in a date range read from session, either those the logged-in user sent to a set
''' of users or those received from them, depending on Session("FromTo"). Page_Load sends users with
''' no user code to the login page. On the first request it logs the visit and fills the grid,
''' sorted by date and time. Clicking a row loads that message into the session, marks it read, and
''' shows its text and attachments. The attachment button later reads that same session object, so a
''' row must be clicked before an attachment can be opened.
''' </summary>
Public Class SearchMsgResult
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Private MyConn As SqlConnection
    Private MyTrans As SqlTransaction
    Private OutputShomSabt, OutputSabtDate As String
    Private strGirande, strGirandeRoo, strEmza As String
    Private MyCondition As String
    Private MyMsg As String
    Private ErrMsg As String
    Private strSql As String

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Redirect with True ends the response, so nothing below runs for users who are not logged
        ' in.
        If IsNothing(UserInfo.Code) Then
            Response.Redirect("plogin.aspx?ID=20", True)
        End If

        Response.Cache.SetCacheability(HttpCacheability.NoCache)
        Dim scr As ScriptManager = CType(Master.FindControl("RadScriptManager1"), ScriptManager)
        ' Makes clicks on btnShowAttach do a full postback instead of a partial update, so the
        ' file sent by btnShowAttach_Click can reach the browser.
        scr.RegisterPostBackControl(btnShowAttach)


        Try

            If Not IsPostBack Then

                RegLog("Entrance", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "")
                ' Clears any earlier selection, so btnMatn_Click reports that nothing is selected
                ' until a row is clicked.
                ViewState("MailCartableIndex") = Nothing


                ' Default sort of date followed by time, newest first because FillGrid adds DESC.
                ' IsGridSortField accepts this value by name.
                ViewState("SortField") = "A.dDate+A.tTime"
                FillGrid(ViewState("SortField"))

            End If

        Catch ex As Exception
            System.Diagnostics.Trace.TraceError(ex.ToString())
            ShowMsg(Me.Master, "توجه", "خطا در بارگذاری اطلاعات", 350)
        End Try


    End Sub

    Private Sub FillGrid(ByVal SortField As String)

        Dim dt As DataTable

        ' "To" means messages the current user sent, and B joins the receiver. Otherwise B joins
        ' the sender of messages the user received. Session("TUsers") is placed directly inside IN
        ' (...), so it must hold a comma-separated list of user codes.
        If Session("FromTo") = "To" Then
            grdCartable.GroupPanel.Text = "پيغامهاي فرستاده "
            grdCartable.Columns(0).HeaderText = "گيرنده پيغام"

            strSql = "SELECT A.SUBJECT,  A.dDate, A.tTime ,B.FULL_NAME AS NAME, (str(A.MsgID)) as gg , A.READMESS" _
                    + " FROM EmailBox A,J_KARBAR B WHERE (A.User_Code=B.CODE)" _
                    + " AND A.From_Code = " + UserInfo.Code.ToString _
                    + " AND   A.User_Code in (" + Session("TUsers") + ") "
        Else
            grdCartable.GroupPanel.Text = "پيغامهاي رسيده"
            grdCartable.Columns(0).HeaderText = "فرستنده پيغام"

            strSql = "SELECT A.SUBJECT,  A.dDate, A.tTime ,B.FULL_NAME AS NAME, (str(A.MsgID)) as gg , A.READMESS" _
                    + " FROM EmailBox as A  with (nolock),J_KARBAR as  B  WHERE (A.FROM_CODE=B.CODE)" _
                    + " AND  A.User_Code = " + UserInfo.Code.ToString _
                    + " AND A.From_Code in (" + Session("TUsers") + ") "
        End If


        ' Single quotes in the session dates are doubled, so they stay inside the SQL string
        ' literal.
        strSql &= " AND A.dDate>='" + Replace(CStr(Session("DateF")), "'", "''") _
                + "' AND A.dDate<='" + Replace(CStr(Session("DateTo")), "'", "''") + "'"
        ' SortField is added to the SQL as raw text. Callers pass only the default or a value that
        ' IsGridSortField accepts.
        strSql &= "  order by " & SortField & " DESC"
        dt = (New TableHandler(UserSession.ConnStr, "EmailBox", strSql)).Table

        ' Digits are converted after the query runs, so sorting has already been done on the
        ' stored values.
        For Each dr As DataRow In dt.Rows
            dr("tTime") = Num2Farsi(dr("tTime").ToString)
            dr("dDate") = Num2Farsi(dr("dDate").ToString)
        Next

        ' Marks the edited rows unchanged before binding.
        dt.AcceptChanges()
        grdCartable.DataSource = dt
        grdCartable.DataBind()
        ' Must run after DataBind, because it reads the cell text of the bound items.
        grdCartable_Load()
    End Sub

    Private Sub grdCartable_ItemCommand(ByVal source As System.Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles grdCartable.ItemCommand
        Dim I As Integer
        ' Header, footer and other non-data items have negative indexes, and there is no message
        ' for them.
        If e.Item.ItemIndex < 0 Then Exit Sub
        For I = 0 To grdCartable.Items.Count - 1
            grdCartable.Items(I).BackColor = Color.White
        Next

        ' Every row was reset to white above, so only the clicked row stays highlighted.
        grdCartable.Items(e.Item.ItemIndex).BackColor = Color.FromArgb(255, 255, 153)
        hdnGrdSelect.Value = "1"

        ' The gg key holds str(MsgID). Only the part before any ";" is used as the message id.
        Dim temp() As String = Split(grdCartable.MasterTableView.DataKeyValues(e.Item.ItemIndex)("gg").ToString, ";")

        ' btnMatn_Click checks this value to know that a row has been chosen.
        Me.ViewState("MailCartableIndex") = e.Item.ItemIndex
        Me.ViewState("MailCartablePageIndex") = grdCartable.CurrentPageIndex

        Using conn As New SqlConnection(UserSession.ConnStr)

            conn.Open()

            Dim objMsg As New Msg(Cnv2Long(temp(0)), conn, Nothing, True)
            ' Kept in the session because btnShowAttach_Click runs on a later request and needs
            ' the attachment table.
            UserSession.msgObj = objMsg
            ' Marks the message visited only when it is not already read, which avoids a write on
            ' every click.
            If Not objMsg.ReadMess Then
                objMsg.SetVisited(True, conn)
            End If
            txtSharheErja.Value = objMsg.msgSharhErja.Sharh
            txtMatn.Text = objMsg.Message


            lstAttach.DataSource = objMsg.MsgAttachedFiles.dtMsgAttachedFiles
            lstAttach.DataTextField = "FileName"
            lstAttach.DataValueField = "AttachID"
            lstAttach.DataBind()
            If objMsg.MsgAttachedFiles.dtMsgAttachedFiles.Rows.Count > 0 Then
                btnShowAttach.Enabled = True
            End If
        End Using

    End Sub

    Private Sub grdCartable_Load()
        Dim i As Int16
        For i = 0 To grdCartable.Items.Count - 1
            ' Column 6 holds the read flag. For example, "True" colors column 5 purple, and any
            ' other value colors it blue.
            If String.Equals(grdCartable.Items(i).Cells(6).Text.Trim(), "True", StringComparison.OrdinalIgnoreCase) Then
                grdCartable.Items(i).Cells(5).ForeColor = Color.Purple
            Else
                grdCartable.Items(i).Cells(5).ForeColor = Color.Blue
            End If
        Next
    End Sub
    Private Sub grdCartable_PageIndexChanged(ByVal source As Object, ByVal e As Telerik.Web.UI.GridPageChangedEventArgs) Handles grdCartable.PageIndexChanged
        grdCartable.CurrentPageIndex = e.NewPageIndex
        FillGrid(ViewState("SortField"))
    End Sub
    Private Sub grdCartable_SortCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridSortCommandEventArgs) Handles grdCartable.SortCommand
        If IsGridSortField(e.SortExpression) Then
            ViewState("SortField") = e.SortExpression
        End If
        FillGrid(ViewState("SortField"))
    End Sub

    ''' <summary>
    ''' Allows only the default expression or a grid column's own SortExpression, because the chosen
    ''' value goes into the SQL text.
    ''' </summary>
    Private Function IsGridSortField(ByVal sortField As String) As Boolean
        If String.IsNullOrEmpty(sortField) Then Return False
        If sortField = "A.dDate+A.tTime" Then Return True
        For Each col As Telerik.Web.UI.GridColumn In grdCartable.Columns
            If Not String.IsNullOrEmpty(col.SortExpression) AndAlso col.SortExpression = sortField Then
                Return True
            End If
        Next
        Return False
    End Function


    Protected Sub btnMatn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMatn.Click
        ' No row has been clicked since the page first loaded.
        If ViewState("MailCartableIndex") Is Nothing Then
            MyMsg = "موردی برای بایگانی وجود ندارد"
            ShowMsg(Me.Master, "توجه", MyMsg, 350)
            Exit Sub
        End If
        ' Sends a startup script that shows the message text panel.
        ScriptManager.RegisterStartupScript(Me, Me.GetType, "", GetDivReadyToShow("pnlMatn", 32, 124, True, ""), False)
    End Sub


    Protected Sub btnShowAttach_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnShowAttach.Click

        Dim objMsg As Msg = UserSession.msgObj
        ' Looks up the selected item's row by AttachID, and uses the first match for its file name
        ' and bytes.
        If lstAttach.SelectedValue <> String.Empty Then
            Dim drs() As DataRow
            drs = objMsg.MsgAttachedFiles.dtMsgAttachedFiles.Select(String.Format("AttachID = {0}", lstAttach.SelectedValue))

            Dim strFilePath As String = drs(0)("FileName").ToString
            Dim byteFile() As Byte = CType(drs(0)("FileImage"), Byte())

            GlUtils.OpenFile(strFilePath, byteFile)

        End If
    End Sub

 
End Class
