' Turns a set of XML templates into a finished project folder, and writes the session's input data
' to disk. The user enters a project name and clicks Enter; cmdEnter_Click then saves a copy of
' the session DataSet "dstInput" and calls ProcessDocuments. ProcessDocuments creates a folder
' under the scenario directory and loads each selected template. WordMLTransform or
' ExcelMLTransform fills it from the Company, Customer and DataItems tables, and the result is
' saved into the new folder. Document, note, task and project rows build up in dsProject until
' WriteDataSet writes them to Project.xml and then empties dsProject, so that call must come last.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

''' <summary>
''' All input comes from Session: the "dstInput" DataSet, the Scenario and ScenarioType strings, and
''' the user and company fields. Nothing is kept between requests except the posted form values.
''' </summary>
Public Class Create
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' The entered text becomes both the project folder name and the Project row's name.
    ''' </summary>
    Protected WithEvents txtName As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents cmdClose As System.Web.UI.WebControls.Button
    Protected WithEvents cmdAdd As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Typed DataSet created in InitializeComponent; it only gathers rows for the Project.xml
    ''' written at the end of ProcessDocuments.
    ''' </summary>
    Protected WithEvents dsProject As DocLibrary.ProjectFolder
    Protected WithEvents dgdDocuments As System.Web.UI.WebControls.DataGrid

    ''' <summary>
    ''' Set in ProcessDocuments to the scenario folder plus the folder names taken from the created
    ''' directory.
    ''' </summary>
    Public sDocPathRelative As String
    Public sDocPath As String
    ''' <summary>
    ''' Copied from Session("ScenarioType") on every load, postbacks included.
    ''' </summary>
    Public sScenarioString As String
    Protected WithEvents lblPageTitle As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents cmdEnter As System.Web.UI.WebControls.Button
    Protected WithEvents lblBanner As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblName As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblBanner2 As System.Web.UI.HtmlControls.HtmlGenericControl
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.dsProject = New DocLibrary.ProjectFolder()
        CType(Me.dsProject, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'dsProject
        '
        Me.dsProject.DataSetName = "ProjectFolder"
        Me.dsProject.Locale = New System.Globalization.CultureInfo("en-US")
        Me.dsProject.Namespace = "http://localhost/doclibrary/ProjectFolder.xsd"
        CType(Me.dsProject, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    ''' <summary>
    ''' InitializeComponent runs during Init, so dsProject exists before Page_Load and any click
    ''' handler uses it.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        cmdClose.Attributes.Add("onclick", "CloseMe()")
        ' These attributes add client-side handlers to the two buttons; the server-side Click
        ' handlers are wired separately through Handles.
        cmdEnter.Attributes.Add("onclick", "RefreshCaller()")
        sScenarioString = Session("ScenarioType")
        If Not IsPostBack Then
            ' Only the first request pre-fills the name from the session, so a postback keeps
            ' whatever the user typed.
            txtName.Value = Session("Customer")
            lblBanner2.Visible = False
        End If
    End Sub

    Private Sub cmdEnter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEnter.Click
        ' The controls switch to the "Complete!" layout before any files are written.
        SubmitUI()

        ' Copy takes the tables with their rows. Removing Customers from the copy leaves the
        ' session DataSet untouched.
        Dim dst As DataSet = Session("dstInput").Copy
        ' Tables("Customers") yields Nothing when the table is absent, hence the guard before
        ' removing it.
        Dim dt As DataTable = dst.Tables("Customers")

        If Not dt Is Nothing Then
            dst.Tables.Remove(dt)
        End If

        ' DataSetName becomes the root element name that WriteXml emits, in the form
        ' "<ScenarioType>.<CompanyName>".
        dst.DataSetName = Session("ScenarioType") & "." & Session("CompanyName")

        If Not dst Is Nothing Then
            Dim sXMLFile As String = System.AppDomain.CurrentDomain.BaseDirectory & "UserOutput.xml"
            ' FileMode.Create truncates any existing UserOutput.xml, so each submission replaces
            ' the previous one. The file is written as UTF-16 through the Unicode encoding.
            Dim fs As New FileStream(sXMLFile, FileMode.Create)
            Dim tw As New XmlTextWriter(fs, System.Text.Encoding.Unicode)
            dst.WriteXml(tw)
            ' Closing the XmlTextWriter also closes the FileStream beneath it.
            tw.Close()

        End If

        ProcessDocuments()
        ' Once the page loads in the popup, this script reloads the opener window so it shows the
        ' new project.
        Page.RegisterStartupScript("clientScript", "<script language=JavaScript>window.opener.location = window.opener.location;</script>")
    End Sub

    ''' <summary>
    ''' Hides the input controls and shows the second banner and the close button; Page_Load hides
    ''' that banner only on the first request.
    ''' </summary>
    Private Sub SubmitUI()
        cmdEnter.Visible = False
        lblName.Visible = False
        txtName.Visible = False
        lblBanner.Visible = False
        lblBanner2.Visible = True
        cmdClose.Visible = True
        lblPageTitle.InnerText = "Complete!"
    End Sub

    Private Sub ProcessDocuments()
        Dim sBaseDir As String = System.AppDomain.CurrentDomain.BaseDirectory

        ' Templates are read from the application folder plus the "OfficeMLDir" application
        ' setting.
        Dim diOfficeML As New DirectoryInfo(sBaseDir & Application("OfficeMLDir"))
        ' The typed name is used as a path segment without change, so it can contain separators or
        ' ".." until the IsInsideFolder check below.
        sDocPathRelative = Session("Scenario") & "/" & txtName.Value

        Dim diDoc As New DirectoryInfo(sBaseDir & sDocPathRelative & "/")
        ' This rejects any name that resolves to the scenario folder itself or to a path outside
        ' it, before anything is deleted or created.
        If Not IsInsideFolder(sBaseDir & Session("Scenario"), diDoc.FullName) Then
            Throw New ArgumentException("Invalid project name.")
        End If
        ' A project with the same name is replaced: the old folder and everything in it is removed
        ' recursively before the folder is created again.
        If diDoc.Exists Then diDoc.Delete(True)
        diDoc.Create()
        sDocPath = diDoc.Name
        sDocPathRelative = Session("Scenario") & "/" & diDoc.Parent.Name & "/"
        Dim row As DataRow
        ' Exactly one Project row is added per submission, stamped with the current user, the time
        ' and the scenario.
        Dim rownew As DataRow = dsProject.Project.NewProjectRow
        With rownew
            .Item("name") = txtName.Value
            .Item("createdby") = Session("UserName")
            .Item("date") = Now
            .Item("scenario") = Session("Scenario")
        End With
        dsProject.Project.AddProjectRow(rownew)

        Dim tblDocuments As DataTable
        tblDocuments = Session("dstInput").Tables("Documents")

        For Each row In tblDocuments.Rows
            ' The Selected column is converted implicitly to Boolean; unselected templates are
            ' skipped and produce no Document row.
            If row.Item("Selected") Then
                Dim xtDoc As New XmlDocument
                With xtDoc
                    .PreserveWhitespace = True
                    .Load(diOfficeML.FullName + "\" & row.Item("XMLFile"))
                End With

                Dim sDocType As String = row.Item("Type")
                ' Only "doc" and "xls" rows are transformed; any other type is saved back
                ' unchanged under the new name.
                Select Case sDocType
                    Case "doc"
                        xtDoc = WordMLTransform(xtDoc)
                    Case "xls"
                        xtDoc = ExcelMLTransform(xtDoc)
                End Select
                xtDoc.PreserveWhitespace = True
                'output
                xtDoc.Save(diDoc.FullName + "\" & row.Item("XMLFile") & "." & sDocType)
                ' The Document row records the same appended file name, so the link matches the
                ' file on disk.
                Call AddDocumentRow(row.Item("Name"), row.Item("XMLFile") & "." & sDocType, sDocType)

            End If
        Next

        ' Binding happens before WriteDataSet, because WriteDataSet clears dsProject.
        Me.dgdDocuments.DataBind()
        dgdDocuments.Visible = True

        AddNoteRow()
        AddTaskRow(txtName.Value)
        ' This must be the last step, since WriteDataSet both writes and clears every dsProject
        ' table.
        WriteDataSet(diDoc.FullName & "\Project.xml")


    End Sub

    ''' <summary>
    ''' Both paths are fully resolved and trimmed of trailing separators, then one separator is
    ''' added back to the base. For example, base "C:\app\Sales" gives root "C:\app\Sales\".
    ''' "C:\app\Sales\Acme" passes because it is longer and starts with the root (ignoring case).
    ''' "C:\app\SalesX" fails the prefix test, and "C:\app\Sales" fails the length test.
    ''' </summary>
    Private Function IsInsideFolder(ByVal sBase As String, ByVal sPath As String) As Boolean
        Dim sRoot As String = Path.GetFullPath(sBase).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim sFull As String = Path.GetFullPath(sPath).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
        Return sFull.Length > sRoot.Length AndAlso String.Compare(sFull, 0, sRoot, 0, sRoot.Length, True) = 0
    End Function

    ''' <summary>
    ''' Seeds the new project with one system-generated welcome note.
    ''' </summary>
    Private Sub AddNoteRow()
        Dim rownew As DataRow = dsProject.Note.NewNoteRow
        With rownew
            .Item("Text") = "Welcome... add notes using the green 'arrow' button - delete notes using the red 'x' button at the left."
            .Item("CreatedBy") = "(system-generated)"
            .Item("NoteDate") = Now
        End With
        dsProject.Note.AddNoteRow(rownew)

    End Sub

    ''' <summary>
    ''' Records the creation of the project as a task that is already completed, using the scenario
    ''' type and the project name in its text.
    ''' </summary>
    Private Sub AddTaskRow(ByVal sProject As String)
        Dim rownew As DataRow = dsProject.Task.NewTaskRow
        With rownew
            .Item("Text") = "Create " & Session("ScenarioType") & " for " & sProject
            .Item("CreatedBy") = Session("UserName")
            .Item("TaskDate") = Now
            .Item("Completed") = True
            .Item("CompletedDate") = Now
            .Item("CompletedBy") = "(system-generated)"
        End With
        dsProject.Task.AddTaskRow(rownew)

    End Sub
    ''' <summary>
    ''' Every dsProject table is written as UTF-16 XML, and then Clear empties all of them. A second
    ''' call would therefore write only what was added afterwards.
    ''' </summary>
    Private Sub WriteDataSet(ByVal sFile As String)
        Dim fs As New FileStream(sFile, FileMode.Create)
        Dim tw As New XmlTextWriter(fs, System.Text.Encoding.Unicode)
        dsProject.WriteXml(tw)
        tw.Close()
        dsProject.Clear()
    End Sub
    ''' <summary>
    ''' Adds one Document row holding a display name, the saved file name and the type.
    ''' </summary>
    Private Sub AddDocumentRow(ByVal sAttName As String, ByVal sAttLink As String, ByVal sAttType As String)
        Dim rownew As DataRow = dsProject.Document.NewDocumentRow
        With rownew
            .Item("name") = sAttName
            .Item("file") = sAttLink
            .Item("type") = sAttType
        End With
        dsProject.Document.AddDocumentRow(rownew)
    End Sub

    ''' <summary>
    ''' Only xmlns:prefix declarations on the root element are copied, so the later w, o, aml, ss,
    ''' dt and x2 lookups work only if the template declares those prefixes there. A default xmlns
    ''' declaration has an empty prefix and is not copied.
    ''' </summary>
    Function GetNameSpaceManager(ByVal xdd As XmlDocument) As XmlNamespaceManager
        Dim nsm As New XmlNamespaceManager(xdd.NameTable)
        For Each xa As XmlAttribute In xdd.DocumentElement.Attributes
            If xa.Prefix = "xmlns" Then nsm.AddNamespace(xa.LocalName, xa.Value)
        Next
        nsm.AddNamespace("ud2", "urn:schemas-microsoft-com.office11demos.unlockdata")
        ' The ud2 namespace ends with the lowercased scenario name, so one template matches only
        ' the scenario it was made for.
        nsm.AddNamespace("ud2", "urn:schemas-microsoft-com.office11demos.unlockdata:" & LCase(Session("Scenario")))
        Return nsm

    End Function

    ''' <summary>
    ''' Reads row 0 of the Company and Customer tables, so both must hold at least one row or
    ''' indexing throws. It fills the built-in properties, then custom properties, then bookmarks
    ''' and mapped nodes for each DataItems row, changing xdd in place and returning the same
    ''' instance.
    ''' </summary>
    Function WordMLTransform(ByVal xdd As XmlDocument) As XmlDocument
        Dim nsm As XmlNamespaceManager = GetNameSpaceManager(xdd)
        Dim tblCompany As DataTable
        Dim tblCustomer As DataTable

        tblCompany = Session("dstInput").Tables("Company")
        tblCustomer = Session("dstInput").Tables("Customer")


        WordBuiltInDocProp("Title", Session("ApplicationName"), xdd, nsm)
        WordBuiltInDocProp("Subject", tblCustomer.Rows(0).Item("Customer").ToString, xdd, nsm)
        WordBuiltInDocProp("Author", Session("UserName"), xdd, nsm)
        ' An empty string clears any keywords already in the template.
        WordBuiltInDocProp("Keywords", "", xdd, nsm)
        WordBuiltInDocProp("Description", "Prepared by: " & Session("UserID") & " *** email: " & Session("UserEmail") & " *** phone: " & Session("UserPhone"), xdd, nsm)
        WordBuiltInDocProp("LastAuthor", Session("UserName") & " (Auto Created)", xdd, nsm)
        ' The "s" format gives the sortable local form yyyy-MM-ddTHH:mm:ss.
        WordBuiltInDocProp("Created", Now.ToString("s"), xdd, nsm)
        WordBuiltInDocProp("LastSaved", Now.ToString("s"), xdd, nsm)
        WordBuiltInDocProp("Category", Session("ScenarioType"), xdd, nsm)
        WordBuiltInDocProp("Manager", tblCompany.Rows(0).Item("SupervisorName").ToString, xdd, nsm)
        WordBuiltInDocProp("Company", Session("CompanyName"), xdd, nsm)

        Dim col As DataColumn

        ' Every column of the first row is offered as a custom property; WordCustomDocProp drops
        ' the excluded names.
        For Each col In tblCompany.Columns
            WordCustomDocProp(col.ColumnName, col.Table.Rows(0).Item(col.ColumnName).ToString, xdd, nsm)
        Next

        For Each col In tblCustomer.Columns
            WordCustomDocProp(col.ColumnName, col.Table.Rows(0).Item(col.ColumnName).ToString, xdd, nsm)
        Next

        Dim tblDataItems As DataTable = Session("dstInput").Tables("DataItems")

        Dim rowDataItem As DataRow
        For Each rowDataItem In tblDataItems.Rows
            ' Each data item is tried both as a bookmark and as a mapped node; if either target is
            ' absent, that call does nothing.
            WordBookmarks(rowDataItem.Item("ObjectID"), rowDataItem.Item("DataValue").ToString, xdd, nsm)
            WordMappedNodes(rowDataItem.Item("ObjectID"), rowDataItem.Item("DataValue").ToString, xdd, nsm)
        Next

        Return xdd

    End Function
    ''' <summary>
    ''' An empty value leaves the template text untouched. Otherwise the start annotation named
    ''' sBookmark supplies its aml:id, and the end annotation with the same id is found. The nearest
    ''' w:r before that end marker has its w:t text replaced.
    ''' </summary>
    Public Sub WordBookmarks(ByVal sBookmark As String, ByVal sValue As String, ByVal xdd As XmlDocument, ByVal nsm As XmlNamespaceManager)
        If sValue = "" Then
            Exit Sub
        End If

        Dim xn As XmlNode = xdd.DocumentElement.SelectSingleNode("//aml:annotation[@w:name='" & sBookmark & "']", nsm)

        If xn Is Nothing Then
            Exit Sub
        End If

        ' CLng needs a numeric aml:id; the search starts from the document root again, not from
        ' xn.
        Dim nBookMarkID As Long = CLng(xn.SelectSingleNode("//aml:annotation[@w:name='" & sBookmark & "']/@aml:id", nsm).Value)

        Dim xnBookmark As XmlNode = xdd.DocumentElement.SelectSingleNode("//aml:annotation[@aml:id=" & nBookMarkID & "][@w:type='Word.Bookmark.End']/preceding::w:r[1]", nsm)

        If Not xnBookmark Is Nothing Then
            xnBookmark.SelectSingleNode("w:t", nsm).InnerText = sValue
        End If
    End Sub
    ''' <summary>
    ''' Writes into the first w:p under the first ud2 element with this name. Unlike bookmarks, an
    ''' empty value is written and clears the text.
    ''' </summary>
    Public Sub WordMappedNodes(ByVal sNodeName As String, ByVal sValue As String, ByVal xdd As XmlDocument, ByVal nsm As XmlNamespaceManager)
        Dim xnNodeParent As XmlNode = xdd.DocumentElement.SelectSingleNode("//ud2:" & sNodeName & "//w:p", nsm)

        If Not xnNodeParent Is Nothing Then
            Dim xnValue As XmlNode = xnNodeParent.SelectSingleNode("w:r/w:t", nsm)
            If xnValue Is Nothing Then
                ' If the paragraph has no w:r/w:t, a w:r is appended and a w:t is added to the
                ' paragraph's first w:r. That first w:r may be an existing run rather than the new
                ' one.
                Dim sNameSpace As String = nsm.LookupNamespace(nsm.NameTable.Get("w"))
                Dim xeNewNode As XmlElement = xdd.CreateElement("w", "r", sNameSpace)
                xnNodeParent.AppendChild(xeNewNode)
                xnNodeParent = xnNodeParent.SelectSingleNode("w:r", nsm)
                xeNewNode = xdd.CreateElement("w", "t", sNameSpace)
                xnNodeParent.AppendChild(xeNewNode)
                xnValue = xnNodeParent.SelectSingleNode("w:t", nsm)
            End If
            xnValue.InnerText = sValue
        End If
    End Sub

    ''' <summary>
    ''' Replaces the text of o:&lt;sElement&gt; under o:DocumentProperties, or appends a new element
    ''' with that name. The DocumentProperties element itself must already exist in the template.
    ''' </summary>
    Public Sub WordBuiltInDocProp(ByVal sElement As String, ByVal sValue As String, ByVal xdd As XmlDocument, ByVal nsm As XmlNamespaceManager)
        Dim xnDocProp As XmlNode = xdd.DocumentElement.SelectSingleNode("/w:wordDocument/o:DocumentProperties/o:" & sElement, nsm)

        If xnDocProp Is Nothing Then
            Dim xeNewNode As XmlElement = xdd.CreateElement("o", sElement, nsm.LookupNamespace(nsm.NameTable.Get("o")))
            Dim xnNodeParent As XmlNode = xdd.DocumentElement.SelectSingleNode("/w:wordDocument/o:DocumentProperties", nsm)
            xeNewNode.InnerText = sValue
            xnNodeParent.AppendChild(xeNewNode)
        Else
            xnDocProp.InnerText = sValue
        End If

    End Sub

    ''' <summary>
    ''' Column names become element names, so a name that is not a valid XML name makes
    ''' CreateElement throw.
    ''' </summary>
    Public Sub WordCustomDocProp(ByVal sProperty As String, ByVal sValue As String, ByVal xdd As XmlDocument, ByVal nsm As XmlNamespaceManager)
        Select Case sProperty
            ' These names are never written as custom properties, the same list ExcelCustomDocProp
            ' uses.
            Case "Active", "Company", "CustomerID", "Logo", "Scenario", "ScenarioType"
                Exit Sub
        End Select

        Dim xnCustomDocProps As XmlNode = xdd.DocumentElement.SelectSingleNode("/w:wordDocument/o:CustomDocumentProperties", nsm)
        If xnCustomDocProps Is Nothing Then
            Dim xeNewNode As XmlElement = xdd.CreateElement("o", "CustomDocumentProperties", nsm.LookupNamespace(nsm.NameTable.Get("o")))
            Dim xnNodeParent As XmlNode = xdd.DocumentElement.SelectSingleNode("/w:wordDocument", nsm)
            ' A missing CustomDocumentProperties container is inserted right after the root's
            ' first child node.
            xnNodeParent.InsertAfter(xeNewNode, xnNodeParent.ChildNodes(0))
            xnCustomDocProps = xeNewNode
        End If

        Dim xnDocProp As XmlNode
        xnDocProp = xnCustomDocProps.SelectSingleNode("o:" & sProperty, nsm)

        If xnDocProp Is Nothing Then
            Dim xeNewNode As XmlElement = xdd.CreateElement("o", sProperty, nsm.LookupNamespace(nsm.NameTable.Get("o")))
            ' A new property gets a "dt" attribute set to "string", in the namespace the dt prefix
            ' maps to.
            xeNewNode.SetAttribute("dt", nsm.LookupNamespace(nsm.NameTable.Get("dt")), "string")
            xeNewNode.InnerText = sValue
            xnCustomDocProps.AppendChild(xeNewNode)
        Else
            xnDocProp.InnerText = sValue
        End If
    End Sub

    ''' <summary>
    ''' Same flow as WordMLTransform, except that LastSaved is not set and values go to named cells
    ''' and mapped ranges instead of bookmarks.
    ''' </summary>
    Function ExcelMLTransform(ByVal xdd As XmlDocument) As XmlDocument
        Dim nsm As XmlNamespaceManager = GetNameSpaceManager(xdd)
        Dim tblCompany As DataTable
        Dim tblCustomer As DataTable

        tblCompany = Session("dstInput").Tables("Company")
        tblCustomer = Session("dstInput").Tables("Customer")


        ExcelBuiltInDocProp("Title", Session("ApplicationName"), xdd, nsm)
        ExcelBuiltInDocProp("Subject", tblCustomer.Rows(0).Item("Customer").ToString, xdd, nsm)
        ExcelBuiltInDocProp("Author", Session("UserName"), xdd, nsm)
        ExcelBuiltInDocProp("Keywords", "", xdd, nsm)
        ExcelBuiltInDocProp("Description", "Prepared by: " & Session("UserID") & " *** email: " & Session("UserEmail") & " *** phone: " & Session("UserPhone"), xdd, nsm)
        ExcelBuiltInDocProp("LastAuthor", Session("UserName") & " (Auto Created)", xdd, nsm)
        ExcelBuiltInDocProp("Created", Now.ToString("s"), xdd, nsm)
        ExcelBuiltInDocProp("Category", Session("ScenarioType"), xdd, nsm)
        ExcelBuiltInDocProp("Manager", tblCompany.Rows(0).Item("SupervisorName").ToString, xdd, nsm)
        ExcelBuiltInDocProp("Company", Session("CompanyName"), xdd, nsm)

        Dim col As DataColumn

        For Each col In tblCompany.Columns
            ExcelCustomDocProp(col.ColumnName, col.Table.Rows(0).Item(col.ColumnName).ToString, xdd, nsm)
        Next

        For Each col In tblCustomer.Columns
            ExcelCustomDocProp(col.ColumnName, col.Table.Rows(0).Item(col.ColumnName).ToString, xdd, nsm)
        Next

        Dim tblDataItems As DataTable = Session("dstInput").Tables("DataItems")

        Dim rowDataItem As DataRow
        For Each rowDataItem In tblDataItems.Rows
            ExcelNamedRanges(rowDataItem.Item("ObjectID"), rowDataItem.Item("DataValue").ToString, xdd, nsm)
            ExcelMappedNodes(rowDataItem.Item("ObjectID"), rowDataItem.Item("DataValue").ToString, xdd, nsm)
        Next

        Return xdd
    End Function

    ''' <summary>
    ''' The named cell's parent is the cell itself. Its formula is removed so that the literal value
    ''' stands, and a string ss:Data child is created if missing. An empty value is written as well.
    ''' </summary>
    Public Sub ExcelNamedRanges(ByVal sProperty As String, ByVal sValue As String, ByVal xdd As XmlDocument, ByVal nsm As XmlNamespaceManager)
        Dim xn As XmlNode = xdd.DocumentElement.SelectSingleNode("//ss:NamedCell[@ss:Name='" & sProperty & "']", nsm)

        If Not xn Is Nothing Then
            Dim xnParent As XmlNode = xn.ParentNode

            Dim xa As XmlAttribute
            For Each xa In xnParent.Attributes
                ' The comparison uses the qualified name, so it matches only when the template
                ' uses the prefix "ss".
                If xa.Name = "ss:Formula" Then
                    Dim xe As XmlElement = xnParent
                    xe.RemoveAttribute("ss:Formula")
                    Exit For
                End If
            Next

            Dim xnData As XmlNode = xnParent.SelectSingleNode("ss:Data", nsm)
            If xnData Is Nothing Then
                Dim sNameSpace As String = nsm.LookupNamespace(nsm.NameTable.Get("ss"))
                Dim xeNewNode As XmlElement = xdd.CreateElement("Data", sNameSpace)
                Dim xaNewAttrib As XmlAttribute = xeNewNode.SetAttributeNode("Type", sNameSpace)
                xaNewAttrib.Value = "String"
                xnData = xnParent.AppendChild(xeNewNode)
            End If

            xnData.InnerText = sValue
        End If
    End Sub
    Public Sub ExcelMappedNodes(ByVal sNodeName As String, ByVal sValue As String, ByVal xdd As XmlDocument, ByVal nsm As XmlNamespaceManager)
        ' If the template does not declare x2, the lookup yields Nothing, which VB string
        ' comparison treats as equal to "", so the whole mapping is skipped.
        If Not nsm.LookupNamespace(nsm.NameTable.Get("x2")) = "" Then
            ' Finds the map entry whose XPath names this item under the scenario root and takes
            ' the text of its Range.
            Dim xn As XmlNode = xdd.DocumentElement.SelectSingleNode("//x2:Entry[x2:XPath='/ns1:UnlockData." & Session("Scenario") & "/ns1:" & sNodeName & "']/x2:Range", nsm)
            If Not xn Is Nothing Then
                Dim sWorksheet As String = xn.InnerText
                ' The range text is split into sheet, row and column. For "Sheet1!R3C2", "!" is at
                ' 7, so sSheet is "Sheet1" and sCell is "R3C2". "R" is at 1 and "C" at 3, so sRow
                ' is Mid("R3C2", 2, 1) = "3" and sCol is "2".
                Dim sSheet As String = Left(sWorksheet, InStr(1, sWorksheet, "!") - 1)
                Dim sCell As String = Right(sWorksheet, Len(sWorksheet) - InStr(1, sWorksheet, "!"))
                Dim sRow As String = Mid(sCell, InStr(1, sCell, "R") + 1, InStr(1, sCell, "C") - InStr(1, sCell, "R") - 1)
                Dim sCol As String = Right(sCell, Len(sCell) - InStr(1, sCell, "C"))

                ' The row is chosen as the nth ss:Row element by position.
                Dim xnRow As XmlNode = xdd.DocumentElement.SelectSingleNode("//ss:Worksheet[@ss:Name='" & sSheet & "']/ss:Table/ss:Row[" & sRow & "]", nsm)
                Dim xnColCollection As XmlNodeList = xnRow.SelectNodes("ss:Cell[@ss:Index]", nsm)
                Dim xnValue As XmlNode

                If xnColCollection.Count = 0 Then
                    'there are no 'index' attributes that have to be honoured...
                    xnValue = xnRow.SelectSingleNode("ss:Cell[" & sCol & "]", nsm)
                Else
                    'look for an index closest to, but less than (lower-left corner) the cell to be mapped...
                    'before the first indexed cell, the row's first cell is column 1
                    Dim xnCell As XmlNode = xnRow.SelectSingleNode("ss:Cell[@ss:Index<=" & sCol & "][last()]", nsm)
                    Dim lIndex As Long = 1

                    If xnCell Is Nothing Then
                        ' With no suitable indexed cell, the counting starts from the row's first
                        ' cell, as column 1, provided that cell has no ss:Index.
                        xnCell = xnRow.SelectSingleNode("ss:Cell[1][not(@ss:Index)]", nsm)
                    Else
                        lIndex = CLng(xnCell.SelectSingleNode("@ss:Index", nsm).Value)
                    End If
                    xnValue = xnCell
                    If lIndex <> CLng(sCol) Then
                        Dim i As Long
                        ' Each step moves to the next sibling, skipping whitespace nodes kept by
                        ' PreserveWhitespace. It counts sibling cells one by one, so each step
                        ' adds one column.
                        For i = 1 To CLng(sCol) - lIndex
                            'step to the next cell, past any whitespace; Nothing past the last cell
                            Do While Not xnValue Is Nothing
                                xnValue = xnValue.NextSibling
                                If xnValue Is Nothing OrElse xnValue.Name <> "#whitespace" Then Exit Do
                            Loop
                        Next
                    End If
                End If

                If Not xnValue Is Nothing Then
                    Dim xnCellValue As XmlNode = xnValue.SelectSingleNode("ss:Data", nsm)

                    ' A cell without data gets a new ss:Data element of Type "String" before its
                    ' text is set.
                    If xnCellValue Is Nothing Then
                        Dim sNameSpace As String = nsm.LookupNamespace(nsm.NameTable.Get("ss"))
                        Dim xeNewNode As XmlElement = xdd.CreateElement("Data", sNameSpace)
                        Dim xaNewAttrib As XmlAttribute = xeNewNode.SetAttributeNode("Type", sNameSpace)
                        xaNewAttrib.Value = "String"
                        xnCellValue = xnValue.AppendChild(xeNewNode)
                    End If

                    xnCellValue.InnerText = sValue
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates o:&lt;sProperty&gt; under o:DocumentProperties, or appends a new one; the
    ''' DocumentProperties element must already be present.
    ''' </summary>
    Public Sub ExcelBuiltInDocProp(ByVal sProperty As String, ByVal sValue As String, ByVal xdd As XmlDocument, ByVal nsm As XmlNamespaceManager)
        Dim xnDocProp As XmlNode = xdd.DocumentElement.SelectSingleNode("/ss:Workbook/o:DocumentProperties/o:" & sProperty, nsm)
        If xnDocProp Is Nothing Then
            Dim xeNewNode As XmlElement = xdd.CreateElement(sProperty, nsm.LookupNamespace(nsm.NameTable.Get("o")))
            Dim xnNodeParent As XmlNode = xdd.DocumentElement.SelectSingleNode("/ss:Workbook/o:DocumentProperties", nsm)
            xeNewNode.InnerText = sValue
            xnNodeParent.AppendChild(xeNewNode)
        Else
            xnDocProp.InnerText = sValue
        End If

    End Sub

    Public Sub ExcelCustomDocProp(ByVal sProperty As String, ByVal sValue As String, ByVal xdd As XmlDocument, ByVal nsm As XmlNamespaceManager)
        'Excel does not have a mechanism to write the named Scenario variable,
        'so there's no use in duplicating the data... also, grabbing the input XML
        'out of the xInfoString schema, Active and CustomerID have no reference value...
        Select Case sProperty
            Case "Active", "Company", "CustomerID", "Logo", "Scenario", "ScenarioType"
                Exit Sub
        End Select

        Dim xnCustomDocProps As XmlNode = xdd.DocumentElement.SelectSingleNode("/ss:Workbook/o:CustomDocumentProperties", nsm)
        If xnCustomDocProps Is Nothing Then
            ' Unlike the Word version, a missing container is appended as the Workbook's last
            ' child.
            Dim xeNewNode As XmlElement = xdd.CreateElement("CustomDocumentProperties", nsm.LookupNamespace(nsm.NameTable.Get("o")))
            Dim xnNodeParent As XmlNode = xdd.DocumentElement.SelectSingleNode("/ss:Workbook", nsm)
            xeNewNode.SetAttribute("o", nsm.LookupNamespace(nsm.NameTable.Get("o")), "string")
            xnNodeParent.AppendChild(xeNewNode)
            xnCustomDocProps = xeNewNode
        End If

        Dim xnDocProp As XmlNode
        xnDocProp = xnCustomDocProps.SelectSingleNode("o:" & sProperty, nsm)

        If xnDocProp Is Nothing Then
            ' New custom properties get the same "dt" attribute of "string" as in the Word
            ' version.
            Dim xeNewNode As XmlElement = xdd.CreateElement(sProperty, nsm.LookupNamespace(nsm.NameTable.Get("o")))
            xeNewNode.SetAttribute("dt", nsm.LookupNamespace(nsm.NameTable.Get("dt")), "string")
            xeNewNode.InnerText = sValue
            xnCustomDocProps.AppendChild(xeNewNode)
        Else
            xnDocProp.InnerText = sValue
        End If

    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        ' Leaves this page for Account.aspx without saving anything.
        Response.Redirect("Account.aspx")
    End Sub
End Class
