''' <summary>
''' Tests the application services edit page and, through it, the site's login handling. This covers
''' the redirect for anonymous users and the return to the requested page after login. It also
''' covers the remember-me cookie and a user without edit rights. Save posts a fixed edit of
''' ApplicationServiceID 1 in which only the service name varies. Each Browser keeps its own
''' cookies, so one made without a user name starts logged out.
''' </summary>
<Collection("site")>
Public Class ApplicationServicesTests
    Private ReadOnly S As Site

    Public Sub New(site As Site)
        S = site
    End Sub

    Private Function Save(b As Browser, name As String) As HttpResponseMessage
        Return b.Post("ApplicationServicesedit.aspx", "t", "ApplicationServices", "a_edit", "U", "x_ApplicationServiceID", "1", "x_ApplicationID", "2", "x_ServiceName", name, "x_ServiceDescription", "Described")
    End Function

    <Fact>
    Public Sub EditIsSavedAndGoesToReturnUrl()
        Dim b As New Browser("admin")
        Dim page As String = Browser.Text(b.Get("ApplicationServicesedit.aspx?ApplicationServiceID=1"))
        Assert.Contains("<option value=""1"" selected=""selected"">", page)
        Assert.Contains("Flights", page)
        Assert.Equal("/admin/ApplicationServiceslist.aspx", Browser.Location(Save(b, "Renamed service")))
        Assert.Equal("Renamed service", S.Scalar("SELECT ServiceName FROM ApplicationServices WHERE ApplicationServiceID = 1"))
        ' ApplicationID is checked apart from the name so that a save that drops the dropdown
        ' value also fails.
        Assert.Equal("2", S.Scalar("SELECT ApplicationID FROM ApplicationServices WHERE ApplicationServiceID = 1"))
    End Sub

    <Fact>
    Public Sub EmptyNameGivesMessageAndSavesNothing()
        Dim before As String = S.Scalar("SELECT ServiceName FROM ApplicationServices WHERE ApplicationServiceID = 1")
        Dim r As HttpResponseMessage = Save(New Browser("admin"), "")
        ' A refused save renders the form again with status 200 rather than redirecting.
        Assert.Equal(HttpStatusCode.OK, r.StatusCode)
        Assert.Contains("Please enter required field - Service Name", Browser.Text(r))
        Assert.Equal(before, S.Scalar("SELECT ServiceName FROM ApplicationServices WHERE ApplicationServiceID = 1"))
    End Sub

    <Fact>
    Public Sub BrowserChecksTheFormBeforePosting()
        Dim page As String = Browser.Text(New Browser("admin").Get("ApplicationServicesedit.aspx?ApplicationServiceID=1"))
        Assert.Equal("Please enter required field - Service Name=false", Browser.Submit(page, "x_ApplicationID: '2', x_ServiceName: '', x_ServiceDescription: 'Described'"))
        Assert.Equal("=true", Browser.Submit(page, "x_ApplicationID: '2', x_ServiceName: 'Name', x_ServiceDescription: 'Described'"))
    End Sub

    <Fact>
    Public Sub UnknownKeyGoesToList()
        Assert.Equal("/admin/ApplicationServiceslist.aspx", Browser.Location(New Browser("admin").Get("ApplicationServicesedit.aspx?ApplicationServiceID=999")))
    End Sub

    <Fact>
    Public Sub NotLoggedInGoesToLoginThenBack()
        Dim b As New Browser()
        ' Without a login the page redirects to login.aspx.
        Assert.Equal("/admin/login.aspx", Browser.Location(b.Get("ApplicationServicesedit.aspx?ApplicationServiceID=1")))
        ' A wrong password keeps the user on the login page with a message and no redirect.
        Assert.Contains("Incorrect user name or password", Browser.Text(b.Post("login.aspx", "username", "admin", "password", "wrong")))
        ' The name is sent as "Admin" while the other logins use "admin", so the login must match
        ' regardless of case; afterwards the site redirects back to the page first requested.
        Assert.Equal("/admin/ApplicationServicesedit.aspx?ApplicationServiceID=1", Browser.Location(b.Post("login.aspx", "username", "Admin", "password", "admin")))
        Assert.Equal(HttpStatusCode.OK, b.Get("ApplicationServicesedit.aspx?ApplicationServiceID=1").StatusCode)
    End Sub

    <Fact>
    Public Sub RememberMeCookieLogsInAgain()
        Dim b As New Browser()
        ' The "rememberme" field makes the site set a lasting login cookie named
        ' Travel_System_Centralized.
        b.Post("login.aspx", "username", "admin", "password", "admin", "rememberme", "a")
        Dim other As New Browser()
        ' Only that one cookie is copied into a fresh Browser, which shows that it alone is enough
        ' to get in.
        other.Cookies.Add(New Uri(Site.Url), b.Cookies.GetCookies(New Uri(Site.Url))("Travel_System_Centralized"))
        Assert.Equal(HttpStatusCode.OK, other.Get("ApplicationServicesedit.aspx?ApplicationServiceID=1").StatusCode)
    End Sub

    <Fact>
    Public Sub UserWithoutEditRightGoesToList()
        ' guest can log in but lacks the edit right, so it is sent to the list rather than to
        ' login.
        Assert.Equal("/admin/ApplicationServiceslist.aspx", Browser.Location(New Browser("guest").Get("ApplicationServicesedit.aspx?ApplicationServiceID=1")))
    End Sub
End Class
