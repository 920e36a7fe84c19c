''' <summary>Sending an internal message (058).</summary>
Public Class SendMailTests

    Shared Sub New()
        Browser.EnsureSecretariat()
    End Sub

    <Fact>
    Public Sub AMessageWithAFileGoesToEverybodyUnderOneCode()
        Dim b As New Browser()
        b.LogIn()
        b.Get("SendMail.aspx")
        b.Click("btnSend", "x", "txtSubject", "بی گیرنده")
        Assert.Equal("هیچ گیرنده ای انتخاب نشده است", b.Message())

        b.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Browser.Content("chkEverybody")}, {Browser.Content("chkEverybody"), "on"}})
        Dim file As Byte() = Text.Encoding.UTF8.GetBytes("پیوست پیغام")
        b.PostFile(New Dictionary(Of String, String) From {{Browser.Content("btnAttach"), "x"}}, Browser.Content("FilePayvast"), "m.txt", file)
        Assert.Equal("الحاق شد", b.Message())
        b.PostFile(New Dictionary(Of String, String) From {{Browser.Content("btnAttach"), "x"}}, Browser.Content("FilePayvast"), "m.txt", file)
        Assert.Equal("تکراری است", b.Message())
        Dim subject As String = "پیغام " & DateTime.Now.ToString("HHmmssfff")
        b.Click("btnSend", "x", "txtSubject", subject, "txtMatn", "متن پیغام")
        Assert.Equal("ارسال پیام با موفقيت انجام شد", b.Message())

        ' max(Code) picks the newest message with this subject, and every copy shares that Code.
        Dim code As String = Db("select max(Code) from EmailBox where Subject = N'" & subject & "'").ToString()
        ' Each user with Status 0 must get one EmailBox row and one SharhErjaMsg row from code 0,
        ' while the file is stored once for the shared Code.
        Dim users As Object = Db("select count(*) from j_karbar where Status = 0")
        Assert.Equal(users, Db("select count(*) from EmailBox where Code = " & code & " and From_Code = 0 and Subject = N'" & subject & "'"))
        Assert.Equal(users, Db("select count(*) from SharhErjaMsg where MsgCode = " & code & " and FromUserCode = 0"))
        Assert.Equal(1, Db("select count(*) from EmailBoxFiles where Code = " & code))
    End Sub

End Class
