Imports Automation.GlUtils
Imports Automation.UserSession
Imports Automation.GlVariables
Imports Automation
Imports Telerik.Web.UI
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports Pririnex.Utility.DateTimeSuit.DateTimeUtil
Imports System.IO

Partial Class SearchOutput
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Drives a search form for output records: it lets only logged-in users in, fills the lookup
    ''' lists and a default date range on the first load, and on a search click turns the form's
    ''' filters into a SQL SELECT string. Filter values pass through GetNumericFilter or are
    ''' quote-escaped, and are kept in ViewState only for the click that builds the query. The
    ''' finished query goes into tmpQueryStr, and control then moves by redirect to
    ''' SearchOutResult.aspx. The strSql field is shared scratch text, written by both FillForm and
    ''' the click handler.
    ''' </summary>
    Dim ErrMsg As String
    Dim strSql As String


    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' A missing user code sends the browser to the login page, and passing True ends the response,
    ''' so none of the form setup below runs for anonymous requests.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If IsNothing(UserInfo.Code) Then
            Response.Redirect("plogin.aspx?ID=20", True)
        End If

        ' With NoCache, returning to the page asks the server again rather than showing a stored
        ' copy of the form.
        Response.Cache.SetCacheability(HttpCacheability.NoCache)

        Try


            ' Defaults are set only on the first request, so a postback keeps whatever the user
            ' typed.
            If Not IsPostBack Then
                RegLog("Entrance", Path.GetFileName(Request.Path), "", "", "", "", "")
                chkSabtDate.Checked = True
                FillForm()
                ' For the current year the start month is two months back, floored at "01":
                ' CurrentMonth "07" gives "05", and "03" or "02" gives "01". With
                ' UnlimitedDateSearch the range starts in January.
                If WorkingYear = CurrentYear Then
                    txtFromDateSabtDay.Text = "01"
                    If UnlimitedDateSearch Then
                        txtFromDateSabtMonth.Text = "01"
                    Else
                        txtFromDateSabtMonth.Text = CType(IIf(CInt(CurrentMonth) > 2, (CInt(CurrentMonth) - 2).ToString.PadLeft(2, CType("0", Char)), "01"), String)
                    End If
                    txtFromDateSabtYear.Text = WorkingYear
                    ' The end date is today for the current year. For any other working year it is
                    ' that year's "/12/29".
                    Date_SetControls(txtToDateSabtYear, txtToDateSabtMonth, txtToDateSabtDay, FCurrentDate, True)
                Else
                    txtFromDateSabtDay.Text = "01"
                    If UnlimitedDateSearch Then
                        txtFromDateSabtMonth.Text = "01"
                    Else
                        txtFromDateSabtMonth.Text = "09"
                    End If
                    txtFromDateSabtYear.Text = WorkingYear
                    Date_SetControls(txtToDateSabtYear, txtToDateSabtMonth, txtToDateSabtDay, WorkingYear & "/12/29", True)
                End If
                txtSubject.Focus()
            End If
        Catch ex As Exception
            ' The exception is rethrown unchanged, so this Try adds no handling of its own.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Binds the three lookup controls. It writes the shared strSql field, which btnSearch_Click
    ''' later overwrites.
    ''' </summary>
    Private Sub FillForm()
        ' Documents Category Code for Search

        strSql = "SELECT DISTINCT DC.CategoryName AS CategoryName, DC.CategoryCode  AS CategoryCode  " & _
                " FROM DocumentsCategoryPermission DCP, DocumentsCategory DC " & _
                " WHERE (DCP.CategoryCode = DC.CategoryCode) AND (DCP.UserCode = " & UserInfo.Code.ToString & " )  "

        ' DISTINCT keeps each category once even when the user has several permission rows for it.
        ' Only categories the current user has permission rows for are listed.
        Bind2ListBox(Session("ConnStr"), lstDaste, strSql, "CategoryName", "CategoryCode", False)

        'cmdText_Shape
        Dim dt As DataTable
        dt = Output.GetTextShapeDataTable()
        cmdText_Shape.DataSource = dt
        cmdText_Shape.DataTextField = "Name"
        cmdText_Shape.DataValueField = "Code"
        cmdText_Shape.DataBind()
        ' Index 1 picks the second entry, so the shape table must return at least two rows.
        cmdText_Shape.SelectedIndex = 1


        ' One open connection serves both lookups, and the Using block closes it even if a bind
        ' fails.
        Using cn As New SqlConnection(UserSession.ConnStr)
            ' cmdTypeSend
            cn.Open()
            dt = TypeSend.GetDataTable(cn, 15)
            cmdTypeSend.DataSource = dt
            cmdTypeSend.DataTextField = "send"
            cmdTypeSend.DataValueField = "Code"
            cmdTypeSend.DataBind()
            cmdTypeSend.SelectedIndex = 1
            ' cmdClass
            dt = j_clasman.GetDataTable(cn, True, 15)
            cmdClass.DataSource = dt
            cmdClass.DataTextField = "class_name"
            cmdClass.DataValueField = "class_code"
            ' No item is preselected here. A selected value of "0" is later read as "no class
            ' filter".
            cmdClass.DataBind()
        End Using
    End Sub

    ''' <summary>
    ''' Reads every filter into ViewState, builds strSql according to the selected tab, and hands
    ''' the query to the result page by redirect.
    ''' </summary>
    Protected Sub btnSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSearchDoc.Click
        RegLog("btnSearch_Click", Path.GetFileName(Request.Path), "", "", "", "", "")
        ' The stored tab index decides at the Select Case below which query shape is built.
        Me.ViewState("SearchOutputTabIndex") = tsVert.SelectedIndex

        txtSubject.Value = GetFilteredStr(txtSubject.Value)
        Me.ViewState("Subject") = txtSubject.Value

        Me.ViewState("txtKarbarCode") = GetNumericFilter(txtKarbarCode.Text.Trim())

        txtKeyword.Text = GetFilteredStr(txtKeyword.Text)
        Me.ViewState("Keyword") = txtKeyword.Text

        ' Single quotes are doubled because this value is placed inside a quoted SQL literal.
        Me.ViewState("classMan") = cmdClass.SelectedItem.Value.Replace("'", "''")
        If Me.ViewState("classMan") = "0" Then Me.ViewState("classMan") = ""

        Me.ViewState("ReceivePerson") = txtReceiver.Value.Trim().Replace("'", "''")

        Me.ViewState("Sabt_Code") = GetNumericFilter(txtSabtCode.Text.Trim())
        Me.ViewState("Type_code") = GetNumericFilter(txtTypeCode.Text.Trim())

        ' Each bound is either text that parses as a whole number or "", and "" means that bound
        ' is not used.
        Me.ViewState("shomf") = GetNumericFilter(GetFilteredStr(txtShom_Sabt1.Text).Trim())
        Me.ViewState("shomto") = GetNumericFilter(GetFilteredStr(txtShom_Sabt2.Text).Trim())
        'Sabt Date
        If chkSabtDate.Checked Then
            Me.ViewState("SabtDatef") = BuildDateFormat_long(GetNumericFilter(txtFromDateSabtYear.Text.Trim()), GetNumericFilter(txtFromDateSabtMonth.Text.Trim()), GetNumericFilter(txtFromDateSabtDay.Text.Trim()), True)
        Else
            Me.ViewState("SabtDatef") = ""
        End If

        'TextShape
        If chkTextShape.Checked Then
            Me.ViewState("TextShape") = GetNumericFilter(cmdText_Shape.SelectedValue)
        Else
            Me.ViewState("TextShape") = ""
        End If

        'TypeSend 
        If chkTypeSend.Checked Then
            Me.ViewState("TypeSend") = GetNumericFilter(cmdTypeSend.SelectedValue)
        Else
            Me.ViewState("TypeSend") = ""
        End If

        Me.ViewState("SabtDateto") = BuildDateFormat_long(GetNumericFilter(txtToDateSabtYear.Text.Trim()), GetNumericFilter(txtToDateSabtMonth.Text.Trim()), GetNumericFilter(txtToDateSabtDay.Text.Trim()), True)
        ' A bare "//" result is treated as having no upper date.
        If Me.ViewState("SabtDateto") = "//" Then
            Me.ViewState("SabtDateto") = ""
        End If
        ' Any number bound overrides the dates: both date bounds are cleared, so number and date
        ' filters never combine.
        If Me.ViewState("shomf") <> "" _
            Or Me.ViewState("shomto") <> "" Then
            Me.ViewState("SabtDatef") = ""
            Me.ViewState("SabtDateto") = ""
        End If

        ' Documents Category Code for Search
        Me.ViewState("Categories") = "-1"
        For i As Integer = 0 To lstDaste.Items.Count - 1
            If lstDaste.Items(i).Selected Then
                Dim categoryCode As String = GetNumericFilter(lstDaste.Items(i).Value.Trim())
                If categoryCode <> "" Then
                    Me.ViewState("Categories") = Me.ViewState("Categories") + "," + categoryCode
                End If
            End If
        Next

        Select Case Me.ViewState("SearchOutputTabIndex")
            ' On tab 4 only the chosen categories (InOut = 2) filter the rows. None of the other
            ' fields or the access clause apply here.
            Case 4

                strSql = "select distinct " + _
                        " a.full_name,z.mozou, z.type_time, z.SHOM_SABT, z.sabt_date, z.type_date, " + _
                        "cast (z.SHOM_SABT as int) as NewSHOM_SABT, (z.SHOM_SABT) as gg, " + _
                        "EE.GirandeAshkhas, CLASS_COD  " + _
                        " from  DocumentsCategoryInfo  B, " + _
                        "Output Z  with (nolock), j_karbar A with (nolock) , J_Girande EE" + _
                        " where (B.TypeCode = Z.Type_Code) AND (B.TypeDate = Z.Type_Date) AND (B.TypeTime = Z.Type_Time) AND (B.UserCode = A.Code) " + _
                        " AND (Z.SHOM_SABT = EE.SHOM_SABT) " + _
                        "and (B.InOut = 2) and (B.CategoryCode in (" + Me.ViewState("Categories") + ") )"
            Case Else
                ' Each IIf appends a clause only for a non-empty value. For example, shomf "100"
                ' with an empty shomto adds " AND cast(z.SHOM_SABT as int)=100", and both bounds
                ' give a BETWEEN. An upper date with no lower date adds nothing.
                strSql = "select distinct " + _
                " a.full_name, z.mozou, z.type_time, z.SHOM_SABT, z.sabt_date, z.type_date, " + _
                "cast (z.SHOM_SABT as int) as NewSHOM_SABT, (z.SHOM_SABT) as gg, " + _
                "EE.GirandeAshkhas, CLASS_COD  " + _
                " from output z with (nolock), j_karbar a with (nolock), J_Girande EE " + _
                " where (z.emza_code=a.code) " + _
                " and (z.SHOM_SABT = EE.SHOM_SABT) AND  (Z.SABT = 1) " + _
                " " + IIf(Me.ViewState("shomf") <> "" And Me.ViewState("shomto") = "", " AND cast(z.SHOM_SABT as int)=" + Me.ViewState("shomf"), "") + _
                IIf(Me.ViewState("shomf") <> "" And Me.ViewState("shomto") <> "", " AND cast(z.SHOM_SABT as int) BETWEEN " + Me.ViewState("shomf") + " AND '" + Me.ViewState("shomto") + "' ", "") + _
                IIf(Me.ViewState("SabtDatef") <> "" And Me.ViewState("SabtDateto") = "", " AND Z.SABT_DATE='" + Me.ViewState("SabtDatef") + "'", "") + _
                IIf(Me.ViewState("SabtDatef") <> "" And Me.ViewState("SabtDateto") <> "", " AND Z.SABT_DATE BETWEEN '" + Me.ViewState("SabtDatef") + "' AND '" + Me.ViewState("SabtDateto") + "' ", "") + _
                IIf(Me.ViewState("txtKarbarCode") <> "", " AND Z.EMZA_CODE=" + Me.ViewState("txtKarbarCode") + " ", "") + _
                IIf(Me.ViewState("classMan") <> "", " AND ltrim(rtrim(Z.CLASS_COD))='" + Me.ViewState("classMan") + "' ", "") + _
                IIf(Me.ViewState("Keyword") <> "", " AND (kalemat LIKE N'%" + Me.ViewState("Keyword") + "%' )", "") + _
                IIf(Me.ViewState("Subject") <> "", " AND (MOZOU LIKE N'%" + Me.ViewState("Subject") + "%' )", "") + _
                IIf(Me.ViewState("TextShape") <> "", " AND Z.TEXT_SHAPE=" + Me.ViewState("TextShape") + " ", "") + _
                IIf(Me.ViewState("TypeSend") <> "", " AND Z.nosend=" + Me.ViewState("TypeSend") + " ", "") + _
                IIf(Me.ViewState("Sabt_Code") <> "", " AND z.SABT_CODE=" + Me.ViewState("Sabt_Code"), "") + _
                IIf(Me.ViewState("Type_code") <> "", " AND z.TYPE_CODE=" + Me.ViewState("Type_code"), "") + _
                IIf(Me.ViewState("ReceivePerson") <> "", " AND cast(EE.SHOM_SABT as int)=cast(z.SHOM_SABT as int)" & _
                " AND (EE.girandeAshkhas LIKE N'%" + Me.ViewState("ReceivePerson") + "%' )", "")

                ' Users whose AccessLimit contains "J" see every match. Otherwise rows are limited
                ' to those the user typed, signed as EMZA_CODE, or appears on as a SignerCode in
                ' ParafTable. An "H" also allows rows whose signer's UNIT_CODE equals
                ' Session("sUnit_code").
                If InStr(UserInfo.AccessLimit, "J", CompareMethod.Binary) = 0 Then
                    If InStr(UserInfo.AccessLimit, "H") = 0 Then
                        strSql = strSql + " AND ((z.Type_Code = " & UserInfo.Code.ToString() & ")or(z.EMZA_CODE=" & UserInfo.Code.ToString() & ")  or (select count(*)  from  ParafTable  where  (ParafTable.Type_Code = z.type_code) and (ParafTable.Type_Date = z.type_date) and (ParafTable.Type_Time = z.type_time) and (ParafTable.SignerCode =" & UserInfo.Code.ToString() & ") ) > 0)"
                    Else
                        strSql = strSql + " AND (((z.Type_Code = " + UserInfo.Code.ToString() + ")or(z.EMZA_CODE=" + UserInfo.Code.ToString() + ")  or (select count(*)  from  ParafTable  where  (ParafTable.Type_Code = z.type_code) and (ParafTable.Type_Date = z.type_date) and (ParafTable.Type_Time = z.type_time) and (ParafTable.SignerCode =" + UserInfo.Code.ToString() + ") ) > 0) or ((select UNIT_CODE from j_karbar where j_karbar.code = z.EMZA_CODE) = '" + Session("sUnit_code") + "'))"
                    End If
                End If
        End Select

        ' The result page reads the query from tmpQueryStr, and the True argument ends this
        ' request right away.
        tmpQueryStr = strSql
        Page.Response.Redirect("SearchOutResult.aspx", True)

    End Sub

    ''' <summary>
    ''' Returns the original text unchanged when it parses as a Long under invariant-culture integer
    ''' rules, which allow a sign and surrounding spaces, and returns "" otherwise. So "0042" stays
    ''' "0042", while "12a", "" and values beyond the Long range become "".
    ''' </summary>
    Private Function GetNumericFilter(ByVal value As String) As String
        Dim number As Long
        If Long.TryParse(value, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, number) Then Return value
        Return ""
    End Function

End Class
