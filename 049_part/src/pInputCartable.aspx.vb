Imports Automation
Imports Automation.GlUtils
Imports Automation.TelerikUtil
Imports Automation.CSCode.DBManager
Imports UserSession
Imports Telerik.Web.UI
Imports System.Data.SqlClient

Partial Class pInputCartable
    Inherits System.Web.UI.Page

    Dim MyTrans As SqlTransaction
    Dim primaryStyle As New System.Web.UI.WebControls.Style()

    Dim ErrMsg As String, MyMsg As String, InTime As String
    Dim AzCode As String, strSql As String
    Public Row As DataRow

    Dim PageParam As String
    Dim strSharh As String, ByUser As String
    Dim OutputShomSabt As String, OutputSabtDate As String
    Dim strGirande As String, strGirandeRoo As String, strEmza As String
    Dim MyCondition As String, GridCondition As String

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs before Page_Load on every request and only calls the empty designer hook, so it adds no
    ''' controls or state of its own.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' On the first GET this method prepares the session state the rest of the page reads: sort
    ''' order, grid filter, substitute fields and the dropdown lists. It sets no grid DataSource
    ''' itself, because the grid asks for data through NeedDataSource.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Redirect with True ends the response, so nothing below runs for a request without a user
        ' code.
        If IsNothing(UserInfo.Code) Then Response.Redirect("plogin.aspx?ID=20", True)
        Response.Cache.SetCacheability(System.Web.HttpCacheability.NoCache)
        ' InTime is captured on every request, so archive and change notes written during a
        ' postback carry the time of that postback.
        InTime = Pririnex.Utility.DateTimeSuit.DateTimeUtil.GetTime()
        ' Any exception during first-load setup is caught and discarded, so the page still renders
        ' with whatever session values were already set.
        Try
            If Not IsPostBack Then
                GlUtils.RegLog("Entrance", IO.Path.GetFileName(Request.Path), "", "", "", "", "")
                ' tmpMsg is copied and cleared before it is shown, so a pending message appears
                ' once and not again on later loads.
                If tmpMsg <> String.Empty Then
                    Dim Temp As String = tmpMsg
                    tmpMsg = String.Empty
                    GlUtils.ShowMsg(Master, "توجه", Temp, 350)
                    ' PageIndex is stored by the ItemCommand handler, so returning to this page
                    ' with a pending message puts the grid back on the page where the user last
                    ' clicked a row.
                    If Session("PageIndex") <> Nothing Then
                        grdCartable.CurrentPageIndex = Session("PageIndex")
                    End If

                End If

                ' SortField holds a complete ORDER BY text, direction included. MAILREAD ascending
                ' puts unread rows (0) before read ones (1), and within each group the newest
                ' SABT_DATE+SABT_TIME comes first.
                Session("SortField") = "  MAILREAD,  SABT_DATE+SABT_TIME   DESC"
                ' The leading space matters: SortCommand trims the value before comparing it and
                ' appends it directly after the column name.
                Session("SortDirection") = " DESC"
                FullUserSetting()
                ' This runs before any grid fill on the first load, so the first listing already
                ' includes whatever changes it makes to the inbox tables.
                Automation.Input.MoveFromTmpArchiveToCurrentInbox()
                ' This text is the same as tab 0 in inCartableTap_TabClick. FillGrid splices it
                ' after the fixed WHERE joins, so it must begin as a valid boolean condition.
                Session("GridCondition") = " VAZ_NAMEH=1   AND A.LOCATION=" + UserInfo.Code.ToString + "  AND MARK = '0'  AND Roonevesht = 0"
                Me.ViewState("tabIndex") = "0"
                ' When the signed-in code equals MainsCodeUser the substitute fields are reset.
                ' btnOkChange_Click tests JaneshinName to decide whose name goes into its note.
                If UserInfo.Code.ToString = Session("MainsCodeUser") Then
                    Session("JaneshinName") = ""
                    Session("JaneshinCode") = "0"
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Builds the listing from the session filter and sort, then counts total and unread rows. It
    ''' sets DataSource only, so callers outside NeedDataSource must call DataBind themselves.
    ''' </summary>
    Private Sub FillGrid(ByVal SortField As String)
        Dim MyTable As DataTable
        Dim MyDs As New DataSet

        Dim MyRow As DataRow, i As Integer, Vis As Int16 = 0
        ' The gg column packs the three row keys as "SHOM_SABT;Girande;SerialNo". T-SQL str()
        ' right-pads numbers to width 10, so str(5) gives nine spaces and a 5. This is why the
        ' handlers Trim Girande after splitting gg.
        strSql = "SELECT  A.sender_name , n.dscr as a2, A.SHOM_SABT , A.SHOM_NAME,  A.SABT_DATE, A.MOZOU1 , (a.SHOM_SABT + ';' + str(a.Girande) + ';' + str(a.SerialNo)) as gg ,  MAILREAD, A.TAR_NAMEH, a.ActivateDate  FROM INPUT A,J_KARBAR B,TypeMail n WHERE A.LOCATION=B.CODE AND a.NOE_NAMEH=n.code AND " + Session("GridCondition")
        ' SortField is used verbatim. It is only set in Page_Load and in SortCommand after the
        ' expression is checked against the grid's columns.
        strSql += " order by " + SortField
        MyTable = New TableHandler(ConnStr, "pInputCartable", strSql).Table

        Try
            ' A copy is stored before the table is bound, so later changes to the bound table do
            ' not affect tmpDataTable.
            tmpDataTable = MyTable.Copy
            grdCartable.DataSource = MyTable
            Vis = 0 : i = 0
            ' i counts all rows and Vis counts rows whose MAILREAD is True. A DBNull MAILREAD
            ' counts as unread.
            For Each MyRow In MyTable.Rows
                If Not IsDBNull(MyRow("MAILREAD")) Then
                    If MyRow("MAILREAD") = True Then Vis += 1
                End If
                i += 1
            Next
            ' Shows "total - unread". For example, 12 rows with 5 read display as "12 - 7".
            txtCount.Text = i.ToString & " - " & (i - Vis).ToString
            ' The title is hidden when the current filter returns no rows.
            If i = 0 Then
                grdTitle.Visible = False
            Else
                grdTitle.Visible = True
            End If
        Catch
            GlUtils.ShowMsg(Master, "توجه", "خطا در سیستم", 350)

        End Try
    End Sub

    ''' <summary>
    ''' Runs after every data bind through the DataBound handler. For each rendered row it converts
    ''' the digits of four columns, colours the row by its read state and sets the envelope icon. It
    ''' also attaches a context-menu script carrying that row's three keys.
    ''' </summary>
    Private Sub grdCartableEghdam_Load()
        '""""""""""""" for GridView Controle""""""""""""

        Dim NumOfRow As Int16, i, j As Int16
        Dim params As String()
        Dim ShomSabt As String, Girande As String, SerialNo As String

        ' Items holds only the rows rendered for the current grid page, not the whole table from
        ' FillGrid.
        NumOfRow = grdCartable.Items.Count

        For i = 0 To NumOfRow - 1
            Dim Cell As GridTableCell          'The Cell

            For Each Cell In grdCartable.Items(i).Cells

                ' Columns are matched by UniqueName here. The styling below reaches cells by
                ' position.
                If Cell.Column.UniqueName = "SHOM_SABT" Or
                    Cell.Column.UniqueName = "SABT_DATE" Or
                    Cell.Column.UniqueName = "SHOM_NAME" Or
                    Cell.Column.UniqueName = "TAR_NAMEH" Then
                    Cell.Text = Num2Farsi(Cell.Text)
                End If

            Next
            'Make rows bold if Mail has not been read
            If GetGridItemText(grdCartable.Items(i), "MAILREAD") Then

                For j = 0 To grdCartable.Items(i).Cells.Count - 1
                    grdCartable.Items(i).Cells(j).ForeColor = Drawing.Color.Black
                Next

                ' The eleventh-index cell is compared with FCurrentDate by position. Read rows
                ' whose value equals the current date get the brown and yellow highlight, so
                ' reordering grid columns changes which value is tested.
                If grdCartable.Items(i).Cells(11).Text.Trim = FCurrentDate Then

                    For j = 0 To grdCartable.Items(i).Cells.Count - 1
                        grdCartable.Items(i).Cells(j).BackColor = Drawing.Color.Brown
                        grdCartable.Items(i).Cells(j).ForeColor = Drawing.Color.Yellow
                        grdCartable.Items(i).Cells(j).Font.Bold = True
                        grdCartable.Items(i).Cells(j).Font.Size = 8
                    Next
                End If

                ' The first control of the visitedImg cell must be an ImageButton, or this cast
                ' throws.
                Dim img As Web.UI.WebControls.ImageButton = grdCartable.Items(i)("visitedImg").Controls(0)
                img.ImageUrl = "Images/mail-open.png"

            Else
                For j = 0 To grdCartable.Items(i).Cells.Count - 1
                    grdCartable.Items(i).Cells(j).ForeColor = Drawing.Color.DarkBlue
                    grdCartable.Items(i).Cells(j).Font.Bold = True
                    grdCartable.Items(i).Cells(j).Font.Size = 8
                Next

                Dim img As Web.UI.WebControls.ImageButton = grdCartable.Items(i)("visitedImg").Controls(0)
                img.ImageUrl = "Images/mail.png"

            End If

            ' The cell at index 8 gets the row's index on this page as its ID.
            grdCartable.Items(i).Cells(8).ID = i.ToString()
            ' DataKeyValues is indexed by the same item index, so gg must be among the grid's data
            ' keys. The split yields the three values packed in FillGrid.
            params = Split(DirectCast(grdCartable.MasterTableView.DataKeyValues(i), Hashtable)("gg").ToString, ";")
            ShomSabt = params(0) : Girande = params(1) : SerialNo = params(2)
            strSql = "select Sharh  from  SharhErjaIn  WHERE ltrim(rtrim(SHOM_SABT))='" & ShomSabt & "' AND GIRANDE=" & Girande & " AND SerialNo =" & SerialNo
            ' The keys are written unquoted into the Test call. The padding from str() on Girande
            ' and SerialNo is plain whitespace inside the script.
            grdCartable.Items(i).Attributes.Add("oncontextmenu", "Test(" & ShomSabt & "," & Girande & "," & SerialNo & ")")
        Next
    End Sub

    ''' <summary>
    ''' Binds four dropdowns over one open connection. The personal archive table is fetched once
    ''' and reused by two lists. The archive handlers treat index 0 as no choice and check
    ''' SelectedIndex &gt; 0.
    ''' </summary>
    Private Sub FullUserSetting()
        Using MyCn As New SqlConnection(ConnStr)
            MyCn.Open()

            DrpDnErjaCmdBay.DataSource = TypeOfDscr.GetDataTable(Cnv2Int(UserInfo.Code), MyCn, Nothing, 15)
            DrpDnErjaCmdBay.DataTextField = "Dscr"
            DrpDnErjaCmdBay.DataValueField = "User_Code"
            DrpDnErjaCmdBay.DataBind()
            Dim tbl As DataTable = Input_PersArchive_Define.GetDataTable(Cnv2Int(UserInfo.Code), MyCn, Nothing, 15)
            DrpDnPerBayegani1.DataSource = tbl
            DrpDnPerBayegani1.DataTextField = "Dscr"
            DrpDnPerBayegani1.DataValueField = "Code"
            DrpDnPerBayegani1.DataBind()

            '---------------------------------------------------------------
            DrpDnPersonalArchive.DataSource = tbl
            DrpDnPersonalArchive.DataTextField = "Dscr"
            DrpDnPersonalArchive.DataValueField = "Code"
            DrpDnPersonalArchive.DataBind()

            '-----------------------------------------------------------------
            DrpDnMailType.DataSource = TypeMail.GetDataTable(MyCn, 15)
            DrpDnMailType.DataTextField = "dscr"
            DrpDnMailType.DataValueField = "Code"
            DrpDnMailType.DataBind()

        End Using
    End Sub

    ''' <summary>
    ''' A command on any data row selects only that row: all highlights and checkboxes are cleared,
    ''' then the clicked row is marked. The letter is then loaded and either opened in the viewer
    ''' window or reported as no longer located with this user.
    ''' </summary>
    Protected Sub grdCartableEghdam_ItemCommand(ByVal sender As Object, ByVal e As GridCommandEventArgs) Handles grdCartable.ItemCommand

        Dim ch As CheckBox, gg As String()
        Dim ShomSabt As String
        Dim params As String, WasErja As Boolean, i As Integer
        Dim tmpGirande As Integer, tmpSerialNo As Integer
        ' ItemIndex -1 excludes non-data items such as header rows.
        If Not (e.Item Is Nothing) And e.Item.ItemIndex <> -1 Then
            ' The saved page index is what Page_Load restores after a redirect back with a
            ' message.
            Session("PageIndex") = grdCartable.CurrentPageIndex
            For i = 0 To grdCartable.Items.Count - 1
                grdCartable.Items(i).BackColor = Drawing.Color.White
                ' The checkbox is taken by position as the second control of the cell at index 9.
                ' The archive and change handlers read the same position.
                ch = grdCartable.Items(i).Cells(9).Controls(1)
                ch.Checked = False
            Next

            grdCartable.Items(e.Item.ItemIndex).BackColor = Drawing.Color.FromArgb(255, 255, 153)
            ch = grdCartable.Items(e.Item.ItemIndex).Cells(9).Controls(1)
            ch.Checked = True
            params = DirectCast(grdCartable.MasterTableView.DataKeyValues(e.Item.ItemIndex), Hashtable)("gg").ToString

            gg = params.Split(";"c)
            ShomSabt = gg(0) : tmpGirande = Cnv2Int(gg(1)) : tmpSerialNo = Cnv2Int(gg(2))
            WasErja = False
            Using MyCn As New SqlClient.SqlConnection(ConnStr)
                MyCn.Open()
                Dim objInput As New Automation.Input(ShomSabt, tmpGirande, tmpSerialNo, MyCn, Nothing, True)
                ' The grid lists only rows located with this user. A LOCATION that no longer
                ' matches means the letter was moved after the grid was filled.
                If objInput.LOCATION = Cnv2Int(UserInfo.Code) Then
                    InputObj = objInput
                    ' The first open marks the letter visited, then refills and rebinds so the row
                    ' loses its unread styling at once.
                    If objInput.MailRead = False Then
                        objInput.SetVisited(True, MyCn)
                        FillGrid(Session("SortField"))
                        grdCartable.DataBind()
                    End If
                Else
                    WasErja = True
                End If
            End Using
            If WasErja Then
                GlUtils.ShowMsg(Master, "توجه", "این نامه  قبلا بازگشت داده شده است", 350)
            Else
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "modal",
                                                    GlUtils.GetWinOpenScript("InputViewerErja.aspx?ID=erja", ScreenAvailWidth, ScreenAvailHeight), False)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Archives every checked row in its own transaction. Each row sets VAZ_NAMEH to 2, which drops
    ''' it from all three tab filters. It also adds a type 3 Input_SharhErja record, appends the
    ''' archive note to SharhErjaIn, and optionally files the row under the chosen personal archive.
    ''' </summary>
    Private Sub btnErjaBay_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnErjaBay.Click
        Dim MyCn As SqlConnection = New SqlConnection(Session("ConnStr")), SHOM_SABT As String, Where As String
        Dim Girande As String, SerialNo As String, params As String()
        Dim i As Integer, IsChecked As Byte, ch As CheckBox, _Sharh As Automation.Input_SharhErjaIn
        Dim Sharh As Automation.Input_SharhErja
        Dim objPers_Archive As Automation.Input_PersArchive
        ' The note is built once before the loop, so every archived row receives identical text.
        strSharh = "(*)" & Environment.NewLine & " بایگانی توسط:  " & UserInfo.FullName & vbCr
        ' When a substitute is acting, the note also names the user held in Karbar.
        If Karbar_Janeshinkonande IsNot Nothing Then
            strSharh += " ( بواسطه  جانشین : " + DirectCast(Karbar, Automation.j_Karbar).Full_Name + ")" & vbCr
        End If
        If txtOrderBaygani.Text <> "" Then strSharh += " دستور بايگاني:  " + txtOrderBaygani.Text & vbCr
        ' A FCurrentDate shaped as YYYY?MM?DD is rewritten here as DD/MM/YYYY.
        strSharh += " تاريخ بايگاني:  " & Right(FCurrentDate, 2) & "/" & Mid(FCurrentDate, 6, 2) & "/" & Left(FCurrentDate, 4) & vbCr
        strSharh += " ساعت بايگاني:  " & InTime & vbCr & vbCr & vbCr
        IsChecked = 0
        Try
            MyCn.Open()
            For i = 0 To grdCartable.Items.Count - 1
                ch = grdCartable.Items(i).Cells(9).Controls(1)
                If ch.Checked Then
                    Try
                        params = Split(DirectCast(grdCartable.MasterTableView.DataKeyValues(i), Hashtable)("gg").ToString, ";")
                        SHOM_SABT = Trim(params(0)) : Girande = Trim(params(1)) : SerialNo = params(2)
                        Where = "WHERE ltrim(rtrim(SHOM_SABT))='" & Trim(SHOM_SABT) & "' AND Girande=" & Girande & " AND  SerialNo = " & SerialNo
                        ' One transaction per row means a failure on one letter rolls back only
                        ' that letter's update, note and archive entry.
                        MyTrans = MyCn.BeginTransaction()
                        strSql = "update  Input  set  VAZ_NAMEH = 2 " & Where
                        GlUtils.ExecuteNonQuery(MyCn, strSql, MyTrans, 15)
                        Sharh = New Automation.Input_SharhErja
                        Sharh.SHOM_SABT = SHOM_SABT : Sharh.TYPE = 3 : Sharh.DSCR = txtOrderBaygani.Text : Sharh.Girande = Girande : Sharh.SerialNo = SerialNo
                        Sharh.Insert(MyCn, MyTrans)

                        _Sharh = New Automation.Input_SharhErjaIn(SHOM_SABT, MyCn, MyTrans, Girande, SerialNo)
                        _Sharh.Sharh = _Sharh.Sharh & strSharh
                        _Sharh.Update(MyCn, MyTrans)

                        ' Index 0 of the personal archive list means no personal archive, so no
                        ' Input_PersArchive row is written.
                        If DrpDnPerBayegani1.SelectedIndex > 0 Then
                            objPers_Archive = New Automation.Input_PersArchive
                            objPers_Archive.SHAKH_COD = Cnv2Long(DrpDnPerBayegani1.SelectedItem.Value) : objPers_Archive.SHOM_SABT = SHOM_SABT : objPers_Archive.Girande = Girande : objPers_Archive.SerialNo = SerialNo
                            objPers_Archive.Insert(MyCn, MyTrans)

                        End If
                        MyTrans.Commit()

                        IsChecked = 1
                    Catch ex As Exception
                        MyTrans.Rollback()
                        ' IsChecked keeps the outcome of the last checked row processed. If row A
                        ' fails and a later row B succeeds, the value ends at 1 and the success
                        ' message is shown.
                        IsChecked = 2
                    End Try
                End If
            Next
            If IsChecked = 1 Then
                MyMsg = "نامه های مورد نظر بایگانی دائم شد"
                ' The grid is refilled only on success, so archived rows disappear from the
                ' current tab.
                FillGrid(Session("SortField"))
                grdCartable.DataBind()
            Else
                If IsChecked = 0 Then
                    MyMsg = "موردی انتخاب نشده"
                Else
                    MyMsg = "خطا !!! بایگانی نشد"
                End If
            End If
        Catch ex As Exception
        Finally
            ' The connection is closed in Finally even when opening it or a row's work fails.
            MyCn.Close()
        End Try
        GlUtils.ShowMsg(Master, "توجه", MyMsg, 350)
    End Sub


    ''' <summary>
    ''' Changes NOE_NAMEH of every checked row to the selected mail type inside a single
    ''' transaction, so one failure rolls back every row. A note recording the old and new values is
    ''' appended to each row's SharhErjaIn text.
    ''' </summary>
    Private Sub btnOkChange_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOkChange.Click
        Dim MyCn As SqlConnection = New SqlConnection(Session("ConnStr")), SHOM_SABT As String, Where As String
        Dim Girande As String, SerialNo As String, params As String()
        Dim i As Integer, IsChecked As Boolean
        Dim ch As CheckBox, ShakhCod As String, Sharh As String
        Try
            MyCn.Open()
            MyTrans = MyCn.BeginTransaction()
            IsChecked = False
            For i = 0 To grdCartable.Items.Count - 1

                ch = grdCartable.Items(i).Cells(9).Controls(1)
                ' The rendered text of the cell at index 3 is captured before the update and
                ' written into the note as the previous value.
                ShakhCod = grdCartable.Items(i).Cells(3).Text
                If ch.Checked Then
                    IsChecked = True
                    params = Split(DirectCast(grdCartable.MasterTableView.DataKeyValues(i), Hashtable)("gg").ToString, ";")
                    SHOM_SABT = params(0) : Girande = Trim(params(1)) : SerialNo = params(2)
                    Where = "WHERE ltrim(rtrim(SHOM_SABT))='" & Trim(SHOM_SABT) & "' AND Girande=" & Girande & " AND  SerialNo = " & SerialNo


                    strSql = "UPDATE INPUT SET NOE_NAMEH = @NoeNameh " & Where
                    Using cmdType As New SqlCommand(strSql, MyCn, MyTrans)
                        cmdType.CommandTimeout = 15
                        ' Only the new type is passed as a parameter. The keys are still spliced
                        ' into Where.
                        cmdType.Parameters.AddWithValue("@NoeNameh", DrpDnMailType.SelectedValue)
                        cmdType.ExecuteNonQuery()
                    End Using


                    ' ByUser is assigned only in the substitute branch. In the other branch it
                    ' contributes nothing unless set earlier in this request.
                    If Session("JaneshinName") <> "" Then
                        ByUser = " (توسط: " + Session("JaneshinName") + ")"
                        strSharh = " تغییر فوریت  توسط جانشین: " + Session("JaneshinName") + vbCr
                    Else
                        strSharh = " تغییر فوریت توسط:  " & UserInfo.FullName & ByUser & vbCr
                    End If
                    strSharh += " شرح:" & ShakhCod & "--->" & DrpDnMailType.SelectedItem.Text & vbCr
                    strSharh += " تاريخ تغییر فوریت:  " & Right(FCurrentDate, 2) & "/" & Mid(FCurrentDate, 6, 2) & "/" & Left(FCurrentDate, 4) & vbCr
                    strSharh += " ساعت تغییر فوریت:  " & InTime & vbCr & vbCr & vbCr
                    strSql = "SELECT Sharh FROM SharhErjaIn " + Where
                    Sharh = String.Empty
                    Dim objSharh As Object = GlUtils.ExecuteScalar(strSql, MyCn, MyTrans, 15)
                    ' The note is appended only when a SharhErjaIn row exists with a non-null
                    ' Sharh. A missing row is left missing, and the type change still happens.
                    If objSharh IsNot Nothing And Not objSharh Is DBNull.Value Then
                        Sharh = objSharh.ToString()
                        strSql = "UPDATE  SharhErjaIn  set Sharh = @Sharh " & Where
                        Using cmd As New SqlCommand(strSql, MyCn, MyTrans)
                            cmd.Parameters.AddWithValue("@Sharh", Sharh + strSharh & " ")
                            cmd.ExecuteNonQuery()
                        End Using
                    End If
                End If
            Next
            ' The commit comes once after the loop. Until then no row's change is visible to other
            ' connections.
            MyTrans.Commit()


            If IsChecked Then
                MyMsg = " فوریت نامه های انتخاب شده تغییر کرد"
                FillGrid(Session("SortField"))
                grdCartable.DataBind()
            Else
                MyMsg = "موردی انتخاب نشده"
            End If
        Catch ex As Exception
            ' MyTrans is checked for Nothing because the exception may occur before
            ' BeginTransaction.
            If MyTrans IsNot Nothing Then MyTrans.Rollback()
            MyMsg = "خطا !!! ......."
        Finally
            MyCn.Close()
        End Try
        GlUtils.ShowMsg(Master, "توجه", MyMsg, 350)
    End Sub
    ''' <summary>
    ''' Inserts one MYBAY row for each checked row when a personal archive is chosen, stamped with
    ''' FCurrentDate and the signed-in user code. Letter state is unchanged, so rows stay in the
    ''' cartable.
    ''' </summary>
    Protected Sub btnOkPersonalArchive_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOkPersonalArchive.Click
        Dim MyCn As SqlConnection = New SqlConnection(Session("ConnStr")), SHOM_SABT As String, Where As String
        Dim Girande As String, SerialNo As String, params As String()
        Dim i As Integer, IsChecked As Boolean, ch As CheckBox

        Try
            MyCn.Open()
            IsChecked = False
            For i = 0 To grdCartable.Items.Count - 1
                ch = grdCartable.Items(i).Cells(9).Controls(1)
                If ch.Checked Then
                    ' IsChecked depends only on the checkboxes, so the personal-archive message
                    ' appears whenever a row is checked, whatever the dropdown index.
                    IsChecked = True
                    params = Split(DirectCast(grdCartable.MasterTableView.DataKeyValues(i), Hashtable)("gg").ToString, ";")
                    SHOM_SABT = params(0) : Girande = Trim(params(1)) : SerialNo = params(2)
                    Where = "WHERE ltrim(rtrim(SHOM_SABT))='" & Trim(SHOM_SABT) & "' AND Girande=" & Girande & " AND  SerialNo = " & SerialNo
                    If DrpDnPersonalArchive.SelectedIndex > 0 Then
                        strSql = "INSERT INTO MYBAY (SHAKH_COD,SHOM_SABT,SABT_DATE,User_Code,Girande, SerialNo) values (" & DrpDnPersonalArchive.SelectedItem.Value _
                                    & ",'" & SHOM_SABT & "','" & FCurrentDate & "'," & UserInfo.Code.ToString & "," & Girande & "," & SerialNo & ")"
                        ' A failing insert for one row is swallowed, so the remaining checked rows
                        ' are still attempted.
                        Try
                            GlUtils.ExecuteNonQuery(MyCn, strSql, MyTrans, 15)
                        Catch ex As Exception
                        End Try
                    End If
                End If
            Next
            If IsChecked Then
                MyMsg = "نامه های مورد نظر بایگانی شخصی شد"
                FillGrid(Session("SortField"))
                grdCartable.DataBind()
            Else
                MyMsg = "موردی انتخاب نشده"
            End If
        Catch ex As Exception
            MyMsg = "خطا !!! بایگانی نشد"
        Finally
            MyCn.Close()
        End Try
        GlUtils.ShowMsg(Master, "توجه", MyMsg, 350)
    End Sub

    ''' <summary>
    ''' Accepts a sort expression only if it equals, ignoring case, the SortExpression of a grid
    ''' column. Null or empty input and columns without an expression never match.
    ''' </summary>
    Private Function IsGridSortExpression(ByVal expr As String) As Boolean
        If String.IsNullOrEmpty(expr) Then Return False
        For Each col As GridColumn In grdCartable.MasterTableView.Columns
            If Not String.IsNullOrEmpty(col.SortExpression) AndAlso String.Equals(col.SortExpression, expr, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Accepted sorts replace the whole ORDER BY, so the unread-first ordering from Page_Load is
    ''' dropped after any column click.
    ''' </summary>
    Protected Sub grdCartableEghdam_SortCommand(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridSortCommandEventArgs) Handles grdCartable.SortCommand
        If Not IsGridSortExpression(e.SortExpression) Then
            e.Canceled = True
            Exit Sub
        End If
        ' Trim removes the leading space stored with the direction. The toggle is shared by all
        ' columns, so each click on any column flips it.
        If Trim(Session("SortDirection")) = "DESC" Then
            Session("SortDirection") = " ASC"
        Else
            Session("SortDirection") = " DESC"
        End If
        ' With expression X and a stored " DESC", the new SortField becomes "X ASC". The leading
        ' space keeps the two words apart.
        Session("SortField") = e.SortExpression + Session("SortDirection")
        FillGrid(Session("SortField"))
        grdCartable.DataBind()
    End Sub

    ''' <summary>
    ''' Each tab swaps in its own session filter. Tab 0 shows Roonevesht = 0, tab 1 Roonevesht = 1,
    ''' and tab 2 MARK = '1'. Any other index keeps the previous filter.
    ''' </summary>
    Protected Sub inCartableTap_TabClick(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadTabStripEventArgs) Handles inCartableTap.TabClick
        Dim ts As RadTabStrip = DirectCast(sender, RadTabStrip)
        Me.ViewState("tabIndex") = ts.SelectedIndex
        Select Case ts.SelectedIndex.ToString
            Case "0"
                Session("GridCondition") = " VAZ_NAMEH=1   AND A.LOCATION=" + UserInfo.Code.ToString + "  AND MARK = '0'  AND Roonevesht = 0"
            Case "1"
                Session("GridCondition") = " VAZ_NAMEH=1   AND A.LOCATION=" + UserInfo.Code.ToString + "  AND MARK = '0'  AND Roonevesht = 1"
            Case "2"
                Session("GridCondition") = " VAZ_NAMEH=1   AND A.LOCATION=" + UserInfo.Code.ToString + "  AND MARK = '1' "
        End Select
        FillGrid(Session("SortField"))
        grdCartable.DataBind()
    End Sub

    ''' <summary>
    ''' The grid raises this when it needs data, such as on first render or paging. The grid binds
    ''' on its own afterwards, so no DataBind call is needed here.
    ''' </summary>
    Protected Sub grdCartableEghdam_NeedDataSource(ByVal sender As Object, ByVal e As GridNeedDataSourceEventArgs) Handles grdCartable.NeedDataSource
        FillGrid(Session("SortField"))
    End Sub

    ''' <summary>
    ''' Styling runs after every bind, so colours, icons and digit conversion are reapplied whenever
    ''' the grid is rebound.
    ''' </summary>
    Protected Sub grdCartableEghdam_DataBound(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdCartable.DataBound
        grdCartableEghdam_Load()
    End Sub

    ''' <summary>
    ''' Paging needs no code here, because the grid refetches through NeedDataSource when the page
    ''' index changes.
    ''' </summary>
    Protected Sub grdCartable_PageIndexChanged(ByVal sender As Object, ByVal e As GridPageChangedEventArgs) Handles grdCartable.PageIndexChanged
    End Sub
End Class
