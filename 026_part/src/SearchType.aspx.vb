' A search form for output records: it collects filter values, turns them into one SQL query text,
' puts that text in the user session and redirects to SearchTypeResult.aspx. Page_Load sends users
' with no UserInfo.Code to the login page. On the first request it fills the dropdowns and a
' default date range. btnSearch_Click copies the cleaned inputs into ViewState and adds a WHERE
' condition for each non-empty filter. Unless the user's access limit contains "J", it also limits
' the results to the user's own records. SqlText and SqlNumber format values before they are
' placed in the query.
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Math
Imports System.Web.HttpUtility
Imports Automation
Imports Subsystems.k_workflow
Imports Pririnex.Utility
Imports Pririnex.Utility.DateTimeSuit


Public Class SearchType
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Code-behind control fields; each name must match a control ID in the page markup, or the
    ''' field stays Nothing.
    ''' </summary>
    Protected WithEvents tsVert As Global.Telerik.Web.UI.RadTabStrip
    Protected WithEvents txtSubject As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents cmdClass As Global.Telerik.Web.UI.RadComboBox
    Protected WithEvents txtKeyword As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents RadPageView1 As Global.Telerik.Web.UI.RadPageView
    Protected WithEvents txtKarbar As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtKarbarCode As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtReceiver As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents RadPageView2 As Global.Telerik.Web.UI.RadPageView
    Protected WithEvents Label41 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtSabtkonandeh As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtSabtCode As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label6 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtTypekonande As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtTypeCode As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents RadPageView5 As Global.Telerik.Web.UI.RadPageView
    Protected WithEvents RadMultiPage1 As Global.Telerik.Web.UI.RadMultiPage
    Protected WithEvents btnSearchDoc As Global.System.Web.UI.WebControls.Button
    Protected WithEvents hdnTabIndex As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents DrpDnText_Shape As Global.Telerik.Web.UI.RadComboBox
    Protected WithEvents Label28 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtFromDateTypeYear As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtFromDateTypeMonth As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtFromDateTypeDay As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label12 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label13 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtToDateTypeMonth As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtToDateTypeYear As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtToDateTypeDay As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label11 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtUser As Global.System.Web.UI.WebControls.TextBox

    Private ErrMsg As String
    ''' <summary>
    ''' Shared query buffer; FillForm and btnSearch_Click each overwrite it, so it holds only the
    ''' most recent statement.
    ''' </summary>
    Private strSql As String

    Protected WithEvents DrpDnTypeCode As Global.System.Web.UI.WebControls.DropDownList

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
        ' The redirect sits outside the Try, and endResponse is True, so the request ends here and
        ' the thread-abort is not swallowed by the Catch below.
        If IsNothing(UserInfo.Code) Then
            Response.Redirect("plogin.aspx?ID=20", True)
        End If

        Response.Cache.SetCacheability(HttpCacheability.NoCache)

        Try
            ' Runs only on the first request; on postback the dropdown items and the user's edited
            ' dates come back from ViewState.
            If Not Page.IsPostBack Then

                GlUtils.RegLog("Entrance", IO.Path.GetFileName(Request.Path), "", "", "", "", "")

                FillForm()

                If UserSession.WorkingYear = UserSession.CurrentYear Then
                    ' The from-month is two months before the current month, with a floor of 01:
                    ' month "07" gives "05", and months 1 or 2 give "01".
                    Dim tmpMonth As String = IIf(Convert.ToInt32(UserSession.CurrentMonth) > 2, (Convert.ToInt32(UserSession.CurrentMonth) - 2).ToString.PadLeft(2, "0"c), "01")
                    DateTimeUtil.Date_SetControls(txtFromDateTypeYear, txtFromDateTypeMonth, txtFromDateTypeDay, UserSession.WorkingYear & "/" & tmpMonth & "/01", True)
                    DateTimeUtil.Date_SetControls(txtToDateTypeYear, txtToDateTypeMonth, txtToDateTypeDay, UserSession.FCurrentDate, True)
                Else
                    ' For a working year other than the current one, the default range is fixed at
                    ' /09/01 through /12/29 of that year.
                    DateTimeUtil.Date_SetControls(txtFromDateTypeYear, txtFromDateTypeMonth, txtFromDateTypeDay, UserSession.WorkingYear & "/09/01", True)
                    DateTimeUtil.Date_SetControls(txtToDateTypeYear, txtToDateTypeMonth, txtToDateTypeDay, UserSession.WorkingYear & "/12/29", True)
                End If
            End If
        Catch ex As Exception
            ' Setup errors are only traced, so the page still renders with whatever was filled
            ' before the failure.
            System.Diagnostics.Trace.TraceError(ex.ToString())

        End Try
    End Sub

    Private Sub FillForm()
        ' btnSearch_Click treats a selected class value of "0" as no class filter.
        strSql = "select * from j_clasman  order by class_name"
        GlUtils.Bind2DropDownList(Session.Item("ConnStr"), Me.cmdClass, strSql, "class_name", "class_code", True)

        ' Item values 0, 1 and 2 are set by index, so these items must be added in exactly this
        ' order.
        DrpDnText_Shape.Items.Add(New Telerik.Web.UI.RadComboBoxItem(""))
        DrpDnText_Shape.Items(0).Value = "0"
        DrpDnText_Shape.Items.Add(New Telerik.Web.UI.RadComboBoxItem("تایپی"))
        DrpDnText_Shape.Items(1).Value = "1"
        DrpDnText_Shape.Items.Add(New Telerik.Web.UI.RadComboBoxItem("تصویری"))
        DrpDnText_Shape.Items(2).Value = "2"

    End Sub

    Protected Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearchDoc.Click

        GlUtils.RegLog("btnSearch_Click", IO.Path.GetFileName(Request.Path), "", "", "", "", "")

        ' Filtered text is written back into the controls, so after the postback the user sees the
        ' same text that gets searched.
        txtSubject.Value = GlUtils.GetFilteredStr(txtSubject.Value)
        ViewState("Subject") = txtSubject.Value
        ViewState("txtKarbarCode") = txtKarbarCode.Text.Trim()
        txtKeyword.Text = GlUtils.GetFilteredStr(txtKeyword.Text)
        ViewState("Keyword") = txtKeyword.Text
        ViewState("classMan") = cmdClass.SelectedItem.Value
        If ViewState("classMan") = "0" Then
            ViewState("classMan") = ""
        End If

        ViewState("ReceivePerson") = txtReceiver.Value.Trim()

        ' Expires is in minutes, so 1440 lets the response be cached for one day.
        Response.Expires = 1440
        ViewState("TextShape") = DrpDnText_Shape.SelectedItem.Value
        ViewState("Type_code") = txtTypeCode.Text.Trim()

        ' Both dates are built from three text boxes each; the range filter is applied only when
        ' both results are non-empty.
        ViewState("DateTypef") = DateTimeUtil.BuildDateFormat_long(txtFromDateTypeYear.Text, txtFromDateTypeMonth.Text, txtFromDateTypeDay.Text, True)
        ViewState("DateTypeto") = DateTimeUtil.BuildDateFormat_long(txtToDateTypeYear.Text, txtToDateTypeMonth.Text, txtToDateTypeDay.Text, True)

        ' The gg column joins the record's key fields with ';' separators into one string. STR()
        ' right-pads numbers to width 10, so those pieces contain leading spaces.
        strSql = "select distinct  '' as CurrentPosition,  a.full_name as FULL_NAME, JKT.FULL_NAME as FULL_NAME2,z.Mozou ,z.type_time,z.type_date,(str(z.type_code)+ ';'+z.type_date+';'+z.type_time+';'+str(z.EMZA_CODE)+';'+TEXT_SHAPE+';'+str(z.FormNo)+';'+str(z.ESLAHI)+';'+str(z.Emza)+';'+str(z.TAMAM)) as gg "
        strSql &= " from output Z, j_karbar a, j_Karbar JKT  "

        ' EE is added to FROM only when a receiver is given. Its join conditions are appended
        ' later under the same test, and the two must stay paired or EE multiplies the rows.
        strSql &= IIf(ViewState("ReceivePerson") <> "", ",j_girande EE ", "") & " where (z.emza_code=a.code)  and  (z.Type_code=JKT.code)  and  (Z.SABT = 0)   "
        ' The comparison is on text, so the range is correct only when stored and built dates
        ' share one fixed-width year/month/day layout.
        strSql &= IIf((ViewState("DateTypef") <> "" And ViewState("DateTypeto") <> ""), " AND Z.Type_DATE BETWEEN '" & SqlText(ViewState("DateTypef")) & "' AND '" & SqlText(ViewState("DateTypeto")) & "' ", "")
        ' A code that is not numeric becomes "=NULL", which matches no rows instead of breaking
        ' the SQL.
        strSql &= IIf(ViewState("txtKarbarCode") <> "", " AND Z.EMZA_CODE=" & SqlNumber(ViewState("txtKarbarCode")) & " ", "")
        strSql &= IIf(ViewState("classMan") <> "", " AND ltrim(rtrim(Z.CLASS_COD))='" & SqlText(ViewState("classMan")) & "' ", "")
        strSql &= IIf(ViewState("VazName") <> "", " AND Z.VAZ_NAMEH=" & ViewState("VazName") & " ", "")
        ' Keyword and subject match as substrings; the N prefix keeps the literal Unicode.
        strSql &= IIf(ViewState("Keyword") <> "", " AND (kalemat LIKE N'%" & SqlText(ViewState("Keyword")) & "%' )", "")
        strSql &= IIf(ViewState("Subject") <> "", " AND (MOZOU LIKE N'%" & SqlText(ViewState("Subject")) & "%' )", "")
        strSql &= IIf(ViewState("Type_code") <> "", " AND z.TYPE_CODE=" & SqlNumber(ViewState("Type_code")), "")
        strSql &= IIf(ViewState("ReceivePerson") <> "", " AND EE.TYPE_CODE=z.TYPE_CODE AND EE.TYPE_DATE=z.TYPE_DATE AND EE.TYPE_TIME=z.TYPE_TIME " & _
                                                        " AND (EE.girandeAshkhas LIKE N'%" & SqlText(ViewState("ReceivePerson")) & "%' )", "")


        ' InStr returns 0 when "J" is absent. Rows are then limited to those the user typed or
        ' signed, or where the user is a SignerCode in ParafTable for the same type code, date and
        ' time.
        If InStr(UserInfo.AccessLimit, "J") = 0 Then
            strSql &= " AND ((z.Type_Code = " & UserInfo.Code.ToString & ")" & _
                      "or(z.EMZA_CODE=" & UserInfo.Code.ToString & ") " & _
                      " or (select count(*) " & _
                      " from  ParafTable " & _
                      " where  (ParafTable.Type_Code = z.type_code)" & _
                      " and (ParafTable.Type_Date = z.type_date)" & _
                      " and (ParafTable.Type_Time = z.type_time)" & _
                      " and (ParafTable.SignerCode =" & UserInfo.Code.ToString & ") ) > 0)"
        End If

        ' The query travels to the results page through the session, so it must be stored before
        ' the redirect, which ends this request.
        UserSession.tmpQueryStr = strSql
        Response.Redirect("SearchTypeResult.aspx", True)
    End Sub

    ''' <summary>
    ''' Doubles each single quote so the value stays inside its quoted literal: it's becomes it''s.
    ''' </summary>
    Private Function SqlText(ByVal value As Object) As String
        Return Replace(CStr(value), "'", "''")
    End Function

    ''' <summary>
    ''' Returns only a canonical integer text: "42" stays "42", while "4.2" or "x" become NULL.
    ''' </summary>
    Private Function SqlNumber(ByVal value As Object) As String
        Dim number As Long
        If Long.TryParse(CStr(value), number) Then Return number.ToString()
        Return "NULL"
    End Function
End Class
