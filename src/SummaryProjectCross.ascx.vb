Imports System.Web.UI

''' <summary>
''' Builds a table of project documents. On first load, the data set set by the host is cast to
''' ProjectFolder. GetSummary then adds, for each Document row, an Xml control that shows the file
''' through a summary XSLT and a link that opens the file. The host must set sFolder,
''' sDocPathRelative and dsToPass before Load.
''' </summary>
Public MustInherit Class SummaryProjectCross
    Inherits System.Web.UI.UserControl
    Public sDocPathRelative As String
    Public sFolder As String
    Public dsToPass As DataSet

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

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
            hypNotes.NavigateUrl = "Summary.aspx?Folder=" & sFolder & "&Summary=False"

            dsProject = CType(dsToPass, ProjectFolder) 'set value to strongly typed dataset
            GetSummary()

        End If
    End Sub


    Private Sub GetSummary()
        Dim icnt As Integer
        Dim drv As DataRow
        For Each drv In dsProject.Document.Rows
            icnt += 1

            'our link
            Dim lc As New LiteralControl
            ' Odd rows get the grey background, so rows 1, 3 and 5 are shaded and rows 2 and 4 are
            ' plain.
            If icnt Mod 2 = 1 Then
                lc.Text = "<tr bgcolor='lightgrey'><td width='85%'>"
            Else
                lc.Text = "<tr><td width='80%'>"
            End If

            plhMain.Controls.Add(lc)

            'our image
            Dim xml As New WebControls.Xml
            ' The path is a plain join of sDocPathRelative and the file column, so any separator
            ' between them must come from one of the two values.
            xml.DocumentSource = sDocPathRelative & drv("file")

            'apply appropriate xsl transform
            Select Case drv("type")
                Case "doc"
                    xml.TransformSource = Application("OfficeXSLDir") & "/wdSummary.xslt"
                Case "xls"
                    xml.TransformSource = Application("OfficeXSLDir") & "/xlSummary.xslt"
            End Select

            plhMain.Controls.Add(xml)

            'link / url
            lc = New LiteralControl
            ' The path and the name are HTML-encoded because they go inside markup built by
            ' concatenation.
            lc.Text = "</td><td><a href='" & Server.HtmlEncode(sDocPathRelative & drv("file")) & "' target='_blank' title='Open document in Microsoft Office'>" & Server.HtmlEncode(drv("name")) & "</a>"
            plhMain.Controls.Add(lc)

            lc = New LiteralControl
            lc.Text = "</td></tr>"
            plhMain.Controls.Add(lc)
        Next

    End Sub

End Class
