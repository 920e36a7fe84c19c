' Maintains the rows of table j_clasman, each a class code with a name, through a list box, two
' text boxes and Save and Delete buttons. Page_Load first checks the user's login and access, then
' fills the list on the first request only, and on every request writes j_clasman.GetMaxCode()
' into txtLastNo. Selecting an item copies its code and name into the text boxes. Save and Delete
' then write to the database by code and reload the list. The handlers share the page fields
' strSql and MyMsg.
Imports System.Data 'Advanced Data Access
Imports system
Imports System.Web.UI
Imports system.Web.UI.WebControls
Imports System.IO
Imports system.Reflection
Imports Telerik.Web.UI
Imports Automation
Imports Automation.GlUtils
Imports Automation.DbList
Imports System.Data.SqlClient

Partial Class ClassDef
    Inherits Page

    Dim ErrMsg As String
    Dim MyMsg As String
    Dim strSql As String
    Dim MyTrans As SqlTransaction

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If IsNothing(UserInfo.Code) Then
            Response.Redirect("plogin.aspx?ID=20", True)
        End If
        ' Only users whose AccessLimit contains the letter E may use the page; everyone else is
        ' sent to the main panel.
        If InStr(UserInfo.AccessLimit, "E") = 0 Then
            Response.Redirect("pMainPanel.aspx?ID=2")
        End If

        Response.Cache.SetCacheability(HttpCacheability.NoCache)
        Try
            If Not IsPostBack Then
                RegLog("Entrance", Path.GetFileName(Request.Path), "", "", "", "", "")
                FillForm()
            End If
            ' This runs on postbacks too, and Load comes before click events, so btnSave compares
            ' against the current maximum code.
            txtLastNo.Text = j_clasman.GetMaxCode()
        Catch ex As Exception
            ShowMsg(Master, "توجه", "خطا!", 350)
            Exit Sub
        End Try
    End Sub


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

    Private Sub FillForm()
        lstOrg.Items.Clear()
        ' Each item shows class_name as its text and keeps class_code as its value, which
        ' lstOrg_SelectedIndexChanged copies back into txtCode and txtName.
        For Each dr As DataRow In j_clasman.GetDataTable(UserSession.ConnStr).Rows
            lstOrg.Items.Add(dr("class_name"))
            lstOrg.Items(lstOrg.Items.Count - 1).Value = dr("class_code")
        Next
    End Sub

    Private Sub lstOrg_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstOrg.SelectedIndexChanged
        txtCode.Text = lstOrg.SelectedItem.Value
        txtName.Text = lstOrg.SelectedItem.Text
    End Sub

    Private Sub btnSave_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        txtCode.Text = GetFilteredStr((txtCode.Text))
        txtName.Text = GetFilteredStr((txtName.Text))
        If txtCode.Text.Trim = "" Then
            ShowMsg(Master, "توجه", "کد کلاسمان درج نشده", 350)
            Exit Sub
        End If
        ' The name is compared with all spaces removed on both sides, so "A B" typed against a
        ' stored "AB" counts as a match. Quotes are doubled, so O'Neil becomes O''Neil in the SQL
        ' literal.
        strSql = "select count(*) from  J_Clasman WHERE ltrim(rtrim(replace(CLASS_NAME,' ',''))) ='" & Replace(Trim(Replace(txtName.Text, " ", "")), "'", "''") & "' and CLASS_CODE='" & Replace(Trim(txtCode.Text), "'", "''") & "'"
        Dim Tmp As Integer = Cnv2Int(ExecuteScalar(strSql, Session("ConnStr")))
        ' A save is refused when the same code and name pair already exists, or when the code
        ' equals the value in txtLastNo.
        If Tmp > 0 Or (txtLastNo.Text = txtCode.Text) Then
            ShowMsg(Master, "توجه", "تکراری است", 350)
            Exit Sub
        End If

        strSql = "select count(*) from  J_Clasman WHERE CLASS_CODE='" & Replace(Trim(txtCode.Text), "'", "''") & "'"
        Tmp = Cnv2Int(ExecuteScalar(strSql, Session("ConnStr")))
        Dim Cn As New SqlConnection(Session("ConnStr"))
        Try
            Cn.Open()
            ' If no row has this code, a new row is inserted. Otherwise only the name of the
            ' existing row is updated, using the name untrimmed.
            If Tmp = 0 Then
                strSql = "INSERT INTO j_clasman (CLASS_CODE,CLASS_NAME) VALUES ('" & Replace(Trim(txtCode.Text), "'", "''") & "','" & Replace(Trim(txtName.Text), "'", "''") & "')"
                ExecuteNonQuery(Cn, strSql, MyTrans, 15)
            Else
                strSql = "update j_clasman   set  CLASS_NAME  = '" & Replace(txtName.Text, "'", "''") & "'   WHERE ltrim(rtrim(CLASS_CODE))='" & Replace(Trim(txtCode.Text), "'", "''") & "'"
                ExecuteNonQuery(Cn, strSql, MyTrans, 15)
            End If
            ' The list, the inputs and txtLastNo are refreshed only after a successful write; on
            ' failure MyMsg holds the error text instead.
            FillForm()
            txtCode.Text = ""
            txtName.Text = ""
            txtLastNo.Text = j_clasman.GetMaxCode()
            MyMsg = "ثبت شد"
        Catch ex As Exception
            MyMsg = "خطا!"
        Finally
            Cn.Close()
        End Try
        ShowMsg(Master, "توجه", MyMsg, 350)
    End Sub

    Private Sub btnDel_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDel.Click
        ' The selected index only decides whether a delete runs at all.
        If lstOrg.SelectedIndex = -1 Then
            MyMsg = "موردي براي حذف انتخاب نشده"
        Else
            Dim Cn As New SqlConnection(Session("ConnStr"))
            Try
                Cn.Open()
                ' The row removed is the one whose code is in txtCode, not necessarily the
                ' selected item's value.
                strSql = "DELETE j_clasman WHERE CLASS_CODE='" & Replace(Trim(txtCode.Text), "'", "''") & "'"
                ExecuteNonQuery(Cn, strSql, Nothing, 15)
                FillForm()
                txtCode.Text = ""
                txtName.Text = ""
                MyMsg = "حذف شد"
            Catch ex As Exception
                MyMsg = "خطا!"
            Finally
                Cn.Close()
            End Try
        End If
        ShowMsg(Master, "توجه", MyMsg, 350)
    End Sub
End Class
