Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Lists project tasks in DataGrid1 from a data set supplied by the host. A click on a row's
''' checkbox becomes a redirect to Summary.aspx carrying that row's ID and the new state. The add
''' image opens ProjectTaskAdd.aspx in a popup window.
''' </summary>
Public MustInherit Class SummaryProjectTasks
    Inherits System.Web.UI.UserControl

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
            hypTasks.NavigateUrl = "Summary.aspx?Folder=" & sFolder & "&Tasks=False"

            ' The cast comes before DataBind so that any binding to dsProject sees the passed data
            ' rather than the empty set made in InitializeComponent.
            dsProject = CType(dsToPass, ProjectFolder) 'set value to strongly typed dataset
            DataGrid1.DataBind()
        End If
    End Sub

    Public Sub chkCompleteClick(ByVal sender As Object, ByVal e As EventArgs)

        Dim chk As WebControls.CheckBox = CType(sender, WebControls.CheckBox)
        Dim dgi As DataGridItem = CType(chk.NamingContainer, DataGridItem)
        ' The ID is read from the text of the row's first cell, and a non-numeric cell makes CInt
        ' throw. Status carries the checkbox state as True or False.
        Dim nID As Integer = CInt(dgi.Cells(0).Text)
        Response.Redirect("Summary.aspx?Folder=" & Server.UrlEncode(sFolder) & "&ID=" & nID & "&Status=" & chk.Checked)

    End Sub

    Private Sub imgAdd_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgAdd.Click

        ' Because of the fixed key, a second registration under window in the same request is
        ' ignored.
        Page.RegisterStartupScript("window", "<script>window.open('ProjectTaskAdd.aspx?Folder=" & Server.UrlEncode(sFolder) & "','win','height=200,width=525,status=no,toolbar=no,menubar=no,location=no;')</script>")

    End Sub
End Class
