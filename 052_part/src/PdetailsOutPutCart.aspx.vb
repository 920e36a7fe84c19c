Imports Automation
Imports Automation.CSCode
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web
Imports System.Web.UI

Imports Pririnex.Utility.DateTimeSuit
Imports System.Web.UI.WebControls
Imports OpenXmlGemBox

''' <summary>
''' Code-behind for the page where an outgoing letter is typed, edited, attached to, temporarily
''' saved, sent or deleted. The letter being worked on lives in UserSession.outputObj between
''' requests. The list boxes that client script can change are mirrored into hidden fields, and
''' those fields are read back on every load.
''' </summary>
Public Class pDetailsOutPutCart
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the raw "dd" query value for this request. When it is not Nothing, the page opened an
    ''' existing letter, and SaveDOC redirects back instead of clearing the form.
    ''' </summary>
    Private MySetting As String
    ''' <summary>
    ''' Message shared between SaveDOC and its callers. SaveDOC resets it, and callers reuse it for
    ''' the log entry, so it must be read after the save finishes.
    ''' </summary>
    Private MyMsg As String
    Private ErrMsg As String
    ''' <summary>
    ''' inTime is captured once per save so that every child row of a new letter gets the same type
    ''' time.
    ''' </summary>
    Private strSql As String, inTime As String
    ''' <summary>
    ''' Class-level counter used by the signer loop in SaveDOC.
    ''' </summary>
    Private i As Integer
    Private MyDocChanged As Boolean

    ''' <summary>
    ''' Transaction opened by SaveDOC. btnDelete_Click declares its own local transaction and does
    ''' not use this field.
    ''' </summary>
    Dim MyTrans As System.Data.SqlClient.SqlTransaction

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        'CodeGen: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Runs on every request. It checks access, restores the client-edited lists from their hidden
    ''' fields, and fills the form only on the first load.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If IsNothing(UserInfo.Code) Then Response.Redirect("plogin.aspx?ID=20", True)
        ' The user's access string must contain the letter Q to use this page at all.
        If InStr(UserInfo.AccessLimit, "Q") = 0 Then Response.Redirect("pMainPanel.aspx?ID=2")
        Response.Cache.SetCacheability(HttpCacheability.NoCache)

        ' J and K in the access string control whether the viewers for the Atfi and Payro letters
        ' are shown.
        If Not UserInfo.AccessLimit.Contains("J") Then btnShowAtfi.Visible = False
        If Not UserInfo.AccessLimit.Contains("K") Then btnShowPayro.Visible = False

        ' The hidden fields are read back before anything else, because client script
        ' (UpdateGirande and the others) edits the lists in the browser. Reading them first makes
        ' the server-side Items match what the user sees before any click handler runs.
        Try
            GlUtils.txtViewState2ListBox(Me.lstSignersViewState, Me.lstSigners)
            GlUtils.txtViewState2ListBox(Me.lstReciveViewState, Me.lstRecive)
            GlUtils.txtViewState2ListBox(Me.lstReciveRooViewState, Me.lstReciveRoo)
            GlUtils.txtViewState2ListBox(Me.lstAtfiViewState, Me.lstAtfi)
            GlUtils.txtViewState2ListBox(Me.lstPayroViewState, Me.lstPayro)

            ' When present, "dd" must hold three semicolon-separated parts: type code, type date,
            ' type time. These identify the stored letter to open.
            MySetting = Request.QueryString("dd")

            If Not IsPostBack Then
                GlUtils.RegLog("Entrance", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "")

                ' Seeds the session with a one-byte array and a false changed flag. The Word
                ' editing pages can then find these keys in the session.
                Dim OldDoc() As Byte = {50}
                Session("OldDoc") = OldDoc
                Session("DocChanged") = False
                ' Single clicks on the recipient lists run client script. A double click clears
                ' the selection in the browser only, with no postback.
                lstRecive.Attributes.Add("onclick", "UpdateGirande()")
                lstReciveRoo.Attributes.Add("onclick", "UpdateGirande()")
                lstRecive.Attributes.Add("ondblclick", "document.getElementById(this.id).selectedIndex = -1")
                lstReciveRoo.Attributes.Add("ondblclick", "document.getElementById(this.id).selectedIndex = -1")
                lstAtfi.Attributes.Add("onclick", "SetCurrentAtfi()")
                lstPayro.Attributes.Add("onclick", "SetCurrentPayro()")


                ' Priority choices come from TYPEMAIL, and letterhead choices come from UserPaper.
                ' Both must be bound before ClearForm, which selects items by index in these
                ' lists.
                strSql = "select * from TYPEMAIL"
                GlUtils.Bind2DropDownList(Session("ConnStr"), cmdNoName, strSql, "dscr", "code", False)

                strSql = "select dscr,serial from UserPaper"
                GlUtils.Bind2DropDownList(Session("ConnStr"), lstPaper, strSql, "dscr", "serial", True)

                ' ClearForm runs even when an existing letter follows. It replaces outputObj with
                ' a fresh Output, so FillForm starts from an empty form.
                Call ClearForm()
                ' Split with fewer than three parts makes Parts(1) or Parts(2) throw. The catch
                ' below then shows the message and the form stays empty.
                If MySetting <> Nothing Then
                    Dim Parts() As String = Split(MySetting, ";")
                    Dim TypeCode As Integer = GlUtils.Cnv2Int(Trim(Parts(0)))
                    Dim TypeDate As String = Trim(Parts(1))
                    Dim TypeTime As String = Trim(Parts(2))
                    FillForm(TypeCode, TypeDate, TypeTime)
                Else
                    ' With no letter to open, the page counts as a new-letter page. SaveChangedDoc
                    ' later compares against this exact value.
                    Session("NewNotFinishedEdited") = "MainPanel.aspx"
                End If
            End If
            ' The session's return page decides the header. Only a page opened from
            ' NotFinished.aspx keeps the referral-description button visible.
            Select Case Session("NewNotFinishedEdited")
                Case "NotFinished.aspx"
                    lblHeader.InnerText = Session("TypeTitle")
                Case Else
                    lblHeader.InnerText = "تایپ نامه های جدید"
                    btnSharhErja.Visible = False
            End Select
        Catch ex As Exception
            GlUtils.ShowMsg(Master, "خطا", ex.Message, 350)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the stored letter identified by code, date and time into UserSession.outputObj, then
    ''' copies its fields and child lists into the controls. Each list is copied into its hidden
    ''' field right after filling, so the next postback restores the same items.
    ''' </summary>
    Private Sub FillForm(ByVal TypeCode As Integer, ByVal TypeDate As String, ByVal TypeTime As String)
        Try
            Using MyConn As New SqlClient.SqlConnection(Session("ConnStr"))
                MyConn.Open()

                Dim MyOutput As Output
                ' Builds the letter from the database using the open connection and no
                ' transaction.
                MyOutput = New Output(TypeCode, TypeDate, TypeTime, MyConn, Nothing, True)

                ' Stored in the session so later postbacks (attach, save, delete) work on this
                ' same object instead of reloading it.
                UserSession.outputObj = MyOutput

                ' Signers are added in stored order. SaveDOC treats the last entry as the final
                ' signer and numbers the rows from one by position.
                For Each ParafDr As Automation.Output_ParafTable In MyOutput.OutParafTable.OutParafCollection
                    Me.lstSigners.Items.Add(ParafDr.SignerName)
                    Me.lstSigners.Items(Me.lstSigners.Items.Count - 1).Value = CStr(ParafDr.SignerCode)
                Next
                GlUtils.ListBox2lstboxVeiwState(lstSigners, lstSignersViewState)

                ' SelectedValue on these lists needs the stored values to exist among the bound
                ' items from Page_Load.
                Me.lstPaper.SelectedValue = CStr(MyOutput.FORMNO)
                Me.cmdNoName.SelectedValue = CStr(MyOutput.Priority)
                Me.txtSubject.Text = MyOutput.MOZOU
                Me.txtSummary.Text = MyOutput.KholaseMokatebe
                Me.txtDscrPay.Text = MyOutput.SHARH_PAY

                ' Main recipients and copy recipients come from separate queries but bind the same
                ' fields. The value field GirCode must carry the "code|flag" form that SaveDOC
                ' splits.
                Me.lstRecive.DataSource = Automation.j_Girande.GetDataTable_GirAsli(TypeCode, TypeDate, TypeTime, MyConn)
                Me.lstRecive.DataTextField = "GirandeAshkhas"
                Me.lstRecive.DataValueField = "GirCode"
                Me.lstRecive.DataBind()
                GlUtils.ListBox2lstboxVeiwState(lstRecive, lstReciveViewState)

                Me.lstReciveRoo.DataSource = Automation.j_Girande.GetDataTable_GirRoonevesht(TypeCode, TypeDate, TypeTime, MyConn)
                Me.lstReciveRoo.DataTextField = "GirandeAshkhas"
                Me.lstReciveRoo.DataValueField = "GirCode"
                Me.lstReciveRoo.DataBind()
                GlUtils.ListBox2lstboxVeiwState(lstReciveRoo, lstReciveRooViewState)
                ' Writes the letter body out for this page so the Word container can open it.
                MyOutput.OutMatn.CreateDocOrImagesInUserTmpPath("pDetailsOutPutCart", False, True)

                If MyOutput.OutAtfi Is Nothing = False Then
                    Me.lstAtfi.Items.Clear()
                    For Each dr As DataRow In MyOutput.OutAtfi.dtAllAtfi.Rows
                        Me.lstAtfi.Items.Add(dr("SHOM_ATFI"))
                        ' Each item shows the reference number as text. Its value is the date
                        ' rebuilt as year/month/day from the stored DATE_ATFI.
                        Me.lstAtfi.Items(Me.lstAtfi.Items.Count - 1).Value = DateTimeUtil.GetYear(dr("DATE_ATFI")) & "/" & DateTimeUtil.GetMonth(dr("DATE_ATFI")) & "/" & DateTimeUtil.GetDay(dr("DATE_ATFI"))
                    Next
                    ' The entry fields are set from the first item, which assumes the collection
                    ' returned at least one row.
                    txtShomAtfi.Value = lstAtfi.Items(0).Text
                    DateTimeUtil.Date_SetControls(Me.txtAtfiYear, Me.txtAtfiMonth, Me.txtAtfiDay, lstAtfi.Items(0).Value, True)
                    GlUtils.ListBox2lstboxVeiwState(lstAtfi, lstAtfiViewState)
                End If
                If MyOutput.OutPayro Is Nothing = False Then
                    Me.lstPayro.Items.Clear()
                    For Each dr As DataRow In MyOutput.OutPayro.dtAllPayro.Rows
                        Me.lstPayro.Items.Add(dr("SHOM_PAYR"))
                        Me.lstPayro.Items(Me.lstPayro.Items.Count - 1).Value = DateTimeUtil.GetYear(dr("DATE_PAYR")) & "/" & DateTimeUtil.GetMonth(dr("DATE_PAYR")) & "/" & DateTimeUtil.GetDay(dr("DATE_PAYR"))
                    Next
                    txtShomPayro.Value = lstPayro.Items(0).Text
                    DateTimeUtil.Date_SetControls(Me.txtPayroYear, Me.txtPayroMonth, Me.txtPayroDay, lstPayro.Items(0).Value, True)
                    GlUtils.ListBox2lstboxVeiwState(lstPayro, lstPayroViewState)
                End If
                ' Copies the stored referral description and binds the in-memory attachment table.
                ' btnAttach_Click and btnDel_Click then edit that same table.
                Me.txtSharheErja.Value = MyOutput.outSharhErja.sharherja_All
                Me.lstAttach.DataSource = MyOutput.OutAttachedFiles.dtOutAttachedFiles
                Me.lstAttach.DataTextField = "AttachedFileName"
                Me.lstAttach.DataValueField = "FileOutputAttachID"
                Me.lstAttach.DataBind()


            End Using

        Catch ex As Exception
            GlUtils.ShowMsg(Master, "خطا", ex.Message, 350)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the current letter. A letter with no MOZOU was never saved, so only the form is
    ''' cleared. Otherwise DeleteAll runs in its own transaction and the page returns to the
    ''' session's return page.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelete.Click
        Dim MyOutput = UserSession.outputObj
        If MyOutput.MOZOU Is Nothing Then
            MyMsg = "نامه مورد نظرحذف شد!"
            ClearForm()
        Else
            Using MyConn As New SqlClient.SqlConnection(UserSession.ConnStr)
                MyConn.Open()
                ' This local transaction shadows the class field, so a delete never touches
                ' SaveDOC's transaction.
                Dim MyTrans As SqlClient.SqlTransaction = MyConn.BeginTransaction
                Try
                    MyOutput.DeleteAll(MyConn, MyTrans)
                    MyTrans.Commit()
                Catch ex As Exception
                    MyTrans.Rollback()
                    MyMsg = ex.Message
                    GlUtils.ShowMsg(Master, "خطا", MyMsg, 350)
                End Try
            End Using
            ' MyMsg is only set when the delete failed. An unset string field compares equal to
            ' String.Empty in VB, so success reaches the redirect.
            If MyMsg = String.Empty Then
                MyMsg = "نامه مورد نظرحذف شد!"
                Session("MyMsg") = "نامه مورد نظرحذف شد!"
                Session("SabtShod") = "1"
                ' Redirect(..., False) lets the request continue, so the log line below still
                ' runs.
                Response.Redirect(Session("NewNotFinishedEdited"), False)
            End If
        End If
        GlUtils.RegLog(" btnDelete_Click / " & MyMsg, System.IO.Path.GetFileName(Request.Path), "", "", "", "", "")

    End Sub

    ''' <summary>
    ''' Resets the page to a blank new letter. It clears the shared output elements, replaces
    ''' outputObj with a fresh Output, and empties every list and its hidden field so the next load
    ''' restores nothing.
    ''' </summary>
    Private Sub ClearForm()

        GlUtils.ClearAllOutputElements()
        ' A fresh Output has no MOZOU, which SaveDOC and btnDelete_Click read as an unsaved
        ' letter.
        UserSession.outputObj = New Output

        Ttxt.Text = ""
        Me.lstAtfi.Items.Clear()
        Me.lstPayro.Items.Clear()
        Me.txtShomAtfi.Value = ""
        Me.txtShomPayro.Value = ""
        Me.lstSignersViewState.Value = String.Empty
        Me.lstReciveViewState.Value = String.Empty
        Me.lstReciveRooViewState.Value = String.Empty
        Me.lstAtfiViewState.Value = String.Empty
        Me.lstPayroViewState.Value = String.Empty
        Me.cmdNoName.ClearSelection()
        ' If the session's office name contains the given text (case-insensitive), the fourth
        ' priority item is preselected, otherwise the second. TYPEMAIL must therefore bind at
        ' least four rows.
        If InStr(Session("DabirkhaneName"), "محرمانه", CompareMethod.Text) > 0 Then
            Me.cmdNoName.Items(3).Selected = True
        Else
            Me.cmdNoName.Items(1).Selected = True
        End If

        Me.lstSigners.Items.Clear()
        Me.lstPaper.ClearSelection()
        ' Index 0 of the letterhead list is treated as no letterhead. SaveDOC and
        ' btnOpenWord_ServerClick both reject it.
        Me.lstPaper.Items(0).Selected = True
        Me.lstRecive.Items.Clear()
        Me.lstReciveRoo.Items.Clear()
        Me.lstAttach.Items.Clear()
        Me.lstAtfi.Items.Clear()
        Me.lstPayro.Items.Clear()

        ' Both date pickers default to the session's current date.
        DateTimeUtil.Date_SetControls(Me.txtAtfiYear, Me.txtAtfiMonth, Me.txtAtfiDay, UserSession.FCurrentDate, True)
        DateTimeUtil.Date_SetControls(Me.txtPayroYear, Me.txtPayroMonth, Me.txtPayroDay, UserSession.FCurrentDate, True)

        txtSubject.Text = "" : txtSummary.Text = "" : txtSignerName.Value = "" : txtSignerCode.Text = "" : txtDscrPay.Text = ""
        ' Resets the letterhead number that lstPaper_SelectedIndexChanged stores.
        Session("SarbargNo") = 0
    End Sub

    ''' <summary>
    ''' Validates the form, then writes the whole letter inside one transaction. An edited letter is
    ''' first removed with DeleteAll, then the header and every recipient, signer, Atfi, Payro and
    ''' attachment row are inserted again from the current controls. Returns True only after commit.
    ''' A failure rolls everything back and returns False.
    ''' </summary>
    Private Function SaveDOC(ByVal SendDoc As Boolean) As Boolean
        MyMsg = String.Empty
        Dim result As Boolean = False

        ' Checks run in a fixed order and only the first missing item is reported: recipient, then
        ' signer, then letterhead.
        If Me.lstRecive.Items.Count = 0 Then
            MyMsg = "گيرنده نامه مشخص نيست"
        ElseIf Me.lstSigners.Items.Count = 0 Then
            MyMsg = "امضاء کننده نامه مشخص نيست"
        ElseIf Me.lstPaper.SelectedValue = 0 Then
            MyMsg = "سربرگ انتخاب نشده!"
        End If
        If MyMsg <> String.Empty Then
            GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
            Exit Function
        End If

        ' Main and copy recipients are compared by display text. For example, the same person in
        ' both lists blocks the save before any database work.
        For c As Integer = 0 To lstRecive.Items.Count - 1

            If lstReciveRoo.Items.FindByText(lstRecive.Items(c).Text) IsNot Nothing Then
                MyMsg = "گیرنده و رونوشت نبایستی یکسان باشد"
                GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
                Exit Function
            End If
        Next

        inTime = DateTimeUtil.GetTime
        ' The body must already exist on the session object, set by the Word editing page. No
        ' connection is opened without it.
        Dim MyOutput As Output = UserSession.outputObj

        ' A letter whose body is still missing stops here.
        If MyOutput.OutMatn.matn Is Nothing Then
            MyMsg = "متن نامه وجود ندارد"
            GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
            Exit Function
        End If
        Using MyConn As New SqlClient.SqlConnection(UserSession.ConnStr)
            MyConn.Open()
            ' Only the last signer in the list is checked with IsFinalSigner. The signers before
            ' it are stored as paraf rows without this check.
            If Not j_Karbar.IsFinalSigner(GlUtils.Cnv2Int(Me.lstSigners.Items(Me.lstSigners.Items.Count - 1).Value), MyConn) Then
                MyConn.Close()
                GlUtils.ShowMsg(Me.Master, "توجه", "کاربر امضاکننده، مجوز امضا ندارد", 350)
                Exit Function
            End If
            ' Everything below, including DeleteAll on an existing letter, shares this
            ' transaction. A failure at any insert leaves the old stored letter in place.
            MyTrans = MyConn.BeginTransaction
            Try

                ' A letter with no MOZOU is new and gets its key from the current user, the
                ' session date and inTime. An existing letter keeps its key and has its rows
                ' deleted so they can be rewritten.
                If MyOutput.MOZOU Is Nothing Then
                    MyOutput.TYPE_CODE = GlUtils.Cnv2Int(UserInfo.Code)
                    MyOutput.TYPE_DATE = UserSession.FCurrentDate
                    MyOutput.TYPE_TIME = inTime
                Else
                    MyOutput.DeleteAll(MyConn, MyTrans)
                End If

                ' The referral description text differs between send and temporary save. It is
                ' written before the header insert, in the same transaction.
                Dim SharheErja As String = IIf(SendDoc, "تایپ و ارسال", "ثبت موقت")
                MyOutput.SetSharhErja_Output(SharheErja, "ارسال", MyConn, MyTrans, Nothing)

                MyOutput.Priority = GlUtils.Cnv2Int(Me.cmdNoName.SelectedValue)
                MyOutput.nomok = GlUtils.GetNoeMokatebe(lstAtfi, lstPayro)
                MyOutput.MOZOU = GlUtils.GetFilteredStr(Me.txtSubject.Text)
                MyOutput.SHARH_PAY = GlUtils.GetFilteredStr(Me.txtDscrPay.Text)
                MyOutput.KholaseMokatebe = GlUtils.GetFilteredStr(Me.txtSummary.Text)
                ' TAMAM is 1 for a sent letter and 0 for a temporary save. VAZ_NAMEH is always set
                ' to 2 here, and ESLAHI is always set to False.
                MyOutput.TAMAM = IIf(SendDoc = False, 0, 1)
                MyOutput.VAZ_NAMEH = 2
                MyOutput.FORMNO = GlUtils.Cnv2Byte(Me.lstPaper.SelectedValue)
                ' EMZA_CODE is the last signer, the same one checked by IsFinalSigner above.
                MyOutput.EMZA_CODE = GlUtils.Cnv2Int(Me.lstSigners.Items(Me.lstSigners.Items.Count - 1).Value)
                MyOutput.ESLAHI = False

                ' The header is inserted before its children, which are built from MyOutput and so
                ' carry its key.
                MyOutput.Insert(MyConn, MyTrans, True)

                Dim Girande1() As String
                For c As Integer = 0 To lstRecive.Items.Count - 1
                    ' Each recipient value has the form "code|flag". For 125|1, girande becomes
                    ' 125 and Dakheli becomes True, since any nonzero integer converts to True.
                    Girande1 = lstRecive.Items(c).Value.Split("|")
                    Dim MyGirande As New j_Girande(MyOutput)
                    MyGirande.girande = GlUtils.Cnv2Int(Girande1(0))
                    MyGirande.GirandeAshkhas = lstRecive.Items(c).Text
                    MyGirande.Dakheli = Convert.ToBoolean(GlUtils.Cnv2Int(Girande1(1)))
                    MyGirande.Roonevesht = False
                    MyGirande.Insert(MyConn, MyTrans, EditableModes.button1)
                Next
                For c As Integer = 0 To lstReciveRoo.Items.Count - 1

                    Girande1 = lstReciveRoo.Items(c).Value.Split("|")
                    Dim MyGirande As New j_Girande(MyOutput)
                    MyGirande.girande = GlUtils.Cnv2Int(Girande1(0))
                    MyGirande.GirandeAshkhas = lstReciveRoo.Items(c).Text
                    MyGirande.Dakheli = Convert.ToBoolean(GlUtils.Cnv2Int(Girande1(1)))
                    MyGirande.Roonevesht = True
                    MyGirande.Insert(MyConn, MyTrans, EditableModes.button1)
                Next

                ' SerialNo is the 1-based position in the list. The Byte conversion throws past
                ' 255 signers, which rolls the save back.
                For i = 0 To lstSigners.Items.Count - 1
                    Dim MyParaf As New Output_ParafTable(MyOutput)
                    MyParaf.SerialNo = CType(i + 1, Byte)
                    MyParaf.SignerCode = GlUtils.Cnv2Int(lstSigners.Items(i).Value)
                    MyParaf.Insert(MyConn, MyTrans, EditableModes.button1)
                Next
                ' Atfi and Payro rows take the number from item text and the year/month/day date
                ' from item value, the same layout FillForm and the add handlers produce.
                For c As Integer = 0 To lstAtfi.Items.Count - 1
                    Dim MyAtfi As New Output_Atfi(MyOutput)
                    MyAtfi.shom_atfi = lstAtfi.Items(c).Text
                    MyAtfi.date_atfi = lstAtfi.Items(c).Value
                    MyAtfi.Insert(MyConn, MyTrans, EditableModes.button1)
                Next
                For c As Integer = 0 To lstPayro.Items.Count - 1
                    Dim MyPayro As New Output_Payro(MyOutput)
                    MyPayro.shom_payro = lstPayro.Items(c).Text
                    MyPayro.date_payro = lstPayro.Items(c).Value
                    MyPayro.Insert(MyConn, MyTrans, EditableModes.button1)
                Next
                ' Attachments are written from the in-memory table, which includes files added on
                ' this page since loading.
                For Each dr As DataRow In MyOutput.OutAttachedFiles.dtOutAttachedFiles.Rows
                    Dim MyAttached As New Output_AttachedFiles(MyOutput)
                    MyAttached.AttachedFileName = dr("AttachedFileName").ToString
                    MyAttached.AttachedFile = dr("AttachedFile")

                    MyAttached.Insert(MyConn, MyTrans)
                Next

                ' The commit happens before any redirect or clearing, so a later failure in
                ' navigation cannot undo the save.
                MyTrans.Commit()
                result = True
                ' After sending, a letter opened with "dd" returns to its list page. A new letter
                ' clears the form instead. Redirect(..., False) lets control return here, so
                ' result is still True for SaveChangedDoc.
                If SendDoc = True Then
                    If MySetting <> Nothing Then
                        Session("MyMsg") = "نامه مورد نظر  ثبت و ارسال شد!"
                        Session("SabtShod") = "1"
                        Response.Redirect(Session("NewNotFinishedEdited"), False)
                    Else
                        ClearForm()
                    End If
                End If

            Catch ex As Exception
                ' Rollback undoes DeleteAll as well, so an edited letter keeps its previous stored
                ' rows.
                MyTrans.Rollback()
                GlUtils.ShowMsg(Me.Master, "خطا", ex.Message, 350)

            End Try
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Removes the selected item. Nothing is removed from the session object until the next save
    ''' rewrites the rows.
    ''' </summary>
    Private Sub btnRemoveAtfi_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs)
        lstAtfi.Items.RemoveAt(lstAtfi.SelectedIndex)
    End Sub

    Private Sub btnRemovePayro_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs)
        lstPayro.Items.RemoveAt(lstPayro.SelectedIndex)
    End Sub

    Private Sub btnNew_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNew.Click
        ClearForm()
    End Sub

    ''' <summary>
    ''' Wraps SaveDOC with what happens after success. Sending clears the form and shows a message.
    ''' A temporary save on a new letter does the same, while an opened letter goes back to its list
    ''' page.
    ''' </summary>
    Private Sub SaveChangedDoc(ByVal Send As Boolean)
            If Send = True Then
                ' A failed save has already shown its own message, so the method just returns.
                If SaveDOC(Send) = False Then Exit Sub
                MyMsg = "نامه مورد نظر  ثبت و ارسال شد!"
                ClearForm()
                GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
            Else
                If SaveDOC(Send) = False Then Exit Sub
                MyMsg = "ثبت موقت شد!"
                ' This value is the one Page_Load stores when no letter was opened.
                If Session("NewNotFinishedEdited") = "MainPanel.aspx" Then
                    ClearForm()
                    GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
                Else
                    Session("SabtShod") = "1"
                    Session("MyMsg") = "ثبت موقت شد!"
                    GlUtils.RegLog(" btnTmpSave_ServerClick" & MyMsg, System.IO.Path.GetFileName(Request.Path), "", "", "", "", "")
                    ' Redirect(..., True) ends the request here, so the log line in
                    ' btnTmpSave_ServerClick runs only for new letters.
                    Response.Redirect(Session("NewNotFinishedEdited"), True)
                End If
            End If
    End Sub

    Protected Sub btnOpenWord_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpenWord.Click
        ' The Word editor opens only when a real letterhead is selected; index 0 shows the warning
        ' instead.
        If Me.lstPaper.SelectedIndex > 0 Then
            ClientScript.RegisterStartupScript(Me.GetType, "modal", GlUtils.GetWinModalScript("TypeWordContainer.aspx", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), False)
            Exit Sub
        End If
        MyMsg = "سربرگ انتخاب نشده!"
        GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
    End Sub

    Protected Sub btnTmpSave_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTmpSave.Click

        ' MyMsg is logged after the call, so it holds whatever SaveDOC or SaveChangedDoc last set.
        SaveChangedDoc(False)

        GlUtils.RegLog(" btnTmpSave_ServerClick" & MyMsg, System.IO.Path.GetFileName(Request.Path), "", "", "", "", "")

    End Sub

    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click

        ' Sending is blocked when the session's working year differs from the current year, unless
        ' GrantOldYearSabt allows it. Temporary saves skip this check.
        If Session("WorkingYear").ToString <> UserSession.CurrentYear And GlVariables.GrantOldYearSabt = False Then
            MyMsg = "ثبت نامه فقط در سال جاری امکانپذیر است!"
            GlUtils.ShowMsg(Master, "توجه", MyMsg, 350)
            Exit Sub
        End If
        SaveChangedDoc(True)
        GlUtils.RegLog(" btnTmpSave_ServerClick", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "")
    End Sub

    Protected Sub btnAttach_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAttach.Click
        ' An empty upload does nothing. Duplicate file names are rejected by comparing with the
        ' list text.
        If FilePayvast.PostedFile.ContentLength > 0 Then
            Dim fileName As String = Path.GetFileName(FilePayvast.PostedFile.FileName)

            If Me.lstAttach.Items.FindByText(fileName) Is Nothing = False Then
                GlUtils.ShowMsg(Me.Master, "توجه", "تکراری است", 350)
                Exit Sub
            End If

            Dim MyOutput As Output = UserSession.outputObj
            Dim dr As DataRow = MyOutput.OutAttachedFiles.dtOutAttachedFiles.NewRow()
            If (MyOutput.OutAttachedFiles.dtOutAttachedFiles.Rows.Count > 0) Then
                ' The new ID is one more than the largest in the table. IDs 1, 2 and 5 give 6; an
                ' empty table gives 1. IDs stay unique within this letter even after deletions.
                dr("FileOutputAttachID") = CLng(MyOutput.OutAttachedFiles.dtOutAttachedFiles.Compute("MAX(FileOutputAttachID)", "")) + 1
            Else
                dr("FileOutputAttachID") = 1
            End If
            Me.lstAttach.Items.Add(fileName)
            Me.lstAttach.Items(Me.lstAttach.Items.Count - 1).Value = dr("FileOutputAttachID").ToString
            dr("AttachedFileName") = Path.GetFileName(FilePayvast.PostedFile.FileName)
            ' The buffer is sized to the stream length. CInt limits a file to what fits in an
            ' Integer.
            Dim MyPic(CInt(FilePayvast.PostedFile.InputStream.Length) - 1) As Byte
            FilePayvast.PostedFile.InputStream.Read(MyPic, 0, FilePayvast.PostedFile.InputStream.Length)
            dr("AttachedFile") = MyPic
            dr("ShomareSabt") = 0
            ' The row is added to the table owned by the session's letter. Nothing reaches the
            ' database until SaveDOC writes the attachments.
            MyOutput.OutAttachedFiles.dtOutAttachedFiles.Rows.Add(dr)
            UserSession.outputObj = MyOutput
            GlUtils.ShowMsg(Me.Master, "توجه", "الحاق شد", 350)
        End If
    End Sub

    Protected Sub btnDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDel.Click
        ' The row filter uses the selected ID before the item is removed from the list. Reversing
        ' these steps would lose the value.
        If Me.lstAttach.SelectedIndex = -1 Then Exit Sub
        Dim MyOutput As Output = UserSession.outputObj
        Dim MyAttach As Output_AttachedFiles = MyOutput.OutAttachedFiles
        DBManager.TableHandler.DeleteDatatableRowsByCondition(MyAttach.dtOutAttachedFiles, String.Format("FileOutputAttachID = {0}", Me.lstAttach.SelectedValue.ToString))
        Me.lstAttach.Items.RemoveAt(Me.lstAttach.SelectedIndex)
    End Sub

    Protected Sub btnShowAttach_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShowAttach.ServerClick
        Dim MyOutput As Output = UserSession.outputObj
        ' An empty selection leaves nothing to show.
        If Me.lstAttach.SelectedValue = String.Empty Then Exit Sub

        ' The selected ID is matched against the in-memory table, so unsaved uploads can be viewed
        ' too.
        Dim dr() As DataRow = MyOutput.OutAttachedFiles.dtOutAttachedFiles.Select(String.Format("FileOutputAttachID = {0}", Me.lstAttach.SelectedValue))
        Dim MyFileName As String = dr(0)("AttachedFileName").ToString
        Dim OutFileData() As Byte = CType(dr(0)("AttachedFile"), Byte())
        ' The file bytes pass to pFileViewer.aspx through the session, and only the name goes in
        ' the query string.
        UserSession.tmpObject = OutFileData
        ScriptManager.RegisterStartupScript(Page, Me.GetType(), "", GlUtils.GetWinOpenScript("pFileViewer.aspx?ID=" & MyFileName, UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), False)
    End Sub

    Protected Sub lstPaper_SelectedIndexChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles lstPaper.SelectedIndexChanged
        ' Picking a real letterhead stores its number, loads its template bytes into the session
        ' for the Word container, and opens the editor in a modal window.
        If Me.lstPaper.SelectedIndex > 0 Then
            Session("SarbargNo") = Me.lstPaper.SelectedValue
            Dim MyDoc As New Automation.DocTemplate(GlUtils.Cnv2Int(Me.lstPaper.SelectedValue), UserSession.ConnStr)
            ' The editor page reads the template bytes from this session key.
            UserSession.uploadAction1DocByteArray = MyDoc.Paper
            ClientScript.RegisterStartupScript(Me.GetType, "modal", GlUtils.GetWinModalScript("TypeWordContainer.aspx", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), False)
        End If
    End Sub

    Protected Sub btnAddAtfi_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddAtfi.ServerClick

        ' The date typed for the Atfi letter is built first, and its year also chooses which
        ' yearly database is searched.
        Dim SabtDate As String = DateTimeUtil.BuildDateFormat_long(txtAtfiYear.Text, txtAtfiMonth.Text, txtAtfiDay.Text, True)

        ' The connection targets the yearly database that GetNewDatabaseName derives from the
        ' session database and the fixed typed year.
        Dim ConnectionString As String = "uid=DB_USER;pwd=DB_PASSWORD;;Connection Timeout=15;" & _
                                         "Max Pool Size = 2000;Initial Catalog= " & _
                                         Dabirkhaneha.GetNewDatabaseName(UserSession.DatabaseName, DateTimeUtil.GetYearFixed(txtAtfiYear.Text)) & _
                                         ";Data Source=" & UserSession.DatabaseServerAdd
        Try

            strSql = "select count(*) " & _
                               " from input where ltrim(rtrim(shom_SABT))= @ShomSabt and " & _
                               "ltrim(rtrim(SABT_DATE))= @SabtDate"

            Dim RowCount As Integer
            Using MyConn As New SqlConnection(ConnectionString)
                MyConn.Open()
                Using MyCmd As New SqlCommand(strSql, MyConn)
                    MyCmd.Parameters.AddWithValue("@ShomSabt", txtShomAtfi.Value.Trim)
                    ' If coalesces a Nothing date to an empty string, so the parameter always has
                    ' a value.
                    MyCmd.Parameters.AddWithValue("@SabtDate", If(SabtDate, String.Empty))
                    RowCount = GlUtils.Cnv2Int(MyCmd.ExecuteScalar())
                End Using
            End Using

            ' The number is added only when a matching input row exists and the list does not
            ' already show the same number. The list is then copied to its hidden field so the
            ' item survives the next postback.
            If RowCount <> 0 Then
                If Me.lstAtfi.Items.FindByText(txtShomAtfi.Value) Is Nothing Then
                    Me.lstAtfi.Items.Add(txtShomAtfi.Value)
                    Me.lstAtfi.Items(Me.lstAtfi.Items.Count - 1).Value = SabtDate.Trim
                    GlUtils.ListBox2lstboxVeiwState(lstAtfi, lstAtfiViewState)
                End If
            Else
                MyMsg = "نامه عطفي مورد نظر وجود ندارد"
                GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
            End If
        Catch ex As Exception
            MyMsg = ex.Message & "خطا!!....."
            GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
        End Try
    End Sub

    Protected Sub btnAddPayro_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddPayro.ServerClick

        Dim SabtDate As String = DateTimeUtil.BuildDateFormat_long(txtPayroYear.Text, txtPayroMonth.Text, txtPayroDay.Text, True)

        Dim ConnectionString As String = "uid=DB_USER;pwd=DB_PASSWORD;;Connection Timeout=15;" & _
                                         "Max Pool Size = 2000;Initial Catalog= " & _
                                         Dabirkhaneha.GetNewDatabaseName(UserSession.DatabaseName, DateTimeUtil.GetYearFixed(txtPayroYear.Text)) & _
                                         ";Data Source=" & UserSession.DatabaseServerAdd
        Try
            strSql = "SELECT count(*) FROM OUTPUT where ltrim(rtrim(shom_SABT))= @ShomSabt and " & _
                               "ltrim(rtrim(SABT_DATE))= @SabtDate"

            Dim RowCount As Integer
            Using MyConn As New SqlConnection(ConnectionString)
                MyConn.Open()
                Using MyCmd As New SqlCommand(strSql, MyConn)
                    MyCmd.Parameters.AddWithValue("@ShomSabt", txtShomPayro.Value.Trim)
                    MyCmd.Parameters.AddWithValue("@SabtDate", If(SabtDate, String.Empty))
                    RowCount = GlUtils.Cnv2Int(MyCmd.ExecuteScalar())
                End Using
            End Using

            ' Like btnAddAtfi_ServerClick, but the lookup searches OUTPUT instead of input. The
            ' stored date value is not trimmed here.
            If RowCount = 0 Then
                MyMsg = "نامه پیرو مورد نظر وجود ندارد"
                GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
                Exit Sub
            Else
                If Me.lstPayro.Items.FindByText(txtShomPayro.Value) Is Nothing Then
                    Me.lstPayro.Items.Add(txtShomPayro.Value)
                    Me.lstPayro.Items(Me.lstPayro.Items.Count - 1).Value = SabtDate
                    GlUtils.ListBox2lstboxVeiwState(lstPayro, lstPayroViewState)
                End If
            End If
        Catch ex As Exception
            MyMsg = ex.Message & "خطا!!....."
            GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
        End Try
    End Sub

    Protected Sub btnShowAtfi_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnShowAtfi.Click
        Try

            ' The input letter's images are looked up by number in the yearly database for the
            ' typed year. They are handed to ImageViewer.aspx through the session.
            Dim DBName As String = Dabirkhaneha.GetNewDatabaseName(UserSession.DatabaseName, DateTimeUtil.GetYearFixed(txtAtfiYear.Text))
            UserSession.tmpObject = Automation.Input.GetInputImages(GlUtils.GetConnStr(DBName), txtShomAtfi.Value)
            ClientScript.RegisterStartupScript(Me.GetType, "modal", GlUtils.GetWinModalScript("ImageViewer.aspx", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), False)
        Catch ex As Exception
            MyMsg = "نامه عطفی مورد نظر وجود ندارد"
            GlUtils.ShowMsg(Me.Master, "توجه", MyMsg & ex.Message, 350)
            Exit Sub
        End Try
    End Sub

    Protected Sub btnShowPayro_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnShowPayro.Click

        ' An empty Payro number makes no lookup.
        If Me.txtShomPayro.Value.Trim = String.Empty Then Exit Sub
        Try


            Dim DBName As String = Dabirkhaneha.GetNewDatabaseName(UserSession.DatabaseName, DateTimeUtil.GetYearFixed(txtPayroYear.Text))
            Using MyConn As New SqlClient.SqlConnection(GlUtils.GetConnStr(DBName))
                MyConn.Open()
                ' Loads the stored outgoing letter by its number from the yearly database. It is
                ' kept in the session for the viewer page.
                Dim MyOutput As New Output(Me.txtShomPayro.Value, MyConn, Nothing, True)
                UserSession.tmpObject = MyOutput
                MyOutput.PrintWithEmzaImage = True
                ' Builds a docx from the letter with signature images, and
                ' WordContainerCustomShow1.aspx reads the bytes from the session.
                UserSession.uploadAction1DocByteArray = OpenXmlGemBox.CreateDocXReplacedFile_OpenXML(MyOutput)
                ClientScript.RegisterStartupScript(Me.GetType, "modal", GlUtils.GetWinModalScript("WordContainerCustomShow1.aspx?ID=build|show|pDetailsOutPutCart1", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), False)
            End Using

        Catch ex As Exception
            MyMsg = "نامه پیروی مورد نظر وجود ندارد"
            GlUtils.ShowMsg(Me.Master, "توجه", MyMsg & ex.Message, 350)
            Exit Sub
        End Try
    End Sub
End Class
