#Region " Imports "

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.IO

Imports Telerik.Web.UI
Imports Telerik.Web.UI.Calendar
Imports System.Data.SqlClient

Imports Automation.CSCode
Imports Automation
#End Region
Partial Public Class NotFinished
    Inherits System.Web.UI.Page

#Region " Controls "
    Protected WithEvents grdCartable As Global.Telerik.Web.UI.RadGrid
    Protected WithEvents hdnShowMsg As Global.System.Web.UI.HtmlControls.HtmlInputHidden
#End Region

#Region " local vars "
    Dim MyConn As SqlConnection
    Dim MyArr() As String, MyMsg, ErrMsg As String
    Dim strSql, MyParam As String

#End Region

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

#Region " Page Fundament "

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Response.Redirect with True ends the request here, so nothing below runs for a visitor
        ' without a user code.
        If IsNothing(UserInfo.Code) Then
            Response.Redirect("plogin.aspx?ID=20", True)
        End If

        Response.Cache.SetCacheability(System.Web.HttpCacheability.NoCache)

        If Not Page.IsPostBack Then
            ' The entrance is logged only on the first load, not on postbacks.
            GlUtils.RegLog("Entrance", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "")
        End If

        Try

            MyParam = Request("ID")
            ' When an ID arrives, the filter stored in session is "ESLAHI='1'" only for that exact
            ' value; any other value stores "TAMAM='0'". SabtShod is also cleared, so the message
            ' block below is skipped on that request.
            If MyParam <> Nothing Then
                Session("TamamEslahi") = IIf(MyParam = "ESLAHI='1'", "ESLAHI='1'", "TAMAM='0'")
                Session("SabtShod") = ""
            End If
            ' With no ID, MyParam is Nothing, so the second heading is shown even when the session
            ' filter is still the ESLAHI one.
            If MyParam = "ESLAHI='1'" Then
                grdCartable.GroupPanel.Text = "تایپ نامه های اصلاحی"
            Else
                grdCartable.GroupPanel.Text = "تایپ نامه های ناتمام"
            End If
            Session("TypeTitle") = grdCartable.GroupPanel.Text

            ' The message is shown once and then the flag is set to "0", so a later load does not
            ' repeat it.
            If (Session("SabtShod") = "1") Then
                Automation.GlUtils.ShowMsg(Master, "توجه", Session("MyMsg").ToString, 350)
                Session("SabtShod") = "0"
            End If
            ' The grid is rebuilt on every load, postbacks included.
            FillGrid()

            Session("NewNotFinishedEdited") = "NotFinished.aspx"
        Catch ex As Exception
            Automation.GlUtils.ShowMsg(Master, "توجه", "خطا در بارگذاری اطلاعات", 350)
        End Try
    End Sub
#End Region


    Private Sub FillGrid()

        ' Rows match the session filter and belong to the user as typist with EslahCode 0, or name
        ' the user in EslahCode. The dd column joins type_code;type_date;type_time into the key
        ' passed to the details page. Rows are sorted newest first by the date and time strings
        ' joined together.
        strSql = "select z.mozou,z.type_time,z.type_date,a.full_name,z.type_code,z.EslahCode,(str(z.type_code) + ';' + z.type_date + ';' + z.type_time) as dd" & _
  " from output z,j_karbar a where z.emza_code=a.code  and " + Session("TamamEslahi") + " and (((z.type_code=" + UserInfo.Code.ToString + ") and (z.EslahCode=0)) or " + _
  "(z.EslahCode = " + UserInfo.Code.ToString + "))" + _
  " ORDER By z.type_date+z.type_time Desc"
        Dim DBMan As New DBManager.TableHandler(UserSession.ConnStr, "pTimeCartable", strSql)
        Dim dt As DataTable = DBMan.Table

        ' Digits are converted after loading, and AcceptChanges then marks the edited rows as
        ' unchanged.
        For Each dr As DataRow In dt.Rows
            dr("type_time") = (GlUtils.Num2Farsi(dr("type_time").ToString))
            dr("type_Date") = (GlUtils.Num2Farsi(dr("type_Date").ToString))
        Next
        dt.AcceptChanges()
        Me.grdCartable.DataSource = dt
        Me.grdCartable.DataBind()
    End Sub

    Private Sub grdCartable_ItemCommand(ByVal source As Object, ByVal e As GridCommandEventArgs) Handles grdCartable.ItemCommand
        ' An ItemIndex of -1 excludes items that are not data rows.
        If Not e.Item Is Nothing And Not e.Item.ItemIndex = -1 Then
            Response.Redirect(String.Format("pDetailsOutPutCart.aspx?dd={0}", TelerikUtil.GetGridItemText(e.Item, "dd")))
        End If
    End Sub

    Protected Sub grdCartable_NeedDataSource(sender As Object, e As GridNeedDataSourceEventArgs) Handles grdCartable.NeedDataSource
        ' The grid asks for data again when it rebinds, and gets the same query.
        FillGrid()
    End Sub

End Class
