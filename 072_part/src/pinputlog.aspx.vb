' A Web Forms page that lets through only signed-in users whose session Karbar code is 0, then
' shows a list in a Telerik grid. FillGrid passes the txtShomSabt text and 15 to
' Input_SharhErja.GetDataTable, rewrites each row's dDate with Num2Farsi and binds the table. Page
' load, grid paging and the btnViewed click all rebind through FillGrid, so every request gets a
' freshly fetched table.
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.Security
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports Telerik.Web.UI
Imports Microsoft.VisualBasic
Imports Automation

Public Class pInputLog
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents txtShomSabt As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnViewed As Telerik.Web.UI.RadButton
    Protected WithEvents grdTitle As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents grdCartable As Telerik.Web.UI.RadGrid
    Protected WithEvents hdnShowMsg As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Hidden1 As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnGrdSelect As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnMatnFound As System.Web.UI.HtmlControls.HtmlInputHidden

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
    Dim MyTrans As SqlTransaction
    Dim MyMsg As String, ErrMsg As String
    Dim MyCode, ShakhCode As String, strSql As String
    Protected WithEvents Panel2 As System.Web.UI.WebControls.Panel

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Passing True ends the response, so a request with no user code stops here.
        If IsNothing(UserInfo.Code) Then Response.Redirect("plogin.aspx?ID=20", True)
        ' Any Karbar code other than 0 is sent to the main panel instead of this list.
        If CType(UserSession.Karbar, Automation.j_Karbar).Code <> 0 Then Response.Redirect("pMainPanel.aspx?ID=2")
        ' No caching, so going back in the browser asks the server for the list again.
        Response.Cache.SetCacheability(HttpCacheability.NoCache)
        Try
            FillGrid()
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError("pInputLog.FillGrid: " & ex.ToString())
        End Try
    End Sub
    Private Sub FillGrid()
        Dim dtb As DataTable = Automation.Input_SharhErja.GetDataTable(txtShomSabt.Text, 15)
        Dim drw As DataRow
        For Each drw In dtb.Rows
            ' The date is replaced in place by the Num2Farsi result of its string form before
            ' binding.
            drw.Item("dDate") = Automation.GlUtils.Num2Farsi(drw.Item("dDate").ToString)
        Next
        ' Accepting the edits leaves the rewritten dates as the rows' current values with nothing
        ' pending.
        dtb.AcceptChanges()

        grdCartable.DataSource = dtb
        grdCartable.DataBind()
    End Sub

    Private Sub grdCartable_ItemCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles grdCartable.ItemCommand
    End Sub


    Private Sub grdCartable_PageIndexChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridPageChangedEventArgs) Handles grdCartable.PageIndexChanged
        ' The new page index is set before FillGrid rebinds, so the grid shows the requested page.
        grdCartable.CurrentPageIndex = e.NewPageIndex
        FillGrid()
    End Sub

    Protected Sub btnViewed_Click(sender As Object, e As EventArgs) Handles btnViewed.Click
        FillGrid()
    End Sub
End Class
