Public MustInherit Class SummaryProjectNotes
    Inherits System.Web.UI.UserControl

    Public sFolder As String

    Public dsToPass As DataSet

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
        If Not IsPostBack Then
            hypNotes.NavigateUrl = "Summary.aspx?Folder=" & sFolder & "&Notes=False"

            dsProject = CType(dsToPass, ProjectFolder) 'set value to strongly typed dataset
            DataGrid1.DataBind()
        End If
    End Sub

    Private Sub imgAdd_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgAdd.Click

        Page.RegisterStartupScript("window", "<script>window.open('ProjectNoteAdd.aspx?Folder=" & Server.UrlEncode(sFolder) & "','win','height=200,width=525,status=no,toolbar=no,menubar=no,location=no;')</script>")

    End Sub

End Class
