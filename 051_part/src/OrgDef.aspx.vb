' Serves a web page for maintaining organization records. It lists organizations in a list box,
' loads the chosen one into text boxes, and saves, deletes or searches them. Page_Load first
' checks the signed-in user and a "D" permission letter, then fills the list on the first visit.
' Every save, delete or search rebinds the list through FillGrid, passing either the search text
' or an empty string. Saving inserts or updates depending on the converted value of the code box.
Imports System.Data.SqlClient
Imports Automation
Imports System.IO

Public Class OrgDef
    Inherits System.Web.UI.Page

    Dim MyConn As SqlConnection
    Dim ErrMsg, MyMsg, Password, strSql As String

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
        ' The True argument ends the response, so nothing below runs for a user without a code.
        If IsNothing(UserInfo.Code) Then
            Response.Redirect("plogin.aspx?ID=20", True)
        End If
        Response.Cache.SetCacheability(HttpCacheability.NoCache)

        'Check Permission
        If InStr(UserInfo.AccessLimit, "D") = 0 Then
            ' Reached when InStr finds no "D" anywhere in AccessLimit, for example "ABC" returns
            ' 0.
            Response.Redirect("pMainPanel.aspx?ID=2")
        End If

        Try
            ' The Finally block closes this connection even when logging or binding throws.
            MyConn = New SqlConnection(Session("ConnStr"))
            MyConn.Open()
            ' Logging the entrance and filling the list happen only on the first request, not on
            ' postbacks.
            If Not Page.IsPostBack Then
                GlUtils.RegLog("Entrance", Path.GetFileName(Request.Path), String.Empty, String.Empty, String.Empty, String.Empty, String.Empty)
                FillGrid("")
            End If
        Catch ex As Exception
            GlUtils.ShowMsg(Master, "توجه", "خطا در بارگذاري اطلاعات", 350)
        Finally
            If MyConn IsNot Nothing Then MyConn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The list shows the Sazman column, and each item's value is the code column, which the select
    ''' and delete handlers convert to an integer.
    ''' </summary>
    Private Sub FillGrid(ByVal OrgName As String)
        lstOrg.DataSource = OrgDefine.GetDataTable(OrgName)
        lstOrg.DataTextField = "Sazman"
        lstOrg.DataValueField = "code"
        lstOrg.DataBind()
    End Sub


    Private Sub lstOrg_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles lstOrg.SelectedIndexChanged
        ' The selected item's value is converted and passed to the constructor to load that record
        ' into the boxes.
        Dim OrgDefine As New OrgDefine(GlUtils.Cnv2Int(lstOrg.SelectedItem.Value))
        txtCode.Text = OrgDefine.Code
        txtName.Text = OrgDefine.Name
        txtAddress.Text = OrgDefine.Address
        txtTel.Text = OrgDefine.Tell
        txtFax.Text = OrgDefine.Fax
        txtEmail.Text = OrgDefine.Email
    End Sub

    Protected Sub btnDel_Click(sender As Object, e As EventArgs) Handles btnDel.Click

        ' A SelectedIndex of -1 means nothing is selected, so Delete is never called.
        If lstOrg.SelectedIndex = -1 Then
            GlUtils.ShowMsg(Master, "توجه", "موردي براي حذف انتخاب نشده", 350)
            Return
        End If

        Dim msg As String = OrgDefine.Delete(GlUtils.Cnv2Int(lstOrg.SelectedValue))
        ' An empty string from Delete is treated as success; any other text is shown as the
        ' message.
        If msg = String.Empty Then
            FillGrid(String.Empty)
            GlUtils.ShowMsg(Master, "توجه", "سازمان مورد نظر حذف شد", 350)
        Else
            GlUtils.ShowMsg(Master, "توجه", msg, 350)
        End If
    End Sub

    Protected Sub txtSearch_TextChanged(sender As Object, e As EventArgs) Handles txtSearch.TextChanged
        FillGrid(txtSearch.Text)
    End Sub

    Protected Sub btnSearch_Click(sender As Object, e As Web.UI.ImageClickEventArgs) Handles btnSearch.Click
        FillGrid(txtSearch.Text)
    End Sub

    Protected Sub btnTaeed_Click(sender As Object, e As EventArgs) Handles btnTaeed.Click
        Dim org As New OrgDefine
        org.Code = GlUtils.Cnv2Int(txtCode.Text)
        org.Name = Trim(txtName.Text)
        org.Address = txtAddress.Text
        org.Tell = txtTel.Text
        org.Fax = txtFax.Text
        org.Email = txtEmail.Text

        ' Using disposes the connection even if Insert or Update throws.
        Using cn As New SqlConnection(UserSession.ConnStr)
            cn.Open()
            ' A code of 0 is inserted as a new record, and any other value updates that record.
            If org.Code = 0 Then
                org.Insert(cn)
            Else
                org.Update(cn)
            End If
        End Using

        FillGrid(String.Empty)
        GlUtils.ShowMsg(Master, "توجه", "ثبت شد", 350)
    End Sub

    ''' <summary>
    ''' Copies the same six fields as lstOrg_SelectedIndexChanged, but from an object the caller
    ''' supplies.
    ''' </summary>
    Private Sub FillForm(OrgDef As OrgDefine)
        txtCode.Text = OrgDef.Code
        txtName.Text = OrgDef.Name
        txtAddress.Text = OrgDef.Address
        txtTel.Text = OrgDef.Tell
        txtFax.Text = OrgDef.Fax
        txtEmail.Text = OrgDef.Email
    End Sub
End Class
