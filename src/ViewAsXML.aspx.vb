Public Class ViewAsXML
    Inherits System.Web.UI.Page


#Region " Web Form Designer Generated Code "

    
    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Dim sXMLFile As String = Request.QueryString("XMLFile")
        Dim sXSLFile As String = Request.QueryString("XSLFile")

        Try
            If sXMLFile = "" Then
                Response.Write("XML not provided")
                Exit Sub
            End If
            ' ================ LOAD XML ======================
            Dim xmlDoc As New System.Xml.XmlDocument
            With xmlDoc
                .PreserveWhitespace = True
                .XmlResolver = Nothing
                If InStr(sXMLFile, ":\") > 0 Then
                    .Load(Comment.GetPathInApplication(sXMLFile))
                Else
                    .Load(Comment.GetPathInApplication(Server.MapPath(sXMLFile)))
                End If
            End With

            ' =============== TRANSFORM XML  =================
            If sXSLFile = "" Then
                Response.Buffer = True
                Response.ContentType = "text/xml"
                Response.Write(xmlDoc.InnerXml)
            Else
                ' Instantiate XslTransform component
                Dim xslt As New System.Xml.Xsl.XslTransform

                ' Load XSLT logic  
                If InStr(sXSLFile, ":\") > 0 Then
                    xslt.Load(Comment.GetPathInApplication(sXSLFile))
                Else
                    xslt.Load(Comment.GetPathInApplication(Server.MapPath(sXSLFile)))
                End If

                Dim output As New System.IO.StringWriter
                xslt.Transform(xmlDoc, Nothing, output)
                Response.Write(output.ToString)
            End If

        Catch ex As Exception
            Response.Write("<b>Error attempting to display XML:</b><p></p>")
            Response.Write("The file could not be read or transformed.")
        End Try


    End Sub

End Class
