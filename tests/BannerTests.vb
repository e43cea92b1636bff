Imports System.Xml.Linq

''' <summary>
''' Every class in the "Site" collection shares one SiteFixture server, and xUnit does not run them
''' in parallel with each other.
''' </summary>
<Collection("Site")>
Public Class BannerTests
    Private ReadOnly site As SiteFixture

    Public Sub New(ByVal fixture As SiteFixture)
        site = fixture
    End Sub

    <Fact>
    Public Sub NewSessionBannerShowsCompanyAndApplicationName()
        ' The expected values are read from the qryCompany element of OfficeML.xml, which the
        ' OleDb data adapter reads as its database. The test therefore follows whatever that file
        ' holds.
        Dim company As XElement = XDocument.Load(Path.Combine(site.SiteDir, "OfficeML.xml")).Root.Element("qryCompany")
        Dim sHtml As String = New Browser(site.BaseUrl).GetPage("Banner.aspx")
        Assert.Contains(company.Element("Company").Value, sHtml)
        Assert.Contains(company.Element("ApplicationName").Value, sHtml)
        Assert.Contains("src=""" & company.Element("Logo").Value & """", sHtml)
    End Sub

    <Fact>
    Public Sub StartPageIsTheFrameset()
        ' An empty path requests the site root, so the site's default page must be the frameset
        ' that loads these three frames.
        Dim sHtml As String = New Browser(site.BaseUrl).GetPage("")
        Assert.Contains("src=""Banner.aspx""", sHtml)
        Assert.Contains("src=""ProjectsMenu.aspx""", sHtml)
        Assert.Contains("src=""Summary.aspx""", sHtml)
    End Sub
End Class
