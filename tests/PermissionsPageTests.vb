' Drives the page over HTTP, each test on the sample data: rows Carol Clerk (V, expires, notes), Dave Remote (site 2),
' Domain Admins (AD group), Helpdesk (local group, M).
Public Class PermissionsPageTests
    Implements IClassFixture(Of Site)

    ''' <summary>
    ''' Url is the last page fetched with GET, which PostBack posts back to. Page is the last
    ''' response body. Location is the redirect target, or Nothing when there is none.
    ''' </summary>
    Const PagePath = "/src/viewpasswordpermissions.aspx"
    Const View = "Change Access to &#39;View&#39;"
    Const NoRights = "<span title=""You do not have the required permissions to access this feature"">"
    ReadOnly Cookies As New CookieContainer
    Dim Url, Page, Location As String

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test starts on a fresh copy of sample.db
    ''' with the mail folder gone and a cookie container of its own.
    ''' </summary>
    Public Sub New(site As Site)
        File.Copy(Site.Root & "/App_Data/sample.db", Site.Root & "/App_Data/security.db", True)
        If Directory.Exists(Site.Root & "/App_Data/Mail") Then Directory.Delete(Site.Root & "/App_Data/Mail", True)
    End Sub

    ''' <summary>
    ''' Redirects are not followed, so a test can read the target from Location. The cookie
    ''' container carries the session cookie between requests.
    ''' </summary>
    Sub Send(path As String, Optional form As String = Nothing)
        Dim request As HttpWebRequest = WebRequest.Create("http://127.0.0.1:" & Site.Port & path)
        request.CookieContainer = Cookies
        request.AllowAutoRedirect = False
        If form Is Nothing Then
            Url = path
        Else
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Using writer As New StreamWriter(request.GetRequestStream())
                writer.Write(form)
            End Using
        End If
        ' GetResponse throws for an error status, so a page that fails makes the test fail here.
        Using response = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
            Location = response.Headers("Location")
            Page = reader.ReadToEnd()
        End Using
    End Sub

    Sub PostBack(target As String, Optional argument As String = "", Optional fields As String = "")
        ' Only view state and event validation are carried over from the last page. Their values
        ' appear HTML-encoded in the markup, so they are decoded and then URL-encoded for the
        ' form.
        For Each hidden As Match In Regex.Matches(Page, "name=""(__VIEWSTATE|__EVENTVALIDATION)"" id=""\w+"" value=""([^""]*)""")
            fields &= "&" & hidden.Groups(1).Value & "=" & WebUtility.UrlEncode(WebUtility.HtmlDecode(hidden.Groups(2).Value))
        Next
        ' ASP.NET sends __EVENTTARGET and __EVENTARGUMENT to the named control.
        ' "RadGrid1$i0$RadMenu1" with "1" clicks item 1 of the first row's menu, and a field named
        ' after a combo box feeds its LoadPostData.
        Send(Url, "__EVENTTARGET=" & target & "&__EVENTARGUMENT=" & argument & fields)
    End Sub

    ''' <summary>
    ''' The sign-in stub copies each query value into the session. List rights default to 'A', and
    ''' any values passed in follow the fixed ones.
    ''' </summary>
    Sub SignIn(Optional query As String = "PasswordListPermissions=A")
        Send("/stubs/signin.aspx?UserID=alice&PasswordListID=1&PasswordFolderID=5&PasswordID=1&Delta%20Permissions%20Report=True&" & query)
        Send(PagePath)
    End Sub

    Function Names() As String
        ' Reads the member names in grid order from the spans whose IDs end in UserSecurityGroup_
        ' and a number.
        Return String.Join(", ", Regex.Matches(Page, "UserSecurityGroup_\d+"">([^<]*)<").Cast(Of Match).Select(Function(m) m.Groups(1).Value))
    End Function

    Function Menu(row As Integer) As String
        ' A lazy match takes the menu's markup from the row's menu ID up to its first closing list
        ' tag.
        Return Regex.Match(Page, "i" & row & "_RadMenu1_\d+"">(.*?)</ul>").Groups(1).Value
    End Function

    Function Sql(query As String) As String
        ' Runs the sqlite3 shell in the site root. It prints columns joined by '|' and one row a
        ' line, which this joins with spaces, for example "1|M 2|V".
        Dim sqlite = Process.Start(New ProcessStartInfo("sqlite3", "App_Data/security.db """ & query & """") With {
            .WorkingDirectory = Site.Root, .UseShellExecute = False, .RedirectStandardOutput = True})
        Return sqlite.StandardOutput.ReadToEnd().Trim().Replace(vbLf, " ")
    End Function

    Function Mail() As String
        ' All mail files in the pickup folder, joined into one text.
        Return String.Join("", Directory.GetFiles(Site.Root & "/App_Data/Mail").Select(AddressOf File.ReadAllText))
    End Function

    <Fact>
    Sub WithoutSessionSendsToSignIn()
        Send(PagePath)
        ' The return path is URL-encoded with lower-case hex, so '/' appears as %2f.
        Assert.Equal("/stubs/signin.aspx?ReturnUrl=%2fsrc%2fviewpasswordpermissions.aspx", Location)
    End Sub

    <Fact>
    Sub AdministratorSeesEachEntryAndItsActions()
        SignIn()
        Assert.Equal("Carol Clerk, Dave Remote, Domain Admins, Helpdesk", Names())
        ' The expiry is formatted in the en-US culture, which the sign-in stub sets by default.
        Assert.Contains("title=""Access will expire at 6/15/2030 2:30 PM""", Page)
        Assert.Contains("<span title="""">" & View, Menu(0))
        Assert.DoesNotContain("Membership", Menu(0))
        Assert.Contains("<span title=""Users And Security Groups for non &#39;Internal&#39; Site Locations can only have View access."">", Menu(1))
        Assert.Contains("View Active Directory Security Group Membership</a>", Menu(2))
        Assert.Contains("View Local Security Group Membership</a>", Menu(3))
        Assert.Contains("id=""AD_UI1""", Page)
    End Sub

    <Fact>
    Sub UserCultureAndFormsBasedAuthentication()
        SignIn("PasswordListPermissions=A&UserCultureInfo=en-GB&FormsBasedAuthentication=True")
        ' With en-GB as the user culture, the same expiry shows as day/month and 24-hour time.
        Assert.Contains("title=""Access will expire at 15/06/2030 14:30""", Page)
        Assert.DoesNotContain("AD_UI1", Page)
    End Sub

    <Fact>
    Sub NonAdministratorAndPassiveNodeAreLimited()
        SignIn("PasswordListPermissions=V")
        ' With only 'V' rights, Remove Access is shown disabled with the no-rights tooltip, while
        ' viewing group membership stays available.
        Assert.Contains(NoRights & "Remove Access", Menu(3))
        Assert.Contains("View Local Security Group Membership</a>", Menu(3))
        Assert.Contains("id=""GrantPermissionsButton"" title=""You do not have the required permissions to access this feature"" class=""aspNetDisabled", Page)
        SignIn("PasswordListPermissions=V&NavigatedFromAdministration=True")
        Assert.Contains("Remove Access</a>", Menu(3))
        SignIn("PasswordListPermissions=A&NavigatedFromAdministration=False&PassiveNode=True")
        Assert.Contains("<span title="""">Remove Access", Menu(3))
        Assert.Contains("<select name=""GridActionsComboBox"" disabled", Page)
        Assert.Contains("<a id=""GrantPermissionsButton"" class=""aspNetDisabled", Page)
    End Sub

    <Fact>
    Sub ChangeAccessForUserLocalAndDirectoryGroup()
        SignIn()
        PostBack("RadGrid1$i0$RadMenu1", "1")
        PostBack("RadGrid1$i3$RadMenu1", "0")
        PostBack("RadGrid1$i2$RadMenu1", "1")
        ' Each click changes one entry's rights. The rows show the final rights of all four
        ' entries.
        Assert.Equal("1|M 2|V 3|V 4|M", Sql("SELECT PasswordACLID, Permissions FROM PasswordsACL"))
        ' One audit row for each of the three changes.
        Assert.Equal("3", Sql("SELECT COUNT(*) FROM Auditing WHERE Activity = 'Password Permissions Modified'"))
        Assert.Contains("To: alice@example.com, bob@example.com", Mail())
        Assert.Contains("Changed: Helpdesk from M to V", Mail())
    End Sub

    <Fact>
    Sub RemoveAccessRecommendsReset()
        SignIn()
        PostBack("RadGrid1$i1$RadMenu1", "6")
        ' Dave Remote's entry, ID 2, is gone, and the mail below confirms it.
        Assert.Equal("1 3 4", Sql("SELECT PasswordACLID FROM PasswordsACL"))
        Assert.Equal("Password Permissions Removed", Sql("SELECT Activity FROM Auditing"))
        Assert.Contains("it is recommended that the password be reset", Mail())
        Assert.Contains("Removed: Dave Remote (V)", Mail())
    End Sub

    <Fact>
    Sub ModifyExpiryTimeOpensItsWindow()
        SignIn()
        PostBack("RadGrid1$i0$RadMenu1", "2")
        Assert.Contains("top.openMyRadWindow('/passwords/shared/edittbapassword.aspx', 520, 590);", Page)
    End Sub

    <Fact>
    Sub GroupMembershipOpensItsWindow()
        SignIn()
        PostBack("RadGrid1$i3$RadMenu1", "3")
        Assert.Contains("viewsecuritygroupmembership.aspx?SecurityGroupName=Helpdesk&MemberType=Local Security Group', 450, 550);", Page)
        PostBack("RadGrid1$i2$RadMenu1", "4")
        Assert.Contains("viewsecuritygroupmembership.aspx?SecurityGroupName=Domain+Admins&MemberType=Active Directory Security Group'", Page)
    End Sub

    <Fact>
    Sub UpdateAccessNotesOpensItsWindow()
        SignIn()
        PostBack("RadGrid1$i0$RadMenu1", "5")
        Assert.Contains("top.openMyRadWindow('/passwords/shared/updateaccessnotes.aspx?UpdateFor=Password', 620, 540);", Page)
    End Sub

    <Fact>
    Sub GridLayoutIsSavedLoadedAndPaged()
        SignIn()
        ' The combo box's posted value 10 differs from its current one, so its change event runs
        ' and saves page size 10.
        PostBack("GridActionsComboBox", "", "&GridActionsComboBox=10")
        Assert.Contains("displayPopupMessage('Grid Settings Successfully Saved.');", Page)
        ' The row holds the session user, the grid name, the stub's default resolution and the
        ' page size.
        Assert.Equal("alice|PasswordPermissions|1920x1080|10", Sql("SELECT * FROM GridSettings"))
        Sql("UPDATE GridSettings SET PageSize = 2")
        ' A fresh GET applies the saved size of 2: four rows make two pages, and the first shows
        ' two names.
        Send(PagePath)
        Assert.Equal("Carol Clerk, Dave Remote", Names())
        ' Page numbers are zero-based, so Page$1 is the second page.
        PostBack("RadGrid1", "Page$1")
        Assert.Equal("Domain Admins, Helpdesk", Names())
        PostBack("GridActionsComboBox", "", "&GridActionsComboBox=Save")
        Assert.Equal("2", Sql("SELECT PageSize FROM GridSettings"))
        ' A size of 0 turns paging off, so all four rows show and 0 is saved.
        PostBack("GridActionsComboBox", "", "&GridActionsComboBox=0")
        Assert.Equal("Carol Clerk, Dave Remote, Domain Admins, Helpdesk", Names())
        Assert.Equal("0", Sql("SELECT PageSize FROM GridSettings"))
    End Sub

    <Fact>
    Sub RefreshClearsSorting()
        SignIn()
        PostBack("RadGrid1", "Sort$UserSecurityGroup")
        ' The first click sorts ascending and the second descending, so Helpdesk comes first.
        PostBack("RadGrid1", "Sort$UserSecurityGroup")
        Assert.StartsWith("Helpdesk", Names())
        PostBack("RadAjaxManager1", "Rebind")
        Assert.StartsWith("Carol Clerk", Names())
    End Sub

    <Fact>
    Sub AccessNotesAreNestedUnderTheirRow()
        SignIn()
        Assert.Matches("i0_ExpandColumn_0""><a [^>]*RadGrid1_n0", Page)
        Assert.Contains("i1_ExpandColumn_1""></td>", Page)
        ' colspan 5 is the grid's four columns plus the expand column.
        Assert.Matches("<tr id=""RadGrid1_n0"" style=""display:none;"">\s*<td colspan=""5"">Access Notes: <span [^>]*>Temporary access for the audit<", Page)
    End Sub

    <Fact>
    Sub FilterOffersTheKeptFunctions()
        SignIn()
        ' Distinct is needed because each bound column repeats the same options. Names from
        ' Between onward must not be offered.
        Assert.Equal("NoFilter Contains DoesNotContain StartsWith EndsWith EqualTo NotEqualTo GreaterThan LessThan GreaterThanOrEqualTo LessThanOrEqualTo",
                     String.Join(" ", Regex.Matches(Page, "<option>(\w+)<").Cast(Of Match).Select(Function(m) m.Groups(1).Value).Distinct()))
        ' An empty target posts only the filter fields. "admin" matches "Domain Admins" because
        ' both sides are compared in lower case.
        PostBack("", "", "&RadGrid1$fUserSecurityGroup=Contains&RadGrid1$vUserSecurityGroup=admin")
        Assert.Equal("Domain Admins", Names())
        ' PostBack sends only hidden fields and the fields given, so the earlier Contains filter
        ' is dropped. Only Helpdesk's rights are not "v".
        PostBack("", "", "&RadGrid1$fPermissions=NotEqualTo&RadGrid1$vPermissions=v")
        Assert.Equal("Helpdesk", Names())
    End Sub

    <Fact>
    Sub GrantPermissionsOpensAddPermissions()
        SignIn()
        PostBack("GrantPermissionsButton")
        Assert.Equal("/src/addpermissions.aspx?NavFrom=Passwords", Location)
    End Sub

    <Fact>
    Sub BackGoesToPasswordsOrHome()
        SignIn()
        PostBack("BackButton")
        ' Without NavFrom, Back leads to the passwords screen.
        Assert.Equal("/passwords/shared/viewpasswords.aspx?SortSeed=08", Location)
        Send(PagePath & "?NavFrom=PasswordsHome")
        PostBack("BackButton")
        Assert.Equal("/passwords/shared/default_getscreenwidth.aspx", Location)
        Send(PagePath)
        Assert.Equal("", Names())
    End Sub

End Class
