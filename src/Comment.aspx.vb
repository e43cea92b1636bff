Imports System.Xml
Imports System.io
Imports system.text.Encoding


''' <summary>
''' Code-behind for a page that adds, edits or deletes one comment (an aml:annotation) in a WordML
''' XML file named by the query string. Each change loads the whole file, edits the DOM and writes
''' it back over the original.
''' </summary>
Public Class Comment
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Path to the WordML file, taken from the query string. It is resolved against the page folder
    ''' when the file is loaded and against the application base directory when it is saved.
    ''' </summary>
    Public sDocument As String
    Public sAction, sType, nID As String
    ''' <summary>
    ''' Set only after an add or edit finishes without an exception. imgEnter_Click then closes the
    ''' window; otherwise the window stays open showing the error text.
    ''' </summary>
    Private bExit As Boolean

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' These values are read again on every request, postbacks included, so the click handlers
        ' can rely on sAction and nID.
        sDocument = Request.QueryString("Document")
        sAction = Request.QueryString("Action")
        sType = Request.QueryString("Type")
        nID = Request.QueryString("ID")

        ' Dispatch happens only on the first GET; on a postback the button handlers do the work
        ' instead.
        If Not IsPostBack Then

            Select Case LCase(sAction)
                Case "edit"
                    Edit()
                Case "delete"
                    Delete()
                Case "add"
                    AddComment()
                Case Else
                    Response.Write("Not a valid operation")
            End Select
        End If

    End Sub

    Private Sub AddComment()
        pnlMain.Visible = True

    End Sub

    ''' <summary>
    ''' Builds a new comment run from the template file and puts it at the start of the first body
    ''' paragraph, then saves the file.
    ''' </summary>
    Private Sub Add_Click()
        Dim nNewID As Integer
        Dim xdd As XmlDocument = getWordMLDoc()
        Dim xnm As XmlNamespaceManager = GetNameSpaceManager(xdd)
        Dim xnl As XmlNodeList
        Dim xnNode As XmlNode
        Dim xddNew As XmlDocument
        Dim xnCmntTemplate, xnNew As XmlNode

        Try

            ' the new annotation's id is one past the highest id in the file

            xnl = xdd.DocumentElement.SelectNodes("//aml:annotation/@aml:id", xnm)

            For Each xnNode In xnl
                ' Ids are compared numerically through late binding. For example, ids "3" and "12"
                ' give 12, so the new id is 13; a file with no annotations gives 1.
                If xnNode.Value > nNewID Then nNewID = xnNode.Value
            Next

            nNewID = nNewID + 1    ' assign a new unique number to the annotation

            ' need to find if this is the first comment in the file

            xnNode = xdd.DocumentElement.SelectSingleNode("/w:wordDocument/w:body/wx:sect/wx:sub-section/w:p", xnm)

            ' Falls back to the first paragraph anywhere when the usual section/sub-section layout
            ' is missing. If no paragraph exists at all, nothing is saved, yet bExit is still set.
            If xnNode Is Nothing Then
                xnNode = xdd.DocumentElement.SelectSingleNode("//w:p[1]", xnm) ' find wherever the first paragraph is
            End If


            If Not xnNode Is Nothing Then

                ' load comments from saved snippets and insert it at start of body of document

                xddNew = New XmlDocument
                xddNew.Load(Server.MapPath("WordCommentFragment.xml"))

                ' The manager was built from the target file's root, so the template must declare
                ' the same namespace URIs for these prefixes to resolve.
                xnCmntTemplate = xddNew.DocumentElement.SelectSingleNode("//w:r", xnm)
                xnCmntTemplate.SelectSingleNode("//@aml:id", xnm).Value = nNewID
                xnCmntTemplate.SelectSingleNode("//@aml:author", xnm).Value = Session("UserName")
                xnCmntTemplate.SelectSingleNode("//@aml:createdate", xnm).Value = Now.ToString("s")
                xnCmntTemplate.SelectSingleNode("//@w:initials", xnm).Value = "AUTO"
                xnCmntTemplate.SelectSingleNode("//aml:annotation[@aml:id='" & nNewID & "']//w:t", xnm).InnerText = txtAdd.Text

                ' The template node belongs to xddNew, so it must be imported into xdd before it
                ' can be attached there.
                xnNew = xdd.ImportNode(xnCmntTemplate, True)    ' inserts comment into the file
                xnNode.PrependChild(xnNew)

                ' if you need to do font specific formatting but still be in the wordmlpackage
                ' you will end up making some changes in <w:rPr> tag


                saveWordMLDoc(xdd)

            End If

            bExit = True

        Catch ex As Exception
            Response.Write("Unexpected error while attempting to add a comment. Changes have not been made.")
            Exit Sub

        End Try

    End Sub

    Private Sub Edit()

        pnlMain.Visible = True

        Dim xdd As XmlDocument
        Dim xnm As XmlNamespaceManager
        Dim nCount As Integer
        Dim sbText As Text.StringBuilder
        Dim xnl As XmlNodeList
        Dim xn As XmlNode

        Try
            xdd = getWordMLDoc()
            xnm = GetNameSpaceManager(xdd)

            ' collect the text of the selected annotation
            xnl = xdd.DocumentElement.SelectNodes("//aml:annotation[@aml:id=" & XPathLiteral(nID) & "]//w:t", xnm)

            If Not xnl Is Nothing Then

                sbText = New Text.StringBuilder

                For Each xn In xnl
                    If nCount > 0 Then sbText.Append(" ")
                    sbText.Append(xn.InnerText)
                    nCount = nCount + 1
                Next

                txtAdd.Text = sbText.ToString

            End If
        Catch
            Response.Write("Unexpected error while attempting to load the comment.")
            Exit Sub
        End Try

    End Sub

    Private Sub Edit_Click()
        Dim xdd As XmlDocument = getWordMLDoc()
        Dim xnm As XmlNamespaceManager = GetNameSpaceManager(xdd)
        Dim xddNew As XmlDocument
        Dim xnNode, xnAnnotation, xnCmntTemplate, xnCmmtContent As XmlNode


        Try
            ' If no annotation has this id, xnNode is Nothing, the next line throws, and the catch
            ' reports the error without saving.
            xnNode = xdd.DocumentElement.SelectSingleNode("//aml:annotation[@aml:id=" & XPathLiteral(nID) & "]/aml:content", xnm)
            xnAnnotation = xnNode.ParentNode

            xddNew = New XmlDocument
            xddNew.Load(Server.MapPath("WordCommentFragment.xml"))

            xnCmntTemplate = xddNew.DocumentElement.SelectSingleNode("//aml:annotation/aml:content", xnm)

            ' The old content is swapped for a fresh copy of the template content, which drops the
            ' existing runs and their formatting. Only the new text is then written into the first
            ' matching w:t.
            xnAnnotation.RemoveChild(xnAnnotation("aml:content"))

            xnCmmtContent = xdd.ImportNode(xnCmntTemplate, True)
            xnAnnotation.AppendChild(xnCmmtContent)

            ' Format "s" gives a sortable timestamp such as yyyy-MM-ddTHH:mm:ss.
            xnAnnotation.SelectSingleNode("@aml:createdate", xnm).Value = Now.ToString("s")

            xnAnnotation.SelectSingleNode("//aml:annotation[@aml:id=" & XPathLiteral(nID) & "]//w:t", xnm).InnerText = txtAdd.Text

            saveWordMLDoc(xdd)

            bExit = True
        Catch
            Response.Write("Unexpected error while attempting to edit the comment. Changes have not been made.")
            Exit Sub
        End Try
    End Sub


    Private Sub Delete()
        ' just show the delete button panel and have the user click an approve button

        pnlDelete.Visible = True
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click

        Dim xdd As XmlDocument = getWordMLDoc()
        Dim xnm As XmlNamespaceManager = GetNameSpaceManager(xdd)
        Dim xnl As XmlNodeList
        Dim xn As XmlNode

        ' Every element with that id is removed, not just the first. There is no Try here, and the
        ' file is saved even when nothing matched.
        xnl = xdd.DocumentElement.SelectNodes("//aml:annotation[@aml:id=" & XPathLiteral(nID) & "]", xnm)

        If Not xnl Is Nothing Then
            For Each xn In xnl
                xn.ParentNode.RemoveChild(xn)
            Next
        End If

        saveWordMLDoc(xdd)

        RefreshParent()
        CloseMe()

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        CloseMe()
    End Sub

    Private Sub imgClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgClose.Click
        CloseMe()
    End Sub

    Private Sub imgEnter_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgEnter.Click

        ' sAction comes from the query string, which is re-read on this postback, so it still
        ' selects add or edit.
        If LCase(sAction) = "add" Then
            Add_Click()
        Else
            Edit_Click()
        End If


        If bExit = True Then
            RefreshParent()
            CloseMe()
        End If

    End Sub

    Private Sub RefreshParent()
        ' The "enter" and "close" keys differ, so both scripts are emitted. The reload runs before
        ' the window closes.
        Page.RegisterStartupScript("enter", "<script>window.opener.location=window.opener.location;</script>")
    End Sub

    Private Sub CloseMe()
        Page.RegisterStartupScript("close", "<script>window.close();</script>")
    End Sub

    Private Function getWordMLDoc() As XmlDocument
        Dim xddReturn As XmlDocument

        xddReturn = New XmlDocument

        With xddReturn
            .PreserveWhitespace = True

            ' PreserveWhitespace keeps text and spacing in the WordML exactly as stored when the
            ' file is saved back.
            .Load(GetPathInApplication(MapPath(sDocument)))
        End With

        Return xddReturn

    End Function
    Private Sub saveWordMLDoc(ByVal xddToSave As XmlDocument)

        Dim sPath As String

        sPath = System.AppDomain.CurrentDomain.BaseDirectory

        Dim sFullPath As String = GetPathInApplication(sPath & sDocument)

        ' The existing file is deleted first, then the whole DOM is written to the same path.
        Kill(sFullPath)
        xddToSave.Save(sFullPath)

    End Sub

    Friend Shared Function GetPathInApplication(ByVal sCandidate As String) As String
        ' The trailing separator stops a sibling folder from passing the check. With root C:\app\,
        ' the path C:\app2\x.xml is rejected.
        Dim sRoot As String = Path.GetFullPath(System.AppDomain.CurrentDomain.BaseDirectory)
        If Not sRoot.EndsWith(Path.DirectorySeparatorChar.ToString()) Then sRoot = sRoot & Path.DirectorySeparatorChar
        ' GetFullPath resolves ".." segments before the comparison, and the prefix test ignores
        ' case.
        Dim sFull As String = Path.GetFullPath(sCandidate)
        If Not sFull.ToLower().StartsWith(sRoot.ToLower()) Then
            Throw New UnauthorizedAccessException("Document path is outside the application folder.")
        End If
        Return sFull
    End Function
    ' The ID from the query string as an XPath string literal: it is compared, never read as XPath.
    Private Function XPathLiteral(ByVal sValue As String) As String
        ' Quoting is chosen by content. O'Brien is wrapped in double quotes. a'b"c, which has both
        ' quote kinds, becomes concat('a',"'",'b"c').
        If InStr(sValue, "'") = 0 Then Return "'" & sValue & "'"
        If InStr(sValue, """") = 0 Then Return """" & sValue & """"
        Return "concat('" & Replace(sValue, "'", "',""'"",'") & "')"
    End Function
    Private Function GetNameSpaceManager(ByVal xdd As XmlDocument) As XmlNamespaceManager

        Dim xnm As XmlNamespaceManager

        xnm = New XmlNamespaceManager(xdd.NameTable)
        ' Only prefixed declarations (xmlns:x) are copied. A default namespace has an empty prefix
        ' and is not added, so every XPath here must use prefixes declared on the root.
        For Each oAttrib As XmlAttribute In xdd.DocumentElement.Attributes
            If oAttrib.Prefix = "xmlns" Then
                xnm.AddNamespace(oAttrib.LocalName, oAttrib.Value)
            End If
        Next

        ' Add additional namespace for unlockdata  so it doesn't have to be in each document root

        xnm.AddNamespace("ud2", "urn:schemas-microsoft-com.office11demos.unlockdata")
        ' The second mapping uses the same prefix with the value of Session("Scenario") appended
        ' to the URI.
        xnm.AddNamespace("ud2", "urn:schemas-microsoft-com.office11demos.unlockdata:" & Session("Scenario"))


        Return xnm

    End Function
End Class
