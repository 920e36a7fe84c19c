''' <summary>Registering an outgoing letter in the secretariat (039) and the outgoing copies to a user (056).</summary>
Public Class OutgoingRegistrationTests

    ''' <summary>
    ''' Runs once before the first test of the class: it prepares the secretariat and calls
    ''' Browser.GrantAdmin with BCY.
    ''' </summary>
    Shared Sub New()
        Browser.EnsureSecretariat()
        Browser.GrantAdmin("BCY")
    End Sub

    <Fact>
    Public Sub ALetterIsRegisteredWithItsCopiesAndTheCopyIsListedOpenedAndArchived()
        Dim signer As String = "s" & Unique()
        Dim signerCode As String = Browser.CreateUser(signer, "pw", "V")
        Dim copy As String = "k" & Unique()
        Dim copyCode As String = Browser.CreateUser(copy, "pw")
        Dim b As New Browser()
        b.LogIn()
        b.NewOutgoingLetter(signer)
        Dim subject As String = "صادره " & signer
        ' The view-state fields take name|code|1; entries: the admin (code 0) is the receiver and
        ' the new user is the copy. The signer goes by code in txtKarbarCode.
        b.Click("btnUplod", "x", "txtKarbarCode", signerCode, "txtSubject", subject, "lstReciveViewState", "کاربر ارشد|0|1;", "lstReciveRooViewState", "رونوشت|" & copyCode & "|1;")
        ' The number is found through the unique subject and trimmed before it is compared with
        ' the URL and other columns.
        Dim number As String = Db("select SHOM_SABT from Output where MOZOU = N'" & subject & "'").ToString().Trim()
        Assert.EndsWith("pPrintAndSendLetter.aspx?ID=" & number, b.Url)
        ' J_GIRANDE rows are tied to the letter by TYPE_CODE, TYPE_DATE and TYPE_TIME, so the
        ' count of 2 covers the receiver and the copy.
        Assert.Equal(2, Db("select count(*) from J_GIRANDE g, Output o where o.MOZOU = N'" & subject & "' and g.Type_Code = o.TYPE_CODE and g.Type_Date = o.TYPE_DATE and g.Type_Time = o.TYPE_TIME"))
        ' The copy also becomes an Input row, linked through DakheliOutPutShomSabt and flagged
        ' with Roonevesht '1'.
        Assert.Equal(1, Db("select count(*) from Input where DakheliOutPutShomSabt = '" & number & "' and GIRANDE = " & copyCode & " and Roonevesht = '1'"))
        Assert.Equal(1, Db("select count(*) from RooneveshteSadere where ShomareSabt = " & number & " and UserCode = " & copyCode))

        Dim user As New Browser()
        user.LogIn(copy, "pw")
        user.Get("pRooneveshteSadere.aspx")
        Assert.NotNull(user.Row(number))
        user.PostRowLink(number)
        ' The ID starts with a space, runs to a | with no quote before it, and ends with the page
        ' name.
        Assert.Matches("window.open\('WordContainerCustom.aspx\?ID= [^|']+\|pRooneveshteSadere'", user.Html)
        ' The list is fetched afresh so that the archive clicks start from the plain page.
        user.Get("pRooneveshteSadere.aspx")
        user.Click("btnViewed", "x")
        Assert.Equal("موردی انتخاب نشده", user.Message())
        ' Stripping what Browser.Content adds to an empty name turns the row checkbox's full name
        ' into the short form that Click takes with its other fields.
        user.Click("btnViewed", "x", user.RowControl(number, "chkSelect").Replace(Browser.Content(""), ""), "on")
        Assert.Equal("رونوشت های مورد نظر بایگانی شدند", user.Message())
        ' The archived copy drops out of the default list and comes back with btnShowAllArchived.
        Assert.Null(user.Row(number))
        user.Click("btnShowAllArchived", "x")
        Assert.NotNull(user.Row(number))
    End Sub

    <Fact>
    Public Sub RegistrationRefusesEachMissingPartAndAFreeNumberIsTakenOnce()
        Dim signer As String = "t" & Unique()
        Dim signerCode As String = Browser.CreateUser(signer, "pw", "V")
        Dim plain As String = Browser.CreateUser("p" & Unique(), "pw")
        Dim b As New Browser()
        b.LogIn()
        b.Get("DabirAadi.aspx")
        ' btnSearch is an image button, so its .x/.y pair is posted. An empty text and an unknown
        ' number each get their own message.
        b.Click("btnSearch.x", "1", "btnSearch.y", "1", "txtSearch", "")
        Assert.Equal("شماره ثبت وارد نشده!", b.Message())
        b.Click("btnSearch.x", "1", "btnSearch.y", "1", "txtSearch", "987654")
        Assert.StartsWith("نامه اي با اين شماره پيدا نشد", b.Message())
        b.NewOutgoingLetter(signer)
        Dim receiver As String = "کاربر ارشد|0|1;"
        ' Each row holds the receiver list, the signer code, the cmbText_Shape1 value and the
        ' expected message. Each row spoils one part: no receiver, no signer, a signer created
        ' without V, or shape 2 instead of 1.
        Dim checks As String()() = {
            New String() {"", signerCode, "1", "گيرنده نامه مشخص نيست"},
            New String() {receiver, "", "1", "امضاء کننده نامه مشخص نيست"},
            New String() {receiver, plain, "1", "کاربر امضاکننده، مجوز امضا ندارد"},
            New String() {receiver, signerCode, "2", "متن نامه وجود ندارد"}}
        For Each check As String() In checks
            b.Click("btnUplod", "x", "lstReciveViewState", check(0), "txtKarbarCode", check(1), "cmbText_Shape1", check(2))
            Assert.Equal(check(3), b.Message())
        Next
        ' The same entry in both the receiver list and the copy list is refused.
        b.Click("btnUplod", "x", "lstReciveViewState", receiver, "lstReciveRooViewState", receiver, "txtKarbarCode", signerCode, "cmbText_Shape1", "1")
        Assert.Equal("گیرنده و رونوشت نبایستی یکسان باشد", b.Message())
        b.Click("btnFreeNo", "x")
        ' The number is taken from the confirmation text by the regex and must appear in
        ' lstFreeNumbers in the form Automation.GlUtils.Num2Farsi gives.
        Dim free As String = System.Text.RegularExpressions.Regex.Match(b.Message(), "شماره آزاد (\d+)ثبت شد").Groups(1).Value
        Assert.Contains(Automation.GlUtils.Num2Farsi(free), b.Options("lstFreeNumbers"))
        ' This attempt is refused, and the loop below shows that the number is still free
        ' afterwards.
        b.Click("btnUplod", "x", "lstReciveViewState", receiver, "lstReciveRooViewState", "", "txtKarbarCode", signerCode, "txtShom_Sabt", free, "cmbText_Shape1", "1")
        Assert.Equal("شماره ثبت غیر مجاز!", b.Message())
        ' With txtShom_Sabt blank the letter is registered, and the redirect carries some number
        ' as its ID.
        b.Click("btnUplod", "x", "txtShom_Sabt", "")
        Assert.Contains("pPrintAndSendLetter.aspx?ID=", b.Url)
        ' The first use of the free number lands on pPrintAndSendLetter with it, and the second
        ' stays on DabirAadi. Appending expected.Length, which is 14 for DabirAadi.aspx, makes the
        ' two NewOutgoingLetter arguments differ.
        For Each expected As String In {"pPrintAndSendLetter.aspx?ID=" & free, "DabirAadi.aspx"}
            b.NewOutgoingLetter(signer & expected.Length)
            b.Click("btnUplod", "x", "lstReciveViewState", receiver, "txtKarbarCode", signerCode, "txtShom_Sabt", free)
            ' The page message is the failure text, so a failed check shows why the page refused.
            Assert.True(b.Url.EndsWith(expected), b.Message())
        Next
        Assert.Equal("این شماره در لیست شماره های آزاد نیست", b.Message())

        ' The form's clear drops the follow-up letters too, so no later postback brings them back.
        b.Click("btnAddPayro", "x", "txtShomPayro", free)
        Assert.Contains(free, b.Options("lstPayro"))
        b.Click("btnClear", "x")
        b.Click("btnAddPayro", "x", "txtShomPayro", "")
        Assert.Empty(b.Options("lstPayro"))
    End Sub

    <Fact>
    Public Sub InternalReceiverAndCopyFindTheLetterInTheirIncomingCartables()
        Dim receiver As String = "r" & Unique()
        Dim receiverCode As String = Browser.CreateUser(receiver, "pw")
        Dim copy As String = "c" & Unique()
        Dim copyCode As String = Browser.CreateUser(copy, "pw")
        Dim b As New Browser()
        b.LogIn()
        Dim number As String = b.RegisterOutgoing("داخلی " & receiver, "گیرنده|" & receiverCode & "|1;", "lstReciveRooViewState", "رونوشت|" & copyCode & "|1;")
        For Each user As String() In {New String() {receiver, receiverCode, "0"}, New String() {copy, copyCode, "1"}}
            Dim inbox As New Browser()
            inbox.LogIn(user(0), "pw")
            inbox.Get("pInputCartable.aspx")
            inbox.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Browser.Content("inCartableTap")}, {"__EVENTARGUMENT", user(2)}})
            ' The Input number differs from the outgoing one, so it is looked up by
            ' DakheliOutPutShomSabt and GIRANDE before the row is searched.
            Dim incoming As String = Db("select SHOM_SABT from Input where DakheliOutPutShomSabt = '" & number & "' and GIRANDE = " & user(1)).ToString().Trim()
            Assert.NotNull(inbox.Row(incoming))
        Next
    End Sub

End Class
