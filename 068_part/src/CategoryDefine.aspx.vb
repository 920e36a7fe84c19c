' Maintains document categories and the users allowed to use each one, working over three list
' boxes: lstGrps holds categories, lstMembers holds the selected category's users and lstKarbar
' holds every user. Page_Load checks login and access, then on the first request binds the users
' and calls FillForm, which binds the categories and loads the first one's members through
' FullMembers. Each button handler then changes DocumentsCategory or DocumentsCategoryPermission,
' and most of them end by rebinding or editing the lists so the screen matches the tables. The
' class-level strSql, MyConn and MyTrans are reused by several handlers within one request.
Option Strict Off
Imports System.Web
Imports Automation.CSCode
Imports Automation.Code.DataBase
Imports Automation.Common

Public Class CategoryDefine : Inherits System.Web.UI.Page
    Dim ErrMsg, MyMsg, strSql As String
    Dim MyTrans As SqlClient.SqlTransaction
    Dim MyConn As SqlClient.SqlConnection


    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If IsNothing(UserInfo.Code) Then Response.Redirect("plogin.aspx?ID=20", True)
        ' Users whose AccessLimit string lacks the letter "S" are sent to the main panel instead
        ' of this page.
        If InStr(UserInfo.AccessLimit, "S") = 0 Then Response.Redirect("pMainPanel.aspx?ID=2")
        Response.Cache.SetCacheability(HttpCacheability.NoCache)
        hdnShowMsg.Value = "0"
        Try


            ' Lists are bound only on the first request, so postback handlers work with the items
            ' and selections the lists already hold.
            If Not IsPostBack() Then
                Automation.GlUtils.RegLog("Entrance", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "")
                strSql = "select full_name, Code from j_karbar  order by full_name"
                Automation.GlUtils.Bind2ListBox(Session("ConnStr"), lstKarbar, strSql, "full_name", "code", False)

                FillForm()
            End If
        Catch ex As Exception
            MyMsg = "خطا !!! ......."
            Automation.GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
        End Try
    End Sub

    ''' <summary>
    ''' Rebinds the categories by name and shows the members of the first one. With no categories
    ''' left, it hides pnlUsers so no members can be edited.
    ''' </summary>
    Private Sub FillForm()

        strSql = "select * from DocumentsCategory  order by CategoryName"
        Automation.GlUtils.Bind2ListBox(Session("ConnStr"), lstGrps, strSql, "CategoryName", "CategoryCode", False)

        lstMembers.Items.Clear()

        If lstGrps.Items.Count > 0 Then
            ' The first category is also selected, so later handlers that read
            ' lstGrps.SelectedItem act on the same category whose members are shown.
            FullMembers(lstGrps.Items(0).Value)
            lstGrps.Items(0).Selected = True
        Else
            pnlUsers.Visible = False
        End If

    End Sub
    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        txtName.Text = ""
    End Sub

    Private Sub lstGrps_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstGrps.SelectedIndexChanged
        ' Putting the selected name into txtName lets btnSave treat a respaced version of it as a
        ' rename rather than a new category.
        txtName.Text = lstGrps.SelectedItem.Text
        FullMembers(lstGrps.SelectedValue)
    End Sub

    ''' <summary>
    ''' trans may be Nothing for commands that run outside a transaction; every command gets a
    ''' 15-second timeout.
    ''' </summary>
    Private Shared Function CreateCommand(ByVal conn As SqlClient.SqlConnection, ByVal trans As SqlClient.SqlTransaction, ByVal sql As String) As SqlClient.SqlCommand
        Dim cmd As New SqlClient.SqlCommand(sql, conn, trans)
        cmd.CommandTimeout = 15
        Return cmd
    End Function

    ''' <summary>
    ''' Reads the user codes for one category and then fetches each user's full name with a separate
    ''' call per row. Each item shows the name and carries the user code as its value.
    ''' </summary>
    Private Sub FullMembers(ByVal GrpCode As String)
        Dim Row As DataRow
        Dim tblMembers As New DataTable
        strSql = "select UserCode from  DocumentsCategoryPermission WHERE  CategoryCode=@CategoryCode"
        lstMembers.Items.Clear()

        Using conn As New SqlClient.SqlConnection(UserSession.ConnStr)
            Using cmd As SqlClient.SqlCommand = CreateCommand(conn, Nothing, strSql)
                cmd.Parameters.AddWithValue("@CategoryCode", GrpCode)
                Using da As New SqlClient.SqlDataAdapter(cmd)
                    da.Fill(tblMembers)
                End Using
            End Using
        End Using

        For Each Row In tblMembers.Rows
            lstMembers.Items.Add(Automation.j_Karbar.GetUserFulName(CInt(Row("UserCode")), UserSession.ConnStr))
            ' Add(text) gives the item the name as its value too, so the value is overwritten here
            ' with the user code that the delete and insert handlers use.
            lstMembers.Items(lstMembers.Items.Count - 1).Value = CStr(Row("UserCode"))
        Next

    End Sub

    ''' <summary>
    ''' Merges the users selected in lstKarbar into lstMembers and then rewrites the category's
    ''' permission rows from the whole list. Example: members {3,5} plus selected {5,7} gives
    ''' {3,5,7}, so all rows are deleted and three are inserted, all inside one transaction.
    ''' </summary>
    Private Sub btnSel_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSel.ServerClick
        Dim x As Integer

        For x = 0 To lstKarbar.Items.Count - 1
            ' FindByValue skips users already listed, which keeps duplicate permission rows out of
            ' the insert loop below.
            If lstKarbar.Items(x).Selected AndAlso lstMembers.Items.FindByValue(lstKarbar.Items(x).Value) Is Nothing Then
                lstMembers.Items.Add(lstKarbar.Items(x).Text)
                lstMembers.Items(lstMembers.Items.Count - 1).Value = lstKarbar.Items(x).Value
            End If
        Next
        Dim MyConn As New SqlClient.SqlConnection(Session("ConnStr"))
        Try
            MyConn.Open()
            MyTrans = MyConn.BeginTransaction
            strSql = "DELETE DocumentsCategoryPermission WHERE CategoryCode = @CategoryCode"
            Using cmd As SqlClient.SqlCommand = CreateCommand(MyConn, MyTrans, strSql)
                cmd.Parameters.AddWithValue("@CategoryCode", lstGrps.SelectedItem.Value)
                cmd.ExecuteNonQuery()
            End Using

            ' Every member is inserted, not only the new ones, because the delete above removed
            ' all of the category's rows.
            For x = 0 To lstMembers.Items.Count - 1
                strSql = "INSERT INTO DocumentsCategoryPermission (UserCode, CategoryCode) VALUES (@UserCode,@CategoryCode)"
                Using cmd As SqlClient.SqlCommand = CreateCommand(MyConn, MyTrans, strSql)
                    cmd.Parameters.AddWithValue("@UserCode", lstMembers.Items(x).Value)
                    cmd.Parameters.AddWithValue("@CategoryCode", lstGrps.SelectedItem.Value)
                    cmd.ExecuteNonQuery()
                End Using
            Next
            MyTrans.Commit()
            ' The user selection is cleared only after a successful commit.
            lstKarbar.ClearSelection()

        Catch ex As Exception
            ' Rolling back leaves the permission table as it was before the click.
            If MyTrans IsNot Nothing Then MyTrans.Rollback()
        Finally
            MyConn.Close()
        End Try
    End Sub

    Private Sub btnDelMem_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelMem.ServerClick
        Dim x As Integer
        Dim strUserCode As String

        If lstMembers.SelectedIndex = -1 Then
            MyMsg = "موردي براي حذف انتخاب نشده"
            Automation.GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
            Exit Sub
        End If

        x = 0
        ' x advances only when nothing is removed, because RemoveAt shifts the next item into
        ' position x. Example: A(selected), B(selected), C gives remove A, remove B, then C sits
        ' at 0 and is kept.
        Do While x <= lstMembers.Items.Count - 1
            If lstMembers.Items(x).Selected Then
                strUserCode = lstMembers.Items(x).Value
                lstMembers.Items.RemoveAt(x)

                ' Each removed user gets its own delete on a new connection, with no shared
                ' transaction.
                strSql = "DELETE DocumentsCategoryPermission WHERE CategoryCode = @CategoryCode AND UserCode = @UserCode"
                Using conn As New SqlClient.SqlConnection(Session("ConnStr"))
                    conn.Open()
                    Using cmd As SqlClient.SqlCommand = CreateCommand(conn, Nothing, strSql)
                        cmd.Parameters.AddWithValue("@CategoryCode", lstGrps.SelectedItem.Value)
                        cmd.Parameters.AddWithValue("@UserCode", strUserCode)
                        cmd.ExecuteNonQuery()
                    End Using
                End Using

            Else
                x = x + 1
            End If
        Loop
    End Sub

    Private Sub btnSave_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim MySavedCode, intDupCount As Integer
        ' The filtered name is written back to txtName, so the checks and saves below use the
        ' filtered text.
        txtName.Text = Automation.GlUtils.GetFilteredStr(txtName.Text)
        If txtName.Text.Trim() = "" Then
            MyMsg = "نام دسته مشخص نشده "
            Automation.GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
            Exit Sub
        End If

        MyConn = New SqlClient.SqlConnection(Session("ConnStr"))
        Try
            MyConn.Open()
            ' The duplicate count compares names with every space removed, so "Tax Docs" and
            ' "TaxDocs" match; single quotes are doubled before the name goes into the string.
            strSql = "select count(*) from  DocumentsCategory WHERE ltrim(rtrim(replace(CategoryName,' ',''))) ='" & Trim(Replace(Replace(txtName.Text, " ", ""), "'", "''")) & "'"
            intDupCount = Automation.GlUtils.Cnv2Int(Automation.GlUtils.ExecuteScalar(strSql, MyConn, Nothing, 15))
            If intDupCount > 0 Then
                ' Only the selected category's own name, spaced differently, leads to a rename of
                ' the selected category. Any other match is reported as a duplicate.
                If lstGrps.SelectedIndex = -1 OrElse lstGrps.SelectedItem.Text = txtName.Text OrElse lstGrps.SelectedItem.Text.Replace(" ", "") <> txtName.Text.Replace(" ", "") Then

                    MyMsg = "تکراري است "
                    Automation.GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
                    MyConn.Close()
                    Exit Sub
                Else
                    strSql = "update DocumentsCategory   set  CategoryName  = @CategoryName   WHERE CategoryCode=@CategoryCode"
                    Using cmd As SqlClient.SqlCommand = CreateCommand(MyConn, Nothing, strSql)
                        cmd.Parameters.AddWithValue("@CategoryName", txtName.Text)
                        cmd.Parameters.AddWithValue("@CategoryCode", lstGrps.SelectedValue.Trim)
                        cmd.ExecuteNonQuery()
                    End Using
                End If
            Else
                strSql = "select MAX(CategoryCode) from  DocumentsCategory  "
                ' The new code is one above the highest existing one, for example 12 gives 13.
                MySavedCode = Automation.GlUtils.Cnv2Int(Automation.GlUtils.ExecuteScalar(strSql, MyConn, Nothing, 15)) + 1
                strSql = "INSERT INTO DocumentsCategory (CategoryCode,CategoryName) VALUES (" & Convert.ToString(MySavedCode) &
                ",'" & Replace(txtName.Text.Trim(), "'", "''") & "')"
                ' The insert stores the trimmed name, while the rename above stores txtName.Text
                ' as entered.
                Automation.GlUtils.ExecuteNonQuery(MyConn, strSql, Nothing, 15)
            End If

            ' FillForm selects the first category afterwards, so the renamed or new category is
            ' not kept as the selection.
            FillForm()
            If lstGrps.Items.Count = 1 Then FullMembers(lstGrps.Items(0).Value)
            ' The panel is shown again because FillForm may have hidden it on an earlier request
            ' when no categories existed.
            pnlUsers.Visible = True
            MyMsg = "ثبت شد"
            Automation.GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
        Catch ex As Exception
            MyMsg = "خطا !!! ......."
            Automation.GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
        Finally
            MyConn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected category and its permission rows only when DocumentsCategoryInfo has no
    ''' rows for it. Otherwise it only reports that data is already stored in the category.
    ''' </summary>
    Private Sub btnDel_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDel.Click
        Dim intRes As Integer

        If lstGrps.SelectedIndex = -1 Then

            MyMsg = "موردي براي حذف انتخاب نشده"
            Automation.GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
            Exit Sub
        End If

        Using conn As New SqlClient.SqlConnection(CStr(Session("ConnStr")))
            conn.Open()
            Using cmd As SqlClient.SqlCommand = CreateCommand(conn, Nothing, "SELECT COUNT(*) from DocumentsCategoryInfo WHERE CategoryCode=@CategoryCode")
                cmd.Parameters.AddWithValue("@CategoryCode", lstGrps.SelectedItem.Value)
                intRes = Automation.GlUtils.Cnv2Int(cmd.ExecuteScalar())
            End Using
        End Using
        If intRes = 0 Then
            Try
                MyConn = New SqlClient.SqlConnection(Session("ConnStr"))
                MyConn.Open()
                ' The three deletes share one transaction, so a failure in any of them rolls back
                ' the others.
                MyTrans = MyConn.BeginTransaction


                strSql = "DELETE DocumentsCategory WHERE CategoryCode=@CategoryCode"
                Using cmd As SqlClient.SqlCommand = CreateCommand(MyConn, MyTrans, strSql)
                    cmd.Parameters.AddWithValue("@CategoryCode", lstGrps.SelectedItem.Value)
                    cmd.ExecuteNonQuery()
                End Using

                strSql = "DELETE DocumentsCategoryPermission WHERE CategoryCode=@CategoryCode"
                Using cmd As SqlClient.SqlCommand = CreateCommand(MyConn, MyTrans, strSql)
                    cmd.Parameters.AddWithValue("@CategoryCode", lstGrps.SelectedItem.Value)
                    cmd.ExecuteNonQuery()
                End Using

                strSql = "DELETE DocumentsCategoryInfo WHERE CategoryCode=@CategoryCode"
                Using cmd As SqlClient.SqlCommand = CreateCommand(MyConn, MyTrans, strSql)
                    cmd.Parameters.AddWithValue("@CategoryCode", lstGrps.SelectedItem.Value)
                    cmd.ExecuteNonQuery()
                End Using

                ' The message is set before the commit; if the commit throws, the catch replaces
                ' it with the error message.
                MyMsg = "خذف شد"
                MyTrans.Commit()
                MyConn.Close()

                txtName.Text = ""
                FillForm()

            Catch ex As Exception
                If MyTrans IsNot Nothing Then MyTrans.Rollback()
                MyMsg = "خطا!"
            Finally
                MyConn.Close()
            End Try
        Else
            MyMsg = "در این دسته، قبلا اطلاعات ثبت شده!"
        End If
        ' One ShowMsg call reports whichever of the three outcomes set MyMsg.
        Automation.GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)

    End Sub

End Class
