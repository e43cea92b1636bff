Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Web
Imports System.Web.UI.WebControls

''' <summary>
''' Summary.ProcessOneProject fills the public fields after LoadControl and before Controls.Add, so
''' they are already set when Page_Load builds the links.
''' </summary>
Public MustInherit Class SummaryProject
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

    Public sFolder As String
    Public nCountDocuments, nCountNotes, nCountTasks As Integer
    Public sSize, sCreator, sDate As String
    Protected WithEvents Documents As System.Web.UI.WebControls.HyperLink
    Protected WithEvents Notes As System.Web.UI.WebControls.HyperLink
    Protected WithEvents Summary As System.Web.UI.WebControls.HyperLink
    Protected WithEvents Tasks As System.Web.UI.WebControls.HyperLink
    Protected WithEvents Delete As System.Web.UI.WebControls.HyperLink

    ''' <summary>
    ''' Each link reloads Summary.aspx with a single flag, which that page saves to the session so
    ''' the pane stays on. sFolder is joined into the URLs as it is.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, _
                ByVal e As System.EventArgs) Handles MyBase.Load
        With Me.Summary
            .NavigateUrl = "Summary.aspx?Folder=" & sFolder & "&Summary=True"
            .ToolTip = "Show Cross-Document Summary Pane"
        End With

        With Me.Documents
            .NavigateUrl = "Summary.aspx?Folder=" & sFolder & "&Docs=True"
            .ToolTip = "Show Documents Pane"
        End With

        With Me.Notes
            .NavigateUrl = "Summary.aspx?Folder=" & sFolder & "&Notes=True"
            .ToolTip = "Show Notes Pane"
        End With

        With Me.Tasks
            .NavigateUrl = "Summary.aspx?Folder=" & sFolder & "&Tasks=True"
            .ToolTip = "Show Tasks Pane"
        End With

        With Me.Delete
            ' No Prompt value is sent, so Summary.aspx shows the confirmation panel before
            ' anything is deleted.
            .NavigateUrl = "Summary.aspx?Folder=" & sFolder & "&Delete=Remove"
        End With
    End Sub

End Class
