Imports System.Xml
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class Detail
    Inherits System.Web.UI.Page
    Public sPageTitle As String
    Public sFolder As String
    Public sDocument As String
    Public sLink As String
    Public sType As String


#Region " Web Form Designer Generated Code "

    Public Enum TransformType
        Regular = 0
        wdComments = 1
        xlLinks = 2
    End Enum


    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Protected WithEvents hypLink As System.Web.UI.WebControls.HyperLink
    Protected WithEvents imgSaveView As System.Web.UI.WebControls.ImageButton
    Protected WithEvents plhTable As System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents plhMain As System.Web.UI.WebControls.PlaceHolder

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Get document information from querystring
        sDocument = Request.QueryString("Document")
        sFolder = Request.QueryString("Folder")
        sType = Request.QueryString("Type")
        sLink = Request.QueryString("File")

        'Validate that querystring has all the information
        If sDocument = "" Then
            Response.Write("The page did not receive an argument for a document name. It cannot be processed.")
            Exit Sub
        End If
        If sType = "" Then
            Response.Write("The page did not receive an argument for the document type. It cannot be processed.")
            Exit Sub
        End If
        If sLink = "" Then
            Response.Write("The page did not receive an argument for the document's URL. It cannot be processed.")
            Exit Sub
        End If
        If sFolder = "" Then
            Response.Write("The page did not receive an argument for the document's folder location. It cannot be processed.")
            Exit Sub
        End If
        sPageTitle = sDocument
        ProcessDocument()
    End Sub

    'Poplate the table of available transforms
    Public Sub ProcessDocument()
        Dim nCount, nCols As Integer
        Dim ctlLit As LiteralControl
        Dim chkEx As CheckBox
        Dim ctlLitEnd As LiteralControl
        Dim sApp As String
        Dim sXSLTFile As String
        Dim dtsXSL As DataSet
        Dim drwT As DataRow
        Select Case sType
            Case "doc"
                sApp = "Microsoft Word"
            Case "xls"
                sApp = "Microsoft Excel"
        End Select
        With hypLink
            'The link stays a path relative to this page, never a scheme such as javascript:
            .NavigateUrl = "./" & sLink
            .ImageUrl = "images/" + sType + ".gif"
            .ToolTip = "Open Document in " + sApp
        End With
        sXSLTFile = Server.MapPath("XSLTList.xml")
        dtsXSL = New DataSet
        dtsXSL.ReadXml(sXSLTFile)
        'Get the number of columns in the display table
        nCols = 5
        For Each drwT In dtsXSL.Tables("XSL").Select("type='" + Replace(sType, "'", "''") + "'")
            ctlLit = New LiteralControl
            ctlLit.Text = "<td width='" & Int(90 / nCols) & "%'>"
            If nCount Mod nCols = 0 Then
                ctlLit.Text = "<tr>" & ctlLit.text
            End If
            plhTable.Controls.Add(ctlLit)

            chkEx = New CheckBox
            chkEx.Attributes.Add("onclick", "chk_Click(this)")
            chkEx.Text = drwT("name")
            chkEx.ID = "ID_" & nCount
            If IsPostBack = False Then
                chkEx.Checked = drwT("display")
            End If
            plhTable.Controls.Add(chkEx)

            ctlLitEnd = New LiteralControl
            ctlLitEnd.Text = "</td>"
            If nCount Mod nCols = nCols - 1 Then
                ctlLitEnd.Text = ctlLitEnd.text & "</tr>"
            End If

            plhTable.Controls.Add(ctlLitEnd)

            nCount += 1
        Next

        If Not IsPostBack Then
            SetSpans()
        End If

    End Sub

    'Populate the form with the selected or default transforms
    Private Sub SetSpans()
        Dim nCount As Integer
        Dim xdd As XmlDocument
        Dim xdtl As DetailDocumentTransform
        Dim sXSLTFile As String
        Dim dtsXSL As DataSet
        Dim drwT As DataRow
        sXSLTFile = Server.MapPath("XSLTList.xml")
        dtsXSL = New DataSet
        dtsXSL.ReadXml(sXSLTFile)
        xdd = New XmlDocument
        xdd.Load(MapDocumentPath(sLink))
        For Each drwT In dtsXSL.Tables("XSL").Select("type='" + Replace(sType, "'", "''") + "'")
            xdtl = LoadControl("DetailDocumentTransform.ascx")
            xdtl.nDivID = nCount
            xdtl.sLink = sLink
            xdtl.sType = sType
            xdtl.PageTitle = drwT("fullname")
            Select Case UCase(drwT("name"))
                Case UCase("Bookmarks")
                    xdtl.xdd = GetBookMarksClean(xdd)
                Case Else
                    xdtl.xdd = xdd
            End Select
            If Not IsDBNull(drwT("file")) Then
                If drwT("file") <> "" Then
                    Select Case drwT("file")
                        Case "wdComments.xslt"
                            xdtl.nType = TransformType.wdComments
                        Case "xlSheets.xslt", "xlNames.xslt"
                            xdtl.nType = TransformType.xlLinks
                        Case Else
                            xdtl.nType = TransformType.Regular
                    End Select
                    xdtl.sXsl = Application("OfficeXSLDir") & "/" & drwT("file")
                End If
            End If

            plhMain.Controls.Add(xdtl)
            Dim sDsp As String
            If drwT("display") = False Then
                sDsp = "none"
            Else
                sDsp = "block"
            End If
            Page.RegisterStartupScript("js_div_" & nCount, "<script>document.all.item(""div_chk_" & nCount & """).style.display=""" & sDsp & """;</script>")
            nCount += 1
        Next
    End Sub

    'Map the document link to a physical file inside the application folder
    Private Function MapDocumentPath(ByVal sVirtual As String) As String
        Dim sRoot As String = System.IO.Path.GetFullPath(Request.PhysicalApplicationPath)
        Dim sPath As String = System.IO.Path.GetFullPath(MapPath(sVirtual))
        If Not sRoot.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
            sRoot = sRoot & System.IO.Path.DirectorySeparatorChar
        End If
        If Not sPath.ToLower().StartsWith(sRoot.ToLower()) Then
            Throw New System.Web.HttpException(404, "The requested document could not be found.")
        End If
        Return sPath
    End Function

    'Add Namespaces to the XML file so XPath can work by building a namespace manager
    Public Function GetNameSpaceManager(ByVal xdd As XmlDocument) As XmlNamespaceManager
        Dim xattNS As XmlAttribute
        Dim xnmNs As New XmlNamespaceManager(xdd.NameTable)
        For Each xattNS In xdd.DocumentElement.Attributes
            If xattNS.Prefix = "xmlns" Then
                xnmNs.AddNamespace(xattNS.LocalName, xattNS.Value)
            End If
        Next
        'I am working around a XPath issue in Excel ***** 3 in this Beta of Office 2003 will correct this problem
        xnmNs.AddNamespace("ud2", "urn:schemas-microsoft-com.office11demos.unlockdata")
        xnmNs.AddNamespace("ud2", "urn:schemas-microsoft-com.office11demos.unlockdata:" & Session("Scenario"))
        Return xnmNs
    End Function

    'Exceptional case, we can not update the OfficeXML file to record the filename
    'making another transofmr add that to a namespaced document.
    Private Function AppendFileNameToXLS(ByVal xddDocXL As XmlDocument) As XmlDocument
        Dim xnmDocument As XmlNamespaceManager
        Dim xnDocProps As XmlNode
        Dim xelLink As XmlElement
        xnmDocument = GetNameSpaceManager(xddDocXL)
        xnDocProps = xddDocXL.DocumentElement.SelectSingleNode("/ss:Workbook/o:DocumentProperties", xnmDocument)
        xelLink = xddDocXL.CreateElement("link")
        xelLink.InnerText = sLink
        xnDocProps.AppendChild(xelLink)
        Return xddDocXL
    End Function

    'This function processes a document for bookmarks, and any ranges inside those bookmarks
    'it returns a set of bookmarks and data inside them in a clean XML format
    Private Function GetBookMarksClean(ByVal xddDoc As XmlDocument) As XmlDocument
        Dim bolComplete As Boolean
        'Containers for working XmlNodes
        Dim xatt As XmlAttribute
        Dim xnSearch As XmlNode
        Dim xnBookSet As XmlNode
        Dim xnlBookTemp As XmlNodeList
        Dim xnTemp As XmlNode
        Dim xnlRange As XmlNodeList
        Dim xnRange As XmlNode
        'Holds the final return value
        Dim xdFinal As New XmlDocument
        Dim xelBook As XmlElement

        Dim nId As Integer
        Dim sText As String
        Dim sXPath As String
        Dim inRange As Boolean
        Dim xnmTemp As XmlNamespaceManager

        'Add the wrapper element to the return XmlDocument
        xelBook = xdFinal.CreateElement("bookmarks")

        xelBook.SetAttribute("link", sLink)
        xdFinal.AppendChild(xelBook)
        'Get a namespace manager so that we can XPath query for particular nodes
        xnmTemp = GetNameSpaceManager(xddDoc)
        'Select all Bookmarks
        xnlBookTemp = xddDoc.DocumentElement.SelectNodes("//aml:annotation[@w:type='Word.Bookmark.Start']", xnmTemp)
        For Each xnBookSet In xnlBookTemp
            'Reset working variables
            bolComplete = False
            inRange = False
            sText = ""
            sXPath = ""
            'Retrieve the current bookmark ID
            nId = xnBookSet.Attributes(0).Value
            'Query to find the exact end tag
            xnTemp = xddDoc.DocumentElement.SelectSingleNode(".//aml:annotation[@aml:id='" & nId & "']", xnmTemp)
            xnSearch = xnTemp.ParentNode
            Do While bolComplete = False
                xnTemp = xnSearch.SelectSingleNode("//" & sXPath & "aml:annotation[@aml:id='" & nId & "' and @w:type='Word.Bookmark.End']", xnmTemp)
                If xnTemp Is Nothing Then
                    'Haven't found it at this level, add the XPath and go up
                    sXPath = xnSearch.Name + "/" + sXPath
                    xnSearch = xnSearch.ParentNode
                Else
                    bolComplete = True
                End If
            Loop
            'Retrieve all nodes between start and end tag
            xnlRange = xnSearch.SelectNodes("//" & sXPath & "aml:annotation[@aml:id='" & nId & "']| //" & sXPath & "w:r", xnmTemp)
            For Each xnRange In xnlRange
                xatt = xnRange.Attributes.GetNamedItem("aml:id")
                If Not xatt Is Nothing Then
                    If inRange = False Then
                        'First mark of id, we are now in range
                        inRange = True
                    Else
                        'Second mark of id, we are no longer in range 
                        Exit For
                    End If
                End If
                If inRange = True Then
                    xnTemp = xnRange.SelectSingleNode("w:t", xnmTemp)
                    If Not xnTemp Is Nothing Then
                        'Add text if we are in range
                        sText += xnTemp.InnerText
                    End If
                End If
            Next
            'Add new bookmark to the returning document
            Dim xelBookmark As XmlElement
            xelBookmark = xdFinal.CreateElement("bookmark")
            xdFinal.DocumentElement.AppendChild(xelBookmark)
            xelBook = xdFinal.CreateElement("name")
            xelBook.InnerText = xnBookSet.Attributes("w:name").Value
            xelBookmark.AppendChild(xelBook)
            xelBook = xdFinal.CreateElement("text")
            xelBook.InnerText = sText
            xelBookmark.AppendChild(xelBook)
        Next xnBookSet
        Return xdFinal
    End Function

    Private Sub imgSaveView_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgSaveView.Click
        Dim nCount As Integer
        Dim drwT As DataRow
        Dim chkEx As CheckBox
        Dim sXSLTFile As String
        Dim dtsXSL As DataSet
        sXSLTFile = Server.MapPath("XSLTList.xml")
        dtsXSL = New DataSet
        dtsXSL.ReadXml(sXSLTFile)
        For Each drwT In dtsXSL.Tables("XSL").Select("type='" + Replace(Request.QueryString("Type"), "'", "''") + "'")
            chkEx = Me.FindControl("ID_" & nCount)
            drwT("display") = chkEx.Checked
            nCount += 1
        Next
        dtsXSL.AcceptChanges()
        WriteDataSet(dtsXSL)
        SetSpans()
    End Sub

    Private Sub WriteDataSet(ByVal dsXSLToWrite As DataSet)
        Dim fs As New System.IO.FileStream(System.AppDomain.CurrentDomain.BaseDirectory & "XSLTList.xml", IO.FileMode.Create)
        Dim w As New System.Xml.XmlTextWriter(fs, System.Text.Encoding.Unicode)
        dsXSLToWrite.WriteXml(w)
        w.Close()
    End Sub

End Class
