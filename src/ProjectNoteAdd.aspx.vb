Imports System.IO
Imports System.Xml
Imports System.Text

Public Class ProjectNoteAdd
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

    Protected WithEvents txtAdd As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Holds the Folder query-string value. It is set again on every request in Page_Load, so both
    ''' click handlers have it. It names the project subfolder under the session's scenario folder.
    ''' </summary>
    Public qsFolder As String

    ''' <summary>
    ''' Typed dataset built in InitializeComponent. imgEnter_Click fills it from the project file
    ''' and then WriteDataSet saves it back.
    ''' </summary>
    Protected WithEvents dsProject As DocLibrary.ProjectFolder
    Protected WithEvents RequiredFieldValidator1 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents imgEnter As System.Web.UI.WebControls.ImageButton
    Protected WithEvents imgClose As System.Web.UI.WebControls.ImageButton

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        qsFolder = Request.QueryString("Folder")
    End Sub

    ''' <summary>
    ''' Overwrites sFile with the whole dataset as UTF-16 XML (FileMode.Create truncates an existing
    ''' file). Closing the writer also closes the underlying stream. The dataset is emptied
    ''' afterwards so no rows stay in memory.
    ''' </summary>
    Private Sub WriteDataSet(ByVal sFile As String)
        Dim fs As New FileStream(sFile, FileMode.Create)
        Dim tw As New XmlTextWriter(fs, Encoding.Unicode)

        dsProject.WriteXml(tw)
        tw.Close()

        dsProject.Clear()
    End Sub

    ''' <summary>
    ''' Returns True when sPath resolves to a location under sBase, comparing both fully resolved
    ''' paths without regard to case. The separator added to the base stops a sibling such as
    ''' "Scen2" from matching a base of "Scen".
    ''' </summary>
    Private Function IsInsideFolder(ByVal sBase As String, ByVal sPath As String) As Boolean
        Dim sFullBase As String = Path.GetFullPath(sBase)
        If Not sFullBase.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            sFullBase = sFullBase & Path.DirectorySeparatorChar
        End If
        Dim sFullPath As String = Path.GetFullPath(sPath)
        Return sFullPath.ToLower().StartsWith(sFullBase.ToLower())
    End Function

    ''' <summary>
    ''' Loads the project file, appends one note row and saves the whole file back. It then runs the
    ''' close handler so the opener refreshes and this window closes.
    ''' </summary>
    Private Sub imgEnter_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgEnter.Click
        Dim sScenarioFolder As String
        sScenarioFolder = AppDomain.CurrentDomain.BaseDirectory _
                          & Session("Scenario") & "/"

        Dim sProjectFile As String
        sProjectFile = sScenarioFolder _
                       & qsFolder & "/Project.xml"

        ' Both paths are resolved first, so a Folder value such as "..\Other" that climbs out of
        ' the scenario folder is rejected before any file is read or written.
        If Not IsInsideFolder(sScenarioFolder, sProjectFile) Then
            Throw New ArgumentException("Invalid folder.", "Folder")
        End If

        dsProject.ReadXml(sProjectFile)

        Dim drNewRow As DataRow

        drNewRow = dsProject.Note.NewNoteRow
        drNewRow("Text") = txtAdd.Text
        drNewRow("CreatedBy") = Session("UserName")
        ' Now() is the server's local time, not the browser's.
        drNewRow("NoteDate") = Now()

        dsProject.Note.AddNoteRow(drNewRow)
        dsProject.AcceptChanges()

        WriteDataSet(sProjectFile)
        imgClose_Click(sender, e)
    End Sub

    Private Sub imgClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgClose.Click
        ' The folder is URL-encoded so it stays one query value. The two scripts use different
        ' keys because a second registration under the same key is ignored.
        Me.Page.RegisterStartupScript("enter", "<script>window.opener.location.href='Summary.aspx?Folder=" & Server.UrlEncode(qsFolder) & "';</script>")
        Me.Page.RegisterStartupScript("close", "<script>window.close();</script>")

    End Sub
End Class
