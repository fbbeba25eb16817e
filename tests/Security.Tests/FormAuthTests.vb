''' <summary>
''' Drives the form-login site on port 8082 through one Browser, whose cookies carry the sign-in
''' from request to request and whose client follows redirects, so each assertion checks where a
''' request finally landed. Each test opens a page first, since SignIn posts back the last page's
''' form.
''' </summary>
Public Class FormAuthTests
    Private ReadOnly page As New Browser(8082)

    ''' <summary>
    ''' Sending cmdSignIn with its caption makes the server take the post as a click on that button.
    ''' </summary>
    Private Sub SignIn(ByVal password As String)
        page.PostBack("txtUserName", "admin", "txtPassword", password, "cmdSignIn", "Sign in")
    End Sub

    <Fact>
    Public Sub AnonymousPhoneListAsksForSignIn()
        page.Open("admin/phonelist.aspx")
        Assert.Equal("/login.aspx", page.Url.AbsolutePath)
        Assert.DoesNotContain("grdPhoneList", page.Html)
    End Sub

    <Fact>
    Public Sub RightPasswordGoesWhereTheUserWasGoing()
        ' The anonymous request is redirected to the login page, so the sign-in below posts the
        ' login form and is expected to come back to the phone list.
        page.Open("admin/phonelist.aspx")
        SignIn("admin")
        Assert.Equal("/admin/phonelist.aspx", page.Url.AbsolutePath)
        Assert.Equal("admin", page.Label("lblUserName"))
        Assert.Equal("admin", page.Label("lblSQLLogin"))
        AssertListedByLastName(page)

        ' Signing in from the login page itself, with no page to return to, lands on the default
        ' page instead.
        page.Open("login.aspx")
        SignIn("admin")
        Assert.Equal("/default.aspx", page.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub WrongPasswordReRendersTheLoginPage()
        page.Open("login.aspx")
        SignIn("wrong")
        Assert.Equal("/login.aspx", page.Url.AbsolutePath)
        Assert.Equal("", page.Label("lblMessage"))
        page.Open("admin/phonelist.aspx")
        Assert.Equal("/login.aspx", page.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub PhoneListEditsAPhone()
        page.Open("admin/phonelist.aspx")
        SignIn("admin")
        AssertEditUpdateCancel(page)
    End Sub

    <Theory>
    <InlineData("admin/phonelist.aspx", "hlSignout")>
    <InlineData("login.aspx", "hSignOut")>
    Public Sub SignOutClosesThePhoneListAgain(ByVal path As String, ByVal link As String)
        page.Open("login.aspx")
        SignIn("admin")
        page.Open(path)
        page.Click(link)
        Assert.Equal("/default.aspx", page.Url.AbsolutePath)
        page.Open("admin/phonelist.aspx")
        Assert.Equal("/login.aspx", page.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub GetUserRoleMatchesNameAndPassword()
        Assert.Equal("Administrator", New formauth.login().GetUserRole("admin", "admin"))
        Assert.Equal("invalid", New formauth.login().GetUserRole("admin", "wrong"))
    End Sub
End Class
