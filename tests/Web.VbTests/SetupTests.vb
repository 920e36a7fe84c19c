''' <summary>The setup page (Management.aspx, part 042): secretariats and system settings.</summary>
Public Class SetupTests

    ''' <summary>
    ''' Opens its own connection with the test login to the named database on Browser.DbServer, so
    ''' it can read CommonPDabir, master or a new secretariat database. Using closes the connection
    ''' after ExecuteScalar.
    ''' </summary>
    Private Shared Function Scalar(database As String, sql As String) As Object
        Using conn As New SqlConnection("uid=test;pwd=test;Initial Catalog=" & database & ";Data Source=" & Browser.DbServer)
            conn.Open()
            Return New SqlCommand(sql, conn).ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Management.aspx?ID=1 is fetched without logging in, and the posted button name alone opens
    ''' the chosen panel.
    ''' </summary>
    Private Shared Function OpenPanel(button As String) As Browser
        Dim b As New Browser()
        b.Get("Management.aspx?ID=1")
        b.Post(New Dictionary(Of String, String) From {{button, "x"}})
        Return b
    End Function

    <Fact>
    Public Sub CreatesAndDeletesASecretariatWithItsAdmin()
        Dim name As String = "VB" & DateTime.Now.ToString("HHmmssfff")
        Dim b As Browser = OpenPanel("btnDefineDabirkhane")
        ' One more than the year the form shows.
        Dim year As String = CStr(CInt(b.Value("txtYear")) + 1)
        b.Post(New Dictionary(Of String, String) From {{"txtName", "دبیرخانه " & name}, {"txtDatabaseName", name}, {"txtYear", year}, {"btnSave", "x"}})
        Assert.Contains("دبیرخانه ایجاد شد", b.Html)
        ' The database name joins the given name and the year with an underscore, and the
        ' Dabirkhane row is found by it.
        Dim db As String = name & "_" & year
        Assert.Equal(year, Scalar("CommonPDabir", "select Year from Dabirkhane where DatabaseName = '" & db & "'"))
        ' The new database must hold a user named 1 whose Password equals Cryptographer.Encrypt of
        ' 100 with 315, plus five TypeMail rows.
        Assert.Equal(Automation.Cryptographer.Encrypt("100", "315"), Scalar(db, "select Password from j_karbar where Name = '1'"))
        Assert.Equal(5, Scalar(db, "select count(*) from TypeMail"))

        ' Posting the same name again is refused as a duplicate.
        b.Post(New Dictionary(Of String, String) From {{"txtName", "دبیرخانه " & name}, {"txtDatabaseName", name}, {"btnSave", "x"}})
        Assert.Contains("تکراري است", b.Html)

        b = OpenPanel("btnDefineDabirkhane")
        Assert.Contains("value=""" & db & """", b.Html)
        ' The delete removes the Dabirkhane row and the database itself, which is checked in
        ' master..sysdatabases.
        b.Post(New Dictionary(Of String, String) From {{"lstDabirkhane", db}, {"btnDel", "x"}})
        Assert.Contains("حذف شد", b.Html)
        Assert.Equal(0, Scalar("CommonPDabir", "select count(*) from Dabirkhane where DatabaseName = '" & db & "'"))
        Assert.Equal(0, Scalar("master", "select count(*) from master..sysdatabases where name = '" & db & "'"))
    End Sub

    <Fact>
    Public Sub SavesTheSystemSettings()
        Dim b As Browser = OpenPanel("btnSetting")
        ' Each field is read back from SystemSettings in CommonPDabir: cmbHourInLetter 1 is stored
        ' as True, and the others are stored as posted.
        b.Post(New Dictionary(Of String, String) From {{"txtslogan", "سال تولید"}, {"txtRefreshTime", "90"}, {"cmbHourInLetter", "1"}, {"cmbDocDateDirection", "1"}, {"btnOkSetting", "x"}})
        Assert.Contains("ثبت شد", b.Html)
        Assert.Equal("سال تولید", Scalar("CommonPDabir", "select OutputSlogan from SystemSettings"))
        Assert.Equal(90, Scalar("CommonPDabir", "select RefreshTime from SystemSettings"))
        Assert.Equal(True, Scalar("CommonPDabir", "select HourInLetter from SystemSettings"))
        Assert.Equal(1, Scalar("CommonPDabir", "select DocDateDirection from SystemSettings"))
    End Sub

End Class
