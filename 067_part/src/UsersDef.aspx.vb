Imports System.Data.SqlClient
Imports System.IO
Imports System.Web
Imports System.Web.UI.WebControls
Imports Automation
Imports Automation.CSCode.DBManager
Imports Pririnex.Utility.DateTimeSuit

''' <summary>
''' Maintains user records: shows one user's details and access letters, and saves, deletes, signs
''' out and renumbers users. LoadUser fills the form from a j_Karbar and keeps that object in
''' UserSession.tmpObject. btnSave_ServerClick writes the form back onto the same object, or onto a
''' new one, and hdnMode decides between the two: "1" inserts and "2" updates. The signature image
''' stays in UserSession.tmpImageArray until a save, and mm always points at GetImage.ashx.
''' Renumbering runs ChangeCode against every database listed by Dabirkhaneha, holds each database's
''' transaction in changedTrans, and then commits all of them or rolls all of them back.
''' </summary>
Public Class UsersDef
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents Span2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Hidden field through which the client passes the code of the user to load; btnLoad_Click
    ''' reads it.
    ''' </summary>
    Protected WithEvents txtKarbarViewState As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents RequiredFieldValidator1 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents txtPass As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtRePass As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtCode As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents DrpDnSex As Global.Telerik.Web.UI.RadComboBox
    Protected WithEvents DrpDnStatus As Global.Telerik.Web.UI.RadComboBox
    Protected WithEvents txtFull_NAme As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents RequiredFieldValidator3 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents txtDakheli_Name As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtUnit As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnShowTree As Global.System.Web.UI.WebControls.Button
    Protected WithEvents txtDay As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label14 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtMonth As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label13 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtYear As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtEmza As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtZirEmza As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnDelEmzaImg As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents mm As Global.System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents txtAddress As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtTel As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtEmail As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtUserSoundPath As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnNew As Global.Telerik.Web.UI.RadButton
    Protected WithEvents btnSave As Global.Telerik.Web.UI.RadButton
    Protected WithEvents btnDel As Global.Telerik.Web.UI.RadButton
    Protected WithEvents btnAccessLevel As Global.Telerik.Web.UI.RadButton
    Protected WithEvents btnCallRep As Global.Telerik.Web.UI.RadButton
    Protected WithEvents btnChangeUserCode As Global.Telerik.Web.UI.RadButton
    Protected WithEvents btnShowSignImgPnl As Global.Telerik.Web.UI.RadButton
    Protected WithEvents btnSignOut As Global.Telerik.Web.UI.RadButton
    Protected WithEvents TreeView1 As Global.System.Web.UI.WebControls.TreeView
    Protected WithEvents lstChkAccess As Global.Telerik.Web.UI.RadListBox
    Protected WithEvents txtNewCode As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnTaeedChange As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnSignImgOk As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents File1 As Global.System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents btnLoad As Global.System.Web.UI.WebControls.Button
    Protected WithEvents eee As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Holds the unit_code of the selected organization unit, while txtUnit shows that unit's name;
    ''' this value is what gets saved as Unit_Code.
    ''' </summary>
    Protected WithEvents txt As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' "1" means the form holds a new user and saving inserts it; "2" means a loaded user and
    ''' saving updates it.
    ''' </summary>
    Protected WithEvents hdnMode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnShowMsg As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    Private SelectedTree As String
    Private LimitAccess As String
    Private NameTree As String
    ''' <summary>
    ''' Message text that most handlers build and then pass to GlUtils.ShowMsg at their end.
    ''' </summary>
    Private MyMsg As String
    Private ErrMsg As String
    ''' <summary>
    ''' Scratch SQL text shared by several methods; each one overwrites it before use.
    ''' </summary>
    Private strSql As String
    ''' <summary>
    ''' The signed-in user's code, captured in Page_Load; btnSignOut_ServerClick uses it to refuse
    ''' signing out the current user.
    ''' </summary>
    Private MyCode As String
    Private strConnection As String
    ''' <summary>
    ''' Transaction of the ChangeCode call in progress; it is set back to Nothing once handed to
    ''' changedTrans, so the Catch block only rolls back an unfinished one.
    ''' </summary>
    Private MyTrans As SqlTransaction
    ' The code change's transactions, one a database, committed together once every database took it.
    Private changedTrans As New List(Of SqlTransaction)

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The page requires a signed-in user whose AccessLimit contains "G"; the first request also
    ''' prepares the date fields, the gender list, the tree and an empty new-user form.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Redirecting with True ends the response, so nothing below runs for an anonymous request.
        If IsNothing(UserInfo.Code) Then Response.Redirect("plogin.aspx?ID=20", True)
        Response.Cache.SetCacheability(HttpCacheability.NoCache)
        MyCode = UserInfo.Code
        ' InStr returns 0 when "G" is absent, so any user without that access letter is sent to
        ' the main panel.
        If InStr(UserInfo.AccessLimit, "G") = 0 Then
            Response.Redirect("pMainPanel.aspx?ID=2")
        End If
        Try

            If Not IsPostBack Then
                txtYear.Text = UserSession.CurrentYear
                txtMonth.Text = UserSession.CurrentMonth
                TreeView1.Visible = False
                hdnMode.Value = "1"
                DrpDnSex.DataSource = j_Karbar.GetGenderDataTable
                DrpDnSex.DataTextField = "Name"
                DrpDnSex.DataValueField = "Code"
                DrpDnSex.DataBind()
                LoadTree()
                ' Leaves the first view in insert mode, with the next free code proposed.
                btnNew_Click(Nothing, Nothing)
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds TreeView1 from OrganizationTree; sorting by NodePath puts each parent row before
    ''' its children, which the FindNode lookup below depends on.
    ''' </summary>
    Private Sub LoadTree()
        Dim dtOrg As DataTable
        strSql = "select * from  OrganizationTree order by NodePath"
        TreeView1.Nodes.Clear()
        dtOrg = TableHandler.GetDataTable(strSql, UserSession.ConnStr, 15)
        Dim TopNode As TreeNode
        Dim ChildNode As TreeNode
        For Each row As DataRow In dtOrg.Rows
            ' A one-character NodePath is a root node, and its Value is that whole path.
            If row("NodePath").ToString.Length = 1 Then
                TopNode = New TreeNode(row("DepartmentName"))
                TopNode.Value = row("NodePath")
                TopNode.ToolTip = row("unit_code")
                TreeView1.Nodes.Add(TopNode)
            Else
                ChildNode = New TreeNode(row("DepartmentName"))
                ' A child's Value is only the last character of its NodePath, so its ValuePath in
                ' the tree is its parent's path plus that character.
                ChildNode.Value = Right(row("NodePath"), 1)
                ChildNode.ToolTip = row("unit_code")
                ' If FindNode returns Nothing for the parent path, the Add call raises an
                ' exception and the rest of the tree is not built.
                TreeView1.FindNode(GetParentNodePath(row("NodePath"))).ChildNodes.Add(ChildNode)
            End If
        Next
        TreeView1.ExpandAll()
    End Sub

    ''' <summary>
    ''' Returns the stored NodePath of the parent by dropping the last two characters; for example,
    ''' "1.2" becomes "1", which is then read back from OrganizationTree. A one-character path
    ''' returns itself.
    ''' </summary>
    Function GetParentNodePath(ByVal NodePath As String) As String
        If NodePath.Length = 1 Then
            Return NodePath
        Else
            ' The lookup compares against the trimmed column and returns the stored value as it
            ' is.
            strSql = "select NodePath from  OrganizationTree where ltrim(rtrim(NodePath)) = '" & Left(NodePath, NodePath.Length - 2).Replace("'", "''") & "'"
            Return GlUtils.ExecuteScalar(strSql, UserSession.ConnStr)
        End If
    End Function

    ''' <summary>
    ''' Loads one user into the form and switches to update mode. The object is kept in
    ''' UserSession.tmpObject so that a later save updates it in place, and its signature bytes go
    ''' to UserSession.tmpImageArray.
    ''' </summary>
    Private Sub LoadUser(ByVal UserCode As String)
        Dim j As Integer
        Dim AccLimit As String
        Dim MyKarbar As Automation.j_Karbar
        Dim bb As Boolean = False
        Try
            MyKarbar = New Automation.j_Karbar(CInt(UserCode))
            UserSession.tmpObject = MyKarbar
            Session("jKarbar") = MyKarbar

            bb = True
            ' Copies the unit name shown before this load, because txtUnit is overwritten further
            ' down.
            eee.Text = txtUnit.Text
            txtCode.Text = MyKarbar.Code
            txtFull_NAme.Text = MyKarbar.Full_Name
            txtDakheli_Name.Text = MyKarbar.Dakheli_Name
            txtName.Text = MyKarbar.Name
            ' Password boxes are left blank; saving only changes the password when a new one is
            ' typed.
            txtPass.Text = String.Empty
            txtRePass.Text = String.Empty
            txtEmza.Text = MyKarbar.EmzaTitle
            txtZirEmza.Text = MyKarbar.ZirEmza
            txt.Text = MyKarbar.Unit_Code
            txtYear.Text = UserSession.CurrentYear
            ' Month and day default to "00" and are replaced below when the user has a start date.
            txtMonth.Text = "00"
            txtDay.Text = "00"
            txtAddress.Text = MyKarbar.Address
            txtEmail.Text = MyKarbar.Email
            txtTel.Text = MyKarbar.Tel
            DrpDnSex.ClearSelection()
            DrpDnSex.SelectedValue = MyKarbar.Sex
            DrpDnStatus.SelectedValue = IIf(MyKarbar.Status, "1", "0")
            txtUserSoundPath.Text = MyKarbar.UserSoundPath
            If txtUserSoundPath.Text.Trim = "" Then
                txtUserSoundPath.Text = Automation.GlVariables.ServerPath & "\UserSounds\" & UserCode.Trim() & ".wav"
            End If
            If Not MyKarbar.datestart = "" Then
                ' Expects year, month and day at positions 1-4, 6-7 and 9-10, with one separator
                ' character between them; for example, "1399/05/12" gives 1399, 05 and 12.
                txtYear.Text = Mid(MyKarbar.datestart, 1, 4)
                txtMonth.Text = Mid(MyKarbar.datestart, 6, 2)
                txtDay.Text = Mid(MyKarbar.datestart, 9, 2)
            End If
            hdnMode.Value = "2"
            txtCode.Enabled = False
            ' Finds the unit name by unit_code; with several matches the last row wins, and with
            ' none txtUnit keeps its earlier text.
            If txt.Text.Trim <> "" Then
                Dim drDept As DataRow
                strSql = "SELECT DepartmentName FROM OrganizationTree  where unit_code = '" & txt.Text.Replace("'", "''") & "'"
                For Each drDept In TableHandler.GetDataTable(strSql, UserSession.ConnStr, 15).Rows
                    txtUnit.Text = drDept("DepartMentName")
                Next
            Else
                txtUnit.Text = ""
            End If
            ' Access letters are read straight from J_KARBAR rather than from the loaded object.
            strSql = "SELECT LimitAccess FROM J_KARBAR WHERE CODE=" & txtCode.Text
            AccLimit = GlUtils.ExecuteScalar(strSql, Session("ConnStr").ToString())
            lstChkAccess.ClearChecked()
            For j = 0 To lstChkAccess.Items.Count - 1
                ' This is a substring test, so the stored string "GV" checks both the item "G" and
                ' the item "V".
                If AccLimit.IndexOf(lstChkAccess.Items(j).Value) >= 0 Then
                    lstChkAccess.Items(j).Checked = True
                End If
            Next
            ' These bytes are the ones GetImage.ashx is pointed at, and the ones
            ' btnSave_ServerClick writes back.
            UserSession.tmpImageArray = MyKarbar.EmzaImg
            mm.Src = "GetImage.ashx"
            If Not MyKarbar.HaveEmzaImage Then
                mm.Alt = "تصویر امضا ندارد"
            End If

        Catch exp As Exception
            GlUtils.ShowMsg(Me.Master, "توجه", "خطا " & exp.Message, 350)
        End Try
    End Sub

    ''' <summary>
    ''' Joins the values of the checked items in list order; for example, checked items "G" and "V"
    ''' give "GV". When the form is editing the signed-in user, it also updates
    ''' UserInfo.AccessLimit, which Page_Load checks on later requests.
    ''' </summary>
    Private Function GetLimitAccess() As String
        Dim k As Int32
        LimitAccess = ""
        For k = 0 To lstChkAccess.Items.Count - 1
            LimitAccess &= IIf(lstChkAccess.Items(k).Checked, lstChkAccess.Items(k).Value, "")
        Next
        GetLimitAccess = LimitAccess
        If txtCode.Text = UserInfo.Code Then
            UserInfo.AccessLimit = LimitAccess
        End If
    End Function


    ''' <summary>
    ''' Copies the form onto a j_Karbar and, after two checks, inserts or updates it on one
    ''' connection. The first check is that users with "V" in their access letters need a signature
    ''' image; the second is that the name must not be a duplicate. Either failed check jumps to
    ''' ShowAlert without writing anything.
    ''' </summary>
    Private Sub btnSave_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            Dim MyDate As String
            Dim MyKarbar As j_Karbar
            MyMsg = "ثبت شد"
            Using con As New SqlClient.SqlConnection(UserSession.ConnStr)
                con.Open()
                ' A blank unit is saved as this fixed value instead of as an empty string.
                If txt.Text.Trim = "" Then
                    txt.Text = "-315315315"
                End If
                MyDate = Pririnex.Utility.DateTimeSuit.DateTimeUtil.BuildDateFormat_long(txtYear.Text, txtMonth.Text, txtDay.Text, True)
                ' Reusing the loaded object keeps the values the form doesn't show, including the
                ' current password when txtPass is blank.
                If UserSession.tmpObject Is Nothing Then
                    MyKarbar = New j_Karbar()
                Else
                    MyKarbar = DirectCast(UserSession.tmpObject, j_Karbar)
                End If
                MyKarbar.Code = txtCode.Text
                MyKarbar.Name = txtName.Text
                MyKarbar.Full_Name = txtFull_NAme.Text
                MyKarbar.Dakheli_Name = txtDakheli_Name.Text
                If txtPass.Text.Trim() <> String.Empty Then
                    MyKarbar.Password = txtPass.Text.Trim()
                End If
                MyKarbar.EmzaTitle = txtEmza.Text
                MyKarbar.ZirEmza = txtZirEmza.Text
                MyKarbar.Unit_Code = txt.Text
                MyKarbar.LimitAccess = GetLimitAccess()
                MyKarbar.datestart = MyDate
                MyKarbar.Address = txtAddress.Text
                MyKarbar.Email = txtEmail.Text
                MyKarbar.Tel = txtTel.Text
                MyKarbar.UserSoundPath = txtUserSoundPath.Text
                MyKarbar.Sex = GlUtils.Cnv2Byte(DrpDnSex.SelectedValue)
                MyKarbar.Status = DrpDnStatus.SelectedValue
                ' The image comes from the session, so it is Nothing after btnNew_Click or
                ' btnDelEmzaImg_Click.
                MyKarbar.EmzaImg = DirectCast(UserSession.tmpImageArray, Byte())
                If MyKarbar.LimitAccess.Contains("V") And Not MyKarbar.HaveEmzaImage Then
                    MyMsg = "کاربر امضا کننده بایستی تصویر امضا نیز داشته باشد"
                    GoTo ShowAlert
                End If
                ' Passes the password, the name and the code to j_Karbar's duplicate test.
                If j_Karbar.UserIsDuplicateWithSamePass(MyKarbar.Password, txtName.Text, MyKarbar.Code, con, Nothing) Then
                    MyMsg = "نام کاربر تکراری است"
                    GoTo ShowAlert
                Else

                    If hdnMode.Value = "1" Then
                        MyKarbar.Insert(con, Nothing)
                        ' After an insert the form is reset, so the next save is a new insert with
                        ' the next code.
                        btnNew_Click(Nothing, Nothing)
                    Else
                        MyKarbar.Update(con, Nothing)
                    End If
                    ' After an update the saved object stays in the session for further edits.
                    If hdnMode.Value <> "1" Then UserSession.tmpObject = MyKarbar
                End If
' The label sits inside the Using block, so jumping here still disposes the connection.
ShowAlert:
            End Using
        Catch ex As Exception
            MyMsg = "خطا" & ex.Message
        End Try
        ' Runs on every path: success, failed check or exception.
        GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
    End Sub

    ''' <summary>
    ''' j_Karbar.Delete returns an empty string on success and a message otherwise. On success the
    ''' temporary signature file is also removed. The mode is reset to insert whatever the outcome.
    ''' </summary>
    Private Sub btnDel_ServerClick(sender As Object, e As System.EventArgs) Handles btnDel.Click
        If txtCode.Text.Trim = "" Then
            MyMsg = "هیچ کاربری انتخاب نشده"
        Else
            MyMsg = j_Karbar.Delete(GlUtils.Cnv2Int(txtCode.Text), UserSession.ConnStr)
            If MyMsg = String.Empty Then
                MyMsg = "حذف شد"
                IO.File.Delete(UserInfo.TmpDirectory & "EmzaImg.jpg")
            End If
        End If
        hdnMode.Value = "1"
        GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
    End Sub

    ''' <summary>
    ''' Renumbers the user in each database from Dabirkhaneha.GetDataTable_All and stops at the
    ''' first failure. A failed ChangeCode has already rolled back and closed its own transaction
    ''' and never enters changedTrans. The transactions that did succeed are then all committed or
    ''' all rolled back, based on MyMsg.
    ''' </summary>
    Private Sub btnTaeedChange_ServerClick(sender As Object, e As System.EventArgs) Handles btnTaeedChange.ServerClick
        Dim cmdAll As SqlCommand
        Dim conAll As New SqlClient.SqlConnection("uid=DB_USER;pwd=DB_PASSWORD;Connection Timeout=15;Max Pool Size = 2000;Initial Catalog= CommonPdabir ;Data Source=" & UserSession.DatabaseServerAdd)
        conAll.Open()
        cmdAll = New SqlCommand
        cmdAll.Connection = conAll
        cmdAll.CommandTimeout = 18000
        For Each drr As DataRow In Dabirkhaneha.GetDataTable_All.Rows
            ' Builds a connection string for this row's DatabaseName; only the catalog changes
            ' from one row to the next.
            strConnection = "uid=DB_USER;pwd=DB_PASSWORD;Connection Timeout=15;Max Pool Size = 2000;Initial Catalog= " + drr("DatabaseName") + ";Data Source=" + UserSession.DatabaseServerAdd
            MyMsg = ChangeCode(strConnection)
            If MyMsg <> String.Empty Then
                Exit For
            End If
        Next
        For Each trans As SqlTransaction In changedTrans
            Dim transConn As SqlConnection = trans.Connection
            ' The connection of each transaction is taken before Commit or Rollback and closed
            ' afterwards, because ChangeCode leaves it open on success.
            If MyMsg = String.Empty Then trans.Commit() Else trans.Rollback()
            transConn.Close()
        Next
        conAll.Close()
        If MyMsg = String.Empty Then
            ' On success the form shows the new code, so later actions on the form use it.
            txtCode.Text = txtNewCode.Text
            MyMsg = "ثبت شد"
        End If

        GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
    End Sub

    ''' <summary>
    ''' Within one transaction on the given database, replaces the old code from txtCode with the
    ''' new one from txtNewCode in every user-code column listed below. It then rewrites the comma
    ''' lists in Input.TotalErjaCode. It returns an empty string on success and leaves the
    ''' transaction and connection open for the caller; on any error it rolls back, closes the
    ''' connection and returns a message.
    ''' </summary>
    Private Function ChangeCode(ByVal strConnection As String) As String
        Dim con As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        ' This local shadows the field of the same name, so each database gets its own result.
        Dim MyMsg As String = String.Empty
        con = New SqlClient.SqlConnection(strConnection)
        cmd = New SqlClient.SqlCommand
        cmd.CommandTimeout = 18000
        Try
            con.Open()
            MyTrans = con.BeginTransaction
            cmd.Transaction = MyTrans
            'BEGIN------------ ___ SendReadyInput.aspx.vb ___

            cmd.Connection = con
            ' Replaces the 18000 set above, so every statement here uses a 600-second timeout.
            cmd.CommandTimeout = 600
            ' A non-numeric code makes CInt throw here, and the error is handled like any other
            ' failure.
            cmd.Parameters.AddWithValue("@NewCode", CInt(txtNewCode.Text))
            cmd.Parameters.AddWithValue("@OldCode", CInt(txtCode.Text))
            cmd.CommandText = "UPDATE PaygiriInput SET Code=@NewCode where code = @OldCode"
            cmd.ExecuteNonQuery()

            cmd.CommandText = "UPDATE PaygiriInput SET ToUser=@NewCode where ToUser = @OldCode"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "UPDATE PaygiriInput SET Girande=@NewCode where Girande = @OldCode"
            cmd.ExecuteNonQuery()
            'BEGIN------------ ___ j_Karbar.vb ___

            cmd.CommandText = "UPDATE J_KARBAR SET Code=@NewCode where code = @OldCode"
            ' Any failing statement, including this change to the user's own row, lands in the
            ' Catch block and undoes everything done in this database.
            cmd.ExecuteNonQuery()
            'BEGIN------------ ___ Input.aspx.vb ___

            cmd.CommandText = "UPDATE input SET Girande=@NewCode where Girande = @OldCode"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "UPDATE input SET Location=@NewCode where Location = @OldCode"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "UPDATE input SET User_Code=@NewCode where User_Code = @OldCode"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "UPDATE input SET Erja_Code=@NewCode where Erja_Code = @OldCode"
            cmd.ExecuteNonQuery()
            'BEGIN------------ ___ Email.aspx.vb ___

            cmd.CommandText = "UPDATE EmailBox SET From_Code=@NewCode where From_Code = @OldCode"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "UPDATE EmailBox SET User_Code=@NewCode where User_Code = @OldCode"
            cmd.ExecuteNonQuery()

            'BEGIN------------ ___ SharhErjaInput.aspx.vb ___

            cmd.CommandText = "UPDATE SharhErjaInput SET User_Code=@NewCode where User_Code = @OldCode"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "UPDATE SharhErjaInput SET User_Code2=@NewCode where User_Code2 = @OldCode"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "UPDATE SharhErjaInput SET AzUser_Code=@NewCode where AzUser_Code = @OldCode"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "UPDATE SharhErjaInput SET Girande=@NewCode where Girande = @OldCode"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "UPDATE SharhErjaIn SET Girande=@NewCode where Girande = @OldCode"
            cmd.ExecuteNonQuery()

            'BEGIN------------ ___ SharhErjaOutput.aspx.vb ___

            cmd.CommandText = "UPDATE SharhErjaOutput SET Type_Code=@NewCode where Type_Code = @OldCode"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "UPDATE SharhErjaOutput SET User_Code1=@NewCode where User_Code1 = @OldCode"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "UPDATE SharhErjaOutput SET User_Code2=@NewCode where User_Code2 = @OldCode"
            cmd.ExecuteNonQuery()

            'BEGIN------------ ___ UserSummary.aspx.vb ___

            cmd.CommandText = "UPDATE UserSummary SET User_Code=@NewCode where User_Code = @OldCode"
            cmd.ExecuteNonQuery()
            'BEGIN------------ ___ TypeofDes.aspx.vb ___

            cmd.CommandText = "UPDATE TypeOfDscr  SET User_Code=@NewCode where User_Code = @OldCode"
            cmd.ExecuteNonQuery()
            'BEGIN------------ ___ TypeOfBay.aspx.vb ___

            cmd.CommandText = "UPDATE TypeOfBaygani SET CodeUser=@NewCode where CodeUser = @OldCode"
            cmd.ExecuteNonQuery()

            'BEGIN------------ ___ MyBay.aspx.vb ___

            cmd.CommandText = "UPDATE MyBay SET User_Code=@NewCode where User_Code = @OldCode"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "UPDATE MyBay SET Girande=@NewCode where Girande = @OldCode"
            cmd.ExecuteNonQuery()

            'BEGIN------------ ___ LogPass.aspx.vb ___

            cmd.CommandText = "UPDATE LogPass SET User_Code=@NewCode where User_Code = @OldCode"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "UPDATE LogPass SET User_Code1=@NewCode where User_Code1 = @OldCode"
            cmd.ExecuteNonQuery()
            'BEGIN------------ ___ EditTime.aspx.vb   ___

            cmd.CommandText = "UPDATE CalDateTime SET User_Code=@NewCode where User_Code = @OldCode"
            cmd.ExecuteNonQuery()

            'BEGIN------------ ___ Girande.aspx.vb   ___

            cmd.CommandText = "UPDATE j_Girande SET Type_Code=@NewCode where Type_Code = @OldCode"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "UPDATE j_Girande SET Girande=@NewCode where Girande = @OldCode"
            cmd.ExecuteNonQuery()

            'BEGIN------------ ___ KarbarAccessMail.aspx.vb ___

            cmd.CommandText = "UPDATE KarbarAccessMail SET User_Code=@NewCode where User_Code = @OldCode"
            cmd.ExecuteNonQuery()

            'BEGIN------------ ___ Output.aspx.vb ___

            cmd.CommandText = "UPDATE Output  SET Type_Code=@NewCode where Type_Code = @OldCode"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "UPDATE Output SET Sabt_Code=@NewCode where Sabt_Code = @OldCode"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "UPDATE Output SET Emza_Code=@NewCode where Emza_Code = @OldCode"
            cmd.ExecuteNonQuery()
            'BEGIN------------ ___ Matn.aspx.vb ___

            cmd.CommandText = "UPDATE Matn SET Type_Code=@NewCode where Type_Code = @OldCode"
            cmd.ExecuteNonQuery()
            'BEGIN------------ ___ Paraf.aspx.vb ___

            cmd.CommandText = "UPDATE ParafTable SET Type_Code=@NewCode where Type_Code = @OldCode"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "UPDATE ParafTable SET SignerCode=@NewCode where SignerCode = @OldCode"
            cmd.ExecuteNonQuery()
            Dim ds As New DataSet
            Dim r As Integer
            Dim dtinputpaygiri As SqlClient.SqlDataAdapter
            Dim cmdbInputPaygiri As SqlClient.SqlCommandBuilder
            ' Reads every Input row, because the old code can sit anywhere inside the
            ' TotalErjaCode list.
            strSql = "SELECT    shom_sabt, Girande, SerialNo,  Location,  User_Code, TotalErjaCode    from     Input "
            dtinputpaygiri = New SqlClient.SqlDataAdapter(strSql, con)
            dtinputpaygiri.SelectCommand.Transaction = MyTrans
            dtinputpaygiri.Fill(ds, "dtinput")
            For Each row As DataRow In ds.Tables("dtinput").Rows
                Dim ErjaCodes As String()
                Dim NewTotalErjaCode As String
                ErjaCodes = Split(row("TotalErjaCode"), ",")
                ' Only exact list items match; for example, with old code 5 and new code 9,
                ' "5,12,5" becomes "9,12,9", while "15" is left as it is.
                r = Array.IndexOf(ErjaCodes, txtCode.Text.Trim())
                If r <> -1 Then
                    For r = 0 To ErjaCodes.Length - 1
                        If ErjaCodes(r) = txtCode.Text.Trim() Then
                            ErjaCodes(r) = txtNewCode.Text.Trim()
                        End If
                    Next
                    ' Rejoins the items with commas in their original order.
                    NewTotalErjaCode = ErjaCodes(0)
                    For r = 1 To ErjaCodes.Length - 1
                        NewTotalErjaCode = NewTotalErjaCode & "," & ErjaCodes(r)
                    Next
                    row("TotalErjaCode") = NewTotalErjaCode
                End If
            Next
            ' The builder generates the update command from the SELECT, and Update writes only the
            ' rows changed above.
            cmdbInputPaygiri = New SqlClient.SqlCommandBuilder(dtinputpaygiri)
            dtinputpaygiri.Update(ds, "dtinput")
            ' Hands the still-open transaction to btnTaeedChange_ServerClick for the final commit
            ' or rollback.
            changedTrans.Add(MyTrans)
            MyTrans = Nothing

        Catch pp As Exception
            MyMsg = "خطا .. تکراری !!! ......"
            If MyTrans IsNot Nothing Then MyTrans.Rollback()

        Finally
            ' The connection is closed only after a failure; a successful call leaves it open for
            ' the caller's commit.
            If MyMsg <> String.Empty Then con.Close()
        End Try
        Return MyMsg
    End Function

    Private Sub btnLoad_Click(sender As Object, e As System.EventArgs) Handles btnLoad.Click
        Try
            ' Loads the user whose code the client placed in the hidden field.
            LoadUser(GlUtils.Cnv2Int(txtKarbarViewState.Value))
        Catch exp As Exception
            MyMsg = ".....خطا"
            GlUtils.ShowMsg(Me.Master, MyMsg, exp.Message, 350)
        End Try

    End Sub
    ''' <summary>
    ''' Toggles the tree. When showing it, the node whose value path equals txt.Text becomes the
    ''' only checked node.
    ''' </summary>
    Private Sub btnShowTree_Click(sender As Object, e As System.EventArgs) Handles btnShowTree.Click
        If Not TreeView1.Visible Then
            TreeView1.Visible = True
            If TreeView1.FindNode(txt.Text) IsNot Nothing Then
                TreeView1.CheckedNodes.Clear()
                TreeView1.FindNode(txt.Text).Checked = True
            End If
        Else
            TreeView1.Visible = False
        End If
    End Sub

    Private Sub btnSignOut_ServerClick(sender As Object, e As System.EventArgs) Handles btnSignOut.Click
        ' Refuses to sign out the current user before any other check runs.
        If txtCode.Text.Trim = Trim(MyCode) Then
            MyMsg = "امکان SignOut برای کاربر جاری وجود ندارد "
        ElseIf txtCode.Text.Trim = "" Then
            MyMsg = "هیچ کاربری انتخاب نشده"
        Else
            ' Removes that code's rows from OnLineKarbar in the security database.
            strSql = "DELETE FROM OnLineKarbar WHERE CODE=" & GlUtils.Cnv2Int(txtCode.Text)
            GlUtils.ExecuteNonQuery(strSql, UserSession.SecurityConnectionString, 15)
            MyMsg = "کاربر مورد نظر SignOut شد"

        End If
        GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
    End Sub

    ''' <summary>
    ''' Copies the chosen unit: its unit_code, kept in ToolTip, goes to txt, and its name goes to
    ''' txtUnit. The tree is then hidden.
    ''' </summary>
    Protected Sub TreeView1_SelectedNodeChanged(sender As Object, e As System.EventArgs) Handles TreeView1.SelectedNodeChanged
        txt.Text = TreeView1.SelectedNode.ToolTip
        txtUnit.Text = TreeView1.SelectedNode.Text
        eee.Text = txtUnit.Text
        NameTree = txtUnit.Text
        TreeView1.Visible = False
    End Sub

    ''' <summary>
    ''' Resets the form for a new user. Clearing tmpObject and tmpImageArray makes the next save
    ''' build a fresh j_Karbar with no signature.
    ''' </summary>
    Protected Sub btnNew_Click(sender As Object, e As System.EventArgs) Handles btnNew.Click
        txtCode.Text = String.Empty
        txtEmza.Text = String.Empty
        txtFull_NAme.Text = String.Empty
        txtDakheli_Name.Text = String.Empty
        txtName.Text = String.Empty
        txtPass.Text = String.Empty
        txtRePass.Text = String.Empty
        txtUnit.Text = String.Empty
        txtZirEmza.Text = String.Empty
        txtAddress.Text = String.Empty
        txtEmail.Text = String.Empty
        txtTel.Text = String.Empty
        hdnMode.Value = "1"
        ' Proposes one more than the highest existing code; for example, a highest code of 41
        ' gives 42.
        txtCode.Text = (j_Karbar.GetMaxCode + 1).ToString
        UserSession.tmpObject = Nothing
        UserSession.tmpImageArray = Nothing
        mm.Src = "GetImage.ashx"

    End Sub

    ''' <summary>
    ''' Only the session copy of the image is cleared; the stored image changes on the next save.
    ''' </summary>
    Protected Sub btnDelEmzaImg_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btnDelEmzaImg.Click
        mm.Alt = "تصویر امضا ندارد"
        UserSession.tmpImageArray = Nothing
        mm.Src = "GetImage.ashx"
        GlUtils.ShowMsg(Me.Master, "توجه", "جهت ثبت دایم تغییرات، بایستی دکمه ثبت نیز کلیک شود ", 350)
    End Sub


    ''' <summary>
    ''' Reads the uploaded file into a byte array sized to the stream's length; for example, a
    ''' 2048-byte file fills indexes 0 to 2047. The bytes stay in the session until a save writes
    ''' them.
    ''' </summary>
    Private Sub btnSignImgOk_ServerClick(sender As Object, e As System.EventArgs) Handles btnSignImgOk.ServerClick
        Dim MyKarbar As j_Karbar
        MyKarbar = DirectCast(UserSession.tmpObject, j_Karbar)
        Dim ImgBytes(CType(File1.PostedFile.InputStream.Length, Integer) - 1) As Byte
        File1.PostedFile.InputStream.Read(ImgBytes, 0, CInt(File1.PostedFile.InputStream.Length))
        UserSession.tmpImageArray = ImgBytes
        mm.Src = "GetImage.ashx"
    End Sub
End Class
