Option Strict Off
Option Explicit On

''' <summary>
''' ASP.NET derives a concrete class from the ascx markup, so this base stays MustInherit.
''' </summary>
Public MustInherit Class Banner
    Inherits System.Web.UI.UserControl

    Public sCompanyName As String
    Public sApplicationName As String
    Public sLogo As String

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

    ''' <summary>
    ''' Read again on every load, so the banner reflects the session values of the current request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        sCompanyName = CStr(Session.Item("CompanyName"))
        sLogo = CStr(Session.Item("CompanyLogo"))
        sApplicationName = CStr(Session.Item("ApplicationName"))
    End Sub

End Class
