''' <summary>The incoming-letter cartable (049), the print page (062) and the referral log (072).</summary>
Public Class IncomingCartableTests

    ''' <summary>
    ''' The shared constructor runs once, before the first test of the class, so every test here
    ''' finds the secretariat that Browser.EnsureSecretariat prepares.
    ''' </summary>
    Shared Sub New()
        Browser.EnsureSecretariat()
    End Sub

    ''' <summary>A personal archive folder of the user logged in (the admin by default), made through PerBayganDef; its code.</summary>
    Friend Shared Function NewFolder(b As Browser, name As String, Optional user As String = "0") As String
        ' Saving on PerBayganDef creates the folder for the account this browser is logged in as.
        ' The user argument must name that same account, because the lookup below filters on both
        ' CodeUser and the folder name.
        b.Get("PerBayganDef.aspx")
        b.Click("btnSave", "x", "txtName", name)
        Return Db("select Code from TypeOfBaygani where CodeUser = " & user & " and Dscr = N'" & name & "'").ToString()
    End Function

    ''' <summary>
    ''' A letter the admin registers for a fresh user is opened from that user's cartable, which
    ''' marks it read. It is then archived into the user's own folder, and after that the folder can
    ''' no longer be deleted.
    ''' </summary>
    <Fact>
    Public Sub CartableListsOpensAndArchivesALetterIntoAFolder()
        ' A user of his own: the admin's cartable lists his many unread letters before a read one.
        Dim name As String = "b" & Unique()
        Dim code As String = Browser.CreateUser(name, "pw")
        Dim admin As New Browser()
        admin.LogIn()
        ' The third argument, in the name|code; form, addresses the letter to the new user, whose
        ' cartable is the one searched below.
        Dim number As String = admin.RegisterLetter("سازمان برنامه", "بودجه", "کاربر " & name & "|" & code & ";")
        Dim b As New Browser()
        b.LogIn(name, "pw")
        ' Code is passed so that the lookup in NewFolder matches the new user who owns the folder.
        Dim folder As String = NewFolder(b, "بودجه " & Unique(), code)
        b.Get("pInputCartable.aspx")
        ' RowControl finds the control named ctl00 in the row for this number. Posting its .x and
        ' .y fields imitates a click on an image button.
        Dim open As String = b.RowControl(number, "ctl00")
        Assert.NotNull(open)
        b.Post(New Dictionary(Of String, String) From {{open & ".x", "1"}, {open & ".y", "1"}})
        Assert.Contains("window.open('InputViewerErja.aspx?ID=erja'", b.Html)
        ' Opening alone sets MailRead, and this is checked before any archive step touches the
        ' row.
        Assert.Equal(True, Db("select MailRead from Input where SHOM_SABT = '" & number & "'"))

        ' No checkbox is posted, so the archive must be refused while the letter stays listed, as
        ' the RowControl lookup on the next post shows.
        b.Click("btnErjaBay", "x")
        Assert.Equal("موردی انتخاب نشده", b.Message())
        ' The row checkbox, the instruction text and the folder code go in the same request as the
        ' button, so the handler sees all three together.
        b.Post(New Dictionary(Of String, String) From {{b.RowControl(number, "chkSelect"), "on"}, {Browser.Content("txtOrderBaygani"), "بایگانی شود"},
            {Browser.Content("DrpDnPerBayegani1"), folder}, {Browser.Content("btnErjaBay"), "x"}})
        Assert.Equal("نامه های مورد نظر بایگانی دائم شد", b.Message())
        ' After this archive the row leaves the cartable. With the personal filing in the next
        ' test, it stays.
        Assert.Null(b.RowControl(number, "chkSelect"))
        Dim where As String = " where SHOM_SABT = '" & number & "'"
        ' The archive is checked in four tables: VAZ_NAMEH becomes 2, the instruction is stored as
        ' a TYPE 3 row in SharhErjaInput, it is appended to Sharh in SharhErjaIn, and MYBAY holds
        ' the folder. SHAKH_COD must come back as a Double to equal CDbl(folder).
        Assert.Equal(2, Db("select VAZ_NAMEH from Input" & where))
        Assert.Equal("بایگانی شود", Db("select DSCR from SharhErjaInput" & where & " and TYPE = 3"))
        Assert.Contains("دستور بايگاني:  بایگانی شود", Db("select Sharh from SharhErjaIn" & where).ToString())
        Assert.Equal(CDbl(folder), Db("select SHAKH_COD from MYBAY" & where))

        b.Get("PerBayganDef.aspx")
        ' The folder is selected in lstOrg through an __EVENTTARGET postback before btnDel is
        ' pressed, and the delete must be refused now that a letter is filed there.
        b.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Browser.Content("lstOrg")}, {Browser.Content("lstOrg"), folder}})
        b.Click("btnDel", "x")
        Assert.Equal("در این شاخه قبلا اسنادی ذخیره شده!!", b.Message())
    End Sub

    <Fact>
    Public Sub CartableChangesTheTypeAndFilesALetterPersonally()
        Dim b As New Browser()
        b.LogIn()
        Dim number As String = b.RegisterLetter("استانداری", "فوری")
        Dim folder As String = NewFolder(b, "شخصی " & Unique())
        b.Get("pInputCartable.aspx")
        b.Post(New Dictionary(Of String, String) From {{b.RowControl(number, "chkSelect"), "on"}, {Browser.Content("DrpDnMailType"), "2"}, {Browser.Content("btnOkChange"), "x"}})
        Assert.Equal("فوریت نامه های انتخاب شده تغییر کرد", b.Message())
        Dim where As String = " where SHOM_SABT = '" & number & "'"
        ' DrpDnMailType value 2 is stored as NOE_NAMEH 2 and read back as a Byte, hence CByte(2).
        Assert.Equal(CByte(2), Db("select NOE_NAMEH from Input" & where))
        ' The Sharh history must record the change together with the admin's display name.
        Assert.Contains("تغییر فوریت توسط:  کاربر ارشد", Db("select Sharh from SharhErjaIn" & where).ToString())

        b.Post(New Dictionary(Of String, String) From {{b.RowControl(number, "chkSelect"), "on"}, {Browser.Content("DrpDnPersonalArchive"), folder}, {Browser.Content("btnOkPersonalArchive"), "x"}})
        Assert.Equal("نامه های مورد نظر بایگانی شخصی شد", b.Message())
        Assert.Equal(CDbl(folder), Db("select SHAKH_COD from MYBAY" & where))
        ' Personal filing writes the folder to MYBAY but keeps the row in the cartable.
        Assert.NotNull(b.RowControl(number, "chkSelect"))
    End Sub

    <Fact>
    Public Sub PrintPageLoadsALetterForAZUserOnly()
        Dim b As New Browser()
        b.LogIn()
        Dim number As String = b.RegisterLetter("بیمه", "چاپ")
        Dim name As String = "z" & Unique()
        ' The two accounts differ only in the third CreateUser argument, Z, which decides whether
        ' the print page opens.
        Browser.CreateUser(name, "pw", "Z")
        Browser.CreateUser(name & "n", "pw")

        Dim other As New Browser()
        other.LogIn(name & "n", "pw")
        other.Get("printforinput.aspx")
        Assert.EndsWith("pMainPanel.aspx?ID=2", other.Url)

        Dim user As New Browser()
        user.LogIn(name, "pw")
        user.Get("printforinput.aspx")
        ' An empty number gives no message at all, an unknown one such as 999999 gives a message,
        ' and only the registered number fills the form.
        user.Click("btnLoad", "x", "txtshom_Sabt", "")
        Assert.Null(user.Message())
        user.Click("btnLoad", "x", "txtshom_Sabt", "999999")
        Assert.Equal("نامه مورد نظر وجود ندارد", user.Message())
        user.Click("btnLoad", "x", "txtshom_Sabt", number)
        Assert.Equal("بیمه", user.Value("txtTransfer"))
        user.Click("btnPrint1", "x")
        ' Printing answers with a script that opens WordContainerCustomShow1.aspx with the ID
        ' nobuild|print.
        Assert.Contains("window.open('WordContainerCustomShow1.aspx?ID=nobuild|print'", user.Html)
    End Sub

    <Fact>
    Public Sub ReferralLogShowsALettersRowsToTheAdminOnly()
        Dim b As New Browser()
        b.LogIn()
        Dim number As String = b.RegisterLetter("دادگستری", "سابقه")
        b.Get("pinputlog.aspx")
        b.Click("btnViewed", "x", "txtShomSabt", number)
        ' The pattern has no regex metacharacters, so it matches the literal table cells.
        Assert.Matches("<td>کاربر ارشد</td><td>کاربر ارشد</td><td>ثبت</td>", b.Html)

        Dim name As String = "l" & Unique()
        Browser.CreateUser(name, "pw")
        Dim user As New Browser()
        user.LogIn(name, "pw")
        user.Get("pinputlog.aspx")
        Assert.EndsWith("pMainPanel.aspx?ID=2", user.Url)
    End Sub

End Class
