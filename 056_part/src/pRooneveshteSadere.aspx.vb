' Lists the current user's RooneveshteSadere rows, joined with Output and j_karbar, in
' grdCartable, filtered by the archive flag kept in ViewState("Archive"). The first load logs the
' entry, sets that flag to "0" and fills the grid. Clicking a row loads its Output into
' UserSession and opens a viewer window. Checked rows are archived with updates and the grid is
' refilled, and btnShowAllArchived_Click switches the flag to "1" so FillGrid lists archived rows.
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports Automation
Imports Automation.CSCode.DBManager

Public Partial Class pRooneveshteSadere
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Shared by FillGrid and btnViewed_Click, and overwritten on each use.
    ''' </summary>
    Private strSql As String
    ''' <summary>
    ''' Holds the text that ShowMsg displays.
    ''' </summary>
    Private MyMsg As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Response.Cache.SetCacheability(HttpCacheability.NoCache)

        Try
            If Not IsPostBack Then
                GlUtils.RegLog("Entrance", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "")
                ' FillGrid concatenates this flag into its WHERE clause; only
                ' btnShowAllArchived_Click changes it, to "1".
                ViewState("Archive") = "0"
                FillGrid()
            End If
        Catch ex As Exception
            MyMsg = "خطا !!! ......." + ex.Message
            GlUtils.ShowMsg(Master, "توجه", MyMsg, 350)
        End Try
    End Sub

    Private Sub FillGrid()

        ' gg keeps the raw SHOM_SABT for the grid's data keys read by ItemCommand and
        ' btnViewed_Click, while NewSHOM_SABT is rewritten with Farsi digits below; MOZOU is cut
        ' to 25 characters and Subject keeps the full text.
        strSql = "select distinct  left (a.full_name,30) as FULL_NAME,left (z.mozou, 25) as MOZOU, (z.Mozou) as Subject ,z.type_time, SHOM_SABT as NewSHOM_SABT,z.sabt_date,z.type_date,(z.SHOM_SABT) as gg, CLASS_COD  " & _
            " from  RooneveshteSadere  B, Output Z, j_karbar A   where (B.shomaresabt = Z.shom_sabt) AND (B.UserCode = A.Code) and (B.Archive = " & ViewState("Archive") & ") AND  (B.UserCode = " & UserInfo.Code.ToString & ") " & _
            " ORDER BY sabt_date DESC"

        Dim myTable As DataTable = (New TableHandler(UserSession.ConnStr, "pTimeCartable", strSql)).Table
        ' Digits are converted only after SQL has sorted by sabt_date, so the display order stays
        ' as fetched.
        For Each dr As DataRow In myTable.Rows
            dr("full_name") = GlUtils.Num2Farsi(dr("full_name").ToString)
            dr("mozou") = GlUtils.Num2Farsi(dr("mozou").ToString)
            dr("CLASS_COD") = GlUtils.Num2Farsi(dr("CLASS_COD").ToString)
            dr("sabt_date") = GlUtils.Num2Farsi(dr("sabt_date").ToString)
            dr("NewSHOM_SABT") = GlUtils.Num2Farsi(dr("NewSHOM_SABT").ToString)
        Next
        ' Marks the converted values as unchanged before binding.
        myTable.AcceptChanges()

        grdCartable.DataSource = myTable
        grdCartable.DataBind()

        ' Counts every fetched row, not just the rows on the current page.
        txtCount.Text = myTable.Rows.Count
    End Sub

    Private Sub grdCartable_ItemCommand(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles grdCartable.ItemCommand
        ' An ItemIndex of -1 means the command came from a row that is not a data item, so nothing
        ' is opened.
        If Not e.Item Is Nothing And e.Item.ItemIndex <> -1 Then
            TelerikUtil.SetGridRowBackColor(grdCartable, e.Item.ItemIndex)

            Dim KeyVals As Hashtable = grdCartable.MasterTableView.DataKeyValues(e.Item.ItemIndex)

            Dim ShomSabt As String = KeyVals("gg").ToString

            FillForm(ShomSabt)
            ' The opened page runs after FillForm has stored the selected Output in
            ' UserSession.outputObj.
            ScriptManager.RegisterStartupScript(Page, Me.GetType, "modal", GlUtils.GetWinOpenScript(String.Format("WordContainerCustom.aspx?ID= {0}|pRooneveshteSadere", Cryptographer.Encrypt("view", "315")), UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), False)
        End If
    End Sub
    Private Sub FillForm(ShomSabt As String)
        ' The connection only needs to be open while Output is constructed; the object stored in
        ' the session outlives it.
        Using myConn As New SqlClient.SqlConnection(UserSession.ConnStr.ToString)
            myConn.Open()

            Dim myOutputCls As New Output(ShomSabt, myConn, Nothing, True)
            UserSession.outputObj = myOutputCls
        End Using
    End Sub

    Protected Sub grdCartable_PageIndexChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridPageChangedEventArgs) Handles grdCartable.PageIndexChanged
        grdCartable.CurrentPageIndex = e.NewPageIndex
        FillGrid()
    End Sub

    Protected Sub btnViewed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewed.Click
        Dim i As Integer
        Dim cnt As Integer = 0
        Dim ch As System.Web.UI.WebControls.CheckBox
        Try
            Using myConn As New SqlClient.SqlConnection(UserSession.ConnStr)
                myConn.Open()

                For i = 0 To grdCartable.Items.Count - 1
                    ' The checkbox must be control 1 in cell 8 of each row, or the cast fails and
                    ' the catch reports the error.
                    ch = CType(grdCartable.Items(i), TableRow).Cells(8).Controls(1)

                    If ch.Checked Then
                        cnt += 1
                        ' DataKeyValues shares its index with Items, so i gives the key of the row
                        ' checked.
                        Dim ShomSabt As String = grdCartable.MasterTableView.DataKeyValues(i)("gg").ToString()

                        strSql = "update RooneveshteSadere set Archive = 1 where ShomareSabt = " & ShomSabt & " AND UserCode = " & UserInfo.Code.ToString()
                        GlUtils.ExecuteNonQuery(myConn, strSql, Nothing, 15)
                    End If
                Next
            End Using
            ' The grid is refilled only when an update ran, so newly archived rows drop out of the
            ' unarchived view.
            If cnt > 0 Then
                MyMsg = "رونوشت های مورد نظر بایگانی شدند"
                FillGrid()
            Else
                MyMsg = "موردی انتخاب نشده"
            End If
        Catch ex As Exception
            MyMsg = "خطا !!! ......." + ex.Message
        End Try
        ' Shown for the success, nothing-selected and error cases alike.
        GlUtils.ShowMsg(Master, "توجه", MyMsg, 350)
    End Sub

    Protected Sub btnShowAllArchived_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowAllArchived.Click
        ViewState("Archive") = "1"
        Session("RooneveshteSadereIndex") = Nothing
        FillGrid()
    End Sub

End Class
