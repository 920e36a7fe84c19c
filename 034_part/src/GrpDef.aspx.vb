Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports System.Data.SqlClient
Imports Automation
Imports Automation.GlUtils
Imports Automation.CSCode
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Telerik.Web.UI
Imports Automation.CSCode.DBManager

''' <summary>
''' Lets the logged-in user keep named groups of users and edit who belongs to each. On the first
''' request FillForm loads the user's groups and the list of all users, then shows the members of
''' the first group. Choosing another group reloads its members through FullMembers. Adding or
''' removing members changes lstMembers in place, joins the codes it now holds into a
''' comma-separated list, and has UpdateGroupUsers write that list to the group selected in lstGrps.
''' That selection must therefore match the members on screen. Saving a name either renames the
''' selected group or inserts a new one, and deleting removes a group by name; both then refresh
''' through FillForm.
''' </summary>
Public Class GrpDef
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' MyMsg holds the text passed to GlUtils.ShowMsg. Every method reuses strSql for the query it
    ''' is building, so its value only matters within one call.
    ''' </summary>
    Dim ErrMsg, MyMsg As String
    Dim strSql As String

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    'The following method is required by the Web Form Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Passing True to Redirect ends the request, so none of the code below runs for a user who
        ' has no code.
        If IsNothing(UserInfo.Code) Then Response.Redirect("plogin.aspx?ID=20", True)
        Response.Cache.SetCacheability(HttpCacheability.NoCache)
        ' Every request resets this flag; only the duplicate-name branch of btnSave sets it to 1.
        hdnShowMsg.Value = "0"
        Try
            ' Data loads only on the first request. On postbacks the lists keep their items, so
            ' the member edits below work on what the user saw.
            If Not Page.IsPostBack Then

                GlUtils.RegLog("Entrance", Path.GetFileName(Request.Path), "", "", "", "", "")
                FillForm()

            End If
        Catch ex As Exception
        End Try
    End Sub

