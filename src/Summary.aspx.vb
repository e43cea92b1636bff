Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.IO
Imports System.Text
Imports System.Xml

Public Class Summary
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' sPageTitle holds the plural of the session's ScenarioType, built in Page_Load and passed to
    ''' the all-projects control. sFolder is set only by DeleteProject, when the delete confirmation
    ''' panel is shown.
    ''' </summary>
    Public sPageTitle, sFolder As String

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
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

    Protected WithEvents plhMain As System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents dsProject As ProjectFolder

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Protected WithEvents pnlDelete As System.Web.UI.WebControls.Panel
    Protected WithEvents cmdDelete As System.Web.UI.WebControls.Button
    Protected WithEvents cmdCancel As System.Web.UI.WebControls.Button
    Protected WithEvents Div2 As System.Web.UI.HtmlControls.HtmlGenericControl

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Put user code to initialize the page here
        sPageTitle = Session("ScenarioType")
        ' Pluralizing works like this: "Company" becomes "Companies", "Project" becomes
        ' "Projects", and a title that already ends in "s" is left as it is.
        If Right(sPageTitle, 1) = "y" Then
            sPageTitle = Left(sPageTitle, Len(sPageTitle) - 1) & "ies"
        ElseIf Right(sPageTitle, 1) <> "s" Then
            sPageTitle = sPageTitle & "s"
        End If

        ' The query string picks the mode. Folder plus Delete, Remove or Status changes a project.
        ' Folder alone shows one project. No Folder shows the summary of all projects.
        Dim myFolder As String = Request.QueryString("Folder")

        If myFolder <> "" And Request.QueryString("Delete") = "Remove" Then
            ' With Prompt=False and no Project.xml in the folder, the folder is deleted at once
            ' through cmdDelete_Click, and the confirmation panel is never shown.
            If Request.QueryString("Prompt") = "False" And Not File.Exists(System.AppDomain.CurrentDomain.BaseDirectory & Session("Scenario") & "/" & myFolder & "/Project.xml") Then
                'User clicked the delete link of a folder in error (no Project.xml) in the projects menu. Don't show Prompt screen here
                cmdDelete_Click(sender, e)
            Else
                'User clicked the DELETE link from the Two PROJECT page.
                If Not IsPostBack Then
                    ' On the first request the confirmation panel is shown. On its postback the
                    ' panel is hidden here, and the Yes or No button handler runs after Load
                    ' finishes.
                    DeleteProject(myFolder)
                Else
                    pnlDelete.Visible = False
                End If
            End If
        ElseIf myFolder <> "" And Request.QueryString("Remove") = "Note" Then
            ' RemoveNote, RemoveTask and ToggleStatus each redirect back to
            ' Summary.aspx?Folder=..., so nothing is rendered from this request.
            RemoveNote(Request.QueryString("ID"), myFolder)
        ElseIf myFolder <> "" And Request.QueryString("Remove") = "Task" Then
            RemoveTask(Request.QueryString("ID"), myFolder)
        ElseIf myFolder <> "" And Request.QueryString("Status") <> "" Then
            ' VB converts the query-string values implicitly: ID to Integer and Status to Boolean
            ' ("True" or "False"). Any other text throws here, before the handler's Try block.
            ToggleStatus(Request.QueryString("ID"), Request.QueryString("Status"), myFolder)
        Else 'display here
            ' The pane flags live in the session, so a pane chosen once stays on for later
            ' requests until a link sets its flag again.
            If Not IsNothing(Request.QueryString("Summary")) Then
                Session("ShowSummary") = Request.QueryString("Summary")
            End If

            If Not IsNothing(Request.QueryString("Docs")) Then
                Session("ShowDocs") = Request.QueryString("Docs")
            End If

            If Not IsNothing(Request.QueryString("Notes")) Then
                Session("ShowNotes") = Request.QueryString("Notes")
            End If

            If Not IsNothing(Request.QueryString("Tasks")) Then
                Session("ShowTasks") = Request.QueryString("Tasks")
            End If

            If myFolder = "" Then 'show all projects
                ProcessProjects()
            Else 'show one project
                ProcessOneProject(myFolder)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Path.GetFullPath resolves "." and ".." segments, and the prefix test ignores case. Example:
    ''' with base "C:\app\Scn\", the folder "..\Other" resolves to "C:\app\Other", which fails the
    ''' prefix test, so the result is False. The strict length test rejects the scenario folder
    ''' itself, for example an empty folder or ".".
    ''' </summary>
    Private Function IsProjectFolder(ByVal sFolder As String) As Boolean
        'A project folder has to lie below the folder of the current scenario
        Dim sBase As String = Path.GetFullPath(System.AppDomain.CurrentDomain.BaseDirectory & Session("Scenario") & "/")
        ' The trailing separator stops a sibling such as "Scn2" from passing the prefix test
        ' against "Scn".
        If Not sBase.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            sBase = sBase & Path.DirectorySeparatorChar
        End If
        Dim sFull As String = Path.GetFullPath(sBase & sFolder)
        Return sFull.Length > sBase.Length AndAlso String.Compare(sFull, 0, sBase, 0, sBase.Length, True) = 0
    End Function

    ''' <summary>
    ''' FileMode.Create truncates any existing Project.xml, and the file is written as UTF-16
    ''' (Encoding.Unicode). Clearing the dataset afterwards leaves it empty for the next ReadXml.
    ''' </summary>
    Private Sub WriteDataSet(ByVal sFile As String)
        'Open the stream and write it to the Project xml file
        Dim fs As FileStream = New FileStream(sFile, FileMode.Create)
        Dim w As XmlTextWriter = New XmlTextWriter(fs, System.Text.Encoding.Unicode)
        dsProject.WriteXml(w)
        w.Close()
        dsProject.Clear()
    End Sub

    ''' <summary>
    ''' Sets or clears a task's completion fields and saves the project file. Exit Sub inside Try
    ''' still runs Finally, so every path, including a rejected folder or an exception, ends with
    ''' the redirect.
    ''' </summary>
    Private Sub ToggleStatus(ByVal nTaskID As Integer, ByVal bStatus As Boolean, ByVal sFolder As String)
        Try
            If Not IsProjectFolder(sFolder) Then Exit Sub
            Dim sProjectFile As String = System.AppDomain.CurrentDomain.BaseDirectory & Session("Scenario") & "/" & sFolder & "/Project.xml"
            dsProject.ReadXml(sProjectFile)
            ' Select returns an empty array when no TaskID matches, and then myTaskRow(0) throws.
            Dim myTaskRow() As DataRow = dsProject.Task.Select("TaskID = " & nTaskID)
            myTaskRow(0).Item("Completed") = bStatus
            If bStatus Then
                myTaskRow(0).Item("CompletedDate") = Now
                myTaskRow(0).Item("CompletedBy") = Session.Item("UserName")
            Else
                myTaskRow(0).Item("CompletedDate") = DBNull.Value
                ' Unchecking a task resets its completion date to DBNull and its completer to an
                ' empty string.
                myTaskRow(0).Item("CompletedBy") = ""
            End If

            ' AcceptChanges commits the edits before WriteXml. For a deleted row it removes the
            ' row from the table, so the row is left out of the written file.
            dsProject.AcceptChanges()
            WriteDataSet(sProjectFile)
        Finally
            ' Passing False means the response is not ended, so the rest of the page lifecycle
            ' still runs after the redirect is set.
            Response.Redirect("Summary.aspx?Folder=" & sFolder, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same read, find, change and write sequence as ToggleStatus, but it deletes the matching Task
    ''' row.
    ''' </summary>
    Private Sub RemoveTask(ByVal nTaskID As Integer, ByVal sFolder As String)
        Try
            If Not IsProjectFolder(sFolder) Then Exit Sub
            Dim sProjectFile As String = System.AppDomain.CurrentDomain.BaseDirectory & Session("Scenario") & "/" & sFolder & "/Project.xml"
            dsProject.ReadXml(sProjectFile)
            Dim myTaskRow() As DataRow = dsProject.Task.Select("TaskID = " & nTaskID)
            myTaskRow(0).Delete()
            dsProject.AcceptChanges()
            WriteDataSet(sProjectFile)
        Finally
            Response.Redirect("Summary.aspx?Folder=" & sFolder, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence for Note rows, matched on NoteID.
    ''' </summary>
    Private Sub RemoveNote(ByVal nNoteID As Integer, ByVal sFolder As String)
        Try
            If Not IsProjectFolder(sFolder) Then Exit Sub
            Dim sProjectFile As String = System.AppDomain.CurrentDomain.BaseDirectory & Session("Scenario") & "/" & sFolder & "/Project.xml"
            dsProject.ReadXml(sProjectFile)
            Dim myNoteRow() As DataRow = dsProject.Note.Select("NoteID = " & nNoteID)
            myNoteRow(0).Delete()
            dsProject.AcceptChanges()
            WriteDataSet(sProjectFile)
        Finally
            Response.Redirect("Summary.aspx?Folder=" & sFolder, False)
        End Try
    End Sub

    ''' <summary>
    ''' Only shows the panel. cmdDelete_Click later reads the folder from the query string again,
    ''' not from sFolder.
    ''' </summary>
    Private Sub DeleteProject(ByVal qsFolder As String)
        'Instructs the user if they really want to remove a Project. 
        'If 'Yes' is clicked, cmdDelete_Click() will be run.
        sFolder = qsFolder
        pnlDelete.Visible = True
    End Sub

    ''' <summary>
    ''' Reads one project's Project.xml, adds up the size on disk of its documents, and adds the
    ''' header control and each requested pane to plhMain.
    ''' </summary>
    Private Sub ProcessOneProject(ByVal sFolder As String)
        If Not IsProjectFolder(sFolder) Then Exit Sub
        Dim nTotSize As Double
        Dim sProjectFolder As String = System.AppDomain.CurrentDomain.BaseDirectory & Session("Scenario") & "/" & sFolder

        dsProject.ReadXml(sProjectFolder & "/Project.xml")

        'Loop through all the Documents for the Project
        Dim workRow As DataRow
        Dim docFile As FileInfo
        Dim nCountDocuments As Integer
        ' Each Document row names a file relative to the project folder. FileInfo.Length throws if
        ' that file is missing.
        For Each workRow In dsProject.Document.Rows
            nCountDocuments += 1
            docFile = New FileInfo(sProjectFolder & "\" & workRow("file"))
            nTotSize += docFile.Length
        Next

        'Process Project Summary
        Dim mySummaryProject As SummaryProject
        mySummaryProject = LoadControl("SummaryProject.ascx")  'load the smaller user control linking to the Project
        mySummaryProject.sFolder = sFolder
        mySummaryProject.nCountDocuments = nCountDocuments
        mySummaryProject.nCountNotes = dsProject.Note.Rows.Count
        mySummaryProject.nCountTasks = dsProject.Task.Rows.Count
        ' The code expects at least one Project row. Row 0 supplies the creator and date.
        mySummaryProject.sCreator = dsProject.Project(0)("createdby")
        mySummaryProject.sDate = CDate(dsProject.Project(0)("date")).ToString
        ' Sizes use decimal units. Example: 2,500,000 bytes gives "2.5 mb", 750,000 gives "750.0
        ' kb", and 1,234,567 gives "1.2 mb".
        If nTotSize > 1000000 Then
            mySummaryProject.sSize = Format(nTotSize / 1000000, "##,##0.0") & " mb"
        Else
            mySummaryProject.sSize = Format(nTotSize / 1000, "##,##0.0") & " kb"
        End If
        plhMain.Controls.Add(mySummaryProject)

        'Process links to Cross-Document Summary, Documents, Notes and Tasks
        If CType(Session("ShowSummary"), Boolean) = True Then
            Dim mySummaryProjectCross As SummaryProjectCross
            mySummaryProjectCross = LoadControl("SummaryProjectCross.ascx")  'load the smaller user control linking to Cross-Document Summary page
            mySummaryProjectCross.sFolder = sFolder
            ' Every pane gets the same dsProject instance that was loaded above.
            mySummaryProjectCross.dsToPass = dsProject
            mySummaryProjectCross.sDocPathRelative = Session("Scenario") & "/" & sFolder & "/"
            plhMain.Controls.Add(mySummaryProjectCross)
        End If

        If CType(Session("ShowDocs"), Boolean) = True Then
            Dim mySummaryProjectDocs As SummaryProjectDocuments
            mySummaryProjectDocs = LoadControl("SummaryProjectDocuments.ascx")  'load the smaller user control linking to Documents page
            mySummaryProjectDocs.sFolder = sFolder
            mySummaryProjectDocs.dsToPass = dsProject
            mySummaryProjectDocs.sDocPathRelative = Session("Scenario") & "/" & sFolder & "/"
            plhMain.Controls.Add(mySummaryProjectDocs)
        End If

        If CType(Session("ShowNotes"), Boolean) = True Then
            Dim mySummaryProjectNotes As SummaryProjectNotes
            mySummaryProjectNotes = LoadControl("SummaryProjectNotes.ascx")  'load the smaller user control linking to Notes page
            mySummaryProjectNotes.sFolder = sFolder
            mySummaryProjectNotes.dsToPass = dsProject
            plhMain.Controls.Add(mySummaryProjectNotes)
        End If

        If CType(Session("ShowTasks"), Boolean) = True Then
            Dim mySummaryProjectTasks As SummaryProjectTasks
            mySummaryProjectTasks = LoadControl("SummaryProjectTasks.ascx")  'load the smaller user control linking to Tasks page
            mySummaryProjectTasks.sFolder = sFolder
            mySummaryProjectTasks.dsToPass = dsProject
            plhMain.Controls.Add(mySummaryProjectTasks)
        End If

    End Sub

    ''' <summary>
    ''' Every subdirectory of the scenario folder is counted as a project and must hold a
    ''' Project.xml, or ReadXml throws.
    ''' </summary>
    Private Sub ProcessProjects()
        'Opens up each Project, and extracts the information to 
        'show in the Summary of All Projects page
        Dim mySummary As Summary1
        Dim workDir As DirectoryInfo
        Dim tDir As DirectoryInfo
        Dim tFile As FileInfo
        Dim nTotSize As Double
        Dim sCurrScenario As String
        Dim nCountProjects, nCountDocuments As Integer
        Dim sLastProject, sLastCreator As String
        Dim dLastProject As Date

        sCurrScenario = Session("Scenario")
        tDir = New DirectoryInfo(System.AppDomain.CurrentDomain.BaseDirectory & sCurrScenario & "/")
        Dim sRetToFolder As String
        Dim workRow As DataRow
        Dim workDirs() As DirectoryInfo = tDir.GetDirectories
        Dim d As Integer
        For d = 0 To workDirs.Length - 1
            workDir = workDirs(d)
            nCountProjects = nCountProjects + 1

            'Load the Project data set
            dsProject.ReadXml(workDir.FullName & "\Project.xml")
            ' dLastProject starts at Date.MinValue, so the first project always sets it. On equal
            ' dates the project met earlier keeps the slot.
            If CDate(dsProject.Project(0)("date")) > dLastProject Then
                sLastProject = dsProject.Project(0)("name")
                sLastCreator = dsProject.Project(0)("createdby")
                dLastProject = dsProject.Project(0)("date")
                sRetToFolder = dsProject.Project(0)("scenario")
            End If

            For Each workRow In dsProject.Document.Rows
                nCountDocuments = nCountDocuments + 1
                tFile = New FileInfo(workDir.FullName & "\" & workRow("file"))
                nTotSize = nTotSize + tFile.Length
            Next
            'Clear the dataset out, to prepare it for the next round
            dsProject.Clear()

        Next
        mySummary = LoadControl("Summary.ascx")  'load the smaller user control linking to the Project
        'pass data to Projects summary user control
        mySummary.sPageTitle = sPageTitle
        mySummary.nCountProjects = nCountProjects
        mySummary.nCountDocuments = nCountDocuments
        If nTotSize > 1000000 Then
            mySummary.sSize = Format((nTotSize / 1000000), "##,##0.0") & " mb"
        Else
            mySummary.sSize = Format((nTotSize / 1000), "##,##0.0") & " kb"
        End If
        ' With no project folders the latest-project fields show "n/a" instead of empty values.
        If nCountProjects > 0 Then
            ' sFolder gets the project's name attribute, not its directory name.
            mySummary.sFolder = sLastProject
            mySummary.sCreator = sLastCreator
            mySummary.sDate = dLastProject.ToString
        Else
            mySummary.sFolder = "n/a"
            mySummary.sCreator = "n/a"
            mySummary.sDate = "n/a"
        End If
        plhMain.Controls.Add(mySummary)

    End Sub

    ''' <summary>
    ''' Called by the Yes button and also directly from Page_Load. The folder is deleted only when
    ''' it passes IsProjectFolder and exists, and Delete(True) removes it with all its contents.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDelete.Click

        'Here we know that "Yes" was selected in the DeleteProject() procedure.
        If Request.QueryString("Delete") = "Remove" Then
            Dim myFolder As String = Request.QueryString("Folder")
            Dim myDir As String = System.AppDomain.CurrentDomain.BaseDirectory & Session("Scenario") & "/" & myFolder
            If IsProjectFolder(myFolder) Then
                Dim fInfo As New DirectoryInfo(myDir)
                If fInfo.Exists Then
                    fInfo.Delete(True)
                End If
            End If
            ' The script is registered whether or not a folder was deleted. It reloads the parent
            ' frame so its project list shows the change.
            Page.RegisterStartupScript("clientScript", "<script language=JavaScript>parent.location = parent.location;</script>")
        End If
    End Sub

    ''' <summary>
    ''' Returns to the single-project view. This redirect ends the response.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim myFolder As String = Request.QueryString("Folder")
        Response.Redirect("Summary.aspx?Folder=" & myFolder)
    End Sub

    ''' <summary>
    ''' Writes each table name with its column names straight into the response, as a listing of the
    ''' dataset's structure.
    ''' </summary>
    Private Sub PrintDataSet(ByVal dst As DataSet)
        'Loop through each Table in the DataSet
        Dim tbl As DataTable
        Dim col As DataColumn
        For Each tbl In dst.Tables
            Response.Write("<u>" & tbl.TableName & "</u><li>")
            For Each col In tbl.Columns
                Response.Write(" -  " & col.ColumnName)
            Next
            Response.Write("<p></p>")
        Next
    End Sub

    ''' <summary>
    ''' Produces the same totals as ProcessProjects, but loads each Project.xml into an XmlDocument
    ''' and reads the root element's attributes directly instead of going through dsProject.
    ''' </summary>
    Private Sub ProcessProjectsWithXmlDocument()
        'Opens up each Project, and extracts the information to 
        'show in the Summary of All Projects page
        Dim mySummary As Summary1
        Dim workDir As DirectoryInfo
        Dim tDir As DirectoryInfo
        Dim tFile As FileInfo
        Dim nTotSize As Double
        Dim sCurrScenario As String
        Dim nCountProjects, nCountDocuments As Integer
        Dim sLastProject, sLastCreator As String
        Dim dLastProject As Date

        sCurrScenario = Session("Scenario")
        tDir = New DirectoryInfo(System.AppDomain.CurrentDomain.BaseDirectory & sCurrScenario & "/")
        Dim xmlDoc As XmlDocument
        Dim xmlListEl As XmlNodeList
        Dim xmlEl As XmlNode
        Dim xmlRoot As XmlElement
        Dim sRetToFolder As String
        Dim workDirs() As DirectoryInfo = tDir.GetDirectories
        Dim d As Integer
        For d = 0 To workDirs.Length - 1
            workDir = workDirs(d)
            nCountProjects = nCountProjects + 1
            'find documents in each Project
            xmlDoc = New XmlDocument
            ' Setting XmlResolver to Nothing means Load does not fetch external resources such as
            ' DTDs.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(workDir.FullName & "\Project.xml")
            xmlRoot = xmlDoc.DocumentElement
            ' The root element must carry date, name, createdby and scenario attributes. If one is
            ' missing, SelectSingleNode returns Nothing and .Value throws.
            If CDate(xmlRoot.SelectSingleNode("@date").Value) > dLastProject Then
                sLastProject = xmlRoot.SelectSingleNode("@name").Value
                sLastCreator = xmlRoot.SelectSingleNode("@createdby").Value
                dLastProject = CDate(xmlRoot.SelectSingleNode("@date").Value)
                sRetToFolder = xmlRoot.SelectSingleNode("@scenario").Value
            End If
            xmlRoot = Nothing
            ' "//Document" matches Document elements at any depth, so the count added equals the
            ' number of matches in this file.
            xmlListEl = xmlDoc.SelectNodes("//Document")
            nCountDocuments = nCountDocuments + xmlListEl.Count
            For Each xmlEl In xmlListEl
                tFile = New FileInfo(workDir.FullName & "\" & xmlEl.SelectSingleNode("@file").Value)
                nTotSize = nTotSize + tFile.Length
            Next
        Next
        mySummary = LoadControl("Summary.ascx")  'load the smaller user control linking to the Project
        'pass data to Projects summary user control
        mySummary.sPageTitle = sPageTitle
        mySummary.nCountProjects = nCountProjects
        mySummary.nCountDocuments = nCountDocuments
        If nTotSize > 1000000 Then
            mySummary.sSize = Format((nTotSize / 1000000), "##,##0.0") & " mb"
        Else
            mySummary.sSize = Format((nTotSize / 1000), "##,##0.0") & " kb"
        End If
        If nCountProjects > 0 Then
            mySummary.sFolder = sLastProject
            mySummary.sCreator = sLastCreator
            mySummary.sDate = dLastProject.ToString
        Else
            mySummary.sFolder = "n/a"
            mySummary.sCreator = "n/a"
            mySummary.sDate = "n/a"
        End If
        plhMain.Controls.Add(mySummary)

    End Sub

End Class
