Imports System.Xml.Linq

''' <summary>
''' Tests in the "Site" collection are not run in parallel by xUnit, which matters because they
''' write under one site folder and one test briefly rewrites its templates.
''' </summary>
<Collection("Site")>
Public Class WizardTests
    ''' <summary>
    ''' Supplies BaseUrl for each Browser and SiteDir, the folder whose generated files the
    ''' assertions read.
    ''' </summary>
    Private ReadOnly site As SiteFixture
    ''' <summary>
    ''' These namespaces locate parts of the output: w for text runs in the letter, o for properties
    ''' in both documents, ss for sheet rows and cells, pf for the project manifest.
    ''' </summary>
    Private Shared ReadOnly w As XNamespace = "http://schemas.microsoft.com/office/word/2003/wordml"
    Private Shared ReadOnly o As XNamespace = "urn:schemas-microsoft-com:office:office"
    Private Shared ReadOnly ss As XNamespace = "urn:schemas-microsoft-com:office:spreadsheet"
    Private Shared ReadOnly pf As XNamespace = "http://localhost/doclibrary/ProjectFolder.xsd"

    Public Sub New(ByVal fixture As SiteFixture)
        site = fixture
    End Sub

    <Fact>
    Public Sub LookupByAccountAndByCompanyFillsTheBoxes()
        Dim b As New Browser(site.BaseUrl)
        b.GetPage("Account.aspx")
        ' Posting __EVENTTARGET with the dropdown's name, as the next lines do, imitates the
        ' postback sent when a selection changes, and that postback fills the customer boxes.
        b.ClickImage("cmdLookup")
        Assert.Equal({"A-1001", "B-2002", "C-3003"}, b.Options("ddnAccountNumbers"))
        b.Post("__EVENTTARGET", "ddnAccountNumbers", "ddnAccountNumbers", "B-2002")
        Assert.Equal("Birch Street Bakery", b.Value("txtCustomer"))
        Assert.Equal("Lakeside", b.Value("txtCity"))

        ' This checks the lookup in the other direction: picking a company fills the account
        ' number and contact boxes.
        b.ClickImage("cmdLookupCompany")
        b.Post("__EVENTTARGET", "ddnCustomers", "ddnCustomers", "O'Brien Marine")
        Assert.Equal("C-3003", b.Value("txtAccountNumber"))
        Assert.Equal("Kate O'Brien", b.Value("txtContactName"))
    End Sub

    <Fact>
    Public Sub FiltersNarrowTheListsByPrefix()
        Dim b As New Browser(site.BaseUrl)
        b.GetPage("Account.aspx")
        b.ClickImage("cmdLookup")
        b.ClickImage("cmdFilterAccount")
        ' The prefix "B" leaves one account, and the customer box is expected to show it with no
        ' separate selection.
        b.Post("__EVENTTARGET", "txtFilterAccount", "txtFilterAccount", "B")
        Assert.Equal({"B-2002"}, b.Options("ddnAccountNumbers"))
        Assert.Equal("Birch Street Bakery", b.Value("txtCustomer"))
        ' The extra name/value pair is posted with the click, so "A" sits in the filter box as the
        ' filter is switched off, and the list is still expected to hold only the A account.
        b.ClickImage("cmdFilterAccountOff", "txtFilterAccount", "A")
        Assert.Equal({"A-1001"}, b.Options("ddnAccountNumbers"))

        b.ClickImage("cmdLookupCompany")
        b.ClickImage("cmdFilterCompany")
        ' The prefix contains an apostrophe, so the filter is exercised with a quote character.
        b.Post("__EVENTTARGET", "txtFilterCompany", "txtFilterCompany", "O'B")
        Assert.Equal({"O'Brien Marine"}, b.Options("ddnCustomers"))
        Assert.Equal("Port Glen", b.Value("txtCity"))
    End Sub

    <Fact>
    Public Sub WizardCreatesTheProjectWithFilledDocuments()
        Dim b As New Browser(site.BaseUrl)
        Dim sHtml As String = Wizard.CreateProject(b, "Birch Street Bakery", "Bakery Bid", "2027-03-15")
        ' With (?s) each .* also crosses line breaks, so the page must show "Complete!", then a
        ' table listing the letter before the price sheet.
        Assert.True(Regex.IsMatch(sHtml, "(?s)Complete!.*<table.*Proposal Letter.*Price Sheet"), sHtml)

        Assert.Contains("<Customer>Birch Street Bakery</Customer>", File.ReadAllText(Path.Combine(site.SiteDir, "UserOutput.xml")))
        ' Output lands in Proposal under a folder named after the project.
        Dim sDir As String = Path.Combine(site.SiteDir, "Proposal", "Bakery Bid")
        Dim word As XDocument = XDocument.Load(Path.Combine(sDir, "ProposalLetter.xml.doc"))
        Dim excel As XDocument = XDocument.Load(Path.Combine(sDir, "PriceSheet.xml.xls"))
        ' Both documents must carry the same title, subject and company properties, with the
        ' customer as subject.
        For Each doc As XDocument In {word, excel}
            Assert.Equal("Proposal Library", doc.Descendants(o + "Title").Single().Value)
            Assert.Equal("Birch Street Bakery", doc.Descendants(o + "Subject").Single().Value)
            Assert.Equal("Harbor Point Consulting", doc.Descendants(o + "Company").Single().Value)
        Next
        ' Text runs are taken in document order, and the total is the run right after the "Total
        ' price: " label.
        Dim runs As List(Of String) = word.Descendants(w + "t").Select(Function(t) t.Value).ToList()
        Assert.Equal("12500", runs(runs.IndexOf("Total price: ") + 1))
        Assert.Equal("2027-03-15", word.Descendants(XName.Get("StartDate", "urn:schemas-microsoft-com.office11demos.unlockdata:proposal")).Single().Value)
        Dim rows As List(Of XElement) = excel.Descendants(ss + "Row").ToList()
        ' In the second row, the second cell must hold 12500 as plain data with no Formula
        ' attribute left.
        Dim named As XElement = rows(1).Elements(ss + "Cell").ElementAt(1)
        Assert.Equal("12500", named.Element(ss + "Data").Value)
        Assert.Null(named.Attribute(ss + "Formula"))
        Assert.Equal("2027-03-15", rows(2).Elements(ss + "Cell").ElementAt(1).Value)

        Dim project As XElement = XDocument.Load(Path.Combine(sDir, "Project.xml")).Root
        Assert.Equal("Bakery Bid", project.Element(pf + "Project").Element(pf + "name").Value)
        Assert.Equal("Dana Reyes", project.Element(pf + "Project").Element(pf + "createdby").Value)
        ' The manifest must list the letter and then the price sheet, in that order.
        Assert.Equal({"ProposalLetter.xml.doc", "PriceSheet.xml.xls"}, project.Elements(pf + "Document").Select(Function(d) d.Element(pf + "file").Value))
        Assert.StartsWith("Welcome", project.Element(pf + "Note").Element(pf + "Text").Value)
        Assert.Equal("Create Proposal for Bakery Bid", project.Element(pf + "Task").Element(pf + "Text").Value)
        Assert.Equal("true", project.Element(pf + "Task").Element(pf + "Completed").Value)
    End Sub

    <Fact>
    Public Sub TemplatePropertiesAndIndexedCellsAreFilledInPlace()
        ' The templates themselves are edited, and Finally puts back their text even if the wizard
        ' throws; the assertions afterwards read only the generated copies.
        Dim sWord As String = Path.Combine(site.SiteDir, "OfficeML", "ProposalLetter.xml")
        Dim sExcel As String = Path.Combine(site.SiteDir, "OfficeML", "PriceSheet.xml")
        Dim sWordOriginal As String = File.ReadAllText(sWord)
        Dim sExcelOriginal As String = File.ReadAllText(sExcel)
        ' This inserts a custom property block with City "Old" after the standard properties, and
        ' generation must replace that value with the customer's city.
        Const sCustom As String = "</o:DocumentProperties><o:CustomDocumentProperties><o:City dt:dt=""string"">Old</o:City></o:CustomDocumentProperties>"
        Try
            File.WriteAllText(sWord, sWordOriginal.Replace("</o:DocumentProperties>", sCustom))
            ' In the sheet, the empty string cell becomes an empty cell followed by a cell with
            ' ss:Index="4", a cell that skips columns.
            File.WriteAllText(sExcel, sExcelOriginal.Replace("</o:DocumentProperties>", sCustom).Replace("<Cell><Data ss:Type=""String""></Data></Cell>", "<Cell/><Cell ss:Index=""4""><Data ss:Type=""String"">Note</Data></Cell>"))
            Wizard.CreateProject(New Browser(site.BaseUrl), "Birch Street Bakery", "Indexed", "2027-03-15")
        Finally
            File.WriteAllText(sWord, sWordOriginal)
            File.WriteAllText(sExcel, sExcelOriginal)
        End Try
        Dim sDir As String = Path.Combine(site.SiteDir, "Proposal", "Indexed")
        Dim excel As XDocument = XDocument.Load(Path.Combine(sDir, "PriceSheet.xml.xls"))
        For Each doc As XDocument In {XDocument.Load(Path.Combine(sDir, "ProposalLetter.xml.doc")), excel}
            Assert.Equal("Lakeside", doc.Descendants(o + "City").Single().Value)
        Next
        ' In the third row the date fills the empty second cell and the indexed Note cell is kept,
        ' three cells in all.
        Dim cells As List(Of XElement) = excel.Descendants(ss + "Row").ElementAt(2).Elements(ss + "Cell").ToList()
        Assert.Equal({"Start date", "2027-03-15", "Note"}, cells.Select(Function(c) c.Value))
    End Sub

    <Fact>
    Public Sub SecondCreateWithTheSameNameReplacesTheFirst()
        Dim b As New Browser(site.BaseUrl)
        Wizard.CreateProject(b, "Alder Supply Co.", "Alder Again", "2027-01-01")
        Dim sDir As String = Path.Combine(site.SiteDir, "Proposal", "Alder Again")
        ' The stray file must be gone after the second run and the manifest must hold one Project
        ' element, so the folder is replaced rather than merged.
        File.WriteAllText(Path.Combine(sDir, "old.txt"), "left from the first")
        Wizard.CreateProject(b, "Alder Supply Co.", "Alder Again", "2027-01-01")
        Assert.False(File.Exists(Path.Combine(sDir, "old.txt")))
        Assert.Single(XDocument.Load(Path.Combine(sDir, "Project.xml")).Root.Elements(pf + "Project"))
    End Sub

    <Fact>
    Public Sub NameOutsideTheScenarioFolderIsRefused()
        Dim b As New Browser(site.BaseUrl)
        ' An existing project is made first so that the refused request can be shown to leave it
        ' untouched.
        Wizard.CreateProject(b, "Alder Supply Co.", "Kept", "2027-01-01")
        b.GetPage("Create.aspx")
        ' With ".." as the name, output would resolve to the folder above Proposal, and the post
        ' is expected to fail with HttpRequestException.
        Assert.Throws(Of Net.Http.HttpRequestException)(Function() b.Post("txtName", "..", "cmdEnter", "Enter"))
        Assert.True(File.Exists(Path.Combine(site.SiteDir, "Proposal", "Kept", "Project.xml")))
        ' Web.config sits in the site root, the folder above Proposal, and must still exist.
        Assert.True(File.Exists(Path.Combine(site.SiteDir, "Web.config")))
    End Sub
End Class
