Imports System.Xml
Imports System.Xml.Xsl
Public MustInherit Class DetailDocumentTransform
    Inherits System.Web.UI.UserControl
    ''' <summary>
    ''' Value is appended to the close link's control ID, so each instance of this control on a page
    ''' gets a distinct "hyp_" ID.
    ''' </summary>
    Public nDivID As Integer
    Public PageTitle As String
    ''' <summary>
    ''' Stylesheet path: it is used directly as TransformSource for Regular views, and passed
    ''' through MapPath for parameterized views.
    ''' </summary>
    Public sXsl As String
    Public xdd As XmlDocument
    Public sLink As String
    Public sType As String
    Public nType As Integer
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
        Protected WithEvents xmlTransform As System.Web.UI.WebControls.Xml
        Protected WithEvents lblError As System.Web.UI.WebControls.Label
        Protected WithEvents imgAdd As System.Web.UI.HtmlControls.HtmlImage
        Protected WithEvents hypClose As System.Web.UI.WebControls.HyperLink

        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            hypClose.Attributes.Add("onclick", "div_Click(this)")
            hypClose.ID = "hyp_" & nDivID
            Try
                xmlTransform.Document = xdd
                ' If nType matches no case, only the document is set and no stylesheet is
                ' assigned.
                Select Case nType
                    Case Detail.TransformType.Regular
                        imgAdd.Visible = False
                        xmlTransform.TransformSource = sXsl

                    Case Detail.TransformType.wdComments
                        imgAdd.Visible = True
                        ' Both values are escaped because they go inside single-quoted JavaScript
                        ' string arguments within an HTML attribute.
                        imgAdd.Attributes.Add("onclick", "NewNote('" + JsString(sLink) + "','" + JsString(sType) + "')")
                        ParameterizedTransform()
                        PageTitle = " " + PageTitle

                    Case Detail.TransformType.xlLinks
                        imgAdd.Visible = False
                        ParameterizedTransform()
                End Select

                lblError.Visible = False
            Catch
                Err.Clear()
                lblError.Text = "Unable to process the XML transformation for this view."
            Finally
                If Not lblError.Text = "" Then
                    lblError.Visible = True
                End If
            End Try
        End Sub

        Private Function JsString(ByVal s As String) As String
            If s Is Nothing Then Return ""
            ' Backslashes are doubled first so the backslashes added by later replacements are not
            ' doubled again; for example it's becomes it\'s.
            Return s.Replace("\", "\\").Replace("'", "\'").Replace("""", "\""").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace("<", "\x3c").Replace(">", "\x3e")
        End Function

        ''' <summary>
        ''' sLink and sType reach the stylesheet as XSLT parameters with an empty namespace URI.
        ''' </summary>
        Private Sub ParameterizedTransform()
            Dim xslt As XslTransform
            xslt = New XslTransform
            xslt.Load(MapPath(sXsl))
            Dim xslArg As New XsltArgumentList
            xslArg.AddParam("sLink", "", sLink)
            xslArg.AddParam("sType", "", sType)
            xmlTransform.TransformArgumentList = xslArg
            xmlTransform.Transform = xslt
        End Sub
End Class
