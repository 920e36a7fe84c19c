' Lists the logged-in user's PaygiriInput rows dated up to the session's current date in a Telerik
' grid, and lets the user act on them. FillGrid runs the query, binds the grid and sets the
' counters. Each row has a semicolon-joined key "gg", which the selection and delete handlers
' split to find the record. Selecting a row stores its index in Session and its Input and
' Input_Paygiri objects in UserSession. The date change, text viewer and re-instruction handlers
' depend on that state, so a row must be selected first.
Imports System.Web
Imports System.Web.UI
Imports Telerik.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports Pririnex.Utility.DateTimeSuit
Imports System.Linq
Imports System.IO
Imports System.Web.UI.HtmlControls
Imports Automation

Partial Class pPaygiriCartable
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' A new page instance is built for each request, so these fields hold values only within one
    ''' postback; MyMsg carries the text that the handlers pass to ShowMsg.
    ''' </summary>
    Dim MyTrans As SqlClient.SqlTransaction
    Dim GIRANDE, ErrMsg, MyMsg, MyCode, strSql As String

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Redirect with True ends the response, so an unauthenticated request never reaches the
        ' grid code below.
        If IsNothing(UserInfo.Code) Then Response.Redirect("plogin.aspx?ID=20", True)
        Response.Cache.SetCacheability(HttpCacheability.NoCache)


        Try

            ' The grid is filled only on the first request; later postbacks keep its rows from
            ' view state until a handler calls FillGrid.
            If Not IsPostBack Then
                GlUtils.RegLog("Entrance", Path.GetFileName(Request.Path), "", "", "", "", "")

                DateTimeUtil.Date_SetControls(txtDateMail3, txtDateMail2, txtDateMail1, UserSession.FCurrentDate, True)
                ' Restores a page index kept in session, so the user returns to the same grid
                ' page.
                If Session("PaygiriCartablePageIndex") IsNot Nothing Then
                    grdCartable.CurrentPageIndex = CType(Session("PaygiriCartablePageIndex"), Integer)
                End If
                FillGrid("TARPAYGIR")

            End If

        Catch ex As Exception
            MyMsg = "خطا !!! ......."
            GlUtils.ShowMsg(Master, "توجه", MyMsg, 350)
        End Try

    End Sub

    Private Sub FillGrid(ByVal SortField As String)

        ' The key gg is built in SQL from the raw columns, in this order: ShomSabt, Girande,
        ' SerialNo, TARPAYGIR, Code, ToUser, Visited (a NULL Visited becomes 0). T-SQL STR
        ' right-aligns numbers to width 10, so the numeric parts carry leading spaces and are
        ' converted back with numeric conversions. The date filter compares strings, so it relies
        ' on a fixed-width date format.
        strSql = "SELECT DISTINCT  '' as DestUser, " & _
        "A.ToUser,  A.TARPAYGIR ,A.ShomSabt,C.FULL_NAME, A.Visited, " & _
          "(A.ShomSabt + ';' + str(a.Girande)+ ';' +  str(a.SerialNo) + ';' + " & _
        " A.TARPAYGIR + ';' + str(A.Code) + ';' + str(A.ToUser) + ';' + str(isnull(A.Visited, 0))) as gg " & _
        "FROM PaygiriInput A, J_KARBAR C" & _
        " WHERE   A.ToUser=C.CODE " & _
        " AND A.TarPaygir <= '" & UserSession.FCurrentDate & "' AND A.CODE=" & UserInfo.Code.ToString()
        ' SortField is appended to the SQL as written and sorts newest first; every caller here
        ' passes TARPAYGIR.
        strSql &= " order by " & SortField & " DESC"

        Dim MyRow As DataRow

        Using MyConnection As New SqlClient.SqlConnection(UserSession.ConnStr)
            MyConnection.Open()
            Dim MyTable As DataTable = (New CSCode.DBManager.TableHandler(MyConnection, "PaygiriInput", strSql)).Table

            ' Only the displayed ShomSabt column is converted to Farsi digits; gg was built before
            ' this step, so the split keys keep the original digits.
            For Each MyRow In MyTable.Rows
                MyRow("ShomSabt") = GlUtils.Num2Farsi(MyRow("ShomSabt").ToString())
            Next

            grdCartable.DataSource = MyTable
            grdCartable.DataBind()

            ' Counts rows whose VISITED is True; NULL counts as unvisited.
            Dim VisitedCount As Short = 0, ALL As Short = 0

            For Each MyRow In MyTable.Rows

                If Not (MyRow("VISITED") Is DBNull.Value) Then
                    If MyRow("VISITED") = True Then
                        VisitedCount += 1
                    End If
                End If
                ALL += 1
            Next
            ' The label shows the total and the unvisited count, for example 5 rows with 2 visited
            ' gives "5 - 3".
            lblUnVisited.InnerText = ALL.ToString & " - " & (ALL - VisitedCount).ToString
            If ALL = 0 Then
                grdTitle.Visible = False
            Else
                grdTitle.Visible = True
            End If
        End Using
        ' Text colour is reset after every bind, because rebinding recreates the rows.
        grdCartable_Load()
        ' Highlights the row whose index is stored in session, if there is one, after each refill.
        GlUtils.SetGridIndex(grdCartable, CType(Session("PaygiriCartableIndex"), String))

    End Sub

    Private Sub grdCartable_Load()
        Dim i As Short
        Dim j As Short

        ' Sets every cell of every bound row to black text, whatever style the grid applies.
        For i = 0 To grdCartable.Items.Count - 1
            For j = 0 To CType(grdCartable.Items(i), TableRow).Cells.Count - 1
                CType(grdCartable.Items(i), TableRow).Cells(j).ForeColor = Color.Black
            Next
        Next


    End Sub

    Private Sub btnDelPaygiri_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelPaygiri.Click
        Try
            Dim i As Integer
            Dim aGirande, aSerialNo, aShomSabt As String
            Dim chk As CheckBox
            Dim Ok As Boolean = False

            For i = 0 To grdCartable.Items.Count() - 1
                ' The checkbox is found by a fixed position, cell 4 and control 1; changing the
                ' grid's column or template layout breaks this cast here and in ItemCommand.
                chk = grdCartable.Items(i).Cells(4).Controls(1)
                If chk.Checked Then
                    ' The data key is read by the same row index as Items, so each checked row
                    ' maps to its own gg key; parts 0 to 2 identify the letter.
                    Dim aData() As String = Split(CType(grdCartable.MasterTableView.DataKeyValues(i), Hashtable)("gg").ToString(), ";")
                    aShomSabt = aData(0)
                    aGirande = aData(1)
                    aSerialNo = aData(2)
                    ' Each checked row is deleted on its own, with no shared transaction. If one
                    ' call throws, rows already deleted stay deleted, the grid is not refilled and
                    ' the error message is shown.
                    Input_Paygiri.Delete(GlUtils.Cnv2Int(UserInfo.Code), aShomSabt, CType(aGirande, Integer), CType(aSerialNo, Integer), UserSession.ConnStr)
                    Ok = True
                End If
            Next


            If Ok Then
                MyMsg = "پیگیری یا پیگیریهای مورد نظر حذف شد"
                FillGrid("TARPAYGIR")
            Else
                MyMsg = "موردی انتخاب نشده"
            End If

        Catch ex As Exception
            MyMsg = "خطا !!! ......."
        End Try

        GlUtils.ShowMsg(Master, "توجه", MyMsg, 350)
    End Sub

    Private Sub btnTaeedChange_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnTaeedChange.Click

        ' UserSession.Input_PeygiriObj and tmpInpObject are set only by ItemCommand, so the
        ' session index is the guard that a row was selected first.
        If Session("PaygiriCartableIndex") Is Nothing Then
            MyMsg = "قبلا نامه مورد نظر را انتخاب نمایید"
            GlUtils.ShowMsg(Master, "توجه", MyMsg, 350)
            Exit Sub
        End If

        Dim tarPeygiri As String
        Dim objLetter As Input
        Dim objLetterPaygiri As Input_Paygiri

        ' The new date is built from the three date text boxes that Page_Load filled with the
        ' current date.
        tarPeygiri = DateTimeUtil.BuildDateFormat_long(txtDateMail3.Text, txtDateMail2.Text, txtDateMail1.Text, True)
        objLetter = UserSession.tmpInpObject
        objLetterPaygiri = CType(UserSession.Input_PeygiriObj, Input_Paygiri)

        Using MyConnection As New SqlClient.SqlConnection(UserSession.ConnStr)
            MyConnection.Open()

            ' The Input_Paygiri date and the SharhErja peygiri date are written in one
            ' transaction, so either both change or neither does.
            Dim ChangeTrans As SqlClient.SqlTransaction = MyConnection.BeginTransaction

            objLetterPaygiri.TarPaygir = tarPeygiri
            objLetterPaygiri.Update(MyConnection, ChangeTrans)

            ' Update last SharheErja
            Dim objSEI As New Input_SharhErja(objLetter)
            objSEI.dPeyGiri = tarPeygiri
            objSEI.Type = TypeEnum.SharheErjaType.Peygiri
            objSEI.Update(MyConnection, ChangeTrans)

            ChangeTrans.Commit()

            MyMsg = "تاریخ پیگیری تغییر کرد"

            FillGrid("TARPAYGIR")
        End Using

        GlUtils.ShowMsg(Master, "توجه", MyMsg, 350)
    End Sub

    Private Sub grdCartable_ItemCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles grdCartable.ItemCommand


        ' ItemIndex -1 excludes items that are not data rows, so only a real row becomes the
        ' selection.
        If ((Not e.Item Is Nothing) And (e.Item.ItemIndex <> -1)) Then
            Dim chk As CheckBox
            Dim i As Integer

            ' Clears every row's highlight and checkbox first, so exactly one row stays selected
            ' and checked.
            For i = 0 To grdCartable.Items.Count - 1
                CType(grdCartable.Items(i), WebControls.WebControl).BackColor = Color.White
                chk = grdCartable.Items(i).Cells(4).Controls(1)
                chk.Checked = False
            Next i

            CType(grdCartable.Items(e.Item.ItemIndex), WebControls.WebControl).BackColor = Color.FromArgb(&HFF, &HFF, &H99)
            chk = grdCartable.Items(e.Item.ItemIndex).Cells(4).Controls(1)
            chk.Checked = True
            ' Stores the index on the current page; PageIndexChanged clears it because the same
            ' index would point at a different row on another page.
            Session("PaygiriCartableIndex") = e.Item.ItemIndex
            Dim strItemCollection As String
            strItemCollection = CType(grdCartable.MasterTableView.DataKeyValues(e.Item.ItemIndex), Hashtable)("gg").ToString()
            Dim aData() As String = strItemCollection.Split(";"c)
            Dim paygiriInput As String = aData(0)
            Dim paygiriSerial As Integer = GlUtils.Cnv2Int(aData(2))
            Dim tarPeygiri As String = aData(3)
            Dim CodePeygiri As Integer = GlUtils.Cnv2Int(aData(4))
            Dim ToUser As Integer = GlUtils.Cnv2Int(aData(5))
            Dim visited As Boolean = Convert.ToBoolean(GlUtils.Cnv2Int(aData(6)))
            Dim Girande As Integer = GlUtils.Cnv2Int(aData(1))

            Using MyConnection As New SqlClient.SqlConnection(UserSession.ConnStr)
                MyConnection.Open()
                ' Loads the full letter from its three key parts; later handlers reuse it through
                ' UserSession.tmpInpObject.
                Dim objLetter As New Input(paygiriInput, Girande, paygiriSerial, MyConnection, Nothing, True)
                UserSession.tmpInpObject = objLetter

                txtSharheErja.Value = objLetter.SharheErjaIn.Sharh

                Dim objLetterPaygiri As New Input_Paygiri(objLetter)
                objLetterPaygiri.CODE = CodePeygiri
                objLetterPaygiri.TarPaygir = tarPeygiri
                objLetterPaygiri.ToUser = ToUser
                UserSession.Input_PeygiriObj = objLetterPaygiri

                ' The first time a row is opened it is marked visited and the grid is refilled, so
                ' the unvisited count in the label updates at once.
                If visited = False Then
                    objLetterPaygiri.Visited = True
                    objLetterPaygiri.Update(MyConnection, Nothing)

                    FillGrid("TARPAYGIR")

                End If

            End Using

        End If

    End Sub

    Private Sub btnMatn_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnMatn.Click

        If Session("PaygiriCartableIndex") Is Nothing Then
            MyMsg = "قبلا نامه مورد نظر را انتخاب نمایید"
            GlUtils.ShowMsg(Master, "توجه", MyMsg, 350)
            Exit Sub
        End If

        ' Opens InputViewer.aspx in a modal window sized to the screen dimensions stored in the
        ' session.
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "modal", GlUtils.GetWinModalScript("InputViewer.aspx", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), False)
    End Sub


    Private Sub grdCartable_PageIndexChanged(ByVal source As Object, ByVal e As Telerik.Web.UI.GridPageChangedEventArgs) Handles grdCartable.PageIndexChanged
        grdCartable.CurrentPageIndex = e.NewPageIndex
        Session("PaygiriCartableIndex") = Nothing
        FillGrid("TARPAYGIR")
    End Sub


    Protected Sub btnDastoorTaeed_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDastoorTaeed.Click

        'A new instruction is issued and the status change to be Comment

        Dim ErrJaneshin As String
        Dim strWhere As String = "WHERE ltrim(rtrim(SHOM_SABT))=@ShomSabt AND Girande=@Girande AND  SerialNo = @SerialNo"
        Dim strDastoor As String = "(*)" & Environment.NewLine

        ' An empty JaneshinName means the current user acted directly, so their full name is used
        ' instead.
        If Session("JaneshinName") <> "" Then

            ErrJaneshin = " (توسط: " + Session("JaneshinName") + ")"
            strDastoor = " دستور مجدد  توسط جانشین: " + Session("JaneshinName") + Chr(13)

        Else
            ErrJaneshin = String.Empty
            strDastoor = " دستور مجدد توسط:  " & UserInfo.FullName & ErrJaneshin & Chr(13)
        End If
        If txtNote.Text <> "" Then strDastoor = strDastoor & " دستور مجدد:  " & txtNote.Text & Chr(13)
        ' The date is rearranged from the positions of FCurrentDate: characters 1 to 4, 6 to 7 and
        ' the last two are joined in reverse order with slashes.
        strDastoor = strDastoor & " تاريخ دستور:  " & Right(UserSession.FCurrentDate, 2) & "/" & Mid(UserSession.FCurrentDate, 6, 2) & "/" & Left(UserSession.FCurrentDate, 4) & Chr(13)
        strDastoor = strDastoor & " ساعت دستور:  " & DateTimeUtil.GetTime() & Chr(13) & Chr(13) & Chr(13)

        ' The new block is appended to the text box, and the UPDATE below writes the whole
        ' accumulated text back, not just the new block.
        txtSharheErja.Value &= strDastoor


        Using MyConnection As New SqlClient.SqlConnection(UserSession.ConnStr)

            Try

                MyConnection.Open()

                ' Both updates use the same WHERE clause and the same transaction, so the letter's
                ' status and its text are committed together or rolled back together.
                MyTrans = MyConnection.BeginTransaction

                strSql = "update  Input  set  VAZ_NAMEH = 1, MailRead = '0'" & strWhere
                Using MyCommand As New SqlClient.SqlCommand(strSql, MyConnection, MyTrans)
                    MyCommand.CommandTimeout = 15
                    AddWhereParameters(MyCommand)
                    MyCommand.ExecuteNonQuery()
                End Using

                strSql = "UPDATE  SharhErjaIn  set Sharh = @Sharh " & strWhere
                Using MyCommand As New SqlClient.SqlCommand(strSql, MyConnection, MyTrans)
                    MyCommand.CommandTimeout = 15
                    MyCommand.Parameters.AddWithValue("@Sharh", txtSharheErja.Value)
                    AddWhereParameters(MyCommand)
                    MyCommand.ExecuteNonQuery()
                End Using

                MyTrans.Commit()

                MyMsg = " دستور مجدد ثبت شد"


            Catch ex As Exception

                ' Rollback runs only if BeginTransaction succeeded; a failure at Open leaves
                ' MyTrans as whatever it held before.
                If MyTrans IsNot Nothing Then MyTrans.Rollback()
                MyMsg = "خطا !!! ......."
            End Try


        End Using

        GlUtils.ShowMsg(Master, "توجه", MyMsg, 350)
    End Sub

    ''' <summary>
    ''' The WHERE parameters come from the letter loaded at selection time. Each SqlCommand needs
    ''' its own parameter set, so this is called once per command.
    ''' </summary>
    Private Sub AddWhereParameters(ByVal MyCommand As SqlClient.SqlCommand)
        MyCommand.Parameters.AddWithValue("@ShomSabt", UserSession.tmpInpObject.SHOM_SABT)
        MyCommand.Parameters.AddWithValue("@Girande", UserSession.tmpInpObject.GIRANDE)
        MyCommand.Parameters.AddWithValue("@SerialNo", UserSession.tmpInpObject.SerialNo)
    End Sub

End Class
