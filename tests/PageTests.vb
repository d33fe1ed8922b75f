''' <summary>
''' One test for each job of the page, then the rules they rest on, run against the page as its
''' users reach it: through the sign-in stand-in, over HTTP, on the SQLite database.
''' </summary>
Public Class PageTests
    Implements IClassFixture(Of PageHost)

    ''' <summary>
    ''' This is the postback argument of the grid's link to the second page. The pager renders it
    ''' only when there are at least two pages and the second is not the one shown, so the tests
    ''' read its presence as paging being on with more rows than one page holds.
    ''' </summary>
    Private Const Pager As String = "Page$1"

    Private ReadOnly host As PageHost
    Private ReadOnly browser As Browser

    ''' <summary>
    ''' xUnit builds a new PageTests for every test but only one PageHost for the whole class, so
    ''' the shared database is seeded again here before each test, and each test gets a fresh
    ''' Browser with its own cookies.
    ''' </summary>
    Public Sub New(host As PageHost)
        Me.host = host
        host.Seed()
        browser = New Browser(host)
    End Sub

    ''' <summary>
    ''' Looks in the data row showing that name for an image whose id is the column name plus
    ''' "Image_" and digits and whose source is yes.png. A name that is not on the shown page gives
    ''' a RowIndex of -1, so no row matches and the result is False.
    ''' </summary>
    Private Function Tick(name As String, column As String) As Boolean
        Return Regex.IsMatch(browser.Row(name), column & "Image_\d+"" src=""/images/yes.png""")
    End Function

    <Fact>
    Public Sub OpenPage_ShowsTheTemplateAndItsAccessRows()
        ' The default sign-in opens template 1, "Servers". The ticks below give the starting
        ' levels: View for Bob Brown, Modify for Local Team and Admin for AD Ops, and of the two
        ' groups only AD Ops has mobile access.
        browser.SignIn().Open()
        Assert.Equal(Net.HttpStatusCode.OK, browser.Response.StatusCode)
        Assert.Contains("&nbsp;&nbsp;Servers</h3>", browser.Html)
        Assert.Contains("/images/lookupimages/server.png", browser.Html)
        Assert.Contains("id=""AD_UI1""", browser.Html)
        Assert.True(Tick("Bob Brown", "ViewPermissions"))
        Assert.True(Tick("Local Team", "ModifyPermissions"))
        Assert.True(Tick("AD Ops", "AdminPermissions"))
        Assert.False(Tick("Local Team", "MobileAccess"))
        Assert.True(Tick("AD Ops", "MobileAccess"))

        ' A second browser keeps its own session, so it can sign in to template 2 without
        ' disturbing the first; that template shows its own icon and entries and none of template
        ' 1's.
        Dim other As New Browser(host)
        other.SignIn("UserID=admin&PasswordListTemplateID=2&PasswordList=Network").Open()
        Assert.Contains("/images/bullet_key.png", other.Html)
        Assert.Contains("Dave Dunn", other.Html)
        Assert.DoesNotContain("Bob Brown", other.Html)
    End Sub

    <Fact>
    Public Sub ChangeAccess_SetsTheLevelInTheTableAndTheGrid()
        ' Menu place 2 is Admin, and the row with ACL ID 1 is Bob Brown's. The MobileAccess check
        ' shows that a level change leaves that flag alone.
        browser.SignIn().Open().ClickMenu("Bob Brown", 2)
        Assert.Equal("A", host.Sql("SELECT Permissions FROM PasswordListTemplatesACL WHERE PasswordListTemplateACLID = 1;"))
        Assert.True(Tick("Bob Brown", "AdminPermissions"))
        Assert.False(Tick("Bob Brown", "ViewPermissions"))
        Assert.Equal("1", host.Sql("SELECT MobileAccess FROM PasswordListTemplatesACL WHERE PasswordListTemplateACLID = 1;"))
    End Sub

    <Fact>
    Public Sub ToggleMobileAccess_FlipsTheEntry()
        ' Place 3 toggles mobile access. Local Team (ACL ID 2) starts without it, as the first
        ' test shows, so one click turns it on in both the table and the grid.
        browser.SignIn().Open().ClickMenu("Local Team", 3)
        Assert.Equal("1", host.Sql("SELECT MobileAccess FROM PasswordListTemplatesACL WHERE PasswordListTemplateACLID = 2;"))
        Assert.True(Tick("Local Team", "MobileAccess"))
    End Sub

    <Fact>
    Public Sub ViewMembership_OpensTheWindowForEachKindOfGroup()
        ' Places 4 and 5 answer with a script that opens the membership window. The group name is
        ' URL-encoded, so a space becomes +, while the member type is written as it stands.
        browser.SignIn().Open().ClickMenu("Local Team", 4)
        Assert.Contains("top.openMyRadWindow('/passwords/shared/viewsecuritygroupmembership.aspx?SecurityGroupName=Local+Team&MemberType=Local Security Group', 450, 550);", browser.Html)
        browser.ClickMenu("AD Ops", 5)
        Assert.Contains("top.openMyRadWindow('/passwords/shared/viewsecuritygroupmembership.aspx?SecurityGroupName=AD+Ops&MemberType=Active Directory Security Group', 450, 550);", browser.Html)
    End Sub

    <Fact>
    Public Sub RemoveAccess_DeletesTheEntry()
        browser.SignIn().Open()
        ' Another administrator removes the first row, so the rows below it move up by one.
        host.Sql("DELETE FROM PasswordListTemplatesACL WHERE PasswordListTemplateACLID = 1;")
        ' The menu argument and row index come from the HTML shown before the delete, while the
        ' postback rebinds from the changed table, so Carol Clark's old position now holds another
        ' entry. The asserts show that the removal still hits her entry (ACL ID 4), so it goes by
        ' the entry named in the argument, not by the row's place.
        browser.ClickMenu("Carol Clark", 6)
        Assert.Equal("0", host.Sql("SELECT COUNT(*) FROM PasswordListTemplatesACL WHERE PasswordListTemplateACLID = 4;"))
        Assert.Equal(-1, browser.RowIndex("Carol Clark"))
        ' Template 2's only entry is left in place.
        Assert.Equal("1", host.Sql("SELECT COUNT(*) FROM PasswordListTemplatesACL WHERE PasswordListTemplateID = 2;"))
    End Sub

    <Fact>
    Public Sub LayoutAction_SavesTheChoiceAndAppliesItOnTheNextVisit()
        browser.SignIn().Open()
        ' With the default size of 10 rows, the seeded entries need a second page.
        Assert.Contains(Pager, browser.Html)
        ' Choosing 20 saves that size and applies it at once. User 07 opens page 2 under a size of
        ' 10 (see the paging test), and now all rows fit on one page, so the template has between
        ' 11 and 20 entries. The layout box then falls back to its prompt option.
        browser.PostBack("GridActionsComboBox", layout:="20")
        Assert.Contains("displayPopupMessage('Grid Settings Successfully Saved.');", browser.Html)
        Assert.DoesNotContain(Pager, browser.Html)
        Assert.Contains("<option value=""Grid Layout Actions..."" selected", browser.Html)
        ' The setting is stored per user, grid and the screen resolution given at sign-in.
        Assert.Equal("20", host.Sql("SELECT Setting FROM GridSettings WHERE UserID = 'admin' AND GridName = 'PasswordListTemplatePermissions' AND ScreenResolution = '1920x1080';"))

        ' A new browser with its own session still gets 20 rows, so the choice comes from the
        ' table, and User 08, which was on page 2 before, is now shown.
        Dim nextVisit As New Browser(host)
        nextVisit.SignIn().Open()
        Assert.DoesNotContain(Pager, nextVisit.Html)
        Assert.NotEqual(-1, nextVisit.RowIndex("User 08"))
    End Sub

    <Fact>
    Public Sub GrantAndReturn_GoToTheirPages()
        ' Redirects are not followed, so the target page is read from the Location header.
        ' BackButton is posted from a freshly opened page because the grant postback answered with
        ' a redirect.
        browser.SignIn().Open().PostBack("GrantPermissionsButton")
        Assert.EndsWith("/admin/templates/addpermissions.aspx", browser.Location)
        browser.Open().PostBack("BackButton")
        Assert.EndsWith("/admin/templates/default.aspx", browser.Location)
    End Sub

    <Fact>
    Public Sub AjaxRefresh_ClearsTheSortAndRebinds()
        ' The first sort click sorts ascending and puts AD Ops first. The Rebind postback must
        ' then drop that sort and reread the table, since the renamed Robert Brown comes first
        ' only in the data source's order.
        browser.SignIn().Open().PostBack("RadGrid1", "Sort$UserSecurityGroup")
        Assert.Equal(0, browser.RowIndex("AD Ops"))
        host.Sql("UPDATE UserAccounts SET FirstName = 'Robert' WHERE UserID = 'bob';")
        browser.PostBack("RadAjaxManager1", "Rebind")
        Assert.Equal(0, browser.RowIndex("Robert Brown"))
    End Sub

    <Fact>
    Public Sub PagingAndSorting_ShowTheChosenPageInTheChosenOrder()
        ' Item indexes restart at 0 on every binding, so RowIndex gives a place on the shown page:
        ' User 08 is not on page 1, and User 07 opens page 2.
        browser.SignIn().Open()
        Assert.Equal(-1, browser.RowIndex("User 08"))
        browser.PostBack("RadGrid1", Pager)
        Assert.Equal(0, browser.RowIndex("User 07"))
        Assert.Equal(-1, browser.RowIndex("Bob Brown"))
        ' Sorting keeps the current page index. The first click sorts ascending and page 2 still
        ' starts with User 07; the second click finds "UserSecurityGroup ASC" and switches to
        ' DESC, which puts Bob Brown and AD Ops at the top of page 2.
        browser.PostBack("RadGrid1", "Sort$UserSecurityGroup")
        Assert.Equal(0, browser.RowIndex("User 07"))
        browser.PostBack("RadGrid1", "Sort$UserSecurityGroup")
        Assert.Equal(0, browser.RowIndex("Bob Brown"))
        Assert.Equal(1, browser.RowIndex("AD Ops"))
    End Sub

    <Fact>
    Public Sub Refusals_SendEachBrowserAwayAndAFailingQueryIsLogged()
        ' Without a sign-in the page redirects to the login page with a ReturnUrl. A
        ' non-administrator and a template ID with no record each get their own error page.
        browser.Open()
        Assert.Equal("/login.aspx?ReturnUrl=%2fadmin%2ftemplates%2fviewpermissions.aspx", browser.Location)
        browser.SignIn("UserID=plain&PasswordListTemplateID=1").Open()
        Assert.Equal("/error/nonsecurityadmin.aspx", browser.Location)
        browser.SignIn("UserID=admin&PasswordListTemplateID=99").Open()
        Assert.Equal("/error/recordnotfound.aspx", browser.Location)

        ' Renaming the table makes the page's query of it fail. The Finally restores the name even
        ' if the request throws, because every test of the class shares this database.
        host.Sql("ALTER TABLE PasswordListTemplates RENAME TO Hidden;")
        Try
            browser.SignIn().Open()
        Finally
            host.Sql("ALTER TABLE Hidden RENAME TO PasswordListTemplates;")
        End Try
        ' The page still answers 200 and still fills the grid, and the failure is logged to
        ' DebugInfo as a General Error with its error code.
        Assert.Equal(Net.HttpStatusCode.OK, browser.Response.StatusCode)
        Assert.NotEqual(-1, browser.RowIndex("Bob Brown"))
        Assert.StartsWith("General Error|Error Code = ", host.Sql("SELECT Category, Details FROM DebugInfo WHERE Type = 'Error';"))
    End Sub

    <Fact>
    Public Sub RowMenus_FollowTheLevelTheSiteAndTheKindOfRow()
        browser.SignIn().Open()
        ' The item for the row's current level is disabled with an empty tooltip: View for Bob
        ' Brown, Modify for Local Team and Admin for AD Ops. Carol Clark's site location limits
        ' her to View, while her mobile access item stays open.
        Assert.Equal("disabled ()", browser.MenuItem("Bob Brown", "Change Access to 'View'"))
        Assert.Equal("enabled", browser.MenuItem("Bob Brown", "Change Access to 'Admin'"))
        Assert.Equal("disabled ()", browser.MenuItem("Local Team", "Change Access to 'Modify'"))
        Assert.Equal("disabled ()", browser.MenuItem("AD Ops", "Change Access to 'Admin'"))
        Dim siteRule As String = "disabled (Users And Security Groups for non 'Internal' Site Locations can only have View access.)"
        Assert.Equal(siteRule, browser.MenuItem("Carol Clark", "Change Access to 'Modify'"))
        Assert.Equal(siteRule, browser.MenuItem("Carol Clark", "Change Access to 'Admin'"))
        Assert.Equal("enabled", browser.MenuItem("Carol Clark", "Enable/Disable Mobile Access"))

        ' A membership view appears only on group rows, and only the one for that row's own kind
        ' of group.
        Assert.Equal("hidden", browser.MenuItem("Bob Brown", "View Local Security Group Membership"))
        Assert.Equal("hidden", browser.MenuItem("Bob Brown", "View Active Directory Security Group Membership"))
        Assert.Equal("enabled", browser.MenuItem("Local Team", "View Local Security Group Membership"))
        Assert.Equal("hidden", browser.MenuItem("Local Team", "View Active Directory Security Group Membership"))
        Assert.Equal("enabled", browser.MenuItem("AD Ops", "View Active Directory Security Group Membership"))
        Assert.Equal("hidden", browser.MenuItem("AD Ops", "View Local Security Group Membership"))

        ' Signing in with mobile access switched off disables the mobile item, with a tooltip that
        ' names the reason.
        browser.SignIn(Browser.Admin & "&MobileAccessEnabled=False").Open()
        Assert.Equal("disabled (Mobile Access has been disabled by your Security Administrator(s))", browser.MenuItem("Bob Brown", "Enable/Disable Mobile Access"))
    End Sub

    <Fact>
    Public Sub PassiveNode_DisablesEveryChangeButNotTheMembershipViews()
        ' On a passive node every item that changes an entry is disabled, and so are the Grant
        ' link and the layout box, but viewing group membership stays enabled.
        browser.SignIn(Browser.Admin & "&PassiveNode=True").Open()
        For Each text As String In {"Change Access to 'View'", "Change Access to 'Modify'", "Change Access to 'Admin'", "Enable/Disable Mobile Access", "Remove Access"}
            Assert.StartsWith("disabled", browser.MenuItem("Local Team", text))
        Next
        Assert.Equal("enabled", browser.MenuItem("Local Team", "View Local Security Group Membership"))
        Assert.Matches("<a id=""GrantPermissionsButton""[^>]*stLink_Disabled"">", browser.Html)
        Assert.Matches("<select name=""GridActionsComboBox""[^>]*disabled=""disabled""", browser.Html)
    End Sub

    <Fact>
    Public Sub RowKinds_CarryTheirIconAndMemberType()
        ' Each row kind has its own icon. Each row's menu argument, with its apostrophes
        ' HTML-encoded, carries fields split by ¿: first the ACL ID (1 is Bob Brown, 2 is Local
        ' Team), then a value filled in these group rows, the user ID filled in Bob's row, the
        ' member type, the shown name and a flag.
        browser.SignIn().Open()
        Assert.Contains("/images/useraccount.png", browser.Row("Bob Brown"))
        Assert.Contains("/images/securitygroupslocal.png", browser.Row("Local Team"))
        Assert.Contains("/images/securitygroups.png", browser.Row("AD Ops"))
        Assert.Contains("&#39;1¿¿bob¿User Account¿Bob Brown¿True&#39;", browser.Row("Bob Brown"))
        Assert.Contains("&#39;2¿1¿¿Local Security Group¿Local Team¿False&#39;", browser.Row("Local Team"))
        Assert.Contains("&#39;3¿2¿¿Active Directory Security Group¿AD Ops¿True&#39;", browser.Row("AD Ops"))
    End Sub

    <Fact>
    Public Sub NestedMemberLists_ListEachGroupsOwnMembersAndUsersHaveNone()
        ' Each group's nested row lists its own members as "Name (id)". A user row has no expand
        ' link, and its nested row holds no such entry, so it contains no "(".
        browser.SignIn().Open()
        Assert.Contains("Bob Brown (bob)", browser.NestedRow("Local Team"))
        Assert.Contains("Dave Dunn (dave)", browser.NestedRow("Local Team"))
        Assert.DoesNotContain("Erin", browser.NestedRow("Local Team"))
        Assert.Contains("Erin Evans (erin)", browser.NestedRow("AD Ops"))
        Assert.DoesNotContain("Dave", browser.NestedRow("AD Ops"))
        Assert.Contains("rgExpand", browser.Row("Local Team"))
        Assert.DoesNotContain("rgExpand", browser.Row("Bob Brown"))
        Assert.DoesNotContain("(", browser.NestedRow("Bob Brown"))
    End Sub

    <Fact>
    Public Sub Layout_AllRecordsTurnsPagingOffAndSaveKeepsTheShownLayout()
        ' Save stores the layout being shown, here the default page size of 10. Choosing All
        ' Records (0) turns paging off and is saved at once, and a later Save keeps 0 rather than
        ' going back to 10.
        browser.SignIn().Open().PostBack("GridActionsComboBox", layout:="Save")
        Assert.Equal("10", host.Sql("SELECT Setting FROM GridSettings;"))
        browser.PostBack("GridActionsComboBox", layout:="0")
        Assert.DoesNotContain(Pager, browser.Html)
        Assert.NotEqual(-1, browser.RowIndex("User 08"))
        Assert.Equal("0", host.Sql("SELECT Setting FROM GridSettings;"))
        browser.PostBack("GridActionsComboBox", layout:="Save")
        Assert.Equal("0", host.Sql("SELECT Setting FROM GridSettings;"))
    End Sub

    <Fact>
    Public Sub Layout_SavedChoiceIsAppliedOnAFirstLoadNotOnAPostBack()
        ' A stored choice of 20 is read on the first load. After the table changes to 10, a
        ' postback keeps showing 20 rows, and only a new GET reads 10 and brings the pager back.
        host.Sql("INSERT INTO GridSettings VALUES ('admin', 'PasswordListTemplatePermissions', '1920x1080', '20');")
        browser.SignIn().Open()
        Assert.DoesNotContain(Pager, browser.Html)
        host.Sql("UPDATE GridSettings SET Setting = '10';")
        browser.PostBack("RadAjaxManager1")
        Assert.DoesNotContain(Pager, browser.Html)
        browser.Open()
        Assert.Contains(Pager, browser.Html)
    End Sub

    <Fact>
    Public Sub FormsBasedAuthentication_HidesTheActiveDirectoryLegend()
        ' With forms-based sign-in the Active Directory legend is left out, while the local group
        ' text remains.
        browser.SignIn(Browser.Admin & "&FormsBasedAuthentication=True").Open()
        Assert.DoesNotContain("id=""AD_UI1""", browser.Html)
        Assert.Contains("Local Security Group", browser.Html)
    End Sub

End Class
