''' <summary>The search forms: outgoing (025), typed (026, 057), incoming (044).</summary>
Public Class SearchTests

    Shared Sub New()
        Browser.EnsureSecretariat()
        ' Runs once before the first test: it prepares the secretariat and calls
        ' Browser.GrantAdmin with BCLQY.
        Browser.GrantAdmin("BCLQY")
    End Sub

    <Fact>
    Public Sub TheOutgoingSearchFindsARegisteredLetterBySubject()
        Dim b As New Browser()
        b.LogIn()
        Dim subject As String = "جستجوی صادره " & Unique()
        ' The second letter, with another subject, shows that the search filters by subject and
        ' not just by date.
        Dim number As String = b.RegisterOutgoing(subject, "سازمان|1|0;")
        Dim other As String = b.RegisterOutgoing("دیگر " & Unique(), "سازمان|1|0;")
        b.Get("SearchOutput.aspx")
        b.Click("btnSearchDoc", "x", "txtSubject", subject)
        Assert.EndsWith("SearchOutResult.aspx", b.Url)
        Assert.NotNull(b.Row(number))
        Assert.Null(b.Row(other))
    End Sub

    <Fact>
    Public Sub AUnitLimitedUserFindsTheLettersSignedInHisUnit()
        Dim b As New Browser()
        b.LogIn()
        Dim subject As String = "جستجوی واحد " & Unique()
        Dim number As String = b.RegisterOutgoing(subject, "سازمان|1|0;")
        Dim name As String = "h" & Unique()
        Dim code As String = Browser.CreateUser(name, "pw", "H")
        ' The letter's signer, read from EMZA_CODE, and the new H user are both saved with the
        ' root node returned by AdminPagesTests.EnsureRoot. Each save must confirm before the H
        ' user's search is tried.
        Dim root As String = AdminPagesTests.EnsureRoot(b)
        For Each user As String In {Db("select EMZA_CODE from Output where SHOM_SABT = '" & number & "'").ToString(), code}
            b.Get("UsersDef.aspx")
            b.Click("btnLoad", "x", "txtKarbarViewState", user)
            ' btnShowTree opens the tree, and PostBackLink picks the root node before the save.
            b.Click("btnShowTree", "...")
            b.PostBackLink(root)
            b.Click("btnSave", "x")
            Assert.Equal("ثبت شد", b.Message())
        Next
        Dim h As New Browser()
        h.LogIn(name, "pw")
        h.Get("SearchOutput.aspx")
        h.Click("btnSearchDoc", "x", "txtSubject", subject)
        Assert.NotNull(h.Row(number))
    End Sub

    <Fact>
    Public Sub TheTypedSearchAndMyTypedLettersFindAnUnregisteredLetter()
        Dim b As New Browser()
        b.LogIn()
        Dim signer As String = Browser.CreateUser("y" & Unique(), "pw", "VY")
        Dim paper As String = b.NewLetterhead("سربرگ " & Unique())
        Dim subject As String = "جستجوی تایپی " & Unique()
        ' A VY user signs a letter composed on a new letterhead and only saved with btnTmpSave, so
        ' the letter is looked up by subject.
        b.ComposeLetter(paper, subject, "امضا|" & signer & ";", "btnTmpSave")
        b.Get("SearchType.aspx")
        b.Click("btnSearchDoc", "x", "txtSubject", subject)
        Assert.EndsWith("SearchTypeResult.aspx", b.Url)
        Assert.NotNull(b.Row(subject))
        b.Get("SearchType.aspx")
        ' A subject that matches nothing must leave the letter out.
        b.Click("btnSearchDoc", "x", "txtSubject", "نیست " & Unique())
        Assert.Null(b.Row(subject))
        ' ID=MyType lists the current user's typed letters without any search form.
        b.Get("SearchTypeResult.aspx?ID=MyType")
        Assert.NotNull(b.Row(subject))
    End Sub

    <Fact>
    Public Sub TheIncomingSearchFindsARegisteredLetterBySubject()
        Dim b As New Browser()
        b.LogIn()
        Dim subject As String = "جستجوی وارده " & Unique()
        Dim number As String = b.RegisterLetter("فرستنده", subject)
        Dim other As String = b.RegisterLetter("فرستنده", "دیگر " & Unique())
        b.Get("SearchIncoming.aspx")
        b.Click("btnSearchDoc", "x", "txtSubject", subject)
        Assert.EndsWith("SearchInputResult.aspx", b.Url)
        Assert.NotNull(b.Row(number))
        Assert.Null(b.Row(other))
        ' txtCount must be 1, since the subject is unique.
        Assert.Equal("1", b.Value("txtCount"))
    End Sub

    <Fact>
    Public Sub TheReferralTabFindsTheLettersTheChosenUsersReferredToTheUser()
        Dim b As New Browser()
        b.LogIn()
        Dim name As String = "w" & Unique()
        Dim code As String = Browser.CreateUser(name, "pw")
        Dim mine As String = b.RegisterLetter("فرستنده", "ارجاع به من " & Unique())
        Dim his As String = b.RegisterLetter("فرستنده", "ارجاع به او " & Unique(), name & "|" & code & ";")
        b.Get("SearchIncoming.aspx")
        ' __EVENTARGUMENT 5 switches tsVert to that tab before the search.
        b.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Browser.Content("tsVert")}, {"__EVENTARGUMENT", "5"}})
        b.Click("btnSearchDoc", "x", "lstUserViewState", "کاربر ارشد|0;", "rdo1", "1")
        Assert.EndsWith("SearchInputResult.aspx", b.Url)
        Assert.NotNull(b.Row(mine))
        Assert.Null(b.Row(his))
    End Sub

End Class
