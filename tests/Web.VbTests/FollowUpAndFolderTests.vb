''' <summary>The follow-up cartable (031) and the personal archive folders' cartable (064).</summary>
Public Class FollowUpAndFolderTests

    Shared Sub New()
        Browser.EnsureSecretariat()
    End Sub

    <Fact>
    Public Sub FollowUpCartableListsVisitsRedatesReinstructsAndDeletes()
        Dim b As New Browser()
        b.LogIn()
        Dim number As String = b.RegisterLetter("اداره ثبت", "پیگیری")
        Dim name As String = "p" & Unique()
        Dim code As String = Browser.CreateUser(name, "pw", "A")
        ' Today's Persian date is split into year, month and day for the referral's follow-up date
        ' fields.
        Dim today() As String = Automation.DateTimeSuit.PersianDate.Now.ToString().Split("/"c)
        b.OpenFromCartable(number)
        ' Referring with chkPaygiri on creates a PaygiriInput row for the referrer, code 0. The
        ' where clause below selects that row.
        b.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "btnOkErja"}, {"lstKarbarViewState", code & "|" & code & ";"}, {"txtOrder", "اقدام"},
            {"chkPaygiri", "on"}, {"txtDateYear", today(0)}, {"txtDateMonth", today(1)}, {"txtDateDay", today(2)}})
        Dim where As String = " where ShomSabt = '" & number & "' and Code = 0"

        b.Get("pPaygiriCartable.aspx")
        Assert.NotNull(b.Row(number))
        ' Both actions are refused while no letter is selected.
        b.Click("btnTaeedChange", "x")
        Assert.Equal("قبلا نامه مورد نظر را انتخاب نمایید", b.Message())
        b.Click("btnDelPaygiri", "x")
        Assert.Equal("موردی انتخاب نشده", b.Message())

        ' Opening the row sets Visited, and the row is then drawn with the #FFFF99 highlight.
        b.PostRowLink(number)
        Assert.Equal(True, Db("select Visited from PaygiriInput" & where))
        Assert.Contains("#FFFF99", b.Row(number), StringComparison.OrdinalIgnoreCase)
        ' txtDateMail3, 2 and 1 hold year, month and day. The new date is written both to
        ' PaygiriInput and to the history row of TYPE 4 (SharheErjaType.Peygiri).
        b.Click("btnTaeedChange", "x", "txtDateMail3", "1400", "txtDateMail2", "01", "txtDateMail1", "02")
        Assert.Equal("تاریخ پیگیری تغییر کرد", b.Message())
        Assert.Equal("1400/01/02", Db("select TarPaygir from PaygiriInput" & where))
        Assert.Equal("1400/01/02", Db("select dPeyGiri from SharhErjaInput where SHOM_SABT = '" & number & "' and TYPE = 4"))
        ' The new instruction is appended to the letter's SharhErjaIn text under the prefix
        ' checked below.
        b.Click("btnDastoorTaeed", "x", "txtNote", "دوباره بررسی شود")
        Assert.Equal("دستور مجدد ثبت شد", b.Message())
        Assert.Contains("دستور مجدد:  دوباره بررسی شود", Db("select Sharh from SharhErjaIn where SHOM_SABT = '" & number & "'").ToString())

        ' The row's checkbox is posted with the delete button, which removes the follow-up row.
        b.Post(New Dictionary(Of String, String) From {{b.RowControl(number, "chkSelect"), "on"}, {Browser.Content("btnDelPaygiri"), "x"}})
        Assert.Equal("پیگیری یا پیگیریهای مورد نظر حذف شد", b.Message())
        Assert.Equal(0, Db("select count(*) from PaygiriInput" & where))
    End Sub

    <Fact>
    Public Sub FolderCartableCategorisesMovesOpensAndRemovesALetter()
        ' The grant opens CategoryDefine. Making the admin a member of the new category lets him
        ' file letters into it.
        Browser.GrantAdmin("S")
        Dim b As New Browser()
        b.LogIn()
        Dim first As String = IncomingCartableTests.NewFolder(b, "الف " & Unique())
        Dim second As String = IncomingCartableTests.NewFolder(b, "ب " & Unique())
        Dim category As String = "دسته " & Unique()
        b.Get("CategoryDefine.aspx")
        b.Click("btnSave", "x", "txtName", category)
        Dim categoryCode As String = Db("select CategoryCode from DocumentsCategory where CategoryName = N'" & category & "'").ToString()
        b.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Browser.Content("lstGrps")}, {Browser.Content("lstGrps"), categoryCode}})
        b.Click("btnSel", "x", "lstKarbar", "0")

        Dim number As String = b.RegisterLetter("اداره ثبت", "بایگانی شخصی")
        b.Get("pInputCartable.aspx")
        ' The letter is checked in the incoming cartable and filed into the first folder.
        b.Post(New Dictionary(Of String, String) From {{b.RowControl(number, "chkSelect"), "on"}, {Browser.Content("DrpDnPersonalArchive"), first}, {Browser.Content("btnOkPersonalArchive"), "x"}})

        b.Get("Paircarable.aspx")
        ' Choosing a folder in cmdBaygani lists its letters. All three actions are refused while
        ' none is checked.
        b.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Browser.Content("cmdBaygani")}, {Browser.Content("cmdBaygani"), first}})
        Assert.NotNull(b.Row(number))
        For Each button As String In {"btnCategoryOk", "btnTaeed", "btnDel"}
            b.Click(button, "x")
            Assert.Equal("موردی انتخاب نشده", b.Message())
        Next

        ' Filing into a category copies the letter there. A separate session's delete of that
        ' category is then refused because it holds data.
        b.Post(New Dictionary(Of String, String) From {{b.RowControl(number, "chkSelect"), "on"}, {Browser.Content("lstCategory"), categoryCode}, {Browser.Content("btnCategoryOk"), "x"}})
        Assert.Equal("نامه های مورد نظر کپی شدند", b.Message())
        Assert.Equal(1, Db("select count(*) from DocumentsCategoryInfo where ShomareSabt = " & number & " and CategoryCode = " & categoryCode))
        Dim categories As New Browser()
        categories.LogIn()
        categories.Get("CategoryDefine.aspx")
        categories.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Browser.Content("lstGrps")}, {Browser.Content("lstGrps"), categoryCode}})
        categories.Click("btnDel", "x")
        Assert.Equal("در این دسته، قبلا اطلاعات ثبت شده!", categories.Message())

        ' Moving to the second folder rewrites the MYBAY row's SHAKH_COD to that folder's code.
        b.Post(New Dictionary(Of String, String) From {{b.RowControl(number, "chkSelect"), "on"}, {Browser.Content("DrpDnNewPosition"), second}, {Browser.Content("btnTaeed"), "x"}})
        Assert.Equal("نامه های مورد نظر جابجا شدند", b.Message())
        Assert.Equal(CDbl(second), Db("select SHAKH_COD from MYBAY where SHOM_SABT = '" & number & "'"))

        ' Opening the letter from the second folder launches the viewer. Removing it deletes its
        ' MYBAY row.
        b.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Browser.Content("cmdBaygani")}, {Browser.Content("cmdBaygani"), second}})
        b.PostRowLink(number)
        Assert.Contains("window.open('InputViewerErja.aspx?ID=show'", b.Html)
        b.Post(New Dictionary(Of String, String) From {{b.RowControl(number, "chkSelect"), "on"}, {Browser.Content("btnDel"), "x"}})
        Assert.Equal("نامه های مورد نظر از بایگانی شخصی شما حذف شد", b.Message())
        Assert.Equal(0, Db("select count(*) from MYBAY where SHOM_SABT = '" & number & "'"))
    End Sub

End Class
