' Shows the signed-in user's personal archive of letters for one chosen branch in a Telerik grid,
' and lets the user open, delete, move or categorize the letters they check. Page_Load fills the
' branch, target-branch and category lists once, seeds the sort order in session, and calls
' FillGrid. Every later handler that changes the data or the view calls FillGrid again with
' Session("SortField"), so the sort survives postbacks. Each grid row carries a semicolon-joined
' key "gg"; its first three parts (registration number, Girande, SerialNo) identify the letter for
' every action.
Imports Telerik.Web.UI
Imports System.IO
Imports System.Data.SqlClient
Imports Automation.CSCode.DBManager
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class PerCartable
    Inherits System.Web.UI.Page
    Dim MyTrans As SqlTransaction
    ''' <summary>
    ''' Per-request scratch values, each set by the handler that uses it: MyMsg is the message shown
    ''' at the end of a handler, ShakhCode is the selected branch code, and strSql is the last query
    ''' text built.
    ''' </summary>
    Dim MyMsg, ErrMsg, MyCode, ShakhCode, strSql As String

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
        ' Redirect with True ends the response here, so nothing below runs for an anonymous
        ' request.
        If (IsNothing(UserInfo.Code)) Then Response.Redirect("plogin.aspx?ID=20", True)
        ' Disables caching so that going back in the browser re-requests the list instead of
        ' showing stale rows.
        Response.Cache.SetCacheability(HttpCacheability.NoCache)

        Try
            If Not IsPostBack Then


                ' Logged only on the first GET, so sorting, paging and button postbacks do not add
                ' entrance records.
                Automation.Glutils.RegLog("Entrance", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "")

                FullCombo()
                ' The direction is stored without a leading space, unlike the values
                ' grdCartable_SortCommand writes, so the first sort click always yields " DESC".
                Session("SortField") = " NewSHOM_SABT DESC"
                Session("SortDirection") = "DESC"
                FillGrid(CStr(Session("SortField")))
            End If
        Catch ex As Exception
            MyMsg = "خطا !!! ......." & ex.Message
            Automation.GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
        End Try
    End Sub

    Private Sub FullCombo()
        Dim dt As DataTable
        Using cn As SqlConnection = New SqlConnection(UserSession.ConnStr)
            cn.Open()
            ' One table feeds both drop-downs, so the move targets are exactly the branches the
            ' user can browse.
            dt = Automation.Input_PersArchive_Define.GetDataTable(UserInfo.Code, cn, Nothing, 15)
            cmdBaygani.DataSource = dt
            cmdBaygani.DataTextField = "dscr"
            cmdBaygani.DataValueField = "code"
            cmdBaygani.DataBind()

            DrpDnNewPosition.DataSource = dt
            DrpDnNewPosition.DataTextField = "dscr"
            DrpDnNewPosition.DataValueField = "code"
            DrpDnNewPosition.DataBind()
        End Using

        ' Lists only the categories this user has a permission row for; DISTINCT collapses
        ' duplicate permission rows.
        strSql = "SELECT DISTINCT DC.CategoryName AS CategoryName, DC.CategoryCode  AS CategoryCode  FROM DocumentsCategoryPermission DCP, DocumentsCategory DC WHERE (DCP.CategoryCode = DC.CategoryCode) AND (DCP.UserCode = " & UserInfo.Code.ToString & " )  "
        Automation.GlUtils.Bind2ListBox(CStr(Session("ConnStr")), lstCategory, strSql, "CategoryName", "CategoryCode", False)
        ' With no permitted category, the categorize action is hidden rather than offered with an
        ' empty list.
        If lstCategory.Items.Count = 0 Then btnCategorize.Visible = False
    End Sub

    Private Sub FillGrid(ByVal SortField As String)
        Dim MyTable As DataTable
        Dim MyRow As DataRow

        ' The branch filter comes from the current combo selection, so changing the combo and
        ' re-calling FillGrid switches the listed letters.
        ShakhCode = cmdBaygani.Items(cmdBaygani.SelectedIndex).Value

        ' SQL Server STR right-justifies numbers to ten characters, so the Girande and SerialNo
        ' parts of gg can carry leading spaces; readers of gg trim or convert them.
        strSql = "SELECT DISTINCT a.SHOM_SABT as NewSHOM_SABT, A.SABT_DATE,A.sender_name, a.SHOM_NAME, (a.SHOM_SABT + ';' + str(a.Girande) + ';' + str(a.SerialNo) + ';' +a.DakheliOutputShomSabt + ';'+a.CLASS_COD) as gg " & _
                "FROM INPUT A,J_KARBAR B,MYBAY J " & _
                "WHERE J.SHOM_SABT=A.SHOM_SABT AND J.USER_CODE=" & UserInfo.Code.ToString & "  AND A.Girande=J.Girande AND A.SerialNo = j.SerialNo AND J.SHAKH_COD=" & Automation.GlUtils.Cnv2Int(ShakhCode).ToString
        ' SortField is appended verbatim; it is either the seeded default or a column expression
        ' already checked by IsGridSortExpression plus " ASC" or " DESC".
        strSql += " order by " & SortField

        MyTable = New Automation.CSCode.DBManager.TableHandler(UserSession.ConnStr, "pTimeCartable", strSql).Table()
        For Each MyRow In MyTable.Rows
            ' Display columns are rewritten in place after the query, so the ORDER BY has already
            ' been applied to the original values.
            MyRow("NewSHOM_SABT") = Automation.GlUtils.Num2Farsi(MyRow("NewSHOM_SABT").ToString)
            MyRow("sabt_date") = Automation.GlUtils.Num2Farsi(MyRow("sabt_date").ToString)
            MyRow("SHOM_NAME") = Automation.GlUtils.Num2Farsi(MyRow("SHOM_NAME").ToString)
        Next

        ' Commits the in-place edits so the bound rows appear unmodified.
        MyTable.AcceptChanges()
        grdCartable.DataSource = MyTable
        txtCount.Text = MyTable.Rows.Count
        ' Delete and relocate act only on checked rows, so they are hidden while the list is
        ' empty.
        If MyTable.Rows.Count = 0 Then
            btnDel.Visible = False
            btnRelocate.Visible = False
        Else
            btnDel.Visible = True
            btnRelocate.Visible = True
        End If
        grdCartable.DataBind()
    End Sub

    Private Sub cmdBaygani_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBaygani.SelectedIndexChanged
        FillGrid(CStr(Session("SortField")))
    End Sub

    ''' <summary>
    ''' Accepts a sort request only if it matches, case-insensitively, the SortExpression of a
    ''' column the grid actually renders; empty or unknown expressions are rejected.
    ''' </summary>
    Private Function IsGridSortExpression(ByVal expression As String) As Boolean
        If String.IsNullOrEmpty(expression) Then Return False
        For Each col As GridColumn In grdCartable.MasterTableView.RenderColumns
            If Not String.IsNullOrEmpty(col.SortExpression) AndAlso String.Equals(col.SortExpression, expression, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Private Sub grdCartable_SortCommand(ByVal sender As System.Object, ByVal e As GridSortCommandEventArgs) Handles grdCartable.SortCommand
        If Not IsGridSortExpression(e.SortExpression) Then
            e.Canceled = True
            Exit Sub
        End If
        ' Toggles the direction. For example, the first click on SABT_DATE finds "DESC", which is
        ' not equal to " DESC", and stores " DESC", giving "SABT_DATE DESC"; the next click gives
        ' "SABT_DATE ASC".
        If Session("SortDirection") = " DESC" Then
            Session("SortDirection") = " ASC"
        Else : Session("SortDirection") = " DESC"
        End If
        ' The leading space in the direction keeps it separate from the column expression.
        Session("SortField") = e.SortExpression + Session("SortDirection")
        FillGrid(CStr(Session("SortField")))
    End Sub

    Private Sub grdCartable_ItemCommand(ByVal source As Object, ByVal e As GridCommandEventArgs) Handles grdCartable.ItemCommand
        ' Any command from a data row opens the letter; header and footer items have ItemIndex -1.
        If Not e.Item Is Nothing And e.Item.ItemIndex <> -1 Then
            Dim key, ShomSabt As String
            Dim Girande, SerialNo As Integer

            ' gg is read from the grid's DataKeyValues by row index, so gg must be among the
            ' grid's data keys.
            key = CType(grdCartable.MasterTableView.DataKeyValues(e.Item.ItemIndex), Hashtable)("gg").ToString
            Dim ar() As String = key.Split(";"c)
            ShomSabt = ar(0)
            Girande = Automation.GlUtils.Cnv2Int(ar(1))
            SerialNo = Automation.GlUtils.Cnv2Int(ar(2))

            Dim InpObj As New Automation.Input(ShomSabt, UserSession.ConnStr, Girande, SerialNo, True)
            ' The viewer page picks up the letter through UserSession.InputObj, so it must be set
            ' before the window-open script runs.
            UserSession.InputObj = InpObj
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "modal", Automation.GlUtils.GetWinOpenScript("InputViewerErja.aspx?ID=show", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), False)
        End If
    End Sub

    Private Sub grdCartable_PageIndexChanged(ByVal sender As Object, ByVal e As GridPageChangedEventArgs) Handles grdCartable.PageIndexChanged
        ' The new page index must be set before rebinding, or FillGrid would rebind the old page.
        grdCartable.CurrentPageIndex = e.NewPageIndex
        FillGrid(CStr(Session("SortField")))
    End Sub

    Private Sub btnDel_ServerClick(sender As Object, e As EventArgs) Handles btnDel.Click
        ' Falls back to branch "0" when the combo has no items.
        If cmdBaygani.Items.Count > 0 Then
            ShakhCode = cmdBaygani.Items(cmdBaygani.SelectedIndex).Value
        Else : ShakhCode = "0"
        End If

        Dim i, counter As Integer, Girande, SName As String, shNo As String
        Dim chk As CheckBox
        Dim arrSplit As String()

        counter = 0
        Try
            Using cn As New SqlConnection(UserSession.ConnStr)
                cn.Open()
                For i = 0 To grdCartable.Items.Count - 1
                    ' The row's checkbox is expected as the second control of the seventh cell; a
                    ' change to the column layout breaks every bulk action.
                    chk = grdCartable.Items(i).Cells(6).Controls(1)
                    If chk.Checked Then

                        counter += 1

                        arrSplit = Split(CType(grdCartable.MasterTableView.DataKeyValues(i), Hashtable)("gg").ToString, ";")
                        SName = arrSplit(0)
                        ' Trims the padding that STR adds in the query.
                        Girande = Trim(arrSplit(1))
                        shNo = arrSplit(2)

                        ' All deletes share one open connection; an exception stops the loop, and
                        ' rows deleted before it stay deleted.
                        Automation.Input_PersArchive.Delete(SName, Girande, shNo, Automation.GlUtils.Cnv2Int(ShakhCode), cn)
                    End If
                Next
            End Using

            ' The grid is rebuilt only when at least one row was checked.
            If counter > 0 Then
                MyMsg = "نامه های مورد نظر از بایگانی شخصی شما حذف شد"
                FillGrid(CStr(Session("SortField")))
            Else : MyMsg = "موردی انتخاب نشده"
            End If
        Catch ex As Exception
            MyMsg = "خطا !!! ......." & ex.Message
        End Try
        Automation.GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
    End Sub

    Private Sub btnTaeed_Click(sender As Object, e As EventArgs) Handles btnTaeed.Click
        Dim i, counter As Integer, Girande, SName As String, shNo As String
        Dim chk As CheckBox
        Dim arrSplit As String()
        ShakhCode = cmdBaygani.Items(cmdBaygani.SelectedIndex).Value

        counter = 0
        Try
            Using cn As New SqlConnection(UserSession.ConnStr)
                cn.Open()
                For i = 0 To grdCartable.Items.Count - 1
                    chk = grdCartable.Items(i).Cells(6).Controls(1)
                    If chk.Checked Then
                        counter += 1

                        arrSplit = Split(CType(grdCartable.MasterTableView.DataKeyValues(i), Hashtable)("gg").ToString, ";")
                        SName = arrSplit(0)
                        Girande = Trim(arrSplit(1))
                        shNo = arrSplit(2)

                        ' The destination branch is DrpDnNewPosition's value, and the source
                        ' branch is the one currently shown.
                        Automation.Input_PersArchive.ChangeBranch(Automation.GlUtils.Cnv2Int(DrpDnNewPosition.SelectedValue), SName, Girande, shNo, Automation.GlUtils.Cnv2Int(ShakhCode), cn)
                    End If
                Next
            End Using

            If counter > 0 Then
                MyMsg = "نامه های مورد نظر جابجا شدند"
                FillGrid(CStr(Session("SortField")))
            Else : MyMsg = "موردی انتخاب نشده"
            End If
        Catch ex As Exception
            MyMsg = "خطا !!! ......." & ex.Message
        End Try
        Automation.GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
    End Sub


    ''' <summary>
    ''' Inserts one DocumentsCategoryInfo row for each checked letter and each selected category,
    ''' always with InOut 1. For example, two checked letters and three selected categories give six
    ''' inserts.
    ''' </summary>
    Protected Sub btnCategoryOk_Click(sender As Object, e As EventArgs) Handles btnCategoryOk.Click
        Dim i, K As Integer, Girande, SName As String, shNo As String
        Dim chk As CheckBox
        Dim arrSplit As String()
        ShakhCode = cmdBaygani.Items(cmdBaygani.SelectedIndex).Value

        Try
            hdnShowMsg.Value = ""
            For i = 0 To grdCartable.Items.Count - 1
                chk = grdCartable.Items(i).Cells(6).Controls(1)
                If chk.Checked Then
                    arrSplit = Split(CType(grdCartable.MasterTableView.DataKeyValues(i), Hashtable)("gg").ToString, ";")
                    SName = arrSplit(0)
                    Girande = arrSplit(1)
                    shNo = arrSplit(2)
                    For K = 0 To lstCategory.Items.Count - 1
                        If lstCategory.Items(K).Selected Then
                            Try
                                strSql = "INSERT INTO DocumentsCategoryInfo " & _
                                        "(ShomareSabt, InOut, CategoryCode, UserCode, Girande, SerialNo) " & _
                                        "VALUES (@ShomareSabt,1,@CategoryCode,@UserCode,@Girande,@SerialNo)"
                                ' Each insert opens its own connection and uses no transaction, so
                                ' rows inserted before a failure remain.
                                Using cn As New SqlConnection(CStr(Session("ConnStr")))
                                    Using cmd As New SqlCommand(strSql, cn)
                                        cmd.Parameters.AddWithValue("@ShomareSabt", Trim(SName))
                                        cmd.Parameters.AddWithValue("@CategoryCode", Trim(lstCategory.Items(K).Value))
                                        cmd.Parameters.AddWithValue("@UserCode", UserInfo.Code.ToString)
                                        cmd.Parameters.AddWithValue("@Girande", Trim(Girande))
                                        cmd.Parameters.AddWithValue("@SerialNo", Trim(shNo))
                                        cn.Open()
                                        cmd.ExecuteNonQuery()
                                    End Using
                                End Using
                            Catch ex As Exception
                                ' Rethrows to the outer handler, which stops the remaining
                                ' inserts.
                                Throw
                            End Try
                        End If
                    Next
                    ' This marks that a letter was checked, not that an insert succeeded. The
                    ' success message appears even when no category was selected.
                    hdnShowMsg.Value = "1"
                End If
            Next

            If hdnShowMsg.Value = "1" Then
                MyMsg = "نامه های مورد نظر کپی شدند"
                FillGrid(CStr(Session("SortField")))
            Else : MyMsg = "موردی انتخاب نشده"
            End If
        Catch ex As Exception
            ' The exception text is not shown here, unlike the other handlers.
            MyMsg = "خطا !!! ......."
        End Try
        Automation.GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
    End Sub
End Class
