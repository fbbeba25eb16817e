''' <summary>
''' What both phone lists do: list the employees by last name, and edit a phone in the grid.
''' </summary>
Public Module PhoneList
    Public Sub AssertListedByLastName(ByVal page As Browser)
        Dim positions = {"Buchanan", "Davolio", "Fuller", "Leverling", "Peacock"}.Select(Function(name) page.Html.IndexOf(">" & name & "<")).ToArray()
        Assert.DoesNotContain(-1, positions)
        Assert.Equal(positions.OrderBy(Function(p) p), positions)
    End Sub

    ''' <summary>
    ''' Edit, Update and Cancel on the first row: Update saves the typed first name and phone to
    ''' that employee, Cancel drops them.
    ''' </summary>
    Public Sub AssertEditUpdateCancel(ByVal page As Browser)
        Dim phone = "555-" & Environment.TickCount Mod 10000
        Dim firstName = "Steve" & Environment.TickCount Mod 10000
        page.Click("grdPhoneList$ctl01$ctl00")
        Assert.Contains("name=""grdPhoneList$ctl01$ctl04""", page.Html)
        page.Click("grdPhoneList$ctl01$ctl00", "grdPhoneList$ctl01$ctl02", firstName, "grdPhoneList$ctl01$ctl04", phone)
        Assert.DoesNotContain("grdPhoneList$ctl01$ctl04", page.Html)
        Assert.Contains(">" & firstName & "<", page.Html)
        Assert.Contains(">" & phone & "<", page.Html)

        page.Click("grdPhoneList$ctl01$ctl00")
        page.Click("grdPhoneList$ctl01$ctl01", "grdPhoneList$ctl01$ctl04", "cancelled")
        Assert.DoesNotContain("grdPhoneList$ctl01$ctl04", page.Html)
        Assert.DoesNotContain("cancelled", page.Html)
        page.Open(page.Url.AbsolutePath)
        Assert.Contains(">" & phone & "<", page.Html)
    End Sub
End Module
