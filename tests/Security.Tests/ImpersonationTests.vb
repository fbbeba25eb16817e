Public Class ImpersonationTests
    Private ReadOnly page As New Browser(8083)

    <Fact>
    Public Sub PhoneListShowsTheTrustedLogin()
        page.Open("phonelist.aspx")
        AssertListedByLastName(page)
        ' The stand-in sees the account of the first line of NTLM_USER_FILE, DOMAIN:user:password.
        Dim account = File.ReadLines(Environment.GetEnvironmentVariable("NTLM_USER_FILE")).First().Split(":"c)
        Assert.Equal(account(0) & "\" & account(1), page.Label("lblSQLLogin"))
    End Sub

    <Fact>
    Public Sub PhoneListEditsAPhone()
        page.Open("phonelist.aspx")
        AssertEditUpdateCancel(page)
    End Sub
End Class
