''' <summary>About (065) and help (073).</summary>
Public Class InfoPagesTests

    <Fact>
    Public Sub AboutShowsTheVersion()
        Dim b As New Browser()
        b.LogIn()
        b.Get("about.aspx")
        ' The label sits in the master page's placeholder, hence the ctl00_ContentPlaceHolder1_
        ' prefix.
        Assert.Contains("<span id=""ctl00_ContentPlaceHolder1_lblVersion"">1.0</span>", b.Html)
    End Sub

    <Fact>
    Public Sub HelpShowsItsFrame()
        Dim b As New Browser()
        ' Help is fetched without logging in.
        b.Get("help.aspx")
        Assert.Contains("<iframe id=""IFRAME1""", b.Html)
    End Sub

End Class
