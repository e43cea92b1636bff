''' <summary>
''' Runs the new-project wizard as a user would: Create, Add, the customer chosen by company,
''' both templates ticked, the StartDate data item set, then the project named and entered.
''' </summary>
Public Module Wizard
    Public Function CreateProject(ByVal b As Browser, ByVal sCustomer As String, ByVal sProject As String, ByVal sStartDate As String) As String
        b.GetPage("Create.aspx")
        b.Post("cmdAdd", "Add")
        b.ClickImage("cmdLookupCompany")
        b.Post("__EVENTTARGET", "ddnCustomers", "ddnCustomers", sCustomer)
        b.Post("cmdEnter", "Enter")
        Assert.EndsWith("/Documents.aspx", b.Url.AbsolutePath)
        b.Post("chkList$0", b.Value("chkList$0"), "chkList$1", b.Value("chkList$1"), "cmdEnter", "Enter")
        Dim sBox As String = Regex.Match(b.Html, "StartDate</td>\s*<td><input[^>]*name=""([^""]+)""").Groups(1).Value
        b.Post(sBox, sStartDate, "cmdEnter", "Enter")
        Assert.Equal(sCustomer, b.Value("txtName"))
        Return b.Post("txtName", sProject, "cmdEnter", "Enter")
    End Function
End Module
