Public Class Data
    Inherits System.Web.UI.Page
    Protected WithEvents rptData As System.Web.UI.WebControls.Repeater
    Protected WithEvents cmdEnter As System.Web.UI.WebControls.Button

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
            GetData()
        End If

    End Sub

    'This function is for loading the data items from the session variable dstInput into the screen
    Private Sub GetData()
        rptData.DataSource = Session("dstInput").Tables("DataItems")
        rptData.DataBind()
    End Sub

    'This function is for saving the data from the screen to the session variable dstInput
    Private Sub ReplaceData()
        Dim itmData As System.Web.UI.WebControls.RepeaterItem
        Dim dtbItems As DataTable = Session("dstInput").Tables("DataItems")
        For Each itmData In rptData.Items
            dtbItems.Rows(itmData.ItemIndex)("DataValue") = CType(itmData.FindControl("txtDataValue"), System.Web.UI.WebControls.TextBox).Text
        Next
    End Sub

    Private Sub cmdEnter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEnter.Click
        ReplaceData()
        Response.Redirect("Create.aspx")
    End Sub

End Class
