' Lets a user view and edit a department hierarchy stored in the OrganizationTree table, where
' each row's NodePath encodes its place in the tree. Each request opens a connection in Page_Load
' and closes it in Page_Unload. On the first load the tree is built from all rows, and the toolbar
' buttons add, rename or recode, and delete nodes through parameterized helpers. Tree node
' ValuePaths are written back as NodePath, so the tree's value paths and the stored paths must
' agree for updates and deletes to match rows.
Imports Telerik.Web.UI
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Web.UI.HtmlControls
Imports Automation
Imports Automation.CSCode

Public Class TreeOrganization
    Inherits System.Web.UI.Page

    Protected WithEvents RadToolBar As Global.Telerik.Web.UI.RadToolBar
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtOnvan As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtCode As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TreeView1 As Global.System.Web.UI.WebControls.TreeView
    Protected WithEvents hdnShowMsg As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    ''' <summary>
    ''' Opened per request in Page_Load and closed in Page_Unload; every query on the page runs on
    ''' it.
    ''' </summary>
    Private MyConn As SqlConnection
    Private strSql As String
    ''' <summary>
    ''' Message passed to ShowMsg after a toolbar click; each request gets a new page instance, so
    ''' it is Nothing unless a branch sets it.
    ''' </summary>
    Dim MyMsg As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Response.Cache.SetCacheability(HttpCacheability.NoCache)
        Try
            MyConn = New SqlClient.SqlConnection("uid=<user>;pwd=<password>;Connection Timeout=15;Max Pool Size = 1000;Initial Catalog=" & " " & UserSession.DatabaseName & " ;Data Source=" & UserSession.DatabaseServerAdd)
            MyConn.Open()

            ' Cleared on every request so that the flag set for an empty title lasts only for the
            ' response that set it.
            hdnShowMsg.Value = ""
            ' Logging and the initial build happen only on the first request; on postbacks the
            ' TreeView keeps its nodes through view state.
            If IsPostBack = False Then
                RegLog("Entrance", Path.GetFileName(Request.Path), "", "", "", "", "")
                LoadTree()
            End If

        Catch ex As Exception

        End Try
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        If MyConn IsNot Nothing Then MyConn.Close()
    End Sub

    Protected Sub TreeView1_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView1.SelectedNodeChanged
        ' The department code is kept in the node's ToolTip and the name in its Text, as LoadTree
        ' sets them.
        txtCode.Text = TreeView1.SelectedNode.ToolTip
        txtOnvan.Text = TreeView1.SelectedNode.Text()
    End Sub
    Private Sub LoadTree()
        ' Ordering by NodePath puts each parent before its children, since a parent's path is a
        ' prefix of theirs, so FindNode can locate the parent when a child row arrives.
        strSql = "select * from  OrganizationTree order by NodePath"
        TreeView1.Nodes.Clear()

        ' The query runs once here, before the loop, so GetParentNodePath overwriting strSql
        ' inside the loop does not affect the rows being read.
        For Each dr As DataRow In DBManager.TableHandler.GetDataTable(strSql, MyConn, Nothing, 15).Rows
            ' A one-character path marks a root, whose Value is the whole path.
            If dr("NodePath").ToString.Length = 1 Then
                Dim Node = New TreeNode(CStr(dr("DepartmentName")))
                Node.Value = CStr(dr("NodePath"))
                Node.ToolTip = CStr(dr("DepartmentCode"))
                TreeView1.Nodes.Add(Node)
            Else
                Dim Node2 = New TreeNode(CStr(dr("DepartmentName")))
                ' Only the last character becomes the child's Value, so each path segment is taken
                ' to be one character; for example, path 0.3 gives Value 3 under the node found
                ' for path 0.
                Node2.Value = Right(CStr(dr("NodePath")), 1)
                Node2.ToolTip = CStr(dr("DepartmentCode"))
                ' If the parent path matches no node, FindNode returns Nothing and this Add
                ' throws, which stops the build with only the rows read so far.
                TreeView1.FindNode(GetParentNodePath(CStr(dr("NodePath")))).ChildNodes.Add(Node2)

            End If
        Next
        TreeView1.ExpandAll()
    End Sub
    Private Function CreateCommand(ByVal sql As String, ByVal ParamArray values() As String) As SqlCommand
        Dim cmd As New SqlCommand(sql, MyConn)
        cmd.CommandTimeout = 15
        For i As Integer = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, values(i))
        Next
        Return cmd
    End Function

    Private Sub RunNonQuery(ByVal sql As String, ByVal ParamArray values() As String)
        Using cmd As SqlCommand = CreateCommand(sql, values)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Returns Nothing when the query yields no rows.
    ''' </summary>
    Private Function RunScalar(ByVal sql As String, ByVal ParamArray values() As String) As Object
        Using cmd As SqlCommand = CreateCommand(sql, values)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Sub InsertNodeToDatabase(ByVal node As TreeNode)
        strSql = "INSERT INTO OrganizationTree (NodePath,DepartmentName) VALUES (@p0,@p1)"
        ' Stores the node's ValuePath as NodePath; DepartmentCode is not set here and is left for
        ' an edit.
        RunNonQuery(strSql, node.ValuePath, node.Text)
    End Sub

    Public Function GetParentNodePath(ByVal NodePath As String) As String

        ' A root's parent path is taken to be its own path.
        If NodePath.Length = 1 Then
            Return NodePath
        End If

        strSql = "select NodePath from  OrganizationTree where ltrim(rtrim(NodePath)) = @p0"

        ' Drops the last segment and its separator (two characters) and returns the stored form of
        ' that path, so 0.3.1 looks up 0.3; when no such row exists, RunScalar gives Nothing and
        ' ToString throws.
        Return RunScalar(strSql, Left(NodePath, NodePath.Length - 2)).ToString()
    End Function


    Protected Sub RadToolBar_ButtonClick(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadToolBarEventArgs) Handles RadToolBar.ButtonClick
        ' Buttons are told apart by their displayed text, so these literals must match the toolbar
        ' items.
        Select Case e.Item.Text
            Case "ذخیره"
                Try
                    If txtOnvan.Text.Trim <> "" Then
                        ' Only an empty tree gets a root, with Value 0; once any node exists, each
                        ' new node goes under the selected one.
                        If TreeView1.Nodes.Count = 0 Then
                            Dim Node = New TreeNode(txtOnvan.Text)
                            Node.Value = CStr(TreeView1.Nodes.Count)
                            TreeView1.Nodes.Add(Node)
                            TreeView1.Nodes(0).Selected = True
                            InsertNodeToDatabase(Node)
                        Else
                            ' For example, if the selected node's last child has Value 2, the new
                            ' node gets 3; if it has no children, the new node gets 0.
                            Dim Node = New TreeNode(txtOnvan.Text)
                            ' The new child's value is one past its last sibling's, and AddAt at
                            ' Count appends it last.
                            Node.Value = CStr(If(TreeView1.SelectedNode.ChildNodes.Count = 0, 0, CInt(TreeView1.SelectedNode.ChildNodes(TreeView1.SelectedNode.ChildNodes.Count - 1).Value) + 1))
                            TreeView1.SelectedNode.ChildNodes.AddAt(TreeView1.SelectedNode.ChildNodes.Count, Node)
                            InsertNodeToDatabase(Node)
                        End If
                    Else
                        ' Flags for the client that the title was missing.
                        hdnShowMsg.Value = "1"
                        MyMsg = "عنوان وارد نشده!"
                    End If
                Catch
                    ' No node selected, or the insert failed: the tree is read back so that it shows
                    ' only what the database holds.
                    MyMsg = "خطا !!! ......."
                    LoadTree()
                End Try

            Case "تغییر"
                Try
                    If txtOnvan.Text.Trim <> "" Then
                        strSql = "update OrganizationTree  set DepartmentName  = @p0  where NodePath = @p1"
                        ' The name and the code are written by separate statements; if the second
                        ' fails, the first stays applied and the tree is not reloaded.
                        RunNonQuery(strSql, txtOnvan.Text, TreeView1.SelectedNode.ValuePath)
                    End If

                    If txtCode.Text.Trim <> "" Then
                        strSql = "update OrganizationTree  set DepartmentCode  = @p0  where NodePath = @p1"
                        RunNonQuery(strSql, txtCode.Text, TreeView1.SelectedNode.ValuePath)
                    End If
                    LoadTree()
                Catch ex As Exception
                    MyMsg = "خطا !!! ......."
                End Try

            Case "حذف"
                Try
                    strSql = "select count(*) from OrganizationTree  where  NodePath like @p0"
                    ' A department counts as having sub-departments when a path under its own (its
                    ' own path plus ".") exists.
                    If Cnv2Int(RunScalar(strSql, TreeView1.SelectedNode.ValuePath.Trim & ".%")) = 0 Then
                        strSql = "delete  from OrganizationTree  where NodePath = @p0"
                        RunNonQuery(strSql, TreeView1.SelectedNode.ValuePath)
                        ' Rebuilding from the database removes the deleted node from the view.
                        LoadTree()
                        MyMsg = "حذف شد!"
                    Else
                        MyMsg = "ابتدا بایستی زیرشاخه ها خذف شود!"
                    End If

                Catch
                    MyMsg = "خطا !!! ......."
                End Try
        End Select
        ' Runs after every button, including successful saves and edits, where MyMsg is still
        ' Nothing.
        ShowMsg(Me.Master, "توجه", MyMsg, 350)
    End Sub

End Class
