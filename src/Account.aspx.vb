' A customer lookup page where the user picks a customer by account number or by company name from
' a drop-down bound to the session's "Customers" table, optionally narrowed by a prefix filter.
' RefreshList binds and filters the list, and on postback it hands the selected text to
' PopulateControls, which copies the matching row into text boxes named "txt" plus the column
' name. The lookup buttons switch which drop-down, text box and filter controls are visible. On
' Enter, ReplaceData writes the boxes back into the first row of the session's "Customer" table,
' and the page redirects to Documents.aspx.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Text
Imports System.Convert
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Public Class Account
    Inherits System.Web.UI.Page
    Public dstDataSet As DataSet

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
        ' Focus is placed on the account number box on the first request only.
        If IsPostBack = False Then
            dstDataSet = Session("dstInput")
            SetInitialFocus(txtAccountNumber, "Form1")
        End If
    End Sub
    ''' <summary>
    ''' Calls are late bound under Option Strict Off, so a missing session entry or table throws
    ''' here, and every caller swallows that in its own Try block.
    ''' </summary>
    Private Function GetTable(ByVal sName As String) As DataTable
        Return Session.item("dstInput").Tables(sName)
    End Function
    ''' <summary>
    ''' Filters the customer view on sColumn, rebinds ddn to it, and on postback refills the text
    ''' boxes. Any exception leaves the list and the boxes as they were.
    ''' </summary>
    Private Sub RefreshList(ByVal sColumn As String, ByVal ddn As DropDownList, ByVal sSearchString As String)
        Try
            Dim vue As DataView
            vue = GetTable("Customers").DefaultView
            vue.Sort = "Customer ASC"
            ' Prefix match: a search of Ac'me gives the filter "Customer like 'Ac''me*'", with
            ' quotes doubled for DataView expression syntax. An empty search, or one starting with
            ' "<", matches every row.
            If sSearchString <> "" And Left(sSearchString, 1) <> "<" Then
                vue.RowFilter = sColumn & " like '" & Replace(sSearchString, "'", "''") & "*'"
            Else
                vue.RowFilter = sColumn & " like '*'"
            End If
            With ddn
                .DataSource = vue
                .DataTextField = sColumn
                .DataBind()
            End With
            ' After rebinding, the boxes follow the item the list now reports as selected. An
            ' empty list clears them instead.
            If IsPostBack Then
                If ddn.Items.Count = 0 Then
                    PopulateControls(sColumn, "")
                Else
                    PopulateControls(sColumn, ddn.SelectedItem.Text)
                End If
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Sets an exact-match filter on the same DefaultView that RefreshList uses, replacing its
    ''' prefix filter. The drop-down is not rebound here, so its items stay as they are.
    ''' </summary>
    Private Sub PopulateControls(ByVal sColumn As String, ByVal sValue As String)
        Dim vue As DataView
        Dim col As DataColumn
        Dim txt As TextBox
        Try
            vue = GetTable("Customers").DefaultView
            vue.RowFilter = sColumn & " = '" & Replace(sValue, "'", "''") & "'"

            ' If no row matches a non-empty value, vue.Item(0) throws on the first box found. The
            ' loop then stops, leaving all the boxes unchanged.
            For Each col In vue.Table.Columns
                ' Columns with no text box named "txt" plus the column name are skipped.
                txt = Me.FindControl("txt" & col.ColumnName)
                If txt IsNot Nothing Then
                    If sValue = "" Then
                        txt.Text = ""
                    Else
                        If IsDBNull(vue.Item(0)(col.ColumnName)) Then
                            txt.Text = ""
                        Else
                            ' The cell value becomes a string by implicit conversion, which Option
                            ' Strict Off allows.
                            txt.Text = vue.Item(0)(col.ColumnName)
                        End If
                    End If
                End If
            Next
        Catch
        End Try
    End Sub
    Private Sub txtFilterCompany_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFilterCompany.TextChanged
        RefreshList("Customer", ddnCustomers, txtFilterCompany.Text)
    End Sub
    Private Sub txtFilterAccount_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFilterAccount.TextChanged
        RefreshList("AccountNumber", ddnAccountNumbers, txtFilterAccount.Text)
    End Sub
    ''' <summary>
    ''' Account mode shows the account drop-down and a customer text box, hides all filter controls,
    ''' and reloads every account with an empty search.
    ''' </summary>
    Private Sub cmdLookup_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdLookup.Click
        cmdLookup.BorderStyle = System.Web.UI.WebControls.BorderStyle.Inset
        cmdLookupCompany.BorderStyle = System.Web.UI.WebControls.BorderStyle.None
        ddnAccountNumbers.Visible = True
        txtAccountNumber.Visible = False
        txtCustomer.Visible = True
        ddnCustomers.Visible = False
        cmdFilterCompany.Visible = False
        cmdFilterAccountOff.Visible = False
        txtFilterAccount.Visible = False
        txtFilterCompany.Visible = False
        cmdFilterCompanyOff.Visible = False
        lblSearchText1.Visible = False
        lblSearchText2.Visible = False
        cmdFilterAccount.Visible = True

        RefreshList("AccountNumber", ddnAccountNumbers, "")

    End Sub
    ''' <summary>
    ''' Company mode mirrors account mode: it shows the company drop-down and an account text box,
    ''' then reloads every customer.
    ''' </summary>
    Private Sub cmdLookupCompany_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdLookupCompany.Click

        cmdLookupCompany.BorderStyle = System.Web.UI.WebControls.BorderStyle.Inset
        cmdLookup.BorderStyle = System.Web.UI.WebControls.BorderStyle.None
        txtAccountNumber.Visible = True
        ddnAccountNumbers.Visible = False
        ddnCustomers.Visible = True
        txtCustomer.Visible = False
        cmdFilterAccount.Visible = False
        cmdFilterAccountOff.Visible = False
        cmdFilterCompanyOff.Visible = False
        txtFilterAccount.Visible = False
        txtFilterCompany.Visible = False
        lblSearchText1.Visible = False
        lblSearchText2.Visible = False
        cmdFilterCompany.Visible = True

        RefreshList("Customer", ddnCustomers, "")

    End Sub
    ''' <summary>
    ''' Reapplies the current company filter text. It runs the same call as the TextChanged handler.
    ''' </summary>
    Private Sub cmdFilterCompanyOff_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdFilterCompanyOff.Click
        RefreshList("Customer", ddnCustomers, txtFilterCompany.Text)
    End Sub
    Private Sub cmdFilterAccountOff_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdFilterAccountOff.Click
        RefreshList("AccountNumber", ddnAccountNumbers, txtFilterAccount.Text)
    End Sub

    ''' <summary>
    ''' Only reveals the filter box. The list is filtered once its text changes or the off button is
    ''' clicked.
    ''' </summary>
    Private Sub cmdFilterAccount_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdFilterAccount.Click
        txtFilterAccount.Visible = True
        cmdFilterAccount.Visible = False
        cmdFilterAccountOff.Visible = True
        lblSearchText1.Visible = True
    End Sub
    Private Sub cmdFilterCompany_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdFilterCompany.Click
        txtFilterCompany.Visible = True
        cmdFilterCompany.Visible = False
        cmdFilterCompanyOff.Visible = True
        lblSearchText2.Visible = True
    End Sub

    Private Sub ddnAccountNumbers_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddnAccountNumbers.SelectedIndexChanged
        PopulateControls("AccountNumber", ddnAccountNumbers.SelectedItem.Text)
    End Sub

    Private Sub ddnCustomers_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddnCustomers.SelectedIndexChanged
        PopulateControls("Customer", ddnCustomers.SelectedItem.Text)
    End Sub
    ''' <summary>
    ''' Emits a script that focuses ctl by its UniqueID inside the form named sFormName on window
    ''' load. The fixed key "InitialFocus" lets only one such block register per page. Nothing is
    ''' emitted when the browser reports no JavaScript support.
    ''' </summary>
    Sub SetInitialFocus(ByVal ctl As System.Web.UI.Control, ByVal sFormName As String)
        If ctl.Page.Request.Browser.JavaScript Then
            Dim sb As StringBuilder = New StringBuilder
            sb.Append("<Script Language = 'JavaScript'>")
            sb.Append("function SetInitialFocus()")
            sb.Append("{")
            sb.Append(" document.")
            sb.Append(sFormName)
            sb.Append("['")
            sb.Append(ctl.UniqueID)
            sb.Append("'].focus();")
            sb.Append("}")
            sb.Append("window.onload = SetInitialFocus;")
            sb.Append("</SCRIPT>")
            ctl.Page.RegisterClientScriptBlock("InitialFocus", sb.ToString)
        End If
    End Sub
    ''' <summary>
    ''' Writes into the "Customer" table, not the "Customers" lookup table. Row 0 must exist; if it
    ''' doesn't, the exception is swallowed after Session("Customer") has already been set.
    ''' </summary>
    Private Sub ReplaceData()
        Dim tbl As DataTable
        Dim col As DataColumn
        Dim txt As TextBox
        Try
            tbl = Session.item("dstInput").Tables("Customer")
            ' Stores the customer text in session before the column loop, so this value is kept
            ' even if a later write fails.
            Session.item("Customer") = txtCustomer.Text
            For Each col In tbl.Columns
                txt = Me.FindControl("txt" & col.ColumnName)
                If txt IsNot Nothing Then
                    tbl.Rows(0)(col.ColumnName) = txt.Text
                End If
            Next
        Catch
        End Try
    End Sub
    Private Sub ReturnSelected()
        Dim tbl As DataTable
        Dim col As DataColumn

        Try
            tbl = Session.item("dstInput").Tables("Customer")
            For Each col In tbl.Columns
                ' Values are written one after another with no separator between columns.
                Response.Write(tbl.Rows(0)(col.ColumnName))
            Next
        Catch
        End Try


    End Sub
    Private Sub cmdEnter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEnter.Click
        ' Must run before Redirect, which ends the response so that no code after it executes.
        ReplaceData()
        Response.Redirect("Documents.aspx")
    End Sub
End Class
