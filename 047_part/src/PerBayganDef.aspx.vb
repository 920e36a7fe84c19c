Imports Automation
Imports Automation.CSCode
Imports Automation.GlUtils
Imports Automation.HelpManager
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.IO
Imports System.Data
Imports System.Web.UI.WebControls

Partial Public Class PerBayganDef
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared page fields: each handler sets strSql before using it, and MyMsg holds the text
    ''' passed to ShowMsg.
    ''' </summary>
    Dim ErrMsg, MyMsg, strSql As String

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
        ' Requests without a user code are sent to the login page, and the True argument ends the
        ' response, so nothing below runs for them.
        If IsNothing(UserInfo.Code) Then Response.Redirect("plogin.aspx?ID=20", True)
        Response.Cache.SetCacheability(HttpCacheability.NoCache)
        hdnShowMsg.Value = ""

        Try
            ' Logging the entry and the first list load happen only on the first request. On
            ' postbacks the list keeps its items between requests, and the save and delete
            ' handlers reload it themselves after a change.
            If Not IsPostBack Then
                RegLog("Entrance", IO.Path.GetFileName(Request.Path), "", "", "", "", "")

                FillGrid()
            End If

        Catch ex As Exception
            MyMsg = "خطا!"
            ShowMsg(Master, "توجه", MyMsg, 350)
        End Try
    End Sub


    Private Sub FillGrid()
        ' FillGrid rebuilds lstOrg from the current user's TypeOfBaygani rows. Each item shows
        ' dscr as its text and carries code as its value, and edit and delete use that value to
        ' target a single row.
        strSql = "SELECT * FROM TypeOfBaygani" & " WHERE CODEUSER=" & UserInfo.Code.ToString
        Me.lstOrg.Items.Clear()
        Dim dtr As DataRow
        For Each dtr In DBManager.TableHandler.GetDataTable(strSql, UserSession.ConnStr, 15).Rows
            Me.lstOrg.Items.Add(dtr("dscr"))
            Me.lstOrg.Items(Me.lstOrg.Items.Count - 1).Value = CStr(dtr("code"))
        Next
    End Sub

    Private Sub lstOrg_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstOrg.SelectedIndexChanged
        ' Copies the selected item's text into the edit box, so a Save that follows updates that
        ' row rather than inserting a new one.
        Me.txtName.Text = Me.lstOrg.SelectedItem.Text
    End Sub

    Private Sub btnSave_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click

        Dim cN As New SqlConnection(Session("ConnStr"))
        Try
            cN.Open()
            ' Removes all spaces from both the stored and the typed name before comparing, so "a
            ' b" and "ab" count as the same name. Single quotes are doubled to keep the SQL
            ' literal intact.
            strSql = "select count(*) from  TypeOfBaygani WHERE " _
          & "ltrim(rtrim(replace(DSCR,' ','')))" _
          & " ='" & Replace(Trim(Replace(txtName.Text, " ", "")), "'", "''") _
          & "' And  CodeUser = " & UserInfo.Code.ToString()

            Dim DupCount As Integer = GlUtils.Cnv2Int(GlUtils.ExecuteScalar(strSql, cN, Nothing, 15))
            If (DupCount > 0) Then
                MyMsg = "تکراری است "
                ShowMsg(Master, "توجه", MyMsg, 350)
                Exit Sub
            End If

            ' Save inserts when no list item is selected and edits otherwise; btnNew clears the
            ' selection, which forces an insert.
            Dim bSelection As Boolean
            Dim i As Integer
            For i = 0 To Me.lstOrg.Items.Count - 1
                If Me.lstOrg.Items(i).Selected Then
                    bSelection = True
                    Exit For
                End If
            Next i

            If Not bSelection Then 'insert
                Me.lstOrg.Items.Clear()

                ' The new code is the user's highest code plus one: codes 1, 2 and 5 give 6, and a
                ' user with no rows gets 1. UPDLOCK and HOLDLOCK hold the scanned rows for the
                ' statement.
                strSql = "INSERT INTO TypeOfBaygani (CODEUSER,CODE,DSCR) SELECT " & UserInfo.Code.ToString & ",ISNULL(MAX(CODE),0)+1,'" & Replace(Trim(txtName.Text), "'", "''") & "' FROM TypeOfBaygani WITH (UPDLOCK, HOLDLOCK) WHERE CODEUSER=" & UserInfo.Code.ToString

                GlUtils.ExecuteNonQuery(cN, strSql, Nothing, 15)
            Else 'EDIT
                ' Edit keeps the code and replaces only the description of the selected row,
                ' limited to the current user.
                strSql = "update TypeOfBaygani set  DSCR  = '" & Replace(txtName.Text, "'", "''") & "'" & "   WHERE CODE=" & lstOrg.SelectedItem.Value & " AND CODEUSER=" & UserInfo.Code.ToString
                GlUtils.ExecuteNonQuery(cN, strSql, Nothing, 15)
            End If
            MyMsg = "ثبت شد"
            FillGrid()
            ShowMsg(Master, "توجه", MyMsg, 350)

        Catch ex As Exception
            MyMsg = "خطا! ثبت نشد"
            ShowMsg(Master, "توجه", MyMsg, 350)
            FillGrid()
        Finally
            ' Runs on success, on failure, and when the duplicate check leaves through Exit Sub
            ' inside the Try, so the connection is closed in every case.
            cN.Close()
        End Try
    End Sub

    Private Sub btnDel_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDel.Click
        If lstOrg.SelectedIndex = -1 Then
            MyMsg = "موردي براي حذف انتخاب نشده"
            GlUtils.ShowMsg(Master, "توجه", MyMsg, 350)
            Exit Sub
        End If

        Try
            ' A type still referenced in MYBAY through SHAKH_COD for this user is kept, and the
            ' delete is refused.
            strSql = "select count(*) FROM MYBAY WHERE   User_Code= " & UserInfo.Code.ToString() & " AND  SHAKH_COD = " & Me.lstOrg.SelectedItem.Value

            Dim DocCount As Integer = GlUtils.Cnv2Int(GlUtils.ExecuteScalar(strSql, Session("ConnStr")))
            If (DocCount > 0) Then
                MyMsg = "در این شاخه قبلا اسنادی ذخیره شده!!"
                GlUtils.ShowMsg(Master, "توجه", MyMsg, 350)
                Exit Sub
            End If


            strSql = "DELETE TypeOfBaygani WHERE CODE=" & lstOrg.SelectedItem.Value & " AND CODEUSER=" & UserInfo.Code.ToString
            ExecuteNonQuery(strSql, Session("ConnStr"))

            ' Reloading the list removes the deleted item, and clearing the box stops a later Save
            ' from reusing its text.
            FillGrid()
            Me.txtName.Text = ""
            MyMsg = "حذف شد"
            GlUtils.ShowMsg(Master, "توجه", MyMsg, 350)
        Catch ex As Exception
            MyMsg = "خطا! حذف نشد"
            GlUtils.ShowMsg(Master, "توجه", MyMsg, 350)
        End Try
    End Sub

    Private Sub btnNew_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        ' Clearing the selection is what makes the next Save take the insert path.
        Me.lstOrg.ClearSelection()
        Me.txtName.Text = ""
    End Sub
End Class
