Imports System.Web
Imports System.Web.SessionState
Imports System.Data
Imports System.Data.OleDb
Public Class [Global]
    Inherits System.Web.HttpApplication

#Region " Component Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application is started
        Application("OfficeMLDir") = "OfficeML"
        Application("OfficeXSLDir") = "XSLTforOffice"
        Application("BGColor") = "#2254b1"
        Application("BGColor2") = "#6699FF"
    End Sub
		
	Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
		' Fires when the session is started
        Session("ShowSummary") = True
        Session("ShowDocs") = True
        Session("ShowNotes") = True
        Session("ShowTasks") = True
        Dim dstInput As DataSet
        Dim dtCompany As DataTable
        Dim rowCompany As DataRow

        dstInput = LoadDataSet()
        dtCompany = dstInput.Tables("Company")
        ' Rows(0) means the first Company row alone supplies the session's user and scenario
        ' values; if qryCompany returns no rows this throws and the session values are never set.
        rowCompany = dtCompany.Rows(0)
        Session("UserName") = rowCompany("RequestorName")
        Session("UserID") = rowCompany("RequestorID")
        Session("CompanyName") = rowCompany("Company")
        Session("CompanyLogo") = rowCompany("Logo")
        Session("UserEmail") = rowCompany("RequestorEmail")
        Session("UserPhone") = rowCompany("RequestorPhone")
        Session("ApplicationName") = rowCompany("ApplicationName")
        Session("Scenario") = rowCompany("Scenario")
        Session("ScenarioType") = rowCompany("ScenarioType")

        ' Every session keeps its own DataSet copy, so changes made in one session are not seen by
        ' others.
        Session("dstInput") = dstInput

	End Sub
		
	Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
		' Fires at the beginning of each request
	End Sub
		
	Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
		' Fires upon attempting to authenticate the use
	End Sub
		
	Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
		' Fires when an error occurs
	End Sub

	Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
		' Fires when the session ends

        Session.RemoveAll()

	End Sub
		
	Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
		' Fires when the application ends
	End Sub

    ''' <summary>
    ''' Builds one DataSet with the tables Company, Customers, Customer, Documents and DataItems;
    ''' callers look them up by these exact names.
    ''' </summary>
    Public Function LoadDataSet() As DataSet

        Dim dstRet As DataSet

        Dim conDB As OleDbConnection
        Dim AdpDB As OleDbDataAdapter

        dstRet = New DataSet

        ' Server.MapPath resolves OfficeML.mdb relative to the folder of the current request.
        conDB = New OleDbConnection("PROVIDER=Microsoft.Jet.OLEDB.4.0;" & _
                    "DATA Source=" & Server.MapPath("OfficeML.mdb"))

        ' One open connection serves all four fills; Fill leaves an already open connection open,
        ' so the Close below is required.
        conDB.Open()

        AdpDB = New OleDbDataAdapter _
         ("Select * From qryCompany", conDB)

        AdpDB.Fill(dstRet, "Company")

        AdpDB = New OleDbDataAdapter _
         ("Select * From qryCustomers", conDB)

        AdpDB.Fill(dstRet, "Customers")

        Dim dtCustomer As DataTable
        ' Clone copies the columns of Customers but none of its rows.
        dtCustomer = dstRet.Tables("Customers").Clone()
        dtCustomer.TableName = "Customer"

        dstRet.Tables.Add(dtCustomer)

        Dim rowCustomer As DataRow
        ' One empty row is added so that Customer.Rows(0) exists before any values are put in it.
        rowCustomer = dtCustomer.NewRow()
        dtCustomer.Rows.Add(rowCustomer)

        AdpDB = New OleDbDataAdapter _
            ("Select * From qryDocuments", conDB)

        AdpDB.Fill(dstRet, "Documents")

        AdpDB = New OleDbDataAdapter _
         ("Select * From qryDataItems", conDB)

        AdpDB.Fill(dstRet, "DataItems")

       
        conDB.Close()

        Return dstRet

    End Function

    Private Function DBName() As String
        Dim strDat As String
        strDat = System.AppDomain.CurrentDomain.BaseDirectory

        strDat = "PROVIDER=Microsoft.Jet.OLEDB.4.0;" + _
             "DATA Source=" + strDat + "\OfficeML.mdb"

        Return strDat

    End Function

End Class
