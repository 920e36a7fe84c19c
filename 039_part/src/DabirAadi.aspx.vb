Imports System.Diagnostics
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports Automation
Imports Pririnex.Utility.DateTimeSuit

Partial Public Class DabirAadi
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Not read or written by any method of this page.
    ''' </summary>
    Private MyArr As String()
    ''' <summary>
    ''' Time of the save, taken once in SaveAndPrint so that the signature time and the registration
    ''' time stored on the letter are the same value.
    ''' </summary>
    Private inTime As String
    ''' <summary>
    ''' Registration date built by SaveAndPrint from the three date boxes. InsertToInput reads it as
    ''' the letter date of each internal incoming record, so it must be set before that call.
    ''' btnAddAtfi and btnAddPayro declare a local variable with the same name that hides this
    ''' field.
    ''' </summary>
    Private SabtDate As String
    Private ErrMsg As String
    ''' <summary>
    ''' Message text shared by the handlers. An empty value means no check has failed, and
    ''' SaveAndPrint relies on that before it opens its transaction.
    ''' </summary>
    Private MyMsg As String
    ''' <summary>
    ''' Holds the SQL text for the reference lookups in btnAddAtfi and btnAddPayro.
    ''' </summary>
    Private strSql As String
    Private i As Integer
    ''' <summary>
    ''' Registration number of the incoming records that InsertToInput creates. SaveAndPrint empties
    ''' it before the recipient loops, so the first internal recipient gets a new number and every
    ''' later internal recipient in the same save reuses it.
    ''' </summary>
    Private MySabtNoInput As String
    Private row As System.Data.DataRow
    ''' <summary>
    ''' Transaction shared by SaveAndPrint and btnFreeNo_ServerClick. InsertToInput takes a
    ''' parameter of the same name, which hides this field inside that method.
    ''' </summary>
    Private MyTrans As SqlClient.SqlTransaction
    Private Property txtKarbarName As Object

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs before Page_Load and only calls the empty designer method.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    ''' <summary>
    ''' Checks access on every request, restores the list boxes from their hidden fields, and binds
    ''' the lookup lists only on the first visit.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' A user with no code is sent to the login page. The True argument ends the response, so
        ' nothing below runs.
        If IsNothing(UserInfo.Code) Then
            Response.Redirect("plogin.aspx?ID=20", True)
        End If
        ' InStr returns 0 when "B" is absent from AccessLimit, and the user is then sent to the
        ' main panel.
        If InStr(UserInfo.AccessLimit, "B") = 0 Then Response.Redirect("pMainPanel.aspx?ID=2")
        ' The "J" and "K" flags only control whether the two view buttons are visible.
        If Not UserInfo.AccessLimit.Contains("J") Then btnShowAtfi.Visible = False
        If Not UserInfo.AccessLimit.Contains("K") Then btnShowPayro.Visible = False

        ' Turns off caching so that a page served from the back button does not show stale form
        ' data.
        Response.Cache.SetCacheability(HttpCacheability.NoCache)
        ' Empties the values that SaveAndPrint sets just before it redirects to the print page, so
        ' they never outlive one save.
        GlVariables.Dateresid = ""
        GlVariables.NoResid = ""
        Try
            ' The four hidden fields carry the list contents between requests. They are copied
            ' back into the list boxes on every request, postbacks included, before any click
            ' handler reads the lists. FillForm, btnAddAtfi and btnAddPayro write the lists back
            ' into the fields.
            Automation.GlUtils.txtViewState2ListBox(lstReciveViewState, lstRecive)
            Automation.GlUtils.txtViewState2ListBox(lstReciveRooViewState, lstReciveRoo)
            Automation.GlUtils.txtViewState2ListBox(lstAtfiViewState, lstAtfi)
            Automation.GlUtils.txtViewState2ListBox(lstPayroViewState, lstPayro)
            ' Logging, client handlers and data binding happen only on the first request. Later
            ' postbacks keep these through view state.
            If Not IsPostBack Then
                GlUtils.RegLog("Entrance", Path.GetFileName(Request.Path), "", "", "", "", "")
                ' A single click on either recipient list runs the client function UpdateGirande,
                ' and a double click sets the client-side selection to none.
                lstRecive.Attributes.Add("onclick", "UpdateGirande()")
                lstReciveRoo.Attributes.Add("onclick", "UpdateGirande()")
                lstRecive.Attributes.Add("ondblclick", "document.getElementById(this.id).selectedIndex = -1")
                lstReciveRoo.Attributes.Add("ondblclick", "document.getElementById(this.id).selectedIndex = -1")

                lstAtfi.Attributes.Add("onclick", "SetCurrentAtfi()")
                lstPayro.Attributes.Add("onclick", "SetCurrentPayro()")
                txtShom_Sabt.Attributes.Add("onfocus", "changeFocus()")

                ' The text-shape list is bound here with index 2 selected. The
                ' btnClear_ServerClick call at the end of this block replaces that choice with the
                ' SystemSettings default.
                cmbText_Shape1.DataSource = Automation.Output.GetTextShapeDataTable
                cmbText_Shape1.DataTextField = "Name"
                cmbText_Shape1.DataValueField = "Code"
                cmbText_Shape1.DataBind()
                cmbText_Shape1.SelectedIndex = 2
                ' One connection serves all four lookup bindings and is disposed at the end of the
                ' Using block.
                Using conn = New SqlClient.SqlConnection(UserSession.ConnStr)
                    conn.Open()
                    cmdNoName.DataSource = Automation.TypeMail.GetDataTable(conn, 15)
                    cmdNoName.DataTextField = "dscr"
                    cmdNoName.DataValueField = "code"
                    cmdNoName.DataBind()
                    cmdClass.DataSource = Automation.j_clasman.GetDataTable(conn, True, 15)
                    cmdClass.DataTextField = "class_name"
                    cmdClass.DataValueField = "class_code"
                    cmdClass.DataBind()
                    cmdTypeSend.DataSource = Automation.TypeSend.GetDataTable(conn, 15)
                    cmdTypeSend.DataTextField = "send"
                    cmdTypeSend.DataValueField = "Code"
                    cmdTypeSend.DataBind()
                    ' The default send type is index 2, so the bound table must return at least
                    ' three rows.
                    cmdTypeSend.SelectedIndex = 2
                    lstPaper.DataSource = Automation.DocTemplate.GetDataTable(conn, True, 15)
                    lstPaper.DataTextField = "dscr"
                    lstPaper.DataValueField = "serial"
                    lstPaper.DataBind()
                    ' Template row 0 stays selected. SaveAndPrint and btnOpenWord treat a selected
                    ' value of 0, or index 0, as no letterhead.
                    lstPaper.SelectedIndex = 0

                End Using
                ' Calling the clear handler with an empty number puts a first visit into
                ' new-letter mode and creates a fresh Output object in the session.
                btnClear_ServerClick(Nothing, Nothing)

            End If
        Catch exp As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Fills the list of reserved registration numbers. The text is the number and the value is its
    ''' date. SaveAndPrint passes this list to CheckShomSabt when the user typed a number.
    ''' </summary>
    Private Sub LoadFreeNumbers()
        lstFreeNumbers.DataSource = Automation.Output_ShomSabt.GetDataTable_FreeNumbers(15)
        lstFreeNumbers.DataTextField = "ShomSabt"
        lstFreeNumbers.DataValueField = "SabtDate"
        lstFreeNumbers.DataBind()

    End Sub

    ''' <summary>
    ''' Resets every control and session object for a letter. An empty ShomSabt marks the form as
    ''' new, while a number marks it as an edit, which changes the path SaveAndPrint takes.
    ''' </summary>
    Private Sub ClearForm(ByVal ShomSabt As String)
        Try
            GlUtils.ClearAllOutputElements()
            ' ViewState("New") decides in SaveAndPrint whether a number is allocated or checked
            ' (True), or whether the stored dependencies are deleted and rewritten (False).
            If ShomSabt.Trim = String.Empty Then
                ViewState("New") = True
            Else
                ViewState("New") = False
            End If
            txtSearch.Text = String.Empty
            txtShom_Sabt.Text = ShomSabt
            btnUplod.Enabled = True
            btnFreeNo.Enabled = True
            ' The session keeps the letter between postbacks. Attachments, text and images are
            ' added to this fresh object until SaveAndPrint stores it. FillForm replaces it
            ' together with the old snapshot.
            UserSession.outputObj_Old = Nothing
            UserSession.uploadAction1DocByteArray = Nothing
            UserSession.outputObj = New Automation.Output()
            Pririnex.Utility.DateTimeSuit.DateTimeUtil.Date_SetControls(txtDateSabtYear, txtDateSabtMonth, txtDateSabtDay, String.Empty, True)
            lstPaper.ClearSelection()
            ' Both lists must hold at least one item. If one is empty the indexing throws, and the
            ' catch below shows the message.
            lstPaper.Items(0).Selected = True
            Me.cmdClass.ClearSelection()
            cmdClass.Items(0).Selected = True

            cmdNoName.ClearSelection()

            ' The priority list needs at least four items. Index 3 is chosen when
            ' Session("DabirkhaneName") contains the fixed word in this comparison, and index 1
            ' otherwise; the match ignores case.
            If InStr(CType(Session("DabirkhaneName"), String), "محرمانه", CompareMethod.Text) > 0 Then
                cmdNoName.Items(3).Selected = True
            Else
                cmdNoName.Items(1).Selected = True
            End If
            cmbText_Shape1.ClearSelection()
            ' The default text shape comes from SystemSettings through the security connection,
            ' not the letter database. If no list item has that value, FindByValue returns
            ' Nothing, IndexOf gives -1, and Items(-1) throws into the catch.
            Dim TextShape As Integer = CInt(GlUtils.ExecuteScalar("select Default_ShekleMatn from SystemSettings", UserSession.SecurityConnectionString))
            cmbText_Shape1.Items(cmbText_Shape1.Items.IndexOf(cmbText_Shape1.Items.FindByValue(CStr(TextShape)))).Selected = True
            cmdTypeSend.ClearSelection()
            lstRecive.Items.Clear()
            lstReciveRoo.Items.Clear()
            lstAttach.Items.Clear()
            lstAtfi.Items.Clear()
            lstPayro.Items.Clear()
            lstReciveViewState.Value = String.Empty
            lstReciveRooViewState.Value = String.Empty
            lstAtfiViewState.Value = String.Empty
            lstPayroViewState.Value = String.Empty
            txtKeyword.Text = ""
            txtSubject.Text = ""
            txtSummary.Text = ""
            txtSignerName.Value = ""
            txtKarbarCode.Text = ""
            txtDscrPay.Text = ""
            Me.txtShomAtfi.Value = ""
            Me.txtShomPayro.Value = ""
            ' Removes every file left in the user's print temp folder, including subfolders, from
            ' an earlier letter.
            GlUtils.ClearDirectory(UserInfo.TmpDirectory & "pPrintAndSendLetter", "*.*", SearchOption.AllDirectories)

            ' Both reference date inputs default to the session's current date. The letter date
            ' above starts empty.
            Pririnex.Utility.DateTimeSuit.DateTimeUtil.Date_SetControls(txtAtfiYear, txtAtfiMonth, txtAtfiDay, UserSession.FCurrentDate, True)
            Pririnex.Utility.DateTimeSuit.DateTimeUtil.Date_SetControls(txtPayroYear, txtPayroMonth, txtPayroDay, UserSession.FCurrentDate, True)
            ' The free-number list is reloaded on every clear, so numbers reserved in the meantime
            ' appear.
            LoadFreeNumbers()
        Catch exp As Exception
            GlUtils.ShowMsg(Me.Master, "توجه", exp.Message, 350)
        End Try
    End Sub

    ''' <summary>
    ''' Loads an existing outgoing letter by registration number into the form and the session for
    ''' editing.
    ''' </summary>
    Private Sub FillForm(ByVal SearchShomSabt As String)
        If SearchShomSabt.Trim = "" Then
            MyMsg = "شماره ثبت وارد نشده!"
            Automation.GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
            Exit Sub
        End If
        GlUtils.RegLog("Entrance", Path.GetFileName(Request.Path), String.Empty, SearchShomSabt, "", "", "")
        ' Clearing with the searched number puts the form into edit mode before any data is
        ' loaded. A lookup that fails below still leaves the form in that mode.
        ClearForm(SearchShomSabt)
        Dim rowAtfi As DataRow
        Dim Output_Old As Automation.Output
        Dim OutputObj As Automation.Output
        Dim rowPayro As DataRow
        Try
            Using conn As New SqlClient.SqlConnection(UserSession.ConnStr)
                conn.Open()
                Try
                    ' The Output constructor loads the letter. Any exception is reported as not
                    ' found and ends the method before the session is changed.
                    OutputObj = New Automation.Output(SearchShomSabt, conn, Nothing, True)
                    ' This message is shown only at the end of the method, as confirmation that an
                    ' existing letter was loaded.
                    MyMsg = "نامه اي با اين شماره قبلا ثبت شده"
                Catch exp As Exception
                    MyMsg = "نامه اي با اين شماره پيدا نشد" + Environment.NewLine + exp.Message
                    Automation.GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
                    Exit Sub
                End Try
                ' The loaded letter replaces the session object, so attachment edits and
                ' SaveAndPrint work on it from now on.
                UserSession.outputObj = OutputObj
                txtShom_Sabt.Text = OutputObj.SHOM_SABT
                Pririnex.Utility.DateTimeSuit.DateTimeUtil.Date_SetControls(txtDateSabtYear, txtDateSabtMonth, txtDateSabtDay, OutputObj.SABT_DATE, True)

                txtKarbarCode.Text = OutputObj.EMZA_CODE
                txtSignerName.Value = OutputObj.JKarbar_Signer.Full_Name
                cmdNoName.SelectedValue = OutputObj.Priority
                cmbText_Shape1.SelectedValue = OutputObj.Text_Shape
                cmdTypeSend.SelectedValue = OutputObj.nosend
                txtSubject.Text = OutputObj.MOZOU
                txtSummary.Text = OutputObj.KholaseMokatebe
                txtDscrPay.Text = OutputObj.SHARH_PAY
                txtKeyword.Text = OutputObj.KALEMAT
                cmdClass.SelectedValue = OutputObj.CLASS_COD
                ' A stored form number that the template list lacks makes the assignment throw.
                ' That error is ignored and the list keeps the selection ClearForm made.
                Try
                    lstPaper.SelectedValue = OutputObj.FORMNO
                Catch ex As Exception
                End Try
                lstRecive.DataSource = Automation.j_Girande.GetDataTable_GirAsli(OutputObj.SHOM_SABT, conn)
                lstRecive.DataTextField = "GirandeAshkhas"
                lstRecive.DataValueField = "GirCode"
                lstRecive.DataBind()
                ' The recipients are written back into the hidden fields. Otherwise the next
                ' Page_Load would overwrite the lists with the empty values ClearForm left.
                Automation.GlUtils.ListBox2lstboxVeiwState(lstRecive, lstReciveViewState)
                lstReciveRoo.DataSource = Automation.j_Girande.GetDataTable_GirRoonevesht(OutputObj.SHOM_SABT, conn)
                lstReciveRoo.DataTextField = "GirandeAshkhas"
                lstReciveRoo.DataValueField = "GirCode"
                lstReciveRoo.DataBind()
                Automation.GlUtils.ListBox2lstboxVeiwState(lstReciveRoo, lstReciveRooViewState)
                ' The content is written to the user's temp path. The returned value is a list of
                ' file names separated by "|", and its item count is kept in Session("ImgCnt").
                ' For example "a|b|c" gives 3, and an empty value still gives 1 because Split
                ' returns one empty item.
                hdnImgFiles.Value = OutputObj.OutMatn.CreateDocOrImagesInUserTmpPath("DabirAadi", True, True)
                GlUtils.ShowMsg(Master, "توجه", hdnImgFiles.Value, 350)
                Session("ImgCnt") = hdnImgFiles.Value.Trim.Split("|"c).Length

                Output_Old = New Automation.Output
                ' A deep copy taken before any edits becomes outputObj_Old. An edit save passes it
                ' to SetSharhErja_Output.
                UserSession.outputObj_Old = GlUtils.DeepClone(OutputObj)
                txtSharheErja.Value = OutputObj.outSharhErja.sharherja_All
                If OutputObj.OutAtfi IsNot Nothing Then
                    lstAtfi.Items.Clear()
                    ' Each reference becomes a list item: the number is the text and the date,
                    ' assembled as year/month/day, is the value. SaveAndPrint later stores that
                    ' value as date_atfi.
                    For Each rowAtfi In OutputObj.OutAtfi.dtAllAtfi.Rows
                        lstAtfi.Items.Add(rowAtfi.Item("SHOM_ATFI"))
                        lstAtfi.Items(lstAtfi.Items.Count - 1).Value = DateTimeUtil.GetYear(rowAtfi.Item("DATE_ATFI")) + "/" + DateTimeUtil.GetMonth(rowAtfi.Item("DATE_ATFI")) + "/" + DateTimeUtil.GetDay(rowAtfi.Item("DATE_ATFI"))
                    Next
                    Automation.GlUtils.ListBox2lstboxVeiwState(lstAtfi, lstAtfiViewState)

                End If
                If OutputObj.OutPayro IsNot Nothing Then
                    lstPayro.Items.Clear()
                    ' Follow-up references are loaded the same way, with SHOM_PAYR as text and the
                    ' assembled DATE_PAYR as value.
                    For Each rowPayro In OutputObj.OutPayro.dtAllPayro.Rows
                        lstPayro.Items.Add(rowPayro.Item("SHOM_PAYR"))
                        lstPayro.Items(lstPayro.Items.Count - 1).Value = DateTimeUtil.GetYear(rowPayro.Item("DATE_PAYR")) + "/" + DateTimeUtil.GetMonth(rowPayro.Item("DATE_PAYR")) + "/" + DateTimeUtil.GetDay(rowPayro.Item("DATE_PAYR"))
                    Next
                    Automation.GlUtils.ListBox2lstboxVeiwState(lstPayro, lstPayroViewState)

                End If
                ' The list is bound to the session object's attachment table. btnAttach and btnDel
                ' change that same table, and SaveAndPrint writes its rows.
                lstAttach.DataSource = OutputObj.OutAttachedFiles.dtOutAttachedFiles
                lstAttach.DataTextField = "AttachedFileName"
                lstAttach.DataValueField = "FileOutputAttachID"
                lstAttach.DataBind()
            End Using
        Catch exp As Exception
            ' Any failure after loading replaces the confirmation with the exception text. Either
            ' message is shown on the line after the Try block.
            MyMsg = String.Concat(exp.Message, "خطا!!!!")
        End Try
        Automation.GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
    End Sub


    ''' <summary>
    ''' Records one internal recipient as an incoming letter inside the caller's transaction. It
    ''' creates the main record and then its two referral-text records. It must run after SabtDate
    ''' is set.
    ''' </summary>
    Private Sub InsertToInput(ByRef Myconn As SqlClient.SqlConnection, ByRef MyTrans As SqlClient.SqlTransaction, ByVal ReciverCode As Integer, ByVal ReciverName As String, ByVal Roonevesht As String)

        ' The number is allocated lazily, so a save with no internal recipient never creates an
        ' incoming number.
        If MySabtNoInput = String.Empty Then
            MySabtNoInput = Automation.Input_ShomSabt.InsertNewShomSabt(String.Empty, Myconn, MyTrans)
        End If
        Dim objInput As New Automation.Input()
        objInput.CLASS_COD = String.Empty
        ' If the class list has no selected item, the exception is swallowed and CLASS_COD stays
        ' empty.
        Try
            objInput.CLASS_COD = cmdClass.SelectedItem.Value
        Catch ex As Exception
        End Try
        objInput.GIRANDE = ReciverCode
        objInput.KALEMAT = txtKeyword.Text
        objInput.LOCATION = ReciverCode
        objInput.MOZOU1 = txtSubject.Text
        objInput.KholaseMokatebe = txtSummary.Text
        objInput.NOE_NAMEH = cmdNoName.SelectedItem.Value
        objInput.sender_name = txtSignerName.Value
        objInput.SHARH_PAY = txtDscrPay.Text
        objInput.SHOM_NAME = txtShom_Sabt.Text
        objInput.SendMethod = 1
        objInput.SHOM_SABT = MySabtNoInput
        ' A signer code that is not numeric makes CInt throw. The exception reaches the catch in
        ' SaveAndPrint, which rolls back the whole save.
        objInput.SNDR_TYPE = CInt(txtKarbarCode.Text)
        objInput.TAR_NAMEH = SabtDate
        objInput.Unit_Code = CType(Session("sUnit_code"), String)
        objInput.Dakheli = "1"
        ' The referral chain is the current user's code followed by the recipient's code, for
        ' example user 12 and recipient 40 give "12,40".
        objInput.TotalErjaCode = UserInfo.Code.ToString & "," & ReciverCode.ToString
        objInput.Text_Shape = cmbText_Shape1.SelectedItem.Value
        ' Links the incoming record to the outgoing letter's registration number.
        objInput.DakheliOutPutShomSabt = txtShom_Sabt.Text
        objInput.Roonevesht = Roonevesht
        objInput.Insert(Myconn, MyTrans)
        Dim objInput_Sharh As New Automation.Input_SharhErja(objInput)
        objInput_Sharh.DSCR = "نامه داخلی - که بطور خودکار توسط سیستم در دبیرخانه وارده ثبت گردیده است"
        objInput_Sharh.Insert(Myconn, MyTrans)
        Dim objInput_SharhErjaIn As New Automation.Input_SharhErjaIn(objInput)
        objInput_SharhErjaIn.Sharh = "(*)" + Environment.NewLine + " ثبت كننده:  " + UserInfo.FullName + Environment.NewLine + " گيرنده:  " + ReciverName + Environment.NewLine + " تاريخ ثبت:  " + objInput.SABT_DATE + Environment.NewLine + " ساعت ثبت:  " + objInput.SABT_TIME + Environment.NewLine + Environment.NewLine
        objInput_SharhErjaIn.Insert(Myconn, MyTrans)

    End Sub

    ''' <summary>
    ''' Checks the form, then stores the letter with all its recipients, references, follow-ups and
    ''' attachments in one transaction. It then either clears the form or redirects to the print
    ''' page.
    ''' </summary>
    Private Sub SaveAndPrint()
        MyMsg = String.Empty
        ' Only the first failing condition in this If/ElseIf chain sets a message.
        If lstRecive.Items.Count = 0 Then
            MyMsg = "گيرنده نامه مشخص نيست"
        ElseIf txtKarbarCode.Text.Trim = "" Then
            MyMsg = "امضاء کننده نامه مشخص نيست"
        ElseIf GlUtils.Cnv2Int(cmbText_Shape1.SelectedValue) = eMatnType.Doc And CDbl(Me.lstPaper.SelectedValue) = 0 Then
            MyMsg = "سربرگ انتخاب نشده!"
        ElseIf CDbl(Me.lstPaper.SelectedValue) > 0 And CDbl(Me.cmbText_Shape1.SelectedValue) <> 1 Then
            MyMsg = "شکل متن بایستی تایپی باشد"
        End If
        Dim i As Integer
        ' Recipients and copy recipients are compared by display text. A name that appears in both
        ' lists blocks the save.
        For i = 0 To lstRecive.Items.Count - 1
            If lstReciveRoo.Items.FindByText(lstRecive.Items(i).Text) IsNot Nothing Then
                MyMsg = "گیرنده و رونوشت نبایستی یکسان باشد"
            End If
        Next
        ' These later checks overwrite MyMsg. When several fail, only the last message is shown,
        ' but any failure stops the save.
        If GlUtils.Cnv2Int(cmbText_Shape1.SelectedValue) = 0 Then
            MyMsg = "ثبت نامه بدون متن مجاز نیست"
        End If
        Dim OutputObj As Automation.Output = UserSession.outputObj
        If GlUtils.Cnv2Int(cmbText_Shape1.SelectedValue) <> 0 Then
            If GlUtils.Cnv2Int(cmbText_Shape1.SelectedValue) = eMatnType.Doc Then
                ' Doc content must hold at least 10 bytes of text. Any other non-zero shape needs
                ' the image list in UserSession.tmpImageArray, which btnImgContent fills.
                If OutputObj.OutMatn.matn Is Nothing OrElse OutputObj.OutMatn.matn.Length < 10 Then
                    MyMsg = "متن نامه وجود ندارد"
                End If
            ElseIf UserSession.tmpImageArray Is Nothing Then
                MyMsg = "متن نامه وجود ندارد"
            End If
        End If

        If Not MyMsg = String.Empty Then
            Automation.GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
        Else
            ' Date and time are fixed once here so that the registration, signature and
            ' incoming-record fields all carry the same values.
            SabtDate = DateTimeUtil.BuildDateFormat_long(txtDateSabtYear.Text, txtDateSabtMonth.Text, txtDateSabtDay.Text, True)
            inTime = DateTimeUtil.GetTime
            Using conn As New System.Data.SqlClient.SqlConnection(UserSession.ConnStr)
                conn.Open()
                ' The signer is checked before any transaction is opened, so a refused signer
                ' leaves nothing to roll back.
                If Not Automation.j_Karbar.IsFinalSigner(GlUtils.Cnv2Int(txtKarbarCode.Text), conn) Then
                    conn.Close()
                    GlUtils.ShowMsg(Me.Master, "توجه", "کاربر امضاکننده، مجوز امضا ندارد", 350)
                    Exit Sub
                End If
                MyTrans = conn.BeginTransaction
                Try
                    If CType(ViewState("New"), Boolean) Then
                        ' A number the user typed must pass CheckShomSabt against the free-number
                        ' list. An empty result marks the number as used inside the same
                        ' transaction. Otherwise the transaction is rolled back and the method
                        ' returns.
                        If Not txtShom_Sabt.Text.Trim = "" Then

                            MyMsg = Automation.Output.CheckShomSabt(txtShom_Sabt.Text, lstFreeNumbers, conn, MyTrans)
                            If MyMsg = String.Empty Then
                                Automation.Output_ShomSabt.UpdateFreeShomSabt(GlUtils.Cnv2Long(txtShom_Sabt.Text), conn, MyTrans)
                            Else
                                MyTrans.Rollback()
                                GlUtils.ShowMsg(Me.Master, "خطا", MyMsg, 350)
                                Exit Sub
                            End If

                        Else
                            ' With no number typed, a new one is allocated inside the transaction,
                            ' so a later rollback does not consume it.
                            txtShom_Sabt.Text = Automation.Output_ShomSabt.InsertNewShomSabt(String.Empty, conn, MyTrans, False)
                        End If
                        OutputObj.SHOM_SABT = txtShom_Sabt.Text
                        ' A letter already stored under the chosen number rolls back the
                        ' transaction, including the free-number update above.
                        If OutputObj.AlreadyExist(conn, MyTrans) Then
                            MyMsg = "این نامه قبلا با همین شماره، ثبت شده !"
                        End If
                        If Not MyMsg = String.Empty Then
                            MyTrans.Rollback()

                            GlUtils.ShowMsg(Me.Master, "خطا", MyMsg, 350)

                            Exit Sub
                        End If
                        ' The typist's code, date and time are set only for a new letter. An edit
                        ' keeps the values it was loaded with.
                        OutputObj.TYPE_CODE = CInt(UserInfo.Code)
                        OutputObj.TYPE_DATE = UserSession.FCurrentDate
                        OutputObj.TYPE_TIME = inTime
                    Else
                        ' In edit mode all stored dependencies are deleted first. Everything below
                        ' inserts them again from the current form, so the lists on screen become
                        ' the full new state.
                        OutputObj.DeleteAllDependecies(conn, MyTrans)
                    End If

                    OutputObj.Text_Shape = cmbText_Shape1.SelectedValue
                    Dim OutMatnByteArray() As Byte = New Byte() {}
                    ' For image content the registration number and date are drawn onto the first
                    ' image. The date is the SABT_DATE the object holds at this point, which is
                    ' before SabtDate is assigned further down.
                    If cmbText_Shape1.SelectedValue = "2" Then
                        Dim ImageByteArray As List(Of Byte()) = TryCast(UserSession.tmpImageArray, List(Of Byte()))
                        ImageByteArray(0) = ImageUtil.PaintShomSabtVaTarikhOnImage(ImageByteArray(0), "شماره ثبت : " & GlUtils.Num2Farsi(OutputObj.SHOM_SABT).Trim, "تاریخ ثبت : " & GlUtils.Num2Farsi(OutputObj.SABT_DATE).Trim)

                        ' The size kept is the sum of all image lengths before compression. For
                        ' example, images of 1000 and 2500 bytes give 3500, and the zipped bytes
                        ' become the stored text.
                        Dim p As Integer = ImageByteArray.Sum(Function(b) b.Length)
                        OutputObj.OutMatn.UnCompressedImgSize = p
                        OutputObj.OutMatn.matn = Automation.Zip.CreateZip(ImageByteArray)
                        OutputObj.OutMatn.TextShape = eMatnType.Image
                    End If
                    ' Emptying the number makes the first internal recipient in the loops below
                    ' allocate it in InsertToInput.
                    MySabtNoInput = String.Empty
                    For iRecive As Integer = 0 To lstRecive.Items.Count - 1

                        ' Each item value is "code|flag". For example "57|1" gives recipient 57 as
                        ' internal, and "57|0" gives the same recipient as external. Only internal
                        ' recipients also get an incoming record.
                        Dim ReciverCode As String() = lstRecive.Items(iRecive).Value.Split("|"c)
                        Dim objGirande As New Automation.j_Girande(OutputObj)
                        objGirande.girande = GlUtils.Cnv2Int(ReciverCode(0))
                        objGirande.GirandeAshkhas = lstRecive.Items(iRecive).Text
                        objGirande.Dakheli = Convert.ToBoolean(GlUtils.Cnv2Int(ReciverCode(1)))
                        objGirande.Roonevesht = False
                        objGirande.Insert(conn, MyTrans, 15)
                        If objGirande.Dakheli Then InsertToInput(conn, MyTrans, ReciverCode(0), lstRecive.Items(iRecive).Text, "0")
                    Next
                    ' Copy recipients are stored with Roonevesht True. Internal ones also get an
                    ' incoming record marked "1" and an Output_RooneveshteSadere row for the same
                    ' code.
                    For iReciveRoo As Integer = 0 To lstReciveRoo.Items.Count - 1

                        Dim ReciverCode() As String = lstReciveRoo.Items(iReciveRoo).Value.Split("|"c)
                        Dim objGirande As New Automation.j_Girande(OutputObj)
                        objGirande.girande = GlUtils.Cnv2Int(ReciverCode(0))
                        objGirande.GirandeAshkhas = lstReciveRoo.Items(iReciveRoo).Text
                        objGirande.Dakheli = Convert.ToBoolean(GlUtils.Cnv2Int(ReciverCode(1)))
                        objGirande.Roonevesht = True
                        objGirande.Insert(conn, MyTrans, 15)
                        If objGirande.Dakheli Then InsertToInput(conn, MyTrans, ReciverCode(0), lstReciveRoo.Items(iReciveRoo).Text, "1")
                        If objGirande.Dakheli Then Call New Automation.Output_RooneveshteSadere(OutputObj) With {.signerCode = ReciverCode(0)}.Insert(conn, MyTrans)
                    Next
                    ' The signature date and time use the values fixed at the start of the save,
                    ' not the moment of this assignment.
                    OutputObj.EMZA_CODE = GlUtils.Cnv2Int(txtKarbarCode.Text)
                    OutputObj.EMZA_DATE = SabtDate
                    OutputObj.EMZA_TIME = inTime
                    OutputObj.Priority = GlUtils.Cnv2Int(cmdNoName.SelectedValue)
                    ' GetNoeMokatebe derives the correspondence type from whether the reference
                    ' and follow-up lists hold items.
                    OutputObj.nomok = GlUtils.GetNoeMokatebe(lstAtfi, lstPayro)
                    ' The subject, keywords, footnote and summary pass through GetFilteredStr
                    ' before they are stored.
                    OutputObj.MOZOU = Automation.GlUtils.GetFilteredStr(txtSubject.Text)
                    OutputObj.KALEMAT = Automation.GlUtils.GetFilteredStr(txtKeyword.Text)
                    OutputObj.SHARH_PAY = Automation.GlUtils.GetFilteredStr(txtDscrPay.Text)
                    OutputObj.KholaseMokatebe = Automation.GlUtils.GetFilteredStr(txtSummary.Text)
                    OutputObj.TAMAM = 1
                    OutputObj.EMZA = 1
                    OutputObj.ESLAHI = False
                    OutputObj.SABT = True
                    OutputObj.nosend = GlUtils.Cnv2Byte(cmdTypeSend.SelectedValue)
                    OutputObj.CLASS_COD = cmdClass.SelectedValue.ToString
                    OutputObj.Text_Shape = cmbText_Shape1.SelectedItem.Value
                    OutputObj.VAZ_NAMEH = 2
                    OutputObj.SABT_CODE = GlUtils.Cnv2Int(UserInfo.Code)
                    OutputObj.SABT_DATE = SabtDate
                    OutputObj.SABT_TIME = inTime
                    OutputObj.FORMNO = Automation.GlUtils.Cnv2Byte(lstPaper.SelectedValue)
                    ' The letter row is inserted after its recipients, inside the same
                    ' transaction, so all of them are committed together or not at all.
                    OutputObj.Insert(conn, MyTrans, False)

                    ' A new letter is logged as a registration. An edit is logged as a correction
                    ' and passes the snapshot that FillForm took.
                    If CType(ViewState("New"), Boolean) Then
                        OutputObj.SetSharhErja_Output("ثبت نامه - صادره عادی", "ثبت نامه", conn, MyTrans, Nothing)
                    Else
                        OutputObj.SetSharhErja_Output("ثبت نامه - صادره عادی", "اصلاح در دبیرخانه", conn, MyTrans, UserSession.outputObj_Old)
                    End If
                    ' Every reference is stored with its list value as its date. Only references
                    ' dated in the working year get their referral text here, inside the
                    ' transaction.
                    For iAtfi As Integer = 0 To lstAtfi.Items.Count - 1
                        Dim objAtfi As New Automation.Output_Atfi(OutputObj)
                        objAtfi.shom_atfi = lstAtfi.Items(iAtfi).Text
                        objAtfi.date_atfi = lstAtfi.Items(iAtfi).Value
                        objAtfi.Insert(conn, MyTrans, 15)
                        If DateTimeUtil.GetYear(objAtfi.date_atfi) = UserSession.WorkingYear Then
                            OutputObj.SetSharhErjaIn(objAtfi, conn, MyTrans)
                        End If
                        Dim str As String = String.Concat(" این نامه در جواب نامه وارده ای با شماره  ", lstAtfi.Items(iAtfi).Text, " وتاريخ ", lstAtfi.Items(iAtfi).Value, "صادر گرديد ")
                        OutputObj.SetSharhErja_Output(str, "پاسخ", conn, MyTrans, Nothing)
                    Next
                    ' Follow-up references are stored from the list text and value with no further
                    ' check. btnAddPayro verified them when they were added.
                    For iPayro As Integer = 0 To lstPayro.Items.Count - 1
                        Dim objPayro As New Automation.Output_Payro(OutputObj)
                        objPayro.shom_payro = lstPayro.Items(iPayro).Text
                        objPayro.date_payro = lstPayro.Items(iPayro).Value
                        objPayro.Insert(conn, MyTrans, 15)
                    Next
                    ' Attachments come from the session object's table, which btnAttach and btnDel
                    ' edit. Each row is copied into a new attachment object bound to this letter.
                    For Each row As DataRow In OutputObj.OutAttachedFiles.dtOutAttachedFiles.Rows
                        Dim objFile As New Automation.Output_AttachedFiles(OutputObj)
                        objFile.AttachedFileName = row.Item("AttachedFileName").ToString
                        objFile.AttachedFile = CType(row.Item("AttachedFile"), Byte())

                        objFile.Insert(conn, MyTrans)
                    Next
                    MyTrans.Commit()
                    GlUtils.RegLog("Sabt shod / SaveAndPrint", Path.GetFileName(Request.Path), String.Empty, OutputObj.SHOM_SABT, "", "", "")
                    ' After the commit, references from other years get their referral text in
                    ' that year's database. Each uses its own connection and no transaction.
                    If lstAtfi.Items.Count > 0 Then
                        For iAtfi As Integer = 0 To lstAtfi.Items.Count - 1
                            If DateTimeUtil.GetYear(lstAtfi.Items(iAtfi).Value) <> UserSession.WorkingYear Then
                                Dim AtfiYearDbName As String = Automation.Dabirkhaneha.GetNewDatabaseName(UserSession.DatabaseName, DateTimeUtil.GetYearFixed(lstAtfi.Items(iAtfi).Value))
                                ' The connection string points at the year-specific database on
                                ' the session's server.
                                Dim connstr As String = "uid=db_user;pwd=db_password;;Connection Timeout=15;Max Pool Size = 2000;Initial Catalog= " & AtfiYearDbName & ";Data Source=" & UserSession.DatabaseServerAdd
                                Using AtfiConn = New SqlClient.SqlConnection(connstr)
                                    AtfiConn.Open()
                                    Dim objAtfi As New Automation.Output_Atfi(OutputObj)
                                    objAtfi.shom_atfi = lstAtfi.Items(iAtfi).Text
                                    objAtfi.date_atfi = lstAtfi.Items(iAtfi).Value
                                    OutputObj.SetSharhErjaIn(objAtfi, AtfiConn, Nothing)
                                End Using
                            End If

                        Next
                    End If
                    Session("ImgCnt") = Nothing
                    ' Text shape "0" only confirms and clears. Every other shape stores the date
                    ' (day and month padded, so "5" becomes "05") and the number for the print
                    ' page, then redirects with endResponse False so the code below still runs.
                    If Me.cmbText_Shape1.SelectedValue = "0" Then
                        MyMsg = "با شماره <" + OutputObj.SHOM_SABT + ">ثبت شد"
                        ClearForm(String.Empty)
                    Else
                        GlVariables.Dateresid = txtDateSabtDay.Text.PadLeft(2, "0"c) + "/" + txtDateSabtMonth.Text.PadLeft(2, "0"c) + "/" + txtDateSabtYear.Text
                        GlVariables.NoResid = OutputObj.SHOM_SABT
                        Response.Redirect("pPrintAndSendLetter.aspx?ID=" + OutputObj.SHOM_SABT, False)
                    End If
                    Session("Emza_code") = ""
                Catch exp As Exception
                    txtShom_Sabt.Text = ""
                    MyTrans.Rollback()
                    GlUtils.ShowMsg(Me.Master, "خطا", exp.Message, 350)
                End Try
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Reserves a registration number with today's date in its own transaction. The number then
    ''' appears in the free list for a later save.
    ''' </summary>
    Private Sub btnFreeNo_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFreeNo.Click
        MyMsg = String.Empty
        ' Numbers can be reserved only when the working year is the current year, unless
        ' GrantOldYearSabt allows older years.
        If Not (UserSession.WorkingYear.ToString = UserSession.CurrentYear.ToString) And (Not GlVariables.GrantOldYearSabt) Then
            MyMsg = "اعمال تغيير در سال قبل امكان پذير نيست"
        Else
            Using conn As New System.Data.SqlClient.SqlConnection(UserSession.ConnStr)
                conn.Open()
                MyTrans = conn.BeginTransaction
                Try
                    Dim NewSabtNo As String = Automation.Output_ShomSabt.InsertNewShomSabt(UserSession.FCurrentDate, conn, MyTrans, False)
                    MyMsg = "شماره آزاد " + NewSabtNo + "ثبت شد"
                    MyTrans.Commit()
                    ' The list is reloaded only after the commit, so a failed reservation never
                    ' appears in it.
                    LoadFreeNumbers()
                Catch exp As Exception
                    MyTrans.Rollback()
                    MyMsg = exp.Message + Environment.NewLine + "خطا در ثبت شماره آزاد!!!!"
                End Try
            End Using
        End If
        Automation.GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
    End Sub

    ''' <summary>
    ''' The upload button is the entry point for saving. SaveAndPrint performs all checks and
    ''' storage.
    ''' </summary>
    Protected Sub btnUplod_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUplod.Click
        SaveAndPrint()
    End Sub

    Protected Sub btnOpenWord_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpenWord.Click
        ' The Word editor opens only for typed text (shape "1") with a letterhead chosen beyond
        ' the first template row.
        If cmbText_Shape1.SelectedValue = "1" And lstPaper.SelectedIndex > 0 Then
            ClientScript.RegisterStartupScript(Me.GetType, "modal", Automation.GlUtils.GetWinModalScript("DabirAadiWordContainer.aspx", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), False)
        Else
            MyMsg = "شکل متن، بایستی تایپی  ونیز ردیف سربرگ خالی نباشد"
            Automation.GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
        End If
    End Sub

    ''' <summary>
    ''' Resets the form to new-letter mode. Page_Load also calls this on the first visit.
    ''' </summary>
    Protected Sub btnClear_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClear.Click
        ClearForm(String.Empty)
    End Sub

    ''' <summary>
    ''' The search box value is loaded as the registration number of an existing letter.
    ''' </summary>
    Protected Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSearch.Click
        FillForm(txtSearch.Text)
    End Sub

    ''' <summary>
    ''' Adds the posted file to the session letter's attachment table. Nothing is written to the
    ''' database until SaveAndPrint runs.
    ''' </summary>
    Protected Sub btnAttach_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAttach.Click
        ' An empty or missing upload is ignored silently.
        If FilePayvast.PostedFile.ContentLength <= 0 Then
            Exit Sub
        End If
        Dim FileName As String = Path.GetFileName(FilePayvast.PostedFile.FileName)
        ' Attachments are unique by file name only, not by content.
        If lstAttach.Items.FindByText(FileName) IsNot Nothing Then
            Automation.GlUtils.ShowMsg(Me.Master, "توجه", "تکراری است", 350)
            Exit Sub
        End If
        Dim NewFile As DataRow
        Dim OutputObj As Automation.Output = UserSession.outputObj
        NewFile = OutputObj.OutAttachedFiles.dtOutAttachedFiles.NewRow
        ' The local id is one more than the current highest. For example ids 1, 2 and 5 give 6,
        ' and an empty table gives 1. btnDel and btnShowAttach find rows by this id.
        If OutputObj.OutAttachedFiles.dtOutAttachedFiles.Rows.Count > 0 Then
            NewFile("FileOutputAttachID") = CLng(OutputObj.OutAttachedFiles.dtOutAttachedFiles.Compute("MAX(FileOutputAttachID)", "")) + 1L
        Else
            NewFile("FileOutputAttachID") = 1
        End If
        lstAttach.Items.Add(FileName)

        lstAttach.Items(lstAttach.Items.Count - 1).Value = NewFile("FileOutputAttachID").ToString

        NewFile("AttachedFileName") = Path.GetFileName(FilePayvast.PostedFile.FileName)
        Dim mfileByteArray() As Byte
        ' The whole posted stream is read into a byte array sized to the stream length, and the
        ' array is kept in the row.
        ReDim mfileByteArray(CInt(FilePayvast.PostedFile.InputStream.Length) - 1)
        FilePayvast.PostedFile.InputStream.Read(mfileByteArray, 0, CInt(FilePayvast.PostedFile.InputStream.Length))
        NewFile("AttachedFile") = mfileByteArray
        ' ShomareSabt starts at 0 because the row belongs to no stored letter yet.
        NewFile("ShomareSabt") = 0
        OutputObj.OutAttachedFiles.dtOutAttachedFiles.Rows.Add(NewFile)
        ' The changed object is put back into the session so the next postback and SaveAndPrint
        ' see the new row.
        UserSession.outputObj = OutputObj
        Automation.GlUtils.ShowMsg(Me.Master, "توجه", "الحاق شد", 350)
    End Sub

    ''' <summary>
    ''' Removes the selected attachment from the session table and from the list. Nothing changes in
    ''' the database until the next save.
    ''' </summary>
    Protected Sub btnDel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDel.Click
        If lstAttach.SelectedIndex = -1 Then Exit Sub
        Dim AttachID As Long
        ' A list value that cannot be parsed as an invariant integer ends the handler with nothing
        ' removed.
        If Not Long.TryParse(lstAttach.SelectedValue, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, AttachID) Then Exit Sub
        Dim OutputObj As Automation.Output = UserSession.outputObj
        Dim objOutAttachedFiles As Automation.Output_AttachedFiles = OutputObj.OutAttachedFiles
        Automation.CSCode.DBManager.TableHandler.DeleteDatatableRowsByCondition(objOutAttachedFiles.dtOutAttachedFiles, String.Format("FileOutputAttachID = {0}", AttachID.ToString(System.Globalization.CultureInfo.InvariantCulture)))
        ' The list item is removed last, while SelectedIndex still points at the deleted
        ' attachment.
        lstAttach.Items.RemoveAt(lstAttach.SelectedIndex)
    End Sub

    ''' <summary>
    ''' Puts the selected attachment's bytes into UserSession.tmpObject and opens pFileViewer.aspx
    ''' in a new window, with the file name in the query string.
    ''' </summary>
    Protected Sub btnShowAttach_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnShowAttach.ServerClick
        Dim OutputObj As Automation.Output = UserSession.outputObj
        Dim AttachID As Long
        If Not lstAttach.SelectedValue = String.Empty AndAlso Long.TryParse(lstAttach.SelectedValue, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, AttachID) Then
            Dim rows As DataRow() = OutputObj.OutAttachedFiles.dtOutAttachedFiles.Select(String.Format("FileOutputAttachID = {0}", AttachID.ToString(System.Globalization.CultureInfo.InvariantCulture)))
            Dim fileNmae As String = rows(0).Item("AttachedFileName").ToString
            Dim mfileByteArray() As Byte = CType(rows(0).Item("AttachedFile"), Byte())
            UserSession.tmpObject = mfileByteArray
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "", Automation.GlUtils.GetWinOpenScript("pFileViewer.aspx?ID=" & fileNmae, UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), False)
        End If
    End Sub

    ''' <summary>
    ''' Choosing a letterhead beyond the first row forces text shape 1, as SaveAndPrint requires. It
    ''' also loads the template bytes into the session and opens the Word editor on them.
    ''' </summary>
    Protected Sub lstPaper_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPaper.SelectedIndexChanged
        If lstPaper.SelectedIndex > 0 Then
            cmbText_Shape1.SelectedValue = 1
            Session("SarbargNo") = lstPaper.SelectedValue
            Dim objTemplate As Automation.DocTemplate = New Automation.DocTemplate(GlUtils.Cnv2Int(lstPaper.SelectedValue), UserSession.ConnStr)
            UserSession.uploadAction1DocByteArray = objTemplate.Paper
            ClientScript.RegisterStartupScript(Me.GetType, "modal", Automation.GlUtils.GetWinModalScript("DabirAadiWordContainer.aspx", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), False)

        End If
    End Sub

    ''' <summary>
    ''' Adds a reference only if the year database for the entered year holds an incoming record
    ''' with that number and date.
    ''' </summary>
    Protected Sub btnAddAtfi_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddAtfi.ServerClick
        Dim SabtDate As String = DateTimeUtil.BuildDateFormat_long(Me.txtAtfiYear.Text, txtAtfiMonth.Text, txtAtfiDay.Text, True)
        ' The database name is derived from the session database and the entered year, so
        ' references from earlier years are checked in their own database.
        Dim AtfiYEARDBMyName As String = Automation.Dabirkhaneha.GetNewDatabaseName(UserSession.DatabaseName, DateTimeUtil.GetYearFixed(txtAtfiYear.Text))
        Dim connstrMY As String = "uid=db_user;pwd=db_password;;Connection Timeout=15;Max Pool Size = 2000;Initial Catalog= " & AtfiYEARDBMyName & ";Data Source=" & UserSession.DatabaseServerAdd
        Try
            ' The number and date are trimmed on the database side and passed as parameters. The
            ' date is the long format built from the three boxes.
            strSql = "select count(*)  from input where ltrim(rtrim(shom_SABT))= @ShomSabt and ltrim(rtrim(SABT_DATE))= @SabtDate"
            Dim RecordETcExists As Integer
            Using connMY As New SqlClient.SqlConnection(connstrMY)
                Using cmd As New SqlClient.SqlCommand(strSql, connMY)
                    cmd.Parameters.AddWithValue("@ShomSabt", Me.txtShomAtfi.Value.Trim)
                    cmd.Parameters.AddWithValue("@SabtDate", SabtDate)
                    connMY.Open()
                    RecordETcExists = Automation.GlUtils.Cnv2Int(cmd.ExecuteScalar())
                End Using
            End Using
            ' Any non-zero count converts to True. A number already in the list is not added
            ' again, and the hidden field is refreshed so the next Page_Load keeps it.
            If RecordETcExists Then
                If Me.lstAtfi.Items.FindByText(txtShomAtfi.Value) Is Nothing Then
                    Me.lstAtfi.Items.Add(txtShomAtfi.Value)
                    lstAtfi.Items(lstAtfi.Items.Count - 1).Value = SabtDate.Trim
                    Automation.GlUtils.ListBox2lstboxVeiwState(lstAtfi, lstAtfiViewState)
                End If
            Else
                MyMsg = "نامه عطفي مورد نظر وجود ندارد"
                Automation.GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)

            End If
        Catch exp As Exception
            MyMsg = exp.Message + "خطا!!....."
            Automation.GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
        End Try
    End Sub

    ''' <summary>
    ''' Works the same way as the reference check, but searches the OUTPUT table of the year's
    ''' database. A follow-up must therefore be an outgoing letter.
    ''' </summary>
    Protected Sub btnAddPayro_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddPayro.ServerClick
        Dim SabtDate As String = DateTimeUtil.BuildDateFormat_long(Me.txtPayroYear.Text, txtPayroMonth.Text, txtPayroDay.Text, True)
        Dim PayroYEARDBMyName As String = Automation.Dabirkhaneha.GetNewDatabaseName(UserSession.DatabaseName, DateTimeUtil.GetYearFixed(txtPayroYear.Text))

        Dim connstrMY As String = "uid=db_user;pwd=db_password;;Connection Timeout=15;Max Pool Size = 2000;Initial Catalog= " & PayroYEARDBMyName & ";Data Source=" & UserSession.DatabaseServerAdd
        Try
            strSql = "SELECT count(*) FROM OUTPUT where ltrim(rtrim(shom_SABT))= @ShomSabt and ltrim(rtrim(SABT_DATE))= @SabtDate"
            Dim RecordetcExists As Integer
            Using connMY As New SqlClient.SqlConnection(connstrMY)
                Using cmd As New SqlClient.SqlCommand(strSql, connMY)
                    cmd.Parameters.AddWithValue("@ShomSabt", Me.txtShomPayro.Value.Trim)
                    cmd.Parameters.AddWithValue("@SabtDate", SabtDate)
                    connMY.Open()
                    RecordetcExists = Automation.GlUtils.Cnv2Int(cmd.ExecuteScalar())
                End Using
            End Using
            ' The date stored as the item value is the one built from the boxes, not the date read
            ' from the database.
            If RecordetcExists = 0 Then
                MyMsg = "نامه پیرو مورد نظر وجود ندارد"
                Automation.GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
            Else
                If Me.lstPayro.Items.FindByText(txtShomPayro.Value) Is Nothing Then
                    Me.lstPayro.Items.Add(txtShomPayro.Value)
                    lstPayro.Items(lstPayro.Items.Count - 1).Value = SabtDate
                    Automation.GlUtils.ListBox2lstboxVeiwState(lstPayro, lstPayroViewState)
                End If
            End If


        Catch exp As Exception
            MyMsg = exp.Message + "خطا!!....."
            Automation.GlUtils.ShowMsg(Me.Master, "توجه", MyMsg, 350)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the incoming images of the entered reference number from its year's database into
    ''' UserSession.tmpObject, then opens ImageViewer.aspx. Any failure is reported as not found,
    ''' with the exception text appended.
    ''' </summary>
    Protected Sub btnShowAtfi_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnShowAtfi.Click

        Try
            Dim AtfiYEARDBMyName As String = Automation.Dabirkhaneha.GetNewDatabaseName(UserSession.DatabaseName, DateTimeUtil.GetYearFixed(txtAtfiYear.Text))

            UserSession.tmpObject = Automation.Input.GetInputImages(GlUtils.GetConnStr(AtfiYEARDBMyName), Me.txtShomAtfi.Value)
            ClientScript.RegisterStartupScript(Me.GetType, "modal", Automation.GlUtils.GetWinModalScript("ImageViewer.aspx", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), False)
        Catch ex As Exception
            MyMsg = "نامه عطفی مورد نظر وجود ندارد"
            Automation.GlUtils.ShowMsg(Me.Master, "توجه", MyMsg + ex.Message, 350)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the follow-up outgoing letter from its year's database and builds a document with its
    ''' signature image into the session bytes. The Word container then shows that document.
    ''' </summary>
    Protected Sub btnShowPayro_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnShowPayro.Click
        ' An empty follow-up number does nothing. Any failure while loading or building is
        ' reported as not found.
        If txtShomPayro.Value.Trim <> String.Empty Then
            Try
                Dim PayroYEARDBMyName As String = Automation.Dabirkhaneha.GetNewDatabaseName(UserSession.DatabaseName, DateTimeUtil.GetYearFixed(txtPayroYear.Text))
                Using conn = New SqlClient.SqlConnection(GlUtils.GetConnStr(PayroYEARDBMyName))
                    conn.Open()

                    Dim Output As New Automation.Output(Me.txtShomPayro.Value, conn, Nothing, True)
                    Output.PrintWithEmzaImage = True
                    UserSession.uploadAction1DocByteArray = OpenXmlGemBox.CreateDocXReplacedFile_OpenXML(Output)
                    ClientScript.RegisterStartupScript(Me.GetType, "modal", Automation.GlUtils.GetWinModalScript("WordContainerCustomShow1.aspx?ID=build|show|DabirAadi1", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), False)
                End Using
            Catch ex As Exception
                MyMsg = "نامه پیروی مورد نظر وجود ندارد"
                Automation.GlUtils.ShowMsg(Me.Master, "توجه", MyMsg + ex.Message, 350)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Copies the current letter's image list into UserSession.tmpImageArray and opens
    ''' SabteVarede.aspx. SaveAndPrint checks that array for image content and uses it to build the
    ''' stored images.
    ''' </summary>
    Protected Sub btnImgContent_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnImgContent.Click
        Dim OutputObj As Automation.Output = UserSession.outputObj

        UserSession.tmpImageArray = OutputObj.OutMatn.OutpImageList
        ScriptManager.RegisterStartupScript(Me, GetType(Page), "modal", Automation.GlUtils.GetWinOpenScript("SabteVarede.aspx", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), False)

    End Sub


End Class
