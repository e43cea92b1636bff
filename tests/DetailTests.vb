Imports System.Xml.Linq

<Collection("Site")>
Public Class DetailTests
    Private ReadOnly site As SiteFixture
    ''' <summary>
    ''' The spaces in these query strings are left raw here. They are escaped when the Uri is built
    ''' for the request.
    ''' </summary>
    Private Const WordDetail As String = "Detail.aspx?Document=Proposal Letter&Folder=Detailed&File=Proposal/Detailed/ProposalLetter.xml.doc&Type=doc"
    Private Const ExcelDetail As String = "Detail.aspx?Document=Price Sheet&Folder=Detailed&File=Proposal/Detailed/PriceSheet.xml.xls&Type=xls"

    Public Sub New(ByVal fixture As SiteFixture)
        site = fixture
    End Sub

    ''' <summary>
    ''' A new Browser has its own cookie container. The project is therefore created in a fresh
    ''' session, in the folder "Detailed" that both Detail URLs point into.
    ''' </summary>
    Private Function NewBrowserWithProject() As Browser
        Dim b As New Browser(site.BaseUrl)
        Wizard.CreateProject(b, "Birch Street Bakery", "Detailed", "2027-03-15")
        Return b
    End Function

    <Fact>
    Public Sub WordDetailShowsFilledBookmarksAndTheCommentsView()
        Dim sHtml As String = NewBrowserWithProject().GetPage(WordDetail)
        Assert.Contains("<label for=""ID_0"">Bookmarks</label>", sHtml)
        ' The \s* lets any whitespace between the two cells match, so the check only depends on
        ' the cell order and contents.
        Assert.Matches("<td>TotalPrice</td>\s*<td>12500</td>", sHtml)
        ' In the rendered page the apostrophes around the onclick arguments appear as &#39;.
        Assert.Contains("onclick=""NewNote(&#39;Proposal/Detailed/ProposalLetter.xml.doc&#39;,&#39;doc&#39;)""", sHtml)
        Assert.Contains("document.all.item(""div_chk_1"").style.display=""block""", sHtml)
    End Sub

    <Fact>
    Public Sub WorkbookDetailShowsSheetsAndNames()
        Dim sHtml As String = NewBrowserWithProject().GetPage(ExcelDetail)
        Assert.Contains("<li>Prices</li>", sHtml)
        Assert.Matches("<td>TotalPrice</td>\s*<td>12500</td>", sHtml)
    End Sub

    ''' <summary>
    ''' Saving a view rewrites XSLTList.xml in the site copy. The Finally puts the original text
    ''' back, even when an assert fails, so later tests start from the same list.
    ''' </summary>
    <Fact>
    Public Sub SavedViewsAreTheOnesThatStartShown()
        Dim sList As String = Path.Combine(site.SiteDir, "XSLTList.xml")
        Dim sOriginal As String = File.ReadAllText(sList)
        Try
            Dim b As Browser = NewBrowserWithProject()
            Assert.Contains("document.all.item(""div_chk_1"").style.display=""none""", b.GetPage(ExcelDetail))
            ' A field value of Nothing drops ID_0 from the post, as an unticked box would be,
            ' while ID_1 is sent as ticked. A new browser with no session then has to show the
            ' saved choice: div_chk_0 hidden and div_chk_1 shown.
            b.ClickImage("imgSaveView", "ID_0", Nothing, "ID_1", "on")
            Dim sHtml As String = New Browser(site.BaseUrl).GetPage(ExcelDetail)
            Assert.Contains("document.all.item(""div_chk_0"").style.display=""none""", sHtml)
            Assert.Contains("document.all.item(""div_chk_1"").style.display=""block""", sHtml)
        Finally
            File.WriteAllText(sList, sOriginal)
        End Try
    End Sub

    <Fact>
    Public Sub DetailWithAnArgumentMissingSaysWhich()
        ' The File argument is left out, and the page must name that argument in its message.
        Dim sHtml As String = New Browser(site.BaseUrl).GetPage("Detail.aspx?Document=Price Sheet&Folder=Detailed&Type=xls")
        Assert.StartsWith("The page did not receive an argument for the document's URL.", sHtml)
    End Sub

    <Fact>
    Public Sub CommentIsAddedEditedAndDeleted()
        Dim b As Browser = NewBrowserWithProject()
        Dim sComment As String = "Comment.aspx?Document=Proposal/Detailed/ProposalLetter.xml.doc"
        ' The form is loaded with a GET first so that ClickImage posts back its hidden fields
        ' together with the typed text.
        b.GetPage(sComment & "&Action=add&Type=doc")
        Assert.Contains("window.close()", b.ClickImage("imgEnter", "txtAdd", "Check the price"))
        Dim sHtml As String = b.GetPage(WordDetail)
        Assert.Matches("<td>Dana Reyes</td>\s*<td>[^<]+</td>\s*<td>Check the price</td>", sHtml)
        ' The href in the page is HTML-encoded (&amp;), so it is decoded before being compared and
        ' requested.
        Dim sEdit As String = Net.WebUtility.HtmlDecode(Regex.Match(sHtml, "href=""(Comment.aspx[^""]*Action=edit[^""]*)""").Groups(1).Value)
        Assert.Equal(sComment & "&Action=edit&ID=2&Type=doc", sEdit)

        Assert.Matches(">\s*Check the price</textarea>", b.GetPage(sEdit))
        b.ClickImage("imgEnter", "txtAdd", "Check the final price")
        sHtml = b.GetPage(WordDetail)
        Assert.Contains("<td>Check the final price</td>", sHtml)
        Assert.DoesNotContain("<td>Check the price</td>", sHtml)

        ' An ID that is not a number and contains an apostrophe must not produce the error text.
        ' Deleting with that ID must also leave the existing comment in place.
        Assert.DoesNotContain("Unexpected error", b.GetPage(sComment & "&Action=edit&ID=it's&Type=doc"))
        b.GetPage(sComment & "&Action=delete&ID=it's&Type=doc")
        Assert.Contains("window.close()", b.Post("cmdDelete", "Yes"))
        Assert.Contains("<td>Check the final price</td>", b.GetPage(WordDetail))

        Assert.Contains("Delete this comment?", b.GetPage(sComment & "&Action=delete&ID=2&Type=doc"))
        b.Post("cmdDelete", "Yes")
        Assert.DoesNotContain("Check the final price", b.GetPage(WordDetail))
    End Sub

    <Fact>
    Public Sub ViewAsXmlShowsTheXmlRawOrTransformed()
        Dim b As Browser = NewBrowserWithProject()
        ' Without XSLFile the raw workbook XML is returned. With XSLFile the same file is
        ' transformed into the sheet list.
        Assert.Contains("<Worksheet ss:Name=""Prices"">", b.GetPage("ViewAsXML.aspx?XMLFile=Proposal/Detailed/PriceSheet.xml.xls"))
        Assert.Contains("<li>Prices</li>", b.GetPage("ViewAsXML.aspx?XMLFile=Proposal/Detailed/PriceSheet.xml.xls&XSLFile=XSLTforOffice/xlSheets.xslt"))
        Dim sHtml As String = b.GetPage("ViewAsXML.aspx?XMLFile=Proposal/Detailed/Missing.xml")
        Assert.Contains("Error attempting to display XML", sHtml)
        ' The error page must not reveal the folder path of the site copy.
        Assert.DoesNotContain(site.SiteDir, sHtml)
    End Sub

    <Fact>
    Public Sub OpenDocListsProjectsAndReturnsDocuments()
        Dim b As Browser = NewBrowserWithProject()
        Dim sProject As String = Path.Combine(site.SiteDir, "Proposal", "Detailed", "Project.xml")
        ' The document name in Project.xml is rewritten to contain an encoded ampersand, and the
        ' file is saved as UTF-16. The listing must show the name decoded as "Price & Terms".
        File.WriteAllText(sProject, File.ReadAllText(sProject).Replace(">Price Sheet<", ">Price &amp; Terms<"), Text.Encoding.Unicode)
        Dim listing As XElement = XElement.Parse(b.PostForm("OpenDoc.asmx/Listing", "Scenario", "Proposal"))
        Dim project As XElement = listing.Descendants().Single(Function(e) e.Name.LocalName = "Project" AndAlso CStr(e.Attribute("Name")) = "Detailed")
        Dim dCreated As Date = Directory.GetCreationTime(Path.Combine(site.SiteDir, "Proposal", "Detailed"))
        ' The project's Date attribute must fall within one minute either side of the folder's
        ' creation time.
        Assert.InRange(CDate(project.Attribute("Date").Value), dCreated.AddMinutes(-1), dCreated.AddMinutes(1))
        Assert.Contains("PriceSheet.xml.xls", project.Value)
        Assert.Contains("Price & Terms", project.Value)

        Assert.Contains("<ns0:StartDate", b.PostForm("OpenDoc.asmx/Document", "Folder", "Detailed", "Name", "ProposalLetter.xml.doc", "Scenario", "Proposal"))
        ' A Folder or Name that climbs out of the scenario must get a non-success status.
        ' Browser.Take turns that status into an HttpRequestException.
        Assert.Throws(Of Net.Http.HttpRequestException)(Function() b.PostForm("OpenDoc.asmx/Document", "Folder", "..", "Name", "../../etc/hostname", "Scenario", "Proposal"))
        Assert.Throws(Of Net.Http.HttpRequestException)(Function() b.PostForm("OpenDoc.asmx/Document", "Folder", "..", "Name", "Web.config", "Scenario", "Proposal"))
    End Sub
End Class
