''' <summary>The files a user may download (069).</summary>
Public Class DownloadListTests

    Shared Sub New()
        Browser.EnsureSecretariat()
        ' The grant is given once before the admin logs in, so the DownloadsManage page is open to
        ' him.
        Browser.GrantAdmin("O")
    End Sub

    <Fact>
    Public Sub TheListShowsTheFilesOpenToTheUser()
        ' The hour-to-millisecond stamp keeps the user and file names apart between runs.
        Dim name As String = "l" & DateTime.Now.ToString("HHmmssfff")
        Dim code As String = Browser.CreateUser(name, "pw")
        Dim admin As New Browser()
        admin.LogIn()
        admin.Get("DownloadsManage.aspx")
        For Each file As String In {"all_" & name & ".txt", "admin_" & name & ".txt"}
            ' Two files are uploaded, each with its own name as content.
            admin.PostFile(New Dictionary(Of String, String) From {{Browser.Content("btnTaeedUpLoad"), "x"}, {Browser.Content("txtOnvan"), file}}, Browser.Content("File1"), file, Text.Encoding.UTF8.GetBytes(file))
        Next
        ' Only user 0 is made a member of the admin_ file, so the new user must see the all_ file
        ' and not the admin_ one.
        Dim members As String = admin.RowControl("admin_" & name & ".txt", "btnMembers")
        admin.Post(New Dictionary(Of String, String) From {{members & ".x", "1"}, {members & ".y", "1"}})
        admin.Click("btnSel", "x", "lstKarbar", "0")

        Dim b As New Browser()
        b.LogIn(name, "pw")
        b.Get("download.aspx")
        Assert.Contains("href=""Downloads/all_" & name & ".txt""", b.Html)
        Assert.DoesNotContain("admin_" & name, b.Html)
    End Sub

End Class
