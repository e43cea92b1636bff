Imports System.Xml.Linq

<Collection("Site")>
Public Class ProjectTests
    Private ReadOnly site As SiteFixture
    ''' <summary>
    ''' The rows in Project.xml are in this XML namespace, so every element lookup below joins the
    ''' namespace to the local name.
    ''' </summary>
    Private Shared ReadOnly pf As XNamespace = "http://localhost/doclibrary/ProjectFolder.xsd"

    Public Sub New(ByVal fixture As SiteFixture)
        site = fixture
    End Sub

    ''' <summary>
    ''' Project folders live under Proposal in the temporary site copy, one per name passed to
    ''' Wizard.CreateProject.
    ''' </summary>
    Private Function ProjectDir(ByVal sName As String) As String
        Return Path.Combine(site.SiteDir, "Proposal", sName)
    End Function

    <Fact>
    Public Sub MenuListsProjectsWithTheirDocumentsAndFoldersInError()
        Dim b As New Browser(site.BaseUrl)
        Wizard.CreateProject(b, "Birch Street Bakery", "Menu Check", "2027-03-15")
        ' "Broken" is a project folder with no Project.xml, which the menu has to list as FOLDER
        ' IN ERROR. If the delete fails, the Finally removes the folder so that the project count
        ' in the summary test is not thrown off.
        Directory.CreateDirectory(ProjectDir("Broken"))
        Try
            Dim sHtml As String = b.GetPage("ProjectsMenu.aspx")
            ' The menu hrefs carry folder and document names with raw spaces, not URL-encoded
            ' ones.
            Assert.Contains("<a href=""Summary.aspx?Folder=Menu Check"" target=""main""><b>Menu Check</b></a>", sHtml)
            Assert.Contains("<a href=""Detail.aspx?Document=Proposal Letter&Folder=Menu Check&File=Proposal/Menu Check/ProposalLetter.xml.doc&Type=doc"" target=""main"">Proposal Letter</a>", sHtml)
            Assert.Contains("<a href=""Detail.aspx?Document=Price Sheet&Folder=Menu Check&File=Proposal/Menu Check/PriceSheet.xml.xls&Type=xls"" target=""main"">Price Sheet</a>", sHtml)
            Assert.Contains("FOLDER IN ERROR", sHtml)
            ' The link for a broken folder asks for deletion with Prompt=False. Following it must
            ' remove the folder and reload the parent frame.
            Dim sDelete As String = Regex.Match(sHtml, "<a href='([^']*)'>Broken</a>").Groups(1).Value
            Assert.Equal("Summary.aspx?Folder=Broken&Delete=Remove&Prompt=False", sDelete)
            Assert.Contains("parent.location = parent.location", b.GetPage(sDelete))
            Assert.False(Directory.Exists(ProjectDir("Broken")))
        Finally
            If Directory.Exists(ProjectDir("Broken")) Then Directory.Delete(ProjectDir("Broken"))
        End Try
    End Sub

    <Fact>
    Public Sub SummaryOfAllProjectsCountsThemAndNamesTheLatest()
        Dim b As New Browser(site.BaseUrl)
        Wizard.CreateProject(b, "Alder Supply Co.", "Latest One", "2027-03-15")
        ' This counts every folder under Proposal, including the projects made by other tests.
        ' Each project is expected to add two documents, so 5 folders give "Documents" 10.
        Dim nProjects As Integer = Directory.GetDirectories(Path.Combine(site.SiteDir, "Proposal")).Length
        Dim sHtml As String = b.GetPage("Summary.aspx")
        Assert.Contains("<td>Proposals</td><td>" & nProjects & "</td>", sHtml)
        Assert.Contains("<td>Documents</td><td>" & 2 * nProjects & "</td>", sHtml)
        ' In this summary link the folder name is encoded with + for the space.
        Assert.Contains("href=""Summary.aspx?Folder=Latest+One"">Latest One</a>", sHtml)
        Assert.Contains("<td>Created by</td><td>Dana Reyes</td>", sHtml)
    End Sub

    <Fact>
    Public Sub ProjectPanesShowDocumentsWithSummariesNotesAndTasks()
        Dim b As New Browser(site.BaseUrl)
        ' The apostrophe in the folder name tests each encoding the page uses: &#39; inside
        ' single-quoted attributes, a raw apostrophe inside double-quoted ones, and %27 in the
        ' query of a window.open URL.
        Wizard.CreateProject(b, "Birch Street Bakery", "Baker's Panes", "2027-03-15")
        Dim sHtml As String = b.GetPage("Summary.aspx?Folder=Baker's Panes")
        Assert.Contains("<b>Proposal Library</b> (Word document)", sHtml)
        Assert.Contains("<b>Proposal Library</b> (Excel workbook)", sHtml)
        Assert.Contains("Subject: Birch Street Bakery", sHtml)
        Assert.Contains("<a href='Proposal/Baker&#39;s Panes/PriceSheet.xml.xls' target='_blank'", sHtml)
        Assert.Contains("<a href=""Proposal/Baker's Panes/PriceSheet.xml.xls"" target=""_blank"">Price Sheet</a>", sHtml)
        Assert.Contains("Welcome... add notes", sHtml)
        Assert.Contains("Create Proposal for Baker's Panes", sHtml)
        ' The image button's name carries a container prefix, so it is found by its imgAdd ending
        ' together with its alt text.
        Dim sAddNote As String = Regex.Match(sHtml, "name=""([^""]+imgAdd)""[^>]*alt=""Add a note""").Groups(1).Value
        Assert.Contains("window.open('ProjectNoteAdd.aspx?Folder=Baker%27s+Panes'", b.ClickImage(sAddNote))
    End Sub

    <Fact>
    Public Sub HiddenPaneStaysHiddenUntilItsLinkShowsItAgain()
        Dim b As New Browser(site.BaseUrl)
        Wizard.CreateProject(b, "Birch Street Bakery", "Hidden", "2027-03-15")
        ' The Notes=False link hides the notes pane. The test then shows it stays hidden on the
        ' plain URL and only comes back with Notes=True.
        Assert.Contains("href=""Summary.aspx?Folder=Hidden&amp;Notes=False""", b.GetPage("Summary.aspx?Folder=Hidden"))
        Assert.DoesNotContain("Welcome... add notes", b.GetPage("Summary.aspx?Folder=Hidden&Notes=False"))
        Assert.DoesNotContain("Welcome... add notes", b.GetPage("Summary.aspx?Folder=Hidden"))
        ' b.Html is still the page from the previous request, so this checks that the tasks pane
        ' was shown while notes were hidden.
        Assert.Contains("Create Proposal for Hidden", b.Html)
        Assert.Contains("Welcome... add notes", b.GetPage("Summary.aspx?Folder=Hidden&Notes=True"))
    End Sub

    <Fact>
    Public Sub NoteIsAddedAndRemoved()
        Dim b As New Browser(site.BaseUrl)
        Wizard.CreateProject(b, "Birch Street Bakery", "Noted", "2027-03-15")
        b.GetPage("ProjectNoteAdd.aspx?Folder=Noted")
        Assert.Contains("window.close()", b.ClickImage("imgEnter", "txtAdd", "Call the bakery"))
        ' A second, apostrophe-bearing folder is used only to check that the close link encodes
        ' the name as %27.
        b.GetPage("ProjectNoteAdd.aspx?Folder=Noted's")
        Assert.Contains("href='Summary.aspx?Folder=Noted%27s'", b.ClickImage("imgClose"))
        Dim sHtml As String = b.GetPage("Summary.aspx?Folder=Noted")
        Dim sRemove As String = Regex.Match(sHtml, "href=""([^""]*)"" title=""Remove the note"">x</a></td><td>Call the bakery").Groups(1).Value
        ' The first note added by hand is expected to get ID 2.
        Assert.Equal("Summary.aspx?Folder=Noted&amp;Remove=Note&amp;ID=2", sRemove)
        sHtml = b.GetPage(Net.WebUtility.HtmlDecode(sRemove))
        Assert.DoesNotContain("Call the bakery", sHtml)
        Assert.Contains("Welcome... add notes", sHtml)
    End Sub

    <Fact>
    Public Sub TaskIsAddedMarkedDoneAndNotDoneAndRemoved()
        Dim b As New Browser(site.BaseUrl)
        Wizard.CreateProject(b, "Birch Street Bakery", "Tasked", "2027-03-15")
        b.GetPage("ProjectTaskAdd.aspx?Folder=Tasked")
        b.ClickImage("imgEnter", "txtAdd", "Send the price sheet")
        b.GetPage("ProjectTaskAdd.aspx?Folder=Tasked's")
        Assert.Contains("href='Summary.aspx?Folder=Tasked%27s'", b.ClickImage("imgClose"))
        ' The lambda reloads Project.xml on every call, so each assert sees what the last post
        ' wrote to disk. Single fails if the task is missing or appears twice.
        Dim task As Func(Of XElement) = Function() XDocument.Load(Path.Combine(ProjectDir("Tasked"), "Project.xml")).Root.Elements(pf + "Task").Single(Function(t) t.Element(pf + "Text").Value = "Send the price sheet")
        Assert.Equal("false", task().Element(pf + "Completed").Value)

        ' The lookahead stops the match at the end of a table row, so the checkbox found is the
        ' one in the row whose text is the task's.
        Dim sBox As String = Regex.Match(b.GetPage("Summary.aspx?Folder=Tasked"), "(?s)name=""([^""]+chkComplete)""(?:(?!</tr>).)*Send the price sheet").Groups(1).Value
        ' Naming the box in __EVENTTARGET imitates its postback. Sending "on" ticks it, while
        ' Nothing leaves the box out, which means unticked.
        b.Post("__EVENTTARGET", sBox, sBox, "on")
        Assert.Equal("true", task().Element(pf + "Completed").Value)
        Assert.Equal("Dana Reyes", task().Element(pf + "CompletedBy").Value)
        b.Post("__EVENTTARGET", sBox, sBox, Nothing)
        Assert.Equal("false", task().Element(pf + "Completed").Value)
        ' After unticking, the date element must be gone, which means CompletedDate was set back
        ' to DBNull.
        Assert.Null(task().Element(pf + "CompletedDate"))

        ' This search starts at the task text and looks forward, within the same row, for that
        ' row's remove link.
        Dim sRemove As String = Regex.Match(b.Html, "(?s)Send the price sheet(?:(?!</tr>).)*href=""([^""]*)"" title=""Remove the task""").Groups(1).Value
        Assert.Equal("Summary.aspx?Folder=Tasked&amp;Remove=Task&amp;ID=2", sRemove)
        Assert.DoesNotContain("Send the price sheet", b.GetPage(Net.WebUtility.HtmlDecode(sRemove)))
        Assert.Contains("Create Proposal for Tasked", b.Html)
    End Sub

    <Fact>
    Public Sub DeletePromptKeepsOnNoAndDeletesOnYes()
        Dim b As New Browser(site.BaseUrl)
        Wizard.CreateProject(b, "Birch Street Bakery", "Doomed", "2027-03-15")
        ' For a valid project, both URLs show the prompt, and nothing is deleted until Yes is
        ' posted.
        Assert.Contains("Delete the project <b>Doomed</b>", b.GetPage("Summary.aspx?Folder=Doomed&Delete=Remove&Prompt=False"))
        Assert.True(Directory.Exists(ProjectDir("Doomed")))
        Assert.Contains("Delete the project <b>Doomed</b>", b.GetPage("Summary.aspx?Folder=Doomed&Delete=Remove"))
        b.Post("cmdCancel", "No")
        ' After No, the page must land on a Summary URL whose query holds only the Folder.
        Assert.Equal("Folder=Doomed", b.Url.Query.TrimStart("?"c))
        Assert.True(Directory.Exists(ProjectDir("Doomed")))
        b.GetPage("Summary.aspx?Folder=Doomed&Delete=Remove")
        Assert.Contains("parent.location = parent.location", b.Post("cmdDelete", "Yes"))
        Assert.False(Directory.Exists(ProjectDir("Doomed")))
    End Sub

    <Fact>
    Public Sub FolderOutsideTheScenarioChangesNothing()
        Dim b As New Browser(site.BaseUrl)
        Wizard.CreateProject(b, "Birch Street Bakery", "Original", "2027-03-15")
        ' "x" sits beside Proposal in the site copy, so "../x" from the scenario reaches it. The
        ' Remove and Delete requests sent there must leave its Project.xml exactly as it was.
        Dim sOutside As String = Path.Combine(site.SiteDir, "x")
        Directory.CreateDirectory(sOutside)
        File.Copy(Path.Combine(ProjectDir("Original"), "Project.xml"), Path.Combine(sOutside, "Project.xml"), True)
        Dim sBefore As String = File.ReadAllText(Path.Combine(sOutside, "Project.xml"))
        b.GetPage("Summary.aspx?Folder=../x&Remove=Note&ID=1")
        b.GetPage("Summary.aspx?Folder=../x&Delete=Remove&Prompt=False")
        Assert.Equal(sBefore, File.ReadAllText(Path.Combine(sOutside, "Project.xml")))
    End Sub
End Class
