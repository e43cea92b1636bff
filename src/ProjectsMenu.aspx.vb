Imports System.IO
Imports System.Data.OleDb

Public Class ProjectsMenu
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.dsProject = New DocLibrary.ProjectFolder
        CType(Me.dsProject, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'dsProject
        '
        Me.dsProject.DataSetName = "ProjectFolder"
        Me.dsProject.Locale = New System.Globalization.CultureInfo("en-US")
        Me.dsProject.Namespace = "http://localhost/doclibrary/ProjectFolder.xsd"
        CType(Me.dsProject, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Protected WithEvents plh1 As System.Web.UI.WebControls.PlaceHolder
    ''' <summary>
    ''' Plural form of the session's ScenarioType, built in Page_Load. It is public, so the .aspx
    ''' markup can read it.
    ''' </summary>
    Public sScenarioString As String

    Protected WithEvents dsProject As DocLibrary.ProjectFolder
    Protected WithEvents cmdAdd As System.Web.UI.WebControls.Button

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Clicking the Add button runs the client-side OpenCreate() script in the browser.
        cmdAdd.Attributes.Add("onclick", "OpenCreate()")

        'The scenario we are currently in
        sScenarioString = Session("ScenarioType")

        'Do the ies and s manipulations.
        If Microsoft.VisualBasic.Right(sScenarioString, 1) = "y" Then
            ' The check on the last character is case-sensitive: "Category" becomes "Categories",
            ' "Project" becomes "Projects", and "News", which already ends in "s", is left as it
            ' is.
            sScenarioString = Microsoft.VisualBasic.Left(sScenarioString, Len(sScenarioString) - 1) + "ies"
        ElseIf Not (Microsoft.VisualBasic.Right(sScenarioString, 1) = "s") Then
            sScenarioString = sScenarioString & "s"
        End If

        Call ProcessProjects()
    End Sub

    ''' <summary>
    ''' Builds the page listing by walking each subfolder of the scenario folder in order. Each
    ''' folder that has a Project.xml is read into the shared dsProject. It then adds one Project
    ''' control and one ProjectDocument control per Document row to plh1.
    ''' </summary>
    Private Sub ProcessProjects()
        Dim sScenario As String
        sScenario = Session("Scenario")
        Dim diScenario As System.IO.DirectoryInfo
        diScenario = New System.IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory _
                                              & sScenario & "/")

        Dim OneFolder As System.IO.DirectoryInfo
        Dim fiProjectFile As System.IO.FileInfo
        Dim sFolder As String

        For Each OneFolder In diScenario.GetDirectories

            sFolder = OneFolder.Name
            ' The file name is fixed, so only folders that contain a Project.xml count as
            ' projects.
            fiProjectFile = New System.IO.FileInfo(OneFolder.FullName & "\Project.xml")

            If fiProjectFile.Exists Then
                Dim sProjectName, sProjectScenario As String

                dsProject.ReadXml(OneFolder.FullName & "\Project.xml")

                'Find the name of the project.
                sProjectName = dsProject.Project(0).Item("name")
                ' Only the first Project row is used. Its scenario value, not the session folder,
                ' starts the File path of every document link.
                sProjectScenario = dsProject.Project(0).Item("scenario")

                Dim pjtProject As Project
                pjtProject = Page.LoadControl("Project.ascx")
                pjtProject.a = sProjectName
                pjtProject.Link = sFolder
                plh1.Controls.Add(pjtProject)

                '======================== Process the documents in the project ===========================
                Dim drow As DataRow
                Dim uctlProjectDocument As ProjectDocument
                For Each drow In dsProject.Document.Rows
                    uctlProjectDocument = Page.LoadControl("ProjectDocument.ascx")
                    uctlProjectDocument.Document = drow("name")
                    ' For example, scenario "Legal", folder "Case1", document "Brief" and file
                    ' "brief.doc" give
                    ' Detail.aspx?Document=Brief&Folder=Case1&File=Legal/Case1/brief.doc&Type=,
                    ' followed by the row's type.
                    uctlProjectDocument.Link = "Detail.aspx?Document=" & drow("name") & "&Folder=" & sFolder & "&File=" & sProjectScenario & "/" & sFolder & "/" & drow("file") & "&Type=" & drow("type")
                    plh1.Controls.Add(uctlProjectDocument)
                Next

                ' Clearing here stops ReadXml from merging this project's rows into the next one.
                ' Without it, documents would repeat and Project(0) would keep naming the first
                ' project.
                dsProject.Clear()
            Else
                ' A subfolder without Project.xml gets a link to Summary.aspx with Delete=Remove
                ' and Prompt=False for that folder. This text goes straight to the response, not
                ' into plh1.
                Response.Write("FOLDER IN ERROR")
                Response.Write("<p></p>")
                Response.Write("Click to Delete")
                Response.Write("<p></p>")
                Response.Write("<a href='Summary.aspx?Folder=" & sFolder & "&Delete=Remove&Prompt=False'>" & sFolder & "</a>")
                Response.Write("<p></p>")
            End If
        Next
    End Sub

End Class
