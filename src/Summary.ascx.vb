Public MustInherit Class Summary1
    Inherits System.Web.UI.UserControl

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

    Protected WithEvents hlk As System.Web.UI.WebControls.HyperLink
    Public sPageTitle As String
    Public nCountProjects As Integer
    Public nCountDocuments As Integer
    Public sSize As String
    Public sFolder As String
    Public sCreator As String
    Public sDate As String

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        With hlk
            .Text = sFolder
            If sFolder <> "n/a" Then
                .NavigateUrl = "Summary.aspx?Folder=" & Server.UrlEncode(sFolder)
            Else
                .NavigateUrl = "Summary.aspx"
            End If
        End With


    End Sub

End Class
