Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Copies the built site to a temporary folder and serves it through the start script on a free
''' loopback port, for all the tests of the "Site" collection; ends the server afterwards.
''' </summary>
Public Class SiteFixture
    Implements IDisposable

    Public ReadOnly SiteDir As String
    Public ReadOnly BaseUrl As String
    Private ReadOnly procStart As Process

    Public Sub New()
        Dim sRoot As String = AppDomain.CurrentDomain.BaseDirectory
        ' This walks up from the test binaries' folder, one parent at a time, until it reaches the
        ' folder that holds start.sh, which is the repository root.
        Do Until File.Exists(Path.Combine(sRoot, "start.sh"))
            sRoot = Path.GetDirectoryName(sRoot.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        ' The GUID makes a new folder for each run. Dispose deletes it afterwards.
        SiteDir = Path.Combine(Path.GetTempPath(), "doclibrary-" & Guid.NewGuid().ToString("N"))
        CopySite(Path.Combine(sRoot, "src"), SiteDir)

        ' Port 0 makes the OS pick a free port. The listener is stopped before the script starts,
        ' so the server can bind that port.
        Dim lsn As New TcpListener(IPAddress.Loopback, 0)
        lsn.Start()
        Dim nPort As Integer = CType(lsn.LocalEndpoint, IPEndPoint).Port
        lsn.Stop()
        BaseUrl = "http://127.0.0.1:" & nPort & "/"

        ' The arguments are the script path, the port and the site folder, with both paths quoted
        ' in case they contain spaces.
        Dim psi As New ProcessStartInfo("bash", """" & Path.Combine(sRoot, "start.sh") & """ " & nPort & " """ & SiteDir & """")
        psi.UseShellExecute = False
        procStart = Process.Start(psi)

        ' Banner.aspx is polled once a second. WebExceptions are ignored only until three minutes
        ' have passed, and a script that has already exited fails at once.
        Dim dEnd As Date = Now.AddMinutes(3)
        Do
            Threading.Thread.Sleep(1000)
            If procStart.HasExited Then Throw New InvalidOperationException("The start script ended early.")
            Try
                Using wc As New WebClient
                    wc.DownloadString(BaseUrl & "Banner.aspx")
                End Using
                Exit Do
            Catch ex As WebException When Now < dEnd
            End Try
        Loop
    End Sub

    ''' <summary>The built site without obj/ and without the scenario's project folders.</summary>
    Private Shared Sub CopySite(ByVal sFrom As String, ByVal sTo As String)
        ' The obj folder is skipped, and Proposal is created empty, so the copy holds no earlier
        ' projects.
        Directory.CreateDirectory(sTo)
        For Each sFile As String In Directory.GetFiles(sFrom)
            File.Copy(sFile, Path.Combine(sTo, Path.GetFileName(sFile)))
        Next
        For Each sDir As String In Directory.GetDirectories(sFrom)
            Select Case Path.GetFileName(sDir)
                Case "obj"
                Case "Proposal"
                    Directory.CreateDirectory(Path.Combine(sTo, "Proposal"))
                Case Else
                    CopySite(sDir, Path.Combine(sTo, Path.GetFileName(sDir)))
            End Select
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' kill sends SIGTERM to the script. The fixture then waits up to 30 seconds for it to end
        ' before deleting the site copy.
        Process.Start("kill", "-TERM " & procStart.Id).WaitForExit()
        procStart.WaitForExit(30000)
        Directory.Delete(SiteDir, True)
    End Sub
End Class

''' <summary>
''' This ties the name "Site" to SiteFixture. The fixture is built once before the first test of the
''' collection and disposed after the last.
''' </summary>
<CollectionDefinition("Site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of SiteFixture)
End Class
