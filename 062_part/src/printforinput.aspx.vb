' Looks up an incoming letter by the registration number typed into txtshom_Sabt, fills the page's
' fields from an Automation.Input object, and lets the user print it. btnLoad_Click calls
' LoadInputLetter, which builds the Input object and keeps it in the session. Either print button
' later reads that session object, turns it into a .docx byte array that is also stored in the
' session, and opens a modal window that picks the bytes up. A letter therefore has to be loaded
' before printing in the same session.
Imports Automation

Public Class PrintForInput
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents btnPrint1 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnPrint2 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents hdnImgFiles As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtshom_Sabt As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtshom_name As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtSabt_date As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtTarName As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtTransfer As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label6 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtZoom As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents hdnShowMsg As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnLoad As Global.System.Web.UI.WebControls.Button
    Protected WithEvents hdnDocName As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents NameMachine As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    Dim ErrMsg As String
    Dim MyCode As String
    Dim TShomSabt As String
    Dim strSql As String
    Dim MyMsg As String
    Dim UniqueCode As String
    Dim OutputShomSabt As String
    Dim OutputSabtDate As String
    Dim strGirande As String
    Dim strGirandeRoo As String
    Dim strEmza As String
    Dim MyCondition As String
    Dim TMyCondition As String

    Protected Overloads ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected Overloads ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        '
        ' Required for the Web Forms Designer.
        '
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Runs on every request, including postbacks: first the login check, then the entrance log,
    ''' no-cache headers and the access check, and only then the focus call.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        '*-----------Page_Load(sender As Object, e As EventArgs)------------*
        If IsNothing(UserInfo.Code) Then
            ' Passing True ends the response, so nothing below runs for a user without a code.
            Response.Redirect("plogin.aspx?ID=20", True)
        End If

        If Not (IsPostBack) Then
            ' Logs the entrance once, on the first GET, not on every postback.
            GlUtils.RegLog("Entrance", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "")
        End If

        Response.Cache.SetCacheability(System.Web.HttpCacheability.NoCache)

        ' A user whose AccessLimit has no "Z" is sent away; Redirect(url) also ends the response,
        ' so the focus call and any click handler are skipped.
        If InStr(UserInfo.AccessLimit, "Z") = 0 Then
            Response.Redirect("pMainPanel.aspx?ID=2")
        End If

        txtshom_Sabt.Focus()

    End Sub

    Private Sub btnLoad_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLoad.Click
        '*-----------btnLoad_Click(sender As Object, e As EventArgs) Handles btnLoad.Click------------*
        If Trim(txtshom_Sabt.Text) = "" Then
            Exit Sub
        End If

        Try

            LoadInputLetter(UserSession.ConnStr, txtshom_Sabt.Text.Trim)

            ' Reached only when loading succeeded, since an exception jumps past it; the number is
            ' converted to the text "120".
            txtZoom.Text = 120

        Catch ex As Exception
            ' Every exception from LoadInputLetter, whatever its cause, is reported to the user as
            ' the letter not being found.
            GlUtils.ShowMsg(Master, "", "نامه مورد نظر وجود ندارد", 350)
        End Try

    End Sub

    ''' <summary>
    ''' Girande and SerialNo keep their default of -1 here, because btnLoad_Click never passes them;
    ''' they go unchanged to the Input constructor.
    ''' </summary>
    Private Sub LoadInputLetter(ByVal strConnection As String, ByVal ShomSabt As String, Optional ByVal Girande As Integer = -1, Optional ByVal SerialNo As Integer = -1)
        '*-----------Private Sub LoadInputLetter(ByVal strConnection As String, ByVal ShomSabt As String, Optional ByVal Girande As Integer = -1, Optional ByVal SerialNo As Integer = -1)------------*
        Dim MyObject_Input As Automation.Input = New Automation.Input(ShomSabt, UserSession.ConnStr, Girande, SerialNo, True)
        ' Kept in the session because the print handlers run on later postbacks and read the
        ' object from there.
        UserSession.pWordForm_InputObj = MyObject_Input
        txtSabt_date.Value = MyObject_Input.SABT_DATE
        txtshom_name.Value = MyObject_Input.SHOM_NAME
        txtTarName.Value = MyObject_Input.TAR_NAMEH
        txtTransfer.Text = MyObject_Input.sender_name

        ' If pInputFormScan_Files is Nothing, ToString throws, and btnLoad_Click then shows its
        ' not-found message.
        ViewState("ImgFiles") = UserSession.pInputFormScan_Files.ToString()

        ' A missing text only warns: the fields are already filled and the object stays in the
        ' session, so printing is still possible.
        If MyObject_Input.MatnIsValid = False Then
            MyMsg = "متن پيدا نشد"
            GlUtils.ShowMsg(Master, "", MyMsg, 350)
        End If
    End Sub

    ''' <summary>
    ''' Does the same work as btnPrint1_Click.
    ''' </summary>
    Protected Sub btnPrint2_Click(sender As Object, e As EventArgs) Handles btnPrint2.Click
        Dim MyInput As Automation.Input = UserSession.pWordForm_InputObj

        ' The document bytes go through the session, so the opened window's URL carries only the
        ' ID flags.
        UserSession.uploadAction1DocByteArray = OpenXmlGemBox.CreateDocxFromInputImages_OpenXML(MyInput)
        ' The script opens WordContainerCustomShow1.aspx in a modal sized from the screen width
        ' and height stored in the session.
        ClientScript.RegisterStartupScript(Me.GetType(), "modal", GlUtils.GetWinModalScript("WordContainerCustomShow1.aspx?ID=nobuild|print", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), False)

    End Sub

    Protected Sub btnPrint1_Click(sender As Object, e As EventArgs) Handles btnPrint1.Click
        Dim MyInput As Automation.Input = UserSession.pWordForm_InputObj

        UserSession.uploadAction1DocByteArray = OpenXmlGemBox.CreateDocxFromInputImages_OpenXML(MyInput)
        ClientScript.RegisterStartupScript(Me.GetType(), "modal", GlUtils.GetWinModalScript("WordContainerCustomShow1.aspx?ID=nobuild|print", UserSession.ScreenAvailWidth, UserSession.ScreenAvailHeight), False)

    End Sub

End Class