#Region "Methods"
    Private Sub FillForm()

        ' Only the current user's groups are listed, ordered by name.
        strSql = "select * from Grouping   WHERE User_Code=" & UserInfo.Code.ToString & "order by Group_Name"
        Call GlUtils.Bind2ListBox(Session("ConnStr"), lstGrps, strSql, "Group_Name", "Group_Code", False)

        lstMembers.Items.Clear()
        ' If there is at least one group, the first is selected and its members are shown. If
        ' there are none, the members panel is hidden until btnSave shows it again.
        If lstGrps.Items.Count > 0 Then
            Call FullMembers(lstGrps.Items(0).Value)
            lstGrps.Items(0).Selected = True
        Else
            pnlUsers.Visible = False
        End If

        ' Every user is listed, not only the current user's, so any of them can be added to a
        ' group.
        strSql = "select Full_Name,Code from j_karbar  order by full_name"
        Call GlUtils.Bind2ListBox(Session("ConnStr"), lstKarbar, strSql, "full_name", "code", False)
    End Sub

    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        txtName.Text = ""
    End Sub

    Private Sub lstGrps_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstGrps.SelectedIndexChanged
        ' The name box takes the selected group's name. Saving it after a spacing-only edit then
        ' renames this group.
        txtName.Text = lstGrps.SelectedItem.Text
        Call FullMembers(lstGrps.SelectedValue)
    End Sub

    Private Sub FullMembers(ByVal GrpCode As Integer)
        Dim Members As String
        Dim row
        Using conn As New SqlClient.SqlConnection(UserSession.ConnStr)
            conn.Open()
            ' The member codes come back as one string. An empty string leaves the list cleared.
            ' Otherwise the string goes into an IN clause, so it must be a comma-separated code
            ' list such as "3,7". Each row becomes an item with Full_Name as its text and Code as
            ' its value.
            Members = Automation.Grouping.GetGrpUsers(Cnv2Int(UserInfo.Code), GrpCode, conn, Nothing, 15)
            Me.lstMembers.Items.Clear()
            If Not (Members = "") Then
                strSql = "SELECT Full_Name,Code FROM j_karbar WHERE Code in (" & Members & ")"
                For Each row In CSCode.DBManager.TableHandler.GetDataTable(strSql, conn, Nothing, 15).Rows
                    Me.lstMembers.Items.Add(row("Full_Name"))
                    Me.lstMembers.Items(Me.lstMembers.Items.Count - 1).Value = row("Code")
                Next
            End If
        End Using
    End Sub

    Private Sub btnSel_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSel.ServerClick
        For I = 0 To Me.lstKarbar.Items.Count - 1
            ' Only users that are selected and not already present by value are added, so choosing
            ' an existing member adds no duplicate.
            If Me.lstKarbar.Items(I).Selected AndAlso Me.lstMembers.Items.FindByValue(Me.lstKarbar.Items(I).Value) Is Nothing Then
                Me.lstMembers.Items.Add(Me.lstKarbar.Items(I).Text)
                Me.lstMembers.Items(Me.lstMembers.Items.Count - 1).Value = Me.lstKarbar.Items(I).Value
            End If
        Next
        ' The whole member list, not just the new users, is joined with no trailing comma: members
        ' 3 and 7 give "3,7". This list replaces the stored one.
        Dim TMem As String = ""
        For K = 0 To Me.lstMembers.Items.Count - 1
            TMem &= Me.lstMembers.Items(K).Value
            If K < Me.lstMembers.Items.Count - 1 Then
                TMem &= ","
            End If
        Next
        Try
            UpdateGroupUsers(TMem)
            ' The selection is cleared only if the update did not throw.
            Call Me.lstKarbar.ClearSelection()

        Catch ex As Exception
        End Try

    End Sub

    Private Sub btnDelMem_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelMem.ServerClick
        ' If nothing is selected, a message is shown and the stored list is left unchanged.
        If Me.lstMembers.SelectedIndex = -1 Then
            MyMsg = "موردي براي حذف انتخاب نشده"
            GlUtils.ShowMsg(Master, "توجه", MyMsg, 350)
            Exit Sub
        End If
        Dim I As Integer = 0
        ' The index advances only when an item is kept, because RemoveAt shifts later items down.
        ' For A, B, C with A and B selected, A goes at index 0, B moves to 0 and goes too, and C
        ' stays at 0.
        While I <= Me.lstMembers.Items.Count - 1
            If Me.lstMembers.Items(I).Selected Then
                Me.lstMembers.Items.RemoveAt(I)
            Else
                I += 1
            End If
        End While
        ' The remaining members are joined as in btnSel. Removing everyone stores an empty string.
        Dim TMem As String = ""
        For I = 0 To Me.lstMembers.Items.Count - 1
            TMem &= Me.lstMembers.Items(I).Value
            If I < Me.lstMembers.Items.Count - 1 Then
                TMem &= ","
            End If
        Next
        Try
            UpdateGroupUsers(TMem)

        Catch ex As Exception
        End Try
    End Sub

    Private Sub UpdateGroupUsers(ByVal TMem As String)
        ' The list overwrites Group_Users for the group selected in lstGrps, and only in the
        ' current user's rows. The list and the group code are passed as parameters.
        strSql = "update  Grouping  set Group_Users = @GroupUsers" & _
        " WHERE  User_Code=" & UserInfo.Code.ToString & " and Group_Code=@GroupCode"
        Using conn As New SqlConnection(Session("ConnStr"))
            conn.Open()
            Using cmd As New SqlCommand(strSql, conn)
                cmd.Parameters.AddWithValue("@GroupUsers", TMem)
                cmd.Parameters.AddWithValue("@GroupCode", Me.lstGrps.SelectedValue)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub


    Private Sub btnSave_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' The filtered name is written back to the box before any check.
        txtName.Text = GlUtils.GetFilteredStr(txtName.Text)
        If txtName.Text.Trim() = "" Then
            MyMsg = "نام گروه مشخص نشده "
            GlUtils.ShowMsg(Master, "توجه", MyMsg, 350)
            Exit Sub
        End If
        Dim oCn As New SqlClient.SqlConnection(Session("ConnStr"))
        Try
            Dim MaxTNo As Integer
            Dim Cnt As Integer
            oCn.Open()
            ' The duplicate count ignores all spaces, so "My Group" and "MyGroup" are treated as
            ' the same name for this user.
            strSql = "select count(*) from  Grouping WHERE ltrim(rtrim(replace(Group_Name,' ',''))) ='" & Replace(Trim(Replace(txtName.Text, " ", "")), "'", "''") & "' and User_Code = " & UserInfo.Code.ToString
            Cnt = GlUtils.Cnv2Int(GlUtils.ExecuteScalar(strSql, oCn, Nothing, 15))
            If Cnt > 0 Then
                ' A match is taken as a rename only when a group is selected and its name differs
                ' from the typed one but is equal once spaces are removed. Any other match is
                ' reported as a duplicate and nothing is saved.
                If Me.lstGrps.SelectedIndex = -1 OrElse Me.lstGrps.SelectedItem.Text = txtName.Text OrElse Me.lstGrps.SelectedItem.Text.Replace(" ", "") <> txtName.Text.Replace(" ", "") Then
                    hdnShowMsg.Value = "1"
                    MyMsg = "تکراري است "
                    oCn.Close()
                    GlUtils.ShowMsg(Master, "توجه", MyMsg, 350)
                    Exit Sub
                End If


                strSql = "update Grouping   set  Group_Name  = '" & Replace(txtName.Text, "'", "''") & "'" & _
                "   WHERE Group_Code='" & Replace(Trim(Me.lstGrps.SelectedValue), "'", "''") & "' and User_Code = " & UserInfo.Code.ToString
                GlUtils.ExecuteNonQuery(oCn, strSql, Nothing, 15)
            Else
                strSql = "select MAX(Group_Code) from  Grouping  WHERE User_Code=" & UserInfo.Code.ToString
                ' The new code is one more than the user's highest Group_Code: with codes 1, 2 and
                ' 5 the new group gets 6.
                MaxTNo = Cnv2Int(GlUtils.ExecuteScalar(strSql, oCn, Nothing, 15)) + 1
                strSql = "INSERT INTO Grouping (User_Code, Group_Code,Group_Name) VALUES (" & UserInfo.Code.ToString & "," & MaxTNo & ",'" & Replace(Trim(txtName.Text), "'", "''") & "')"
                GlUtils.ExecuteNonQuery(oCn, strSql, Nothing, 15)
            End If
            FillForm()
            If Me.lstGrps.Items.Count = 1 Then
                FullMembers(lstGrps.Items(0).Value)
            End If
            ' Shows the panel again in case FillForm hid it while the user had no groups.
            pnlUsers.Visible = True
            MyMsg = "ثبت شد"
            ShowMsg(Master, "توجه", MyMsg, 350)
        Catch ex As Exception
        Finally
            oCn.Close()
        End Try


    End Sub

    Private Sub btnDel_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDel.Click
        If Me.lstGrps.SelectedIndex = -1 Then
            MyMsg = "موردي براي حذف انتخاب نشده"
            GlUtils.ShowMsg(Master, "توجه", MyMsg, 350)
            Exit Sub
        End If
        ' The group is deleted by its name rather than its code, and only among the current user's
        ' rows.
        strSql = "DELETE Grouping WHERE Group_Name='" & Replace(lstGrps.SelectedItem.Text, "'", "''") & "' AND User_Code=" & UserInfo.Code.ToString
        Try
            GlUtils.ExecuteNonQuery(strSql, Session("ConnStr"))
            MyMsg = "خذف شد"
            FillForm()
            txtName.Text = ""
        Catch ex As Exception
            MyMsg = "خطا!"
        End Try
        ' A message is shown whether the delete succeeded or failed.
        GlUtils.ShowMsg(Master, "توجه", MyMsg, 350)
    End Sub
#End Region

End Class
