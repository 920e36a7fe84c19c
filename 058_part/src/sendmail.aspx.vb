Imports System.IO
Imports Pririnex.Utility.DateTimeSuit
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Math
Imports Telerik.Web.UI

Imports Automation
Imports Automation.CSCode
Imports Automation.GlUtils

Partial Class SendMail
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Lets a logged-in user write a message, attach files and send it to chosen users, with
    ''' everything saved in one database transaction. Page_Load checks the login and rebuilds the
    ''' recipient list from the hidden field lstKarbarViewState. On the first load it also puts a
    ''' new Msg in the session and fills the group dropdown. The attach and delete handlers keep
    ''' attachments as rows in that session Msg. Recipients are loaded from a group or the
    ''' "everybody" box and copied back to the hidden field after each change. Send saves one row
    ''' per recipient plus the attachments, then commits or rolls back.
    ''' </summary>
    Private MyTrans As SqlTransaction
    Public Row As DataRow

    Private MyMsg As String
    Private ErrMsg As String
    Private MyCode As String
    Private strSql As String

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        'CODEGEN: This call is required by the ASP.NET Web Form Designer.
        '
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Response.Redirect with True ends the request, so nothing below runs for a user without a
        ' code.
        If IsNothing(UserInfo.Code) Then
            Response.Redirect("plogin.aspx?ID=20", True)
        End If

        Response.Cache.SetCacheability(HttpCacheability.NoCache)

        '####################################  Page_Load  ##################################### 

        Try
            ' Runs on every request, before any click handler, so btnSend and the other handlers
            ' see the recipients picked on earlier postbacks.
            Call txtViewState2ListBox(lstKarbarViewState, lstKarbar)
            If Not IsPostBack Then
                RegLog("Entrance", Path.GetFileName(Request.Path), "", "", "", "", "")
                ' Attachments build up in this session object across postbacks, so they must be
                ' reset on the first visit.
                UserSession.msgObj = New Msg
                strSql = "select * from Grouping WHERE User_Code=" & Cnv2Int(UserInfo.Code).ToString & "order by Group_Name"
                Bind2DropDownList(Session("ConnStr"), DrpDnGrpErja, strSql, "Group_Name", "Group_Users", True)
            End If

        Catch ee As Exception
        End Try

    End Sub

    Private Sub btnAttach_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAttach.Click

        If FilePayvast.PostedFile.ContentLength > 0 Then 'is there a valid file
            Dim tmpFileName As String = Path.GetFileName(FilePayvast.PostedFile.FileName) 'file name to compare with lstattach to check duplicate
            ' Checks for duplicates by file name only, so a file with the same name from another
            ' folder is refused.
            If lstAttach.Items.FindByText(tmpFileName) Is Nothing Then
                With UserSession.msgObj
                    Dim tmpRow As DataRow = .MsgAttachedFiles.dtMsgAttachedFiles.NewRow
                    If .MsgAttachedFiles.dtMsgAttachedFiles.Rows.Count > 0 Then
                        ' The new ID is the table maximum plus one. For example, with IDs 1 and 3
                        ' present, MAX gives 3 and the new row gets 4.
                        tmpRow("AttachID") = CType(.MsgAttachedFiles.dtMsgAttachedFiles.Compute("MAX(AttachID)", ""), Long) + 1
                    Else
                        tmpRow("AttachID") = 1 'First file to be attached
                    End If

                    lstAttach.Items.Add(tmpFileName)
                    ' The list item's value holds the AttachID, so btnDel and btnShowAttach can
                    ' find the matching table row.
                    lstAttach.Items(lstAttach.Items.Count - 1).Value = tmpRow("AttachID").ToString

                    tmpRow("FileName") = Path.GetFileName(FilePayvast.PostedFile.FileName)

                    ' The buffer is sized to the whole stream length and filled by a single Read
                    ' call.
                    Dim img(CType(FilePayvast.PostedFile.InputStream.Length, Integer) - 1) As Byte
                    FilePayvast.PostedFile.InputStream.Read(img, 0, CType(FilePayvast.PostedFile.InputStream.Length, Integer))
                    tmpRow("FileImage") = img
                    tmpRow("Code") = Cnv2Int(UserInfo.Code)

                    .MsgAttachedFiles.dtMsgAttachedFiles.Rows.Add(tmpRow)

                    Call ShowMsg(Master, "توجه", "الحاق شد", 350)
                End With
            Else
                Call ShowMsg(Master, "توجه", "تکراری است", 350)
            End If
        End If
    End Sub

    Private Sub btnDel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDel.Click
        If lstAttach.SelectedIndex <> -1 Then
            With UserSession.msgObj.MsgAttachedFiles
                ' Removes the table rows with the selected AttachID, then the list item, so the
                ' table and the list stay in step.
                CSCode.DBManager.TableHandler.DeleteDatatableRowsByCondition(.dtMsgAttachedFiles, String.Format("AttachID = {0}", lstAttach.SelectedValue.ToString))
                lstAttach.Items.RemoveAt(lstAttach.SelectedIndex)
            End With
        End If
    End Sub


    Protected Sub btnShowAttach_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnShowAttach.Click
        ' SelectedValue is empty when no attachment is selected.
        If lstAttach.SelectedValue = String.Empty Then Return
        With UserSession.msgObj
            Dim ary() As DataRow = .MsgAttachedFiles.dtMsgAttachedFiles.Select(String.Format("AttachID = {0}", Cnv2Long(lstAttach.SelectedValue).ToString))
            Dim fileName As String = ary(0)("FileName")
            ' The file bytes go to the viewer page through the session, while the file name
            ' travels in its query string.
            UserSession.tmpObject = CType(ary(0)("FileImage"), Byte())

            ScriptManager.RegisterStartupScript(Me, GetType(Page), "", GetWinOpenScript("pFileViewer.aspx?ID=" & fileName, UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), False)

        End With
    End Sub

    Private Sub DrpDnGrpErja_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DrpDnGrpErja.SelectedIndexChanged
        Dim karbarRow As DataRow
        lstKarbar.Items.Clear()

        strSql = "SELECT FULL_NAME, CODE  FROM  j_Karbar j "

        ' Loads every user, then keeps only those that IsInGroup matches with the selected group
        ' value.
        For Each karbarRow In (CSCode.DBManager.TableHandler.GetDataTable(strSql, UserSession.ConnStr, 15)).Rows
            If IsInGroup(CType(karbarRow("CODE"), String), DrpDnGrpErja.SelectedValue) Then
                lstKarbar.Items.Add(karbarRow("FULL_NAME"))
                lstKarbar.Items(lstKarbar.Items.Count - 1).Value = CType(karbarRow("CODE"), String)
            End If
        Next
        ' Saves the list to the hidden field so Page_Load can rebuild it on the next postback.
        Call ListBox2lstboxVeiwState(lstKarbar, lstKarbarViewState)

    End Sub

    Private Sub btnSend_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnSend.Click
        Dim i As Integer
        If lstKarbar.Items.Count = 0 Then
            Call ShowMsg(Master, "توجه", "هیچ گیرنده ای انتخاب نشده است", 350)
            Exit Sub
        End If

        With UserSession.msgObj
            .Message = GetFilteredStr(txtMatn.Text)
            .Subject = GetFilteredStr(txtSubject.Text)
            .tTime = DateTimeUtil.GetTime
            Using connection As New SqlClient.SqlConnection(UserSession.ConnStr)
                Dim trans As SqlTransaction
                connection.Open()
                trans = connection.BeginTransaction()
                Try
                    ' The code is read inside the same transaction. For example, a current maximum
                    ' of 41 gives 42, and every recipient row shares that code.
                    .Code = Msg.GetMaxCode(connection, trans) + 1
                    For i = 0 To lstKarbar.Items.Count - 1

                        ' The same Msg object is reused for each recipient, with User_Code and the
                        ' sharh set before each Insert, so each recipient gets one row.
                        .User_Code = Cnv2Int(lstKarbar.Items(i).Value)
                        .msgSharhErja.BuildSharhErja(lstKarbar.Items(i).Text, Cnv2Int(lstKarbar.Items(i).Value), UserSession.msgObj)
                        .Insert(connection, trans)

                    Next
                    Dim attachRow As DataRow
                    ' Attachments are saved once per send, not once per recipient, and each is
                    ' tied to the session Msg.
                    For Each attachRow In .MsgAttachedFiles.dtMsgAttachedFiles.Rows
                        Dim attachFile As New Msg_AttachedFiles(UserSession.msgObj)
                        attachFile.FileName = attachRow("FileName").ToString
                        attachFile.FileImage = CType(attachRow("FileImage"), Byte())
                        attachFile.Insert(connection, trans)
                    Next

                    MyMsg = "ارسال پیام با موفقيت انجام شد"
                    ' Commits only after every insert succeeds. Any exception rolls back all of
                    ' them, and its text is shown to the user.
                    trans.Commit()
                Catch ee As Exception
                    MyMsg = "خطا !!! درثبت و ارسال اطلاعات" & ee.Message
                    trans.Rollback()
                End Try
            End Using
            Call ShowMsg(Master, "توجه", MyMsg, 350)
        End With
    End Sub

    Protected Sub chkEverybody_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkEverybody.CheckedChanged
        If chkEverybody.Checked Then
            ' Only users with Status = 0 are listed as recipients.
            strSql = "select FULL_NAME,Code from j_karbar  WHERE Status = 0"
            Bind2ListBox(Session("ConnStr"), lstKarbar, strSql, "FULL_NAME", "Code", False)
        Else
            lstKarbar.Items.Clear()
        End If
        Call ListBox2lstboxVeiwState(lstKarbar, lstKarbarViewState)
    End Sub

    Protected Sub btnClear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClear.Click
        txtMatn.Text = ""
        txtSubject.Text = ""
        txtTo.Text = ""
        lstAttach.Items.Clear()
        lstKarbar.Items.Clear()
        ' The hidden field must be cleared too, or Page_Load would bring the old recipients back
        ' on the next postback.
        lstKarbarViewState.Value = ""
        ' A new Msg also drops the attachment rows held in the session.
        UserSession.msgObj = New Msg
        DrpDnGrpErja.ClearSelection()
    End Sub


End Class
