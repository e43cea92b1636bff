Public Class Documents
    Inherits System.Web.UI.Page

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
    Protected WithEvents chkList As System.Web.UI.WebControls.CheckBoxList
    Protected WithEvents cmdEnter As System.Web.UI.WebControls.Button

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
            GetData()
        End If

    End Sub

    'This function is for loading documents from the session variable dstInput into the screen
    Private Sub GetData()
        Dim sName As String
        Dim sDesc As String
        Dim dtbBind As DataTable
        Dim drwCurrent As DataRow
        dtbBind = Session("dstInput").Tables("Documents")
        Try
            For Each drwCurrent In dtbBind.Rows
                sName = drwCurrent("Name")
                sDesc = drwCurrent("Description")
                chkList.Items.Add("<Span onmouseover='RollOver(this,0,""" & sDesc & """,""CheckBoxHover"")' onmouseout='RollOver(this,1,"""", ""CheckBox"")'> " + sName + "</Span>")
                If drwCurrent("Selected") Then
                    chkList.Items(chkList.Items.Count - 1).Selected = True
                End If
            Next
        Catch
        End Try

    End Sub

    'This function is for saving the data from the screen to the session variable dstInput
    Private Sub ReplaceData()
        Dim nIdx As Integer
        Dim drwCurrent As DataRow
        Dim dtbDocs As DataTable
        Try
            dtbDocs = Session("dstInput").Tables("Documents")
            For Each drwCurrent In dtbDocs.Rows
                drwCurrent("Selected") = chkList.Items(nIdx).Selected
                nIdx += 1
            Next
        Catch
        End Try

    End Sub

    'This is a temporary function that can be used to return the values in session over to an application
    'that will then run all the documents for a perfomance test
    Private Sub ReturnSelected()
        Dim drwCurrent As DataRow
        Dim dtbDocs As DataTable
        Try
            dtbDocs = Session("dstInput").Tables("Documents")
            For Each drwCurrent In dtbDocs.Rows
                If drwCurrent("Selected") Then
                    Response.Write(drwCurrent("XMLFile"))
                End If
            Next
        Catch
        End Try
    End Sub

    Private Sub cmdEnter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEnter.Click
        ReplaceData()
        Response.Redirect("Data.aspx")
    End Sub

End Class
