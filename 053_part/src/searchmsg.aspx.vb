' Lets a logged-in user choose message senders or recipients and a date range, then passes those
' criteria to SearchMsgResult.aspx through Session. On first load, Page_Load fills the user list
' and the user's own group combo from the database and sets default dates. Choosing a group marks
' that group's members in the user list. The search button joins the selected user codes, checks
' the dates, stores everything in Session and redirects.
Imports System.Web.HttpContext
Imports Automation
Imports System.Web
Imports System.Web.Mail
Imports Telerik.Web.UI
Imports System.Web.UI.WebControls
Imports Pririnex.Utility.DateTimeSuit

Public Class SearchMsg
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' The code assigns this a new connection for each query, so the Finally block in Page_Load
    ''' closes only the last one opened.
    ''' </summary>
    Dim MyConn As SqlClient.SqlConnection
    Private MyMsg As String

    Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Passing True to Redirect ends the response, so anonymous visitors never reach the
        ' queries below.
        If IsNothing(UserInfo.Code) Then
            Response.Redirect("plogin.aspx?ID=20", True)
        End If
        Dim cmd As SqlClient.SqlCommand
        Response.Cache.SetCacheability(System.Web.HttpCacheability.NoCache)

        Try
            cmd = New SqlClient.SqlCommand
            If Not IsPostBack Then

                GlUtils.RegLog("Entrance", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "")
                MyConn = New SqlClient.SqlConnection(CType(Session("ConnStr"), String))
                MyConn.Open()

                cmd.Connection = MyConn
                cmd.CommandTimeout() = 15

                cmd.CommandText = "select * from j_karbar  order by full_name"

                lstKarbar.DataSource = cmd.ExecuteReader
                lstKarbar.DataTextField = "full_name"
                lstKarbar.DataValueField = "code"
                lstKarbar.DataBind()
                MyConn.Close()

                ' The first connection is closed after its reader is bound, and a fresh one is
                ' opened for the group query while the same command object is reused.
                MyConn = New SqlClient.SqlConnection(CType(Session("ConnStr"), String))
                MyConn.Open()

                cmd.Connection = MyConn
                cmd.CommandTimeout() = 15

                cmd.CommandText = "select * from Grouping WHERE User_Code=@UserCode order by Group_Name"
                ' The parameter stays in the reused command's collection, so any later query on
                ' cmd would still carry @UserCode.
                cmd.Parameters.AddWithValue("@UserCode", UserInfo.Code)

                DrpDnGrpErja.DataSource = cmd.ExecuteReader
                DrpDnGrpErja.DataTextField = "Group_Name"
                ' Each group item's value is its Group_Users field, which
                ' DrpDnGrpErja_SelectedIndexChanged passes to GlUtils.IsInGroup.
                DrpDnGrpErja.DataValueField = "Group_Users"
                DrpDnGrpErja.DataBind()
                MyConn.Close()

                ' A blank first item with value 0 leaves no real group selected by default.
                DrpDnGrpErja.Items.Insert(0, New RadComboBoxItem(""))
                DrpDnGrpErja.Items(0).Value = 0

                ' The default from-date is the first day of the month two months back, within the
                ' current year.
                txtfDateDay.Text = "01"
                ' Goes back two months, or uses month 1 when the current month is 1 or 2, and pads to two
                ' digits. For example, month 05 gives "03" and month 02 gives "01".
                txtfDateMonth.Text = IIf(Convert.ToInt32(UserSession.CurrentMonth) > 2, (Convert.ToInt32(UserSession.CurrentMonth) - 2).ToString.PadLeft(2, "0"c), "01").PadLeft(2, "0"c)
                txtfDateYear.Text = UserSession.CurrentYear

                ' The default to-date is the current session date.
                txttoDateDay.Text = UserSession.CurrentDay
                txttoDateMonth.Text = UserSession.CurrentMonth
                txttoDateYear.Text = UserSession.CurrentYear

                ' Preselects the first option; the search handler maps value "1" to "From" and
                ' anything else to "To".
                rdo1.Items(0).Selected = True

                lstKarbar.Attributes.Add("onchange", "lstKarbar_OnChange()")
                txtKarbar.Attributes.Add("onchange", "txtKarbar_OnChange()")

            End If

        Catch ex As Exception
            MyMsg = "خطا در بارگذاری اطلاعات"
            GlUtils.ShowMsg(Master, "توجه", MyMsg, 350)
        Finally
            ' This also runs when an exception is thrown partway through loading; on postbacks
            ' MyConn stays Nothing and nothing is closed.
            If MyConn IsNot Nothing Then
                MyConn.Close()
            End If
        End Try

    End Sub

    Private Sub DrpDnGrpErja_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DrpDnGrpErja.SelectedIndexChanged
        ' Clearing first means only members of the newly chosen group remain selected.
        lstKarbar.ClearSelection()
        For i As Integer = 0 To lstKarbar.Items.Count - 1
            If GlUtils.IsInGroup(lstKarbar.Items(i).Value, DrpDnGrpErja.SelectedValue) Then
                lstKarbar.Items(i).Selected = True
            End If
        Next
    End Sub

    Private Sub btnSearch_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearchDoc.ServerClick
        Dim TUsers As String = ""
        ' FT keeps a leading comma out of the list, so selecting codes 4 and 9 gives "4,9".
        Dim FT As Boolean = True
        For i As Integer = 0 To lstKarbar.Items.Count - 1
            If lstKarbar.Items(i).Selected Then
                If FT Then
                    TUsers = lstKarbar.Items(i).Value
                    FT = False
                Else
                    TUsers = TUsers & "," & lstKarbar.Items(i).Value
                End If

            End If
        Next i
        ' An empty list means no user was selected, and the page shows a message instead of
        ' searching.
        If TUsers = "" Then
            MyMsg = "هيچ گيرنده اي انتخاب نشده"

            GlUtils.ShowMsg(Master, "توجه", MyMsg, 350)
        Else
            Dim DateF As String = DateTimeUtil.BuildDateFormat_long(txtfDateYear.Text, txtfDateMonth.Text, txtfDateDay.Text, True)
            Dim DateTo As String = DateTimeUtil.BuildDateFormat_long(txttoDateYear.Text, txttoDateMonth.Text, txttoDateDay.Text, True)

            ' The range check compares the two built date strings as text. VB's And evaluates all
            ' three conditions even when the first one fails.
            If DateTimeUtil.DateIsValid(DateF) And DateTimeUtil.DateIsValid(DateTo) And (DateF <= DateTo) Then
                ' The results page receives the criteria only through these Session keys.
                Session("TUsers") = TUsers

                Session("FromTo") = IIf(rdo1.SelectedValue = "1", "From", "To")
                Session("DateF") = DateF
                Session("DateTo") = DateTo

                Response.Redirect("SearchMsgResult.aspx", True)
            Else
                MyMsg = "تاريخ صحيح نيست "
                GlUtils.ShowMsg(Master, "توجه", MyMsg, 350)
            End If
        End If
    End Sub

End Class
