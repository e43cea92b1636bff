' Stand-in for the Jet OLE DB provider (System.Data.OleDb with Microsoft.Jet.OLEDB.4.0), which
' can't be had here. The database named by the connection string's Data Source is read from the
' XML file of the same name ending in .xml (OfficeML.mdb -> OfficeML.xml), whose tables are the
' queries; only "Select * From <query>" is understood.
Imports System.IO
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Private sDataSource As String
        Friend dstData As DataSet

        Public Sub New(ByVal connectionString As String)
            For Each sPart As String In connectionString.Split(";"c)
                Dim nEquals As Integer = sPart.IndexOf("="c)
                If nEquals > 0 AndAlso String.Compare(sPart.Substring(0, nEquals).Trim(), "Data Source", True) = 0 Then
                    sDataSource = sPart.Substring(nEquals + 1).Trim()
                End If
            Next
        End Sub

        Public Sub Open()
            dstData = New DataSet
            dstData.ReadXml(Path.ChangeExtension(sDataSource, ".xml"))
        End Sub

        Public Sub Close()
            dstData = Nothing
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private sSelect As String
        Private conDB As OleDbConnection

        Public Sub New(ByVal selectCommandText As String, ByVal connection As OleDbConnection)
            sSelect = selectCommandText
            conDB = connection
        End Sub

        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Dim mtcQuery As Match = Regex.Match(sSelect, "^\s*Select\s+\*\s+From\s+(\w+)\s*$", RegexOptions.IgnoreCase)
            If Not mtcQuery.Success Then
                Throw New NotSupportedException("Only Select * From <query> is supported: " & sSelect)
            End If
            If conDB.dstData Is Nothing Then
                Throw New InvalidOperationException("The connection is not open.")
            End If
            Dim dtQuery As DataTable = conDB.dstData.Tables(mtcQuery.Groups(1).Value)
            If dtQuery Is Nothing Then
                Throw New ArgumentException("No such query: " & mtcQuery.Groups(1).Value)
            End If
            Dim dtRows As DataTable = dtQuery.Copy()
            dtRows.TableName = srcTable
            dtRows.Namespace = dataSet.Namespace
            dataSet.Merge(dtRows)
            Return dtRows.Rows.Count
        End Function
    End Class

End Namespace
