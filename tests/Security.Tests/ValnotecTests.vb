''' <summary>
''' Posts Check on the page at port 8081 and reads the result labels: lblSQL starts empty, local
''' file and SQL access must be allowed, and the other four may read either way.
''' </summary>
Public Class ValnotecTests
    <Fact>
    Public Sub ButtonShowsWhatTheHostAllows()
        Dim page As New Browser(8081)
        page.Open("WebForm1.aspx")
        Assert.Equal("", page.Label("lblSQL"))

        page.PostBack("Button1", "Check")
        Assert.Equal("Allowed", page.Label("lblAccessLocalFile"))
        Assert.Equal("Allowed", page.Label("lblSQL"))
        For Each id In {"lblPInvoke", "lblAccessRootConfig", "lblEventLog", "lblIsoStorage"}
            Assert.Contains(page.Label(id), {"Allowed", "Not Allowed"})
        Next
    End Sub
End Class
