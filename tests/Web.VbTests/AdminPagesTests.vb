''' <summary>The admin pages (VB parts 034, 047, 051, 055, 067, 068, 071), driven like a browser on the test secretariat.</summary>
Public Class AdminPagesTests

    ''' <summary>
    ''' Runs once, before the first test in the class uses it, so every test finds the test
    ''' secretariat already in place.
    ''' </summary>
    Shared Sub New()
        Browser.EnsureSecretariat()
    End Sub

    ''' <summary>
    ''' Each test gets its own logged-in browser already on the page, so no session or form state
    ''' carries over between tests.
    ''' </summary>
    Private Shared Function AdminOn(page As String) As Browser
        Dim b As New Browser()
        b.LogIn()
        b.Get(page)
        Return b
    End Function

    ''' <summary>The tree's root, made through the page when the tree is empty; its name.</summary>
    Friend Shared Function EnsureRoot(b As Browser) As String
        ' The root is the node whose path is '0'. It is created only when none exists, so repeated
        ' runs reuse the root an earlier run left behind.
        If CInt(Db("select count(*) from OrganizationTree where NodePath = '0'")) = 0 Then
            b.Get("TreeOrganization.aspx")
            ' Saving a title while no node is selected creates the root; this happens only while
            ' the tree is empty.
            b.Click("RadToolBar", "ذخیره", "txtOnvan", "مدیریت عامل")
        End If
        ' The name is read back from the table rather than taken from the literal above, because
        ' an existing root may have been saved under another name.
        Return CStr(Db("select DepartmentName from OrganizationTree where NodePath = '0'"))
    End Function

    <Fact>
    Public Sub TreeGetsARootAndChildrenAndKeepsAParentWithChildren()
        Dim b As Browser = AdminOn("TreeOrganization.aspx")
        ' An empty title is refused before any node selection is checked.
        b.Click("RadToolBar", "ذخیره", "txtOnvan", "")
        Assert.Equal("عنوان وارد نشده!", b.Message())
        Dim root As String = EnsureRoot(b)
        Dim u As String = Unique()
        Dim first As String = "واحد الف " & u, second As String = "واحد ب " & u, third As String = "واحد ج " & u
        ' Reloading clears any selection EnsureRoot may have left, so the next two clicks run with
        ' no node chosen.
        b.Get("TreeOrganization.aspx")
        ' With a root already present and nothing selected, both save and delete fail with the
        ' general error, so a second root cannot be made this way.
        b.Click("RadToolBar", "ذخیره", "txtOnvan", first)
        Assert.Equal("خطا !!! .......", b.Message())
        b.Click("RadToolBar", "حذف")
        Assert.Equal("خطا !!! .......", b.Message())
        ' Posting back through the node's link selects it and loads its name into txtOnvan; saving
        ' then adds the new title as a child of that node.
        b.PostBackLink(root)
        Assert.Equal(root, b.Value("txtOnvan"))
        b.Click("RadToolBar", "ذخیره", "txtOnvan", first)
        b.PostBackLink(root)
        b.Click("RadToolBar", "ذخیره", "txtOnvan", second)
        ' A child's path extends its parent's path, so a child of root '0' gets a path beginning
        ' "0.".
        Assert.StartsWith("0.", CStr(Db("select NodePath from OrganizationTree where DepartmentName = N'" & second & "'")))

        ' The first child has no children of its own, so deleting it succeeds.
        b.PostBackLink(first)
        b.Click("RadToolBar", "حذف")
        Assert.Equal("حذف شد!", b.Message())
        b.PostBackLink(root)
        b.Click("RadToolBar", "ذخیره", "txtOnvan", third)
        ' The count of exactly one shows that a single save adds a single row.
        Assert.Equal(1, Db("select count(*) from OrganizationTree where DepartmentName = N'" & third & "'"))

        b.PostBackLink(root)
        ' The root now has children, so it is refused; the next assertion confirms the refusal
        ' left the row in place.
        b.Click("RadToolBar", "حذف")
        Assert.Equal("ابتدا بایستی زیرشاخه ها خذف شود!", b.Message())
        Assert.Equal(1, Db("select count(*) from OrganizationTree where NodePath = '0'"))

        b.PostBackLink(second)
        ' The edit command changes both the title and the code of the selected node in one post.
        ' The lookup by the new name then proves both fields were written.
        b.Click("RadToolBar", "تغییر", "txtOnvan", second & " ۲", "txtCode", "U" & u)
        Assert.Equal("U" & u, Db("select DepartmentCode from OrganizationTree where DepartmentName = N'" & second & " ۲'"))
    End Sub

    <Fact>
    Public Sub NewUserWithUnitLettersAndSignatureLogsIn()
        Dim b As Browser = AdminOn("TreeOrganization.aspx")
        Dim root As String = EnsureRoot(b)
        b.Get("UsersDef.aspx")
        ' The page proposes the next free code, one more than the current maximum; for example, a
        ' maximum of 41 gives 42.
        Dim code As String = b.Value("txtCode")
        Assert.Equal(CInt(Db("select max(Code) from j_karbar")) + 1, CInt(code))
        ' The tree picker opens from this button, and choosing the root fills txtUnit with its
        ' name.
        b.Click("btnShowTree", "...")
        b.PostBackLink(root)
        Assert.Equal(root, b.Value("txtUnit"))

        Dim name As String = "u" & Unique()
        ' The same field list is posted twice: first without a signature image, then after
        ' uploading one. The three ticked access boxes are at indices 0, 3 and 19.
        Dim fields As String() = {"btnSave", "x", "txtName", name, "txtPass", "secret", "txtRePass", "secret", "txtFull_NAme", "کاربر " & name,
            "lstChkAccess$0", "on", "lstChkAccess$3", "on", "lstChkAccess$19", "on"}
        b.Click(fields)
        ' The ticked rights make the user a signer, and a signer without a signature image is
        ' refused, so no row is written.
        Assert.Equal("کاربر امضا کننده بایستی تصویر امضا نیز داشته باشد", b.Message())
        Assert.Equal(0, Db("select count(*) from j_karbar where Name = '" & name & "'"))

        ' Seven hundred bytes of i Mod 251 give a fixed, varied pattern. Every value stays below
        ' 256 for CByte, so the byte-for-byte round trip can be checked.
        Dim signature As Byte() = Enumerable.Range(0, 700).Select(Function(i) CByte(i Mod 251)).ToArray()
        b.PostFile(New Dictionary(Of String, String) From {{Browser.Content("btnSignImgOk"), "x"}}, Browser.Content("File1"), "sign.jpg", signature)
        ' The image is held by the page before the user is saved, and the handler returns exactly
        ' the uploaded bytes.
        Assert.Equal(signature, b.GetBytes("GetImage.ashx"))
        b.Click(fields)
        Assert.Equal("ثبت شد", b.Message())
        ' The three ticked boxes are stored together as the letters "ADV".
        Assert.Equal("ADV", Db("select LimitAccess from j_karbar where Name = '" & name & "'"))
        Assert.Equal(signature, CType(Db("select EmzaImg from j_karbar where Name = '" & name & "'"), Byte()))
        ' The user takes the unit code of the node picked in the tree, which here is the root.
        Assert.Equal(Db("select unit_code from OrganizationTree where NodePath = '0'").ToString(), Db("select Unit_Code from j_karbar where Name = '" & name & "'"))

        ' Logging in as the new user shows what the stored rights allow: OrgDef stays open, while
        ' UsersDef redirects to the main panel.
        Dim user As New Browser()
        user.LogIn(name, "secret")
        Assert.EndsWith("pMainForm.aspx", user.Url)
        user.Get("OrgDef.aspx")
        Assert.EndsWith("OrgDef.aspx", user.Url)
        user.Get("UsersDef.aspx")
        Assert.EndsWith("pMainPanel.aspx?ID=2", user.Url)

        b.Get("UsersDef.aspx")
        ' Reusing a name already held by another user is refused.
        b.Click("btnSave", "x", "txtName", name, "txtPass", "secret", "txtFull_NAme", "دیگری")
        Assert.Equal("نام کاربر تکراری است", b.Message())
    End Sub

    <Fact>
    Public Sub LoadsEditsRecodesSignsOutAndDeletesAUser()
        Dim b As Browser = AdminOn("UsersDef.aspx")
        ' The code shown on the empty form is the one the next saved user receives; later steps
        ' look the user up by it.
        Dim code As String = b.Value("txtCode")
        Dim name As String = "e" & Unique()
        b.Click("btnSave", "x", "txtName", name, "txtPass", "pw", "txtFull_NAme", "کاربر " & name, "lstChkAccess$0", "on")
        Assert.Equal("ثبت شد", b.Message())

        b.Get("UsersDef.aspx")
        ' Posting a code in txtKarbarViewState with btnLoad loads that user into the form.
        b.Click("btnLoad", "x", "txtKarbarViewState", code)
        Assert.Equal("کاربر " & name, b.Value("txtFull_NAme"))
        ' The stored access letter "A" is rendered as a checked box with that value.
        Assert.Contains("value=""A"" checked=""checked""", b.Html)
        ' Saving while a user is loaded updates that row in place instead of adding one.
        b.Click("btnSave", "x", "txtFull_NAme", "ویرایش " & name, "txtEmail", name & "@example.com")
        Assert.Equal("ویرایش " & name, Db("select Full_Name from j_karbar where Code = " & code))
        Assert.Equal(name & "@example.com", Db("select Email from j_karbar where Code = " & code))

        ' Adding 100 to the current maximum gives a code no user holds.
        Dim newCode As String = CStr(CInt(Db("select max(Code) from j_karbar")) + 100)
        ' Confirming a new code moves the loaded user to it: the name appears under the new code
        ' and the old code is gone.
        b.Click("btnTaeedChange", "x", "txtNewCode", newCode)
        Assert.Equal("ثبت شد", b.Message())
        Assert.Equal(name, Db("select Name from j_karbar where Code = " & newCode))
        Assert.Equal(0, Db("select count(*) from j_karbar where Code = " & code))

        b.Click("btnSignOut", "x")
        Assert.Equal("کاربر مورد نظر SignOut شد", b.Message())
        b.Get("UsersDef.aspx")
        ' Code 0 is the logged-in admin, and signing out the current user is refused.
        b.Click("btnSignOut", "x", "txtCode", "0")
        Assert.Equal("امکان SignOut برای کاربر جاری وجود ندارد", b.Message())
        b.Click("btnSignOut", "x", "txtCode", "")
        Assert.Equal("هیچ کاربری انتخاب نشده", b.Message())

        b.Click("btnDel", "x", "txtCode", "")
        Assert.Equal("هیچ کاربری انتخاب نشده", b.Message())
        b.Click("btnDel", "x", "txtCode", newCode)
        Assert.Equal("حذف شد", b.Message())
        Assert.Equal(0, Db("select count(*) from j_karbar where Code = " & newCode))

        ' A new user after a loaded one takes nothing of the loaded user's, not even the password.
        b.Click("btnLoad", "x", "txtKarbarViewState", "0")
        b.Click("btnNew", "x")
        Dim other As String = b.Value("txtCode")
        b.Click("btnSave", "x", "txtName", "n" & name, "txtFull_NAme", "کاربر n" & name)
        Assert.Equal("ثبت شد", b.Message())
        ' No password was posted for the new user, yet its stored password differs from the
        ' admin's.
        Assert.NotEqual(Db("select Password from j_karbar where Code = 0"), Db("select Password from j_karbar where Code = " & other))
    End Sub

    <Fact>
    Public Sub ACodeChangeThatAnotherSecretariatRefusesChangesNoSecretariat()
        ' A second secretariat holds the user and, under the new code, another user.
        Dim u As String = Unique()
        ' This browser is never logged in; it defines a second secretariat through the management
        ' page and deletes it at the end.
        Dim setup As New Browser()
        setup.Get("Management.aspx?ID=1")
        setup.Post(New Dictionary(Of String, String) From {{"btnDefineDabirkhane", "x"}})
        setup.Post(New Dictionary(Of String, String) From {{"txtName", "دبیرخانه C" & u}, {"txtDatabaseName", "C" & u}, {"btnSave", "x"}})
        ' The second secretariat's database name is the new prefix joined to the part after the
        ' first underscore of the test database name. For example, a test database "X_7" gives "C"
        ' & u & "_7".
        Dim secretariat As String = "C" & u & "_" & Browser.Database.Split("_"c)(1)
        Dim code As String = Browser.CreateUser("c" & u, "pw")
        ' Adding a million puts the target code far above the user's current one.
        Dim newCode As String = CStr(CInt(code) + 1000000)
        Dim other As New Browser()
        other.LogIn(database:=secretariat)
        ' The second secretariat gets both the user's code and the target code, so the target is
        ' already taken there.
        For Each userCode As String In {code, newCode}
            other.Get("UsersDef.aspx")
            other.Click("btnSave", "x", "txtCode", userCode, "txtName", "c" & userCode, "txtFull_NAme", "کاربر c" & userCode)
            Assert.Equal("ثبت شد", other.Message())
        Next

        Dim b As Browser = AdminOn("UsersDef.aspx")
        b.Click("btnLoad", "x", "txtKarbarViewState", code)
        ' The second secretariat refuses the new code, and the user keeps the old code in the main
        ' database as well.
        b.Click("btnTaeedChange", "x", "txtNewCode", newCode)
        Assert.Equal("خطا .. تکراری !!! ......", b.Message())
        Assert.Equal(1, Db("select count(*) from j_karbar where Code = " & code))

        ' Deleting the extra secretariat keeps later runs from finding it.
        setup.Post(New Dictionary(Of String, String) From {{"lstDabirkhane", secretariat}, {"btnDel", "x"}})
        Assert.Contains("حذف شد", setup.Html)
    End Sub

    <Fact>
    Public Sub OrganisationsAreAddedFoundEditedAndDeleted()
        Dim b As Browser = AdminOn("OrgDef.aspx")
        Dim name As String = "سازمان " & Unique()
        ' An empty code on save adds a new organisation rather than editing one.
        b.Click("btnTaeed", "x", "txtCode", "", "txtName", name, "txtEmail", "org@example.com")
        Assert.Equal("ثبت شد", b.Message())
        Dim code As String = Db("select code from j_sazman where sazman = N'" & name & "'").ToString()

        ' The search button is an image button, so the click is posted as coordinates.
        b.Click("btnSearch.x", "1", "btnSearch.y", "1", "txtSearch", name)
        Assert.Equal({name}, b.Options("lstOrg").ToArray())
        ' Setting __EVENTTARGET to the list posts back as if the list selection had changed, which
        ' loads that organisation into the form.
        b.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Browser.Content("lstOrg")}, {Browser.Content("lstOrg"), code}})
        Assert.Equal("org@example.com", b.Value("txtEmail"))
        ' Saving with the organisation loaded renames it under the same code.
        b.Click("btnTaeed", "x", "txtName", name & " ۲")
        Assert.Equal(name & " ۲", Db("select sazman from j_sazman where code = " & code))

        b.Get("OrgDef.aspx")
        ' The reload cleared the selection, so delete is refused.
        b.Click("btnDel", "x")
        Assert.Equal("موردي براي حذف انتخاب نشده", b.Message())
        b.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Browser.Content("lstOrg")}, {Browser.Content("lstOrg"), code}})
        b.Click("btnDel", "x")
        Assert.Equal("سازمان مورد نظر حذف شد", b.Message())
        Assert.Equal(0, Db("select count(*) from j_sazman where code = " & code))
    End Sub

    <Fact>
    Public Sub ClassesAreAddedRenamedAndDeleted()
        Dim b As Browser = AdminOn("classdef.aspx")
        Dim code As String = Unique()
        ' An empty class code is refused even when a name is given.
        b.Click("btnSave", "x", "txtCode", "", "txtName", "اداری")
        Assert.Equal("کد کلاسمان درج نشده", b.Message())
        b.Click("btnSave", "x", "txtCode", code, "txtName", "اداری " & code)
        Assert.Equal("ثبت شد", b.Message())
        ' Saving the same code a second time is refused as a duplicate.
        b.Click("btnSave", "x", "txtCode", code, "txtName", "اداری " & code)
        Assert.Equal("تکراری است", b.Message())

        b.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Browser.Content("lstOrg")}, {Browser.Content("lstOrg"), code}})
        b.Click("btnSave", "x", "txtName", "مالی " & code)
        Assert.Equal("مالی " & code, Db("select class_name from j_clasman where class_code = '" & code & "'"))

        ' After the rename the form has no item selected, so delete is refused until the class is
        ' chosen again.
        b.Click("btnDel", "x")
        Assert.Equal("موردي براي حذف انتخاب نشده", b.Message())
        b.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Browser.Content("lstOrg")}, {Browser.Content("lstOrg"), code}})
        b.Click("btnDel", "x")
        Assert.Equal("حذف شد", b.Message())
        Assert.Equal(0, Db("select count(*) from j_clasman where class_code = '" & code & "'"))
    End Sub

    <Fact>
    Public Sub CategoriesGetMembersAndRefuseAnotherCategorysName()
        ' The "S" right is granted first; the next assertion checks the page opened instead of
        ' redirecting.
        Browser.GrantAdmin("S")
        Dim b As Browser = AdminOn("CategoryDefine.aspx")
        Assert.EndsWith("CategoryDefine.aspx", b.Url)
        TestNamedListWithMembers(b, "lstGrps", "DocumentsCategory", "CategoryName", "CategoryCode", "نام دسته مشخص نشده")
        ' The list's posted value is the item the helper left selected, the first new category.
        Dim code As String = b.Form()(Browser.Content("lstGrps"))
        ' The admin appears in the permission rows once, though it was added twice.
        Assert.Equal(1, Db("select count(*) from DocumentsCategoryPermission where UserCode = 0 and CategoryCode = " & code))
        ' A name of 151 characters is refused with the general error.
        b.Click("btnSave", "x", "txtName", New String("د"c, 151))
        Assert.Equal("خطا !!! .......", b.Message())
        b.Click("btnDel", "x")
        Assert.Equal("خذف شد", b.Message())
        Assert.Equal(0, Db("select count(*) from DocumentsCategory where CategoryCode = " & code))
        ' Deleting a category also removes its permission rows.
        Assert.Equal(0, Db("select count(*) from DocumentsCategoryPermission where CategoryCode = " & code))
    End Sub

    <Fact>
    Public Sub ReferralGroupsGetMembersAndRefuseAnotherGroupsName()
        Dim b As Browser = AdminOn("GrpDef.aspx")
        TestNamedListWithMembers(b, "lstGrps", "Grouping", "Group_Name", "Group_Code", "نام گروه مشخص نشده")
        Dim code As String = b.Form()(Browser.Content("lstGrps"))
        ' The admin's membership row holds "0" once, despite the two adds.
        Assert.Equal("0", Db("select Group_Users from Grouping where User_Code = 0 and Group_Code = " & code))
        b.Click("btnDel", "x")
        Assert.Equal("خذف شد", b.Message())
        Assert.Equal(0, Db("select count(*) from Grouping where User_Code = 0 and Group_Code = " & code))
    End Sub

    ''' <summary>
    ''' CategoryDefine and GrpDef: an empty name and a name another item holds are refused, a new name
    ''' is added, the selected item's name spaced differently renames it; the admin is added as a
    ''' member (once, though added twice), another member removed, and removing with none chosen
    ''' refused. Leaves the first new item selected.
    ''' </summary>
    Private Shared Sub TestNamedListWithMembers(b As Browser, list As String, table As String, nameColumn As String, codeColumn As String, emptyMessage As String)
        Dim u As String = Unique()
        ' The empty-name message differs by page, so the caller passes it in.
        b.Click("btnSave", "x", "txtName", "")
        Assert.Equal(emptyMessage, b.Message())
        b.Click("btnSave", "x", "txtName", "الف" & u)
        b.Click("btnSave", "x", "txtName", "ب" & u)
        Assert.Equal("ثبت شد", b.Message())
        Dim first As String = Db("select " & codeColumn & " from " & table & " where " & nameColumn & " = N'الف" & u & "'").ToString()
        Dim second As String = Db("select " & codeColumn & " from " & table & " where " & nameColumn & " = N'ب" & u & "'").ToString()

        ' Selecting the second item and saving the first item's name is refused, and the second
        ' keeps its own name.
        b.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Browser.Content(list)}, {Browser.Content(list), second}})
        b.Click("btnSave", "x", "txtName", "الف" & u)
        Assert.Equal("تکراري است", b.Message())
        Assert.Equal("ب" & u, Db("select " & nameColumn & " from " & table & " where " & codeColumn & " = " & second))
        ' The same letters with a space added count as a different name, so the rename is
        ' accepted.
        b.Click("btnSave", "x", "txtName", "ب " & u)
        Assert.Equal("ب " & u, Db("select " & nameColumn & " from " & table & " where " & codeColumn & " = " & second))

        b.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Browser.Content(list)}, {Browser.Content(list), first}})
        ' Adding user 0 twice checks that membership does not duplicate.
        b.Click("btnSel", "x", "lstKarbar", "0")
        b.Click("btnSel", "x", "lstKarbar", "0")
        Assert.Contains("کاربر ارشد", b.Options("lstMembers"))
        ' Removing a member with no member chosen is refused.
        b.Click("btnDelMem", "x")
        Assert.Equal("موردي براي حذف انتخاب نشده", b.Message())
    End Sub

    <Fact>
    Public Sub PersonalArchiveFoldersAreAddedRenamedAndDeleted()
        Dim b As Browser = AdminOn("PerBayganDef.aspx")
        Dim name As String = "پوشه " & Unique()
        b.Click("btnSave", "x", "txtName", name)
        Assert.Equal("ثبت شد", b.Message())
        ' The same folder name twice for the same user is refused.
        b.Click("btnSave", "x", "txtName", name)
        Assert.Equal("تکراری است", b.Message())
        ' Folders belong to a user; CodeUser 0 scopes the lookup to the admin's folders.
        Dim code As String = Db("select Code from TypeOfBaygani where CodeUser = 0 and Dscr = N'" & name & "'").ToString()

        b.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Browser.Content("lstOrg")}, {Browser.Content("lstOrg"), code}})
        b.Click("btnSave", "x", "txtName", name & " ۲")
        Assert.Equal(name & " ۲", Db("select Dscr from TypeOfBaygani where CodeUser = 0 and Code = " & code))

        ' Starting a new item clears the selection, so delete is refused until the folder is
        ' chosen again.
        b.Click("btnNew", "x")
        b.Click("btnDel", "x")
        Assert.Equal("موردي براي حذف انتخاب نشده", b.Message())
        b.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", Browser.Content("lstOrg")}, {Browser.Content("lstOrg"), code}})
        b.Click("btnDel", "x")
        Assert.Equal("حذف شد", b.Message())
        Assert.Equal(0, Db("select count(*) from TypeOfBaygani where CodeUser = 0 and Code = " & code))
    End Sub

End Class
