''' <summary>Composing an outgoing letter (052), the unfinished letters (060) and the sign cartable (063).</summary>
Public Class ComposeTests

    ''' <summary>
    ''' Runs once before any login in this class, so every session below has the granted rights.
    ''' </summary>
    Shared Sub New()
        Browser.EnsureSecretariat()
        Browser.GrantAdmin("LQY")
    End Sub

    <Fact>
    Public Sub ComposeRefusesEachMissingPartAndATempSaveIsListedOpenedAndDeleted()
        Dim signer As String = "c" & Unique()
        ' "VY" gives the signer his signing right. The plain user has none, which the refusal at
        ' the second ComposeLetter relies on.
        Dim signerCode As String = Browser.CreateUser(signer, "pw", "VY")
        Dim plain As String = Browser.CreateUser("n" & Unique(), "pw")
        Dim b As New Browser()
        b.LogIn()
        ' NewLetterhead returns the value posted as lstPaper. "0" there counts as no letterhead.
        Dim paper As String = b.NewLetterhead("سربرگ " & signer)
        b.Get("pDetailsOutPutCart.aspx")
        ' List view states hold entries as "label|code;". Receiver entries carry one more field.
        Dim signers As String = "امضا|" & signerCode & ";"
        Dim receivers As String = "کاربر ارشد|0|1;"
        ' Each row gives receivers, signers, paper and the expected refusal. The first three rows
        ' each blank one part. The last has all three but no text.
        Dim checks As String()() = {
            New String() {"", signers, paper, "گيرنده نامه مشخص نيست"},
            New String() {receivers, "", paper, "امضاء کننده نامه مشخص نيست"},
            New String() {receivers, signers, "0", "سربرگ انتخاب نشده!"},
            New String() {receivers, signers, paper, "متن نامه وجود ندارد"}}
        For Each check As String() In checks
            b.Click("btnTmpSave", "x", "lstReciveViewState", check(0), "lstSignersViewState", check(1), "lstPaper", check(2), "txtSubject", "x")
            Assert.Equal(check(3), b.Message())
        Next
        ' The same list as both receiver and copy is refused.
        b.Click("btnTmpSave", "x", "lstReciveViewState", receivers, "lstReciveRooViewState", receivers, "lstSignersViewState", signers, "lstPaper", paper)
        Assert.Equal("گیرنده و رونوشت نبایستی یکسان باشد", b.Message())
        b.ComposeLetter(paper, "x", "امضا|" & plain & ";", "btnTmpSave")
        Assert.Equal("کاربر امضاکننده، مجوز امضا ندارد", b.Message())

        Dim subject As String = "موقت " & signer
        b.ComposeLetter(paper, subject, signers, "btnTmpSave")
        Assert.Equal("ثبت موقت شد!", b.Message())
        Dim where As String = " where MOZOU = N'" & subject & "'"
        ' TAMAM 0 marks a temporary save. Each joined row is found by the letter's
        ' Type_Code/Type_Date/Type_Time triple.
        Assert.Equal(0, Db("select TAMAM from Output" & where))
        Assert.Equal(1, Db("select count(*) from ParafTable p, Output o" & where & " and p.Type_Code = o.TYPE_CODE and p.Type_Date = o.TYPE_DATE and p.Type_Time = o.TYPE_TIME and p.SignerCode = " & signerCode))
        Assert.Equal(1, Db("select count(*) from J_GIRANDE g, Output o" & where & " and g.Type_Code = o.TYPE_CODE and g.Type_Date = o.TYPE_DATE and g.Type_Time = o.TYPE_TIME"))

        ' The query string lists letters with TAMAM='0'. Opening a row returns to the compose page
        ' with the stored subject.
        b.Get("NotFinished.aspx?ID=TAMAM='0'")
        b.PostRowLink(subject)
        Assert.Contains("pDetailsOutPutCart.aspx?dd=", b.Url)
        Assert.Equal(subject, b.Value("txtSubject"))
        ' Deleting goes back to the list and removes the Output row.
        b.Click("btnDelete", "x")
        Assert.EndsWith("NotFinished.aspx", b.Url)
        Assert.Equal("نامه مورد نظرحذف شد!", b.Message())
        Assert.Equal(0, Db("select count(*) from Output" & where))
    End Sub

    <Fact>
    Public Sub AnUnfinishedLetterIsSentAndItsSignerOpensItFromTheCartable()
        Dim signer As String = "r" & Unique()
        Dim signerCode As String = Browser.CreateUser(signer, "pw", "VY")
        Dim b As New Browser()
        b.LogIn()
        Dim subject As String = "کارتابل " & signer
        b.ComposeLetter(b.NewLetterhead("سربرگ " & signer), subject, "امضا|" & signerCode & ";", "btnTmpSave")
        b.Get("NotFinished.aspx?ID=TAMAM='0'")
        b.PostRowLink(subject)
        ' btnSave on a reopened letter sends it. MailRead turns from False to True only when the
        ' signer opens the row in his cartable.
        b.Click("btnSave", "x")
        Assert.EndsWith("NotFinished.aspx", b.Url)
        Assert.Equal("نامه مورد نظر  ثبت و ارسال شد!", b.Message())

        Dim user As New Browser()
        user.LogIn(signer, "pw")
        user.Get("pOutputCartable.aspx")
        Assert.NotNull(user.Row(subject))
        Assert.Equal(False, Db("select MailRead from Output where MOZOU = N'" & subject & "'"))
        user.PostRowLink(subject)
        Assert.Equal(True, Db("select MailRead from Output where MOZOU = N'" & subject & "'"))
        ' The cartable answers with a script that opens the Word container, passing an ID and the
        ' name of the page to return to.
        Assert.Matches("window.open\('WordContainerCustom.aspx\?ID= [^|']+\|pOutputCartable'", user.Html)
    End Sub

    <Fact>
    Public Sub AReopenedUnfinishedLetterHandsTheEditorItsStoredText()
        Dim signer As String = "e" & Unique()
        Dim signerCode As String = Browser.CreateUser(signer, "pw", "VY")
        Dim subject As String = "ناتمام " & signer
        Dim typist As New Browser()
        typist.LogIn()
        typist.ComposeLetter(typist.NewLetterhead("سربرگ " & signer), subject, "امضا|" & signerCode & ";", "btnTmpSave")
        ' A second login, not the typist's session, reopens the letter. So the bytes from
        ' UploadAction.aspx must come from the stored Matn row.
        Dim b As New Browser()
        b.LogIn()
        b.Get("NotFinished.aspx?ID=TAMAM='0'")
        b.PostRowLink(subject)
        b.Click("btnOpenWord", "x")
        Assert.Contains("TypeWordContainer.aspx", b.Html)
        Assert.Equal(CType(Db("select m.matn from Matn m, Output o where o.MOZOU = N'" & subject & "' and m.type_code = o.TYPE_CODE and m.type_date = o.TYPE_DATE and m.type_time = o.TYPE_TIME"), Byte()), b.GetBytes("UploadAction.aspx"))
    End Sub

End Class
