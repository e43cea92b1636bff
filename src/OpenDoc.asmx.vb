Imports System.Web.Services
Imports System.ComponentModel
Imports System.Data
Imports System.Xml
Imports System.IO

<WebService(Namespace:="http://localhost/doclibrary/")> _
Public Class OpenDoc
    Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents dsProject As ProjectFolder
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.dsProject = New ProjectFolder
        CType(Me.dsProject, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'dsProject
        '
        Me.dsProject.DataSetName = "ProjectFolder"
        Me.dsProject.Locale = New System.Globalization.CultureInfo("en-US")
        Me.dsProject.Namespace = "http://localhost/doclibrary/ProjectFolder.xsd"
        CType(Me.dsProject, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    'Clean up any resources being used.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    <WebMethod()> _
    Public Function Listing(ByVal Scenario As String) As XmlDocument

        Dim DirInfoRoot As DirectoryInfo
        Dim DirProject As DirectoryInfo

        ' Scenario becomes a folder name; a value such as ..\other is rejected by ResolveInBase.
        DirInfoRoot = New DirectoryInfo(ResolveInBase(System.AppDomain.CurrentDomain.BaseDirectory + Scenario + "/"))

        Dim xdRet As XmlDocument
        xdRet = New XmlDocument

        Dim xeProject As XmlElement
        Dim xeDocument As XmlElement
        Dim xeInner As XmlElement

        xeProject = xdRet.CreateElement("Documents")

        xeProject.SetAttribute("Scenario", Scenario)
        xdRet.AppendChild(xeProject)

        ' Each subfolder must contain Project.xml; one missing or unreadable file makes ReadXml
        ' throw and ends the whole listing.
        For Each DirProject In DirInfoRoot.GetDirectories

            ' ReadXml adds rows to whatever dsProject already holds, which is why it is cleared
            ' after each folder.
            dsProject.ReadXml(DirProject.FullName & "\Project.xml")

            xeProject = xdRet.CreateElement("Project")
            ' Only the first Project row of each folder is used.
            xeProject.SetAttribute("Name", dsProject.Project(0)("name"))
            xeProject.SetAttribute("CreatedBy", dsProject.Project(0)("createdby"))
            xeProject.SetAttribute("Date", dsProject.Project(0)("date"))
            xeProject.SetAttribute("Scenario", dsProject.Project(0)("scenario"))
            xdRet.DocumentElement.AppendChild(xeProject)

            Dim rowDocument As DataRow

            For Each rowDocument In dsProject.Document.Rows

                xeDocument = xdRet.CreateElement("Document")
                xeProject.AppendChild(xeDocument)

                xeInner = xdRet.CreateElement("Name")
                xeInner.InnerText = rowDocument("name")
                xeDocument.AppendChild(xeInner)

                xeInner = xdRet.CreateElement("File")
                xeInner.InnerText = rowDocument("file")
                xeDocument.AppendChild(xeInner)

                xeInner = xdRet.CreateElement("Type")
                xeInner.InnerText = rowDocument("type")
                xeDocument.AppendChild(xeInner)

            Next

            dsProject.Clear()

        Next

        Return xdRet

    End Function

    <WebMethod()> _
    Public Function Document(ByVal Folder As String, ByVal Name As String, ByVal Scenario As String) As XmlNode

        Dim path As String

        ' Folder and Name are joined first, and the whole combined path is checked against the
        ' scenario folder, which itself must lie below the application folder.
        path = ResolveInBase(System.AppDomain.CurrentDomain.BaseDirectory + Scenario + "/" + Folder + "/" + Name, _
                             ResolveInBase(System.AppDomain.CurrentDomain.BaseDirectory + Scenario + "/"))

        Dim xdRet As XmlDocument
        xdRet = New XmlDocument

        With xdRet
            ' Whitespace is kept so the Office XML text comes back unchanged; with no resolver,
            ' external DTDs and entities are not fetched.
            .PreserveWhitespace = True
            .XmlResolver = Nothing
            .Load(path)
        End With

        ' The root element is returned rather than the XmlDocument itself.
        Return xdRet.DocumentElement

    End Function

    ''' <summary>
    ''' Expands target to a full path and throws unless it lies below inFolder (by default the
    ''' application folder), comparing without regard to case. The separator appended to baseDir
    ''' keeps a sibling such as C:\app2 from matching C:\app.
    ''' </summary>
    Private Function ResolveInBase(ByVal target As String, Optional ByVal inFolder As String = Nothing) As String

        Dim baseDir As String = System.IO.Path.GetFullPath(If(inFolder, System.AppDomain.CurrentDomain.BaseDirectory))
        If Not baseDir.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
            baseDir = baseDir & System.IO.Path.DirectorySeparatorChar
        End If

        Dim fullPath As String = System.IO.Path.GetFullPath(target)
        If Not fullPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) OrElse fullPath.Length = baseDir.Length Then
            Throw New UnauthorizedAccessException("The requested path is outside its folder.")
        End If

        Return fullPath

    End Function

    ''' <summary>
    ''' Registers each xmlns:prefix declared on the root element. A default xmlns="..." has an empty
    ''' Prefix and is not added.
    ''' </summary>
    Private Function GetNameSpaceManager(ByVal xdd As XmlDocument) As XmlNamespaceManager

        Dim xnmsRet As XmlNamespaceManager
        Dim xattr As XmlAttribute

        xnmsRet = New XmlNamespaceManager(xdd.NameTable)

        For Each xattr In xdd.DocumentElement.Attributes

            If xattr.Prefix = "xmlns" Then
                xnmsRet.AddNamespace(xattr.LocalName, _
                 xattr.Value)
            End If

        Next

        Return xnmsRet

    End Function

End Class
