' Lists downloadable files for the signed-in user. Page_Load redirects users without a code to
' login, then on first request logs the visit and calls FillGrid, which keeps only rows open to
' all or listing the user's code and binds them to the grid. Paging sets the new index and calls
' FillGrid again.
Imports Automation.CSCode.DBManager
Imports Automation.CSCode

Imports Telerik.Web.UI
Imports Automation
Imports System.Data.SqlClient
Imports System.IO


Partial Public Class DownLoad
    Inherits System.Web.UI.Page
    Dim MyConn As SqlClient.SqlConnection
    Dim strSql As String

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If IsNothing(UserInfo.Code) Then
            ' True ends the response, so no grid is built.
            Response.Redirect("plogin.aspx?ID=20", True)
        End If
        Try
            If Not IsPostBack Then
                GlUtils.RegLog("Entrance", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "")
                FillGrid()
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub

    Private Sub FillGrid()
        strSql = "SELECT  Title, ('Downloads/' + FileName ) as FN, FileName, UsersCode  " &
                "FROM  Downloads "

        Try
            Dim dt = New TableHandler(UserSession.ConnStr, "Download", strSql).Table
            Dim str() As String
            Dim n As Integer = 0
            For Each dr As DataRow In dt.Rows
                ' A UsersCode of -1 opens a file to every user.
                If Trim(dr("UsersCode").ToString()) <> "-1" Then
                    ' Spaces are stripped first, so "3, 7" gives {"3","7"}: user 7 keeps the row,
                    ' user 5 loses it.
                    str = Split(Replace(dr("UsersCode").ToString(), " ", ""), ",")
                    If Array.IndexOf(str, UserInfo.Code.ToString) = -1 Then
                        ' Delete only marks the row, keeping indexes aligned with n until
                        ' AcceptChanges removes the marked rows.
                        dt.Rows(n).Delete()
                    End If
                End If
                n += 1
            Next
            dt.AcceptChanges()

            grdCartable.DataSource = dt
            grdCartable.DataBind()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub grdCartable_PageIndexChanged(ByVal source As Object, ByVal e As Telerik.Web.UI.GridPageChangedEventArgs) Handles grdCartable.PageIndexChanged
        grdCartable.CurrentPageIndex = e.NewPageIndex
        FillGrid()
    End Sub

End Class
