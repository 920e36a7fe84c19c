''' <summary>Searching the messages (053) and their results (050).</summary>
Public Class SearchMessageTests

    Shared Sub New()
        Browser.EnsureSecretariat()
    End Sub

    <Fact>
    Public Sub ReceivedMessagesAreFoundBySenderAndDatesAndOpened()
        ' The time of day to the millisecond keeps the user name, and the subject built from it,
        ' distinct between runs.
        Dim name As String = "q" & DateTime.Now.ToString("HHmmssfff")
        Dim code As String = Browser.CreateUser(name, "pw")
        Dim admin As New Browser()
        admin.LogIn()
        admin.Get("SendMail.aspx")
        ' Ticking chkEverybody takes its own postback through __EVENTTARGET before the send, so
        ' the message also reaches the new user.
        admin.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Browser.Content("chkEverybody")}, {Browser.Content("chkEverybody"), "on"}})
        Dim subject As String = "جستجو " & name
        admin.Click("btnSend", "x", "txtSubject", subject, "txtMatn", "متن " & name)

        Dim b As New Browser()
        b.LogIn(name, "pw")
        b.Get("searchmsg.aspx")
        b.Click("btnSearchDoc", "x")
        Assert.Equal("هيچ گيرنده اي انتخاب نشده", b.Message())
        ' Sender 0 with txtfDateYear 1500 is refused as a date, and the page is reloaded before
        ' the next search.
        b.Click("btnSearchDoc", "x", "lstKarbar", "0", "txtfDateYear", "1500")
        Assert.Equal("تاريخ صحيح نيست", b.Message())
        b.Get("searchmsg.aspx")
        ' Searching by the user's own code finds nothing, because the message came from code 0.
        b.Click("btnSearchDoc", "x", "lstKarbar", code)
        Assert.EndsWith("SearchMsgResult.aspx", b.Url)
        Assert.Null(b.Row(subject))

        b.Get("searchmsg.aspx")
        ' Sender 0 with rdo1 set to 1 lists the message, and btnMatn then reports nothing to
        ' archive while the row stays.
        b.Click("btnSearchDoc", "x", "lstKarbar", "0", "rdo1", "1")
        Assert.EndsWith("SearchMsgResult.aspx", b.Url)
        b.Click("btnMatn", "x")
        Assert.Equal("موردی برای بایگانی وجود ندارد", b.Message())
        Assert.NotNull(b.Row(subject))
        b.PostRowLink(subject)
        ' Opening the row must set ReadMess on this user's copy in EmailBox.
        Assert.Equal(True, Browser.Scalar(Browser.Database, "select ReadMess from EmailBox where Subject = N'" & subject & "' and User_Code = " & code))
        Assert.Contains("متن " & name, b.Html)
    End Sub

End Class
