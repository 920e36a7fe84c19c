' Lists outgoing documents whose next pending signature belongs to the logged-in user, in a
' Telerik grid. On first load Page_Load resets session state and calls FillGrid, which queries,
' converts, binds and counts read and unread rows, then styles cells through grdCartable_Load.
' Clicking a row turns its composite "gg" key into an Output object kept in UserSession.outputObj,
' marks it visited and opens the document window by startup script. The category button inserts
' one DocumentsCategoryInfo row per selected category from session values, and paging simply
' rebinds.
Imports Automation
Imports Automation.BASECLASS

Imports System.IO
Imports Telerik.Web.UI
Imports System.Data.SqlClient

Partial Public Class pOutputCartable
	Inherits System.Web.UI.Page
	Implements System.Web.SessionState.IRequiresSessionState

    Dim MySetting As String
    Dim ErrMsg As String
    Dim strSql As String
	Dim noe_name As String

    Dim MyMsg As String
    Dim OutputShomSabt, OutputSabtDate As String
    Dim strGirande, strGirandeRoo, strEmza As String
    Dim TMyCondition As String
    Dim MyDocChanged As Boolean
    Dim MyTrans As System.Data.SqlClient.SqlTransaction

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
		' Redirect with True ends the request, so a visitor without a user code never reaches the
		' grid code below.
		If IsNothing(UserInfo.Code) Then Response.Redirect("plogin.aspx?ID=20", True)
		Response.Cache.SetCacheability(HttpCacheability.NoCache)

		Dim ctrlName As String = Request.Params.Get(postEventSourceID)
		Dim args As String = Request.Params.Get(postEventArgumentID)

		Try

			If Not IsPostBack Then
                GlUtils.RegLog("Entrance", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "")

                ' Clears any document picked on an earlier visit; grdCartable_ItemCommand sets it
                ' again when a row is chosen.
                UserSession.outputObj = Nothing

                ' The pending message is emptied before it is shown, so it appears only once.
                If UserSession.tmpMsg <> String.Empty Then
                    Dim s As String = UserSession.tmpMsg
                    UserSession.tmpMsg = String.Empty
                    GlUtils.ShowMsg(Me.Master, "توجه", s, 350)
                End If

                Session("OldDoc") = Nothing
				Session("DocChanged") = "0"
				Session("CurrentDatabase") = Nothing
				Session("SortField") = "SABT_DATE"
				FillGrid()

			End If
		Catch ex As Exception
			MyMsg = "خطا!  "
            GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)

		End Try
	End Sub
    Private Sub FillGrid()
		' The subquery takes the lowest-SerialNo unsigned ParafTable row for each document, and
		' the document is listed only when that row's signer is the current user; with no such row
		' the subquery yields NULL and the row drops out. gg joins
		' type_code;type_date;type_time;emza_code;TEXT_SHAPE, and str() right-pads numbers to ten
		' characters, e.g. 12 becomes eight spaces then "12".
		strSql = "select a.full_name, left (Z.MOZOU, 30) as MOZOU ,z.type_time,z.type_date, (str(z.type_code)+ ';'+z.type_date+';'+z.type_time+';'+str(z.emza_code)+';'+TEXT_SHAPE) as gg, z.MAILREAD, ResponseFlag " & _
				" from output z,j_karbar a " & _
				" where  z.emza_code=a.code  " & _
				" and tamam='1' and eslahi='0' and z.emza=0 and (select top 1  SignerCode  from  ParafTable " & _
					" where Sign = '0' and (Type_Code = z.type_code) and (Type_Date = z.type_date) and (Type_Time = z.type_time) order by SerialNo)= "
        strSql += (UserInfo.Code).ToString()
        strSql += " order by  Type_Date+TYPE_TIME  Desc"


        Dim dt As DataTable = New Automation.CSCode.DBManager.TableHandler(UserSession.ConnStr, "pTimeCartable", strSql).Table

        ' Only display columns are converted; gg is left alone, so grdCartable_ItemCommand can
        ' still split and parse it.
        For Each dtrw As DataRow In dt.Rows
            dtrw("full_name") = GlUtils.Num2Farsi(dtrw("full_name").ToString())
            dtrw("type_Date") = GlUtils.Num2Farsi(dtrw("type_Date").ToString())
            dtrw("mozou") = GlUtils.Num2Farsi(dtrw("mozou").ToString())
            dtrw("type_time") = GlUtils.Num2Farsi(dtrw("type_time").ToString())
        Next

        ' Marks the edited rows unchanged before they are bound.
        dt.AcceptChanges()

        grdCartable.DataSource = dt
        grdCartable.DataBind()
        Dim intCntReadItem As Int16 = 0
        Dim intCntAllItem As Int16 = 0
        Dim dr As DataRow

        ' A NULL MAILREAD counts as unread: 5 rows with 2 read give the label "5 - 3".
        For Each dr In dt.Rows
            If Not IsDBNull(dr("MAILREAD")) Then
                If dr("MAILREAD") = True Then
                    intCntReadItem += 1
                End If
            End If
            intCntAllItem += 1
        Next

        lblUnRead.InnerText = intCntAllItem.ToString() + " - " + (intCntAllItem - intCntReadItem).ToString()
        If intCntAllItem = 0 Then
            grdTitle.Visible = False
        Else
            grdTitle.Visible = True
        End If
        ' Must run after DataBind, since the styling reads the rendered cell text.
        grdCartable_Load()
	End Sub

	Private Sub grdCartable_ItemCommand(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles grdCartable.ItemCommand
		' ItemIndex -1 rules out items that are not data rows.
		If Not e.Item Is Nothing And Not e.Item.ItemIndex = -1 Then
            Try
                GlUtils.ClearAllOutputElements()

                Dim gg() As String
                ' Parts 0 to 2 are type code, date and time; Trim and Cnv2Int strip the padding
                ' added by str() in the query.
                gg = Split(grdCartable.MasterTableView.DataKeyValues(e.Item.ItemIndex).Item("gg").ToString(), ";")
                Using con As New SqlConnection(UserSession.ConnStr)
                    con.Open()

                    Dim currOutputObj As New Output(GlUtils.Cnv2Int(gg(0)), Trim(gg(1)), Trim(gg(2)), con, Nothing, True)
                    UserSession.outputObj = currOutputObj
                    ' Only an unread document is marked and the grid refilled, so the unread count
                    ' and bold styling update at once.
                    If Not currOutputObj.MailRead Then
                        currOutputObj.SetVisited(True, con)
                        FillGrid()
                    End If

                    ' The highlight is applied after any refill, so a rebind cannot wipe it; every
                    ' other row is set back to white first.
                    For i As Integer = 0 To grdCartable.Items.Count - 1
                        grdCartable.Items(i).BackColor = System.Drawing.Color.White
                    Next

                    grdCartable.Items(e.Item.ItemIndex).BackColor = System.Drawing.Color.FromArgb(&HFF, &HFF, &H99)

                    ' Opens WordContainerCustom.aspx sized to the stored screen size, passing the
                    ' encrypted value and this page's name after the "|" separator.
                    ClientScript.RegisterStartupScript(Me.GetType(), "modal", GlUtils.GetWinOpenScript(String.Format("WordContainerCustom.aspx?ID= {0}|pOutputCartable", Cryptographer.Encrypt("change", "315")), UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), False)

                End Using

            Catch ex As Exception
                GlUtils.ShowMsg(Me.Master, "خطا", ex.Message, 350)

            End Try
		End If
	End Sub

	''' <summary>
	''' Cell indexes 6 (MAILREAD), 7 (response text) and 8 (ResponseFlag) follow the grid's column
	''' order; styling starts at cell 2, so the first two cells keep their default look. Read rows
	''' are black, all others dark blue and bold.
	''' </summary>
	Private Sub grdCartable_Load()
		Dim grdCount As Int16 = grdCartable.Items.Count
		For i As Int16 = 0 To grdCount - 1
			If String.Equals(grdCartable.Items(CInt(i)).Cells(6).Text.Trim(), "True", StringComparison.OrdinalIgnoreCase) Then
				For j As Short = 2 To grdCartable.Items(CInt(i)).Cells.Count - 1
					grdCartable.Items(CInt(i)).Cells(CInt(j)).ForeColor = System.Drawing.Color.Black
				Next
			Else
				For j As Short = 2 To grdCartable.Items(CInt(i)).Cells.Count - 1
					grdCartable.Items(CInt(i)).Cells(CInt(j)).ForeColor = System.Drawing.Color.DarkBlue
					grdCartable.Items(CInt(i)).Cells(CInt(j)).Font.Bold = True
				Next
			End If
			Dim ResponseFlag As String = grdCartable.Items(CInt(i)).Cells(8).Text

            ' A flag of "2" shows "دارد" and any other value shows "ندارد".
            If ResponseFlag = "2" Then
				grdCartable.Items(CInt(i)).Cells(7).Text = "دارد"
			Else
				grdCartable.Items(CInt(i)).Cells(7).Text = "ندارد"
			End If
		Next
	End Sub

    Protected Sub btnCategoryOk_Click(sender As Object, e As EventArgs) Handles btnCategoryOk.Click
        For mi As Integer = 0 To lstCategory.Items.Count - 1
            ' Each selected category gets its own insert and connection. A failure is reported
            ' and the loop goes on, so only some categories may be saved.
            If lstCategory.Items(mi).Selected Then
                Try
                    ' InOut, Girande and SerialNo are fixed at 0, and the other values go in as
                    ' parameters.
                    strSql = "INSERT INTO DocumentsCategoryInfo (ShomareSabt, InOut, CategoryCode, UserCode, Girande, SerialNo,TypeCode,TypeDate,TypeTime) VALUES (@ShomareSabt,0,@CategoryCode,@UserCode,0,0,@TypeCode,@TypeDate,@TypeTime )"
                    ' CurrentConnection, TSHOM_SABT, aCode, aDate and aTime are read from session
                    ' but not set by this page's code; a missing CurrentConnection makes ToString
                    ' throw, which is caught and reported for that category.
                    Using con As New SqlConnection(Session("CurrentConnection").ToString())
                        Using cmd As New SqlCommand(strSql, con)
                            cmd.CommandTimeout = 15
                            cmd.Parameters.AddWithValue("@ShomareSabt", Session("TSHOM_SABT"))
                            cmd.Parameters.AddWithValue("@CategoryCode", lstCategory.Items(mi).Value)
                            cmd.Parameters.AddWithValue("@UserCode", UserInfo.Code)
                            cmd.Parameters.AddWithValue("@TypeCode", Session("aCode"))
                            cmd.Parameters.AddWithValue("@TypeDate", Session("aDate"))
                            cmd.Parameters.AddWithValue("@TypeTime", Session("aTime"))
                            con.Open()
                            cmd.ExecuteNonQuery()
                        End Using
                    End Using
                Catch ex As Exception
                    GlUtils.ShowMsg(Me.Master, "خطا", ex.Message, 350)
                End Try
            End If
        Next

    End Sub

	''' <summary>
	''' The new page index is set before FillGrid, so the rebind and restyling show the requested
	''' page.
	''' </summary>
	Protected Sub grdCartable_PageIndexChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridPageChangedEventArgs) Handles grdCartable.PageIndexChanged
		grdCartable.CurrentPageIndex = e.NewPageIndex
		FillGrid()
	End Sub

End Class
