Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web
Imports Automation
Imports Automation.GlUtils
Imports Pririnex.Utility.DateTimeSuit.DateTimeUtil


Namespace ASP
    Partial Class SearchIncoming
        Inherits System.Web.UI.Page

        Dim ErrMsg As String
        ''' <summary>
        ''' Shared by FillForm, btnSearch_Click and the group handler; each one assigns a new query
        ''' here right before using it, so no value carries over from one method to the next.
        ''' </summary>
        Dim strSql As String

        ''' <summary>
        ''' Runs on every request. The user list is restored first, and the default criteria are
        ''' filled only on the first visit, so a postback keeps what the user typed.
        ''' </summary>
        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

            Response.Cache.SetCacheability(HttpCacheability.NoCache)


            Try
                ' Placed before the IsPostBack test so it also runs on postbacks, before
                ' btnSearch_Click reads lstUser.
                txtViewState2ListBox(lstUserViewState, lstUser)

                If Not IsPostBack Then
                    RegLog("Entrance", Path.GetFileName(Request.Path), "", "", "", "", "")
                    chkSabtDate.Checked = True

                    FillForm()
                    ' Clears the selection that DataBind in FillForm left on cmdClass.
                    cmdClass.SelectedIndex = -1

                    ' Index 1 picks the second bound row, so each list needs at least two rows;
                    ' otherwise the setter throws, the Catch below logs it, and the defaults after
                    ' this point are skipped.
                    cmdVazname.SelectedIndex = 1
                    cmdNoName.SelectedIndex = 1

                    ' In the current year the from-date starts two months back. For example,
                    ' CurrentMonth "07" gives "05". Months "01" to "02" give "01", and so does
                    ' "03", since 3 - 2 = 1 is padded to "01".
                    If UserSession.WorkingYear = UserSession.CurrentYear Then
                        'رویت  
                        txtfDateSabt1.Text = "01"
                        If Not GlVariables.UnlimitedDateSearch Then
                            txtfDateSabt2.Text = IIf(Convert.ToInt32(UserSession.CurrentMonth) > 2, (Convert.ToInt32(UserSession.CurrentMonth) - 2).ToString.PadLeft(2, "0"c), "01")
                        Else
                            txtfDateSabt2.Text = "01"
                        End If

                        txtfDateSabt3.Text = UserSession.WorkingYear

                        Date_SetControls(txttoDateSabt3, txttoDateSabt2, txttoDateSabt1, UserSession.FCurrentDate, True)

                        ' This call fills the same three controls as the line above, so
                        ' FWorkingDate is the value that remains.
                        Date_SetControls(txttoDateSabt3, txttoDateSabt2, txttoDateSabt1, UserSession.FWorkingDate, True)
                    Else
                        ' For any other working year, the range runs from WorkingYear/09/01 (or
                        ' /01/01 when UnlimitedDateSearch is on) to WorkingYear/12/29.
                        Date_SetControls(txtfDateSabt3, txtfDateSabt2, txtfDateSabt1, _
                                         UserSession.WorkingYear & "/" & (IIf(GlVariables.UnlimitedDateSearch, "01", "09") + "/" + "01"), True)

                        Date_SetControls(txttoDateSabt3, txttoDateSabt2, txttoDateSabt1, UserSession.WorkingYear & "/12/29", True)
                    End If

                    ' These three boxes are assigned again by the Date_SetControls call below,
                    ' which uses the same 09/01 or 01/01 rule as the other-year branch.
                    txtUserFromDate1.Text = "01"

                    If Not GlVariables.UnlimitedDateSearch Then
                        txtUserFromDate2.Text = IIf(Convert.ToInt32(UserSession.CurrentMonth) > 2, (Convert.ToInt32(UserSession.CurrentMonth) - 2).ToString.PadLeft(2, "0"c), "01")
                    Else
                        txtUserFromDate2.Text = "01"
                    End If

                    txtUserFromDate3.Text = UserSession.WorkingYear & ""
                    Date_SetControls(txtUserFromDate3, txtUserFromDate2, txtUserFromDate1, UserSession.WorkingYear & "/" & (IIf(GlVariables.UnlimitedDateSearch, "01", "09") + "/" + "01"), True)

                    Date_SetControls(txtUserToDate3, txtUserToDate2, txtUserToDate1, UserSession.FWorkingDate, True)

                    rdo1.Items(0).Selected = True

                    txtSubject.Focus()

                End If
            Catch ex As Exception
                ' Any failure during loading is only traced. The page still renders with whatever
                ' defaults were set before the exception.
                System.Diagnostics.Trace.TraceError(ex.ToString())
            End Try

            AddHandler DrpDnGrpErja.SelectedIndexChanged, AddressOf DrpDnGrpErja_SelectedIndexChanged
        End Sub

        Private Sub FillForm()
            strSql = "select * from vazname"
            ' The first three lists are bound through helpers with Session("ConnStr"). The last
            ' three share one open connection from UserSession.ConnStr.
            Bind2DropDownList(CType(Session("ConnStr"), String), cmdVazname, strSql, "dscr", "code", False)

            strSql = "select * from Grouping WHERE User_Code=" & UserInfo.Code.ToString() & "order by Group_Name"
            ' Group_Users becomes each item's value. The group handler later passes that value to
            ' IsInGroup to decide which users belong to the group.
            Bind2DropDownList(CType(Session("ConnStr"), String), DrpDnGrpErja, strSql, "Group_Name", "Group_Users", True)

            ' Lists only the categories the current user holds a DocumentsCategoryPermission row
            ' for. DISTINCT collapses repeated permission rows into one item.
            strSql = "SELECT DISTINCT DC.CategoryName AS CategoryName, DC.CategoryCode  AS CategoryCode " & _
                    " FROM DocumentsCategoryPermission DCP, DocumentsCategory DC " & _
                    "WHERE (DCP.CategoryCode = DC.CategoryCode) AND (DCP.UserCode = " & UserInfo.Code.ToString() & " )  "
            Bind2ListBox(CType(Session("ConnStr"), String), lstDaste, strSql, "CategoryName", "CategoryCode", False)

            Using cnn As New SqlConnection(UserSession.ConnStr)
                cnn.Open()

                'وضعیت ارسال
                cmdTypeSend.DataSource = TypeSend.GetDataTable(cnn, 15)
                cmdTypeSend.DataTextField = "send"
                cmdTypeSend.DataValueField = "Code"
                cmdTypeSend.DataBind()
                cmdTypeSend.SelectedIndex = 1

                'کلاسمان
                cmdClass.DataSource = j_clasman.GetDataTable(cnn, True, 15)
                cmdClass.DataTextField = "class_name"
                cmdClass.DataValueField = "class_code"
                cmdClass.DataBind()

                'نوع نامه
                cmdNoName.DataSource = TypeMail.GetDataTable(cnn, 15)
                cmdNoName.DataTextField = "dscr"
                cmdNoName.DataValueField = "code"
                cmdNoName.DataBind()

            End Using
        End Sub


        ''' <summary>
        ''' Collects every criterion into Session keys and then redirects to SearchInputResult.aspx.
        ''' The only query run here is the Atfi lookup. Empty or unchecked criteria are stored as ""
        ''' rather than being left out.
        ''' </summary>
        Protected Sub btnSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSearchDoc.Click


            '*******  Fixing Sql Injection *********
            Session("SearchTabIndex") = tsVert.SelectedIndex
            ' Filtered values are written back into the controls, so the Session values below and
            ' the redisplayed form both hold the filtered text.
            txtSender.Value = GetFilteredStr(txtSender.Value)
            txtSubject.Value = GetFilteredStr(txtSubject.Value)
            txtKeyword.Text = GetFilteredStr(txtKeyword.Text)
            txtShom_Sabt1.Text = GetFilteredStr(txtShom_Sabt1.Text)
            txtShomMail1.Text = GetFilteredStr(txtShomMail1.Text)
            txtShom_Sabt2.Text = GetFilteredStr(txtShom_Sabt2.Text)
            txtShomMail2.Text = GetFilteredStr(txtShomMail2.Text)
            txtKarbarCode.Text = GetFilteredStr(txtKarbarCode.Text)
            '*********************************

            Session("txtKarbarCode") = txtKarbarCode.Text.Trim()
            Session("txtSabtCode") = txtSabtCode.Text.Trim()

            Session("shomf") = txtShom_Sabt1.Text.Trim

            Session("shomto") = txtShom_Sabt2.Text.Trim

            If chkSabtDate.Checked Then
                Session("SabtDatef") = BuildDateFormat_long(txtfDateSabt3.Text, txtfDateSabt2.Text, txtfDateSabt1.Text, True)
            Else
                Session("SabtDatef") = ""
            End If

            If chkForiat.Checked Then
                Session("NoMail") = cmdNoName.SelectedValue
            Else
                Session("NoMail") = ""
            End If

            ' Built whether or not chkSabtDate is checked. A result of "//" is treated as no date.
            Session("SabtDateto") = BuildDateFormat_long(txttoDateSabt3.Text, txttoDateSabt2.Text, txttoDateSabt1.Text, True)

            If Session("SabtDateto") = "//" Then
                Session("SabtDateto") = ""
            End If

            Session("Mailf") = txtShomMail1.Text.Trim

            Session("Mailto") = txtShomMail2.Text.Trim

            ' Three empty boxes concatenate to exactly "//", which is cleared below. A partial
            ' date such as "1402//" is kept as typed.
            Session("MailDatef") = txtfDateMail3.Text & "/" & txtfDateMail2.Text & "/" & txtfDateMail1.Text
            Session("MailDatef") = Trim(Session("MailDatef"))

            If Session("MailDatef") = "//" Then
                Session("MailDatef") = ""
            End If

            Session("MailDateto") = txttoDateMail3.Text & "/" & txttoDateMail2.Text & "/" & txttoDateMail1.Text
            Session("MailDateto") = Trim(Session("MailDateto"))

            If Session("MailDateto") = "//" Then
                Session("MailDateto") = ""
            End If

            If chkVaziat.Checked Then
                Session("VazName") = cmdVazname.SelectedValue
            Else
                Session("VazName") = ""
            End If

            If chkTypeSend.Checked Then
                Session("TypeSend") = cmdTypeSend.SelectedValue
            Else
                Session("TypeSend") = ""
            End If

            Session("txtSender") = txtSender.Value
            ' Class code "0" is stored as "", which means no class filter.
            Session("classMan") = cmdClass.SelectedItem.Value


            If Session("classMan") = "0" Then
                Session("classMan") = ""
            End If

            Session("Keyword") = txtKeyword.Text

            Session("Subject") = txtSubject.Value

            ' A registration number range replaces the registration date range. For example, shomf
            ' "100" with an empty shomto clears both SabtDate values.
            If Session("shomf") <> "" Or Session("shomto") <> "" Then
                Session("SabtDatef") = ""
                Session("SabtDateto") = ""
            End If


            Dim i As Integer

            ' The list starts with "-1" so it is never empty. Users 12 and 40 give "-1,12,40".
            ' Values that do not parse as integers are skipped.
            Session("TUsers") = "-1"

            For i = 0 To lstUser.Items.Count - 1
                Dim userCode As Long
                If Long.TryParse(lstUser.Items(i).Value.Trim(), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, userCode) Then
                    Session("TUsers") += "," + userCode.ToString(System.Globalization.CultureInfo.InvariantCulture)
                End If
            Next


            ' Only the value "1" means "From"; any other selection, including none, gives "To".
            Session("FromTo") = IIf(rdo1.SelectedValue = "1", "From", "To")
            Session("UserFromDate") = txtUserFromDate3.Text & "/" & txtUserFromDate2.Text & "/" & txtUserFromDate1.Text
            If Session("UserFromDate") = "//" Then
                Session("UserFromDate") = ""
            End If

            Session("UserToDate") = txtUserToDate3.Text & "/" & txtUserToDate2.Text & "/" & txtUserToDate1.Text
            If Session("UserToDate") = "//" Then
                Session("UserToDate") = ""
            End If

            ' This runs after the date clearing above, so that decision used the typed
            ' registration numbers. A matching Atfi number with no typed number therefore leaves
            ' the date range active.
            If txtShomAtfi.Text.Trim <> "" Then
                txtShomAtfi.Text = GetFilteredStr(txtShomAtfi.Text.Trim)
                strSql = "select SHOM_SABT from Atfi  where ltrim(rtrim(SHOM_ATFI)) = @ShomAtfi"
                Dim ShomSabtAtfi As String
                Using cnn As New SqlConnection(UserSession.ConnStr)
                    Using cmd As New SqlCommand(strSql, cnn)
                        cmd.Parameters.AddWithValue("@ShomAtfi", txtShomAtfi.Text.Trim)
                        cnn.Open()
                        ' ExecuteScalar returns the first column of the first row, or Nothing when
                        ' no row matches. Both Nothing and DBNull become "".
                        Dim result As Object = cmd.ExecuteScalar()
                        If result Is Nothing OrElse IsDBNull(result) Then
                            ShomSabtAtfi = ""
                        Else
                            ShomSabtAtfi = CStr(result).Trim
                        End If
                    End Using
                End Using
                ' When a match is found, the search narrows to that single SHOM_SABT. When none is
                ' found, shomf becomes "0" and shomto keeps its typed value.
                If ShomSabtAtfi <> "" Then
                    Session("shomf") = ShomSabtAtfi
                    Session("shomto") = ""
                Else
                    Session("shomf") = "0"
                End If
            End If

            ' Selected category values are appended as they are, for example "-1,3,7". Unlike
            ' TUsers, they are not parsed first.
            Session("Categories") = "-1"

            For i = 0 To lstDaste.Items.Count - 1
                If lstDaste.Items(i).Selected Then
                    Session("Categories") += "," + lstDaste.Items(i).Value
                End If
            Next

            ' Passing True ends the current response, so no code runs after the redirect.
            Response.Redirect("SearchInputResult.aspx", True)
        End Sub

        ''' <summary>
        ''' Rebuilds lstUser from scratch. It loads every j_Karbar row and keeps only the users that
        ''' IsInGroup places in the selected group's Group_Users value.
        ''' </summary>
        Private Sub DrpDnGrpErja_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DrpDnGrpErja.SelectedIndexChanged
            Dim r As DataRow

            lstUser.Items.Clear()
            strSql = "SELECT FULL_NAME, CODE  FROM  j_Karbar j "

            For Each r In Automation.CSCode.DBManager.TableHandler.GetDataTable(strSql, UserSession.ConnStr, 15).Rows
                If IsInGroup(CStr(r("CODE")), DrpDnGrpErja.SelectedValue) Then
                    lstUser.Items.Add(r("FULL_NAME"))
                    ' Sets the value on the item just added, so the item shows FULL_NAME while its
                    ' value holds CODE, which the search later parses into TUsers.
                    lstUser.Items(lstUser.Items.Count - 1).Value = CStr(r("CODE"))
                End If
            Next
        End Sub

    End Class
End Namespace
