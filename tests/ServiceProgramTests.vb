Imports System.IO
Imports System.Net
Imports Xunit

''' <summary>The service program (012) as the tests start it: under Mono, Enter on its standard input stops it.</summary>
Friend Module ServiceProgram
    ''' <summary>
    ''' Climbs four directories from the test output folder into the service project's build output.
    ''' </summary>
    Public ReadOnly Exe As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "012_LanraLor", "src", "bin", "Debug", "net48", "LanraLor.exe"))

    Public Function Start(ByVal program As String, ByVal folder As String) As Process
        ' The program runs as an argument to mono, quoted for paths with spaces; UseShellExecute
        ' must be False to redirect standard input, which the tests use to send Enter.
        Dim info As New ProcessStartInfo("mono", """" & program & """") With {.WorkingDirectory = folder, .UseShellExecute = False, .RedirectStandardInput = True}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(info)
    End Function
End Module

''' <summary>
''' The service program as a user starts it: LanraLor.exe under Mono in a folder of its own (its
''' data folder is "data" beside it), answering WCF and Remoting until Enter stops it.
''' </summary>
Public Class ServiceProgramTests
    ''' <summary>
    ''' The program's default basic endpoint; only the setup test moves that port, in a copied
    ''' config.
    ''' </summary>
    Private Const SystemSvcURL As String = "http://127.0.0.1:8731/BelnoVio/SystemSvc/Basic"

    Private Function GetApplicationInfo() As String
        Using client As New WebClient()
            client.Headers.Add("Content-Type", "text/xml; charset=utf-8")
            ' basicHttpBinding dispatches on this SOAPAction, and the body is a bare SOAP 1.1
            ' envelope, so no generated client is needed.
            client.Headers.Add("SOAPAction", """http://LanraLor.com/WebService/2009/07/ISystemSvc/GetApplicationInfo""")
            Return client.UploadString(SystemSvcURL, "<s:Envelope xmlns:s=""http://schemas.xmlsoap.org/soap/envelope/""><s:Body><GetApplicationInfo xmlns=""http://LanraLor.com/WebService/2009/07""/></s:Body></s:Envelope>")
        End Using
    End Function

    <Fact>
    Public Sub TheServiceStartsAnswersAndStopsOnEnter()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "LanraLorService" & Guid.NewGuid.ToString("N"))
        ' The program's data folder is "data" beside its working directory; License.xml must
        ' appear there.
        Directory.CreateDirectory(Path.Combine(folder, "data"))
        Using service As Process = ServiceProgram.Start(ServiceProgram.Exe, folder)
            Try
                Dim info As String = Nothing
                Dim deadline As Date = Now.AddSeconds(90)
                ' Polls every half second for up to 90 seconds; a WebException means the endpoint
                ' is not up yet, and info keeps the last answer for the assertions.
                Do While Now < deadline
                    Try
                        info = GetApplicationInfo()
                        If info.Contains("<AppInitialized>true</AppInitialized>") Then Exit Do
                    Catch ex As WebException
                    End Try
                    Threading.Thread.Sleep(500)
                Loop
                Assert.Contains("<AppInitialized>true</AppInitialized>", info)
                Assert.Contains("<LicenseValid>true</LicenseValid>", info)
                ' 36 characters of hex digits and hyphens: a GUID in its usual form.
                Assert.Matches("<SessionID>[0-9a-f-]{36}</SessionID>", info)
                Assert.True(File.Exists(Path.Combine(folder, "data", "License.xml")))

                Using client As New WebClient()
                    Assert.Contains("RemoteServer", client.DownloadString("http://127.0.0.1:7007/RemoteMatrixObject.soap?wsdl"))
                End Using

                ' An empty line is the Enter that stops the program; it must then exit on its own
                ' with code 0.
                service.StandardInput.WriteLine()
                Assert.True(service.WaitForExit(30000))
                Assert.Equal(0, service.ExitCode)
                ' the album art cache's index is written at stop, so the cached images are kept for the next start
                Dim version As FileVersionInfo = FileVersionInfo.GetVersionInfo(ServiceProgram.Exe)
                ' Built from the exe's own version resource: common application data, then
                ' company, product and version.
                Dim appData As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), version.CompanyName, version.ProductName, version.ProductVersion)
                ' FileInfo.Length throws when the file is missing, so this checks both that the
                ' index exists and that it has content.
                Assert.NotEqual(0L, New FileInfo(Path.Combine(appData, "AlbumCacheIndex.bin")).Length)
            Finally
                ' Only a program still running after a failed assertion is killed.
                If Not service.HasExited Then service.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub TheServiceStartsWhileAClientPollsTheMusicLibrary()
        Dim folder As String = SavedConfig.DemoFolder()
        Dim library As Remote.iMediaLibrary = SavedConfig.Client(Of Remote.iMediaLibrary)("RemoteMediaLibraryObject.soap")
        Dim polling As Boolean = True
        ' Polls the Remoting library every 50 ms from before the service starts; failures while it
        ' is down are swallowed.
        Dim poller As New Threading.Thread(Sub()
                                               Do While polling
                                                   Try
                                                       library.GetMediaLibraryTypes()
                                                   Catch ex As Exception
                                                   End Try
                                                   Threading.Thread.Sleep(50)
                                               Loop
                                           End Sub)
        poller.Start()
        Dim initialized As Boolean
        Dim services As BelnoVio.MediaItem2 = Nothing
        ' After runs this once its wait for initialization ends: it stops the poller first so no
        ' call overlaps the stop, then reads the results through WCF.
        SavedConfig.After(folder, Sub()
                                      polling = False
                                      poller.Join()
                                      initialized = SavedConfig.Svc().GetApplicationInfo().AppInitialized
                                      services = SavedConfig.Svc().GetMusicServicesForZone2(0)
                                  End Sub)
        Assert.True(initialized)
        Assert.NotNull(services)
        Directory.Delete(folder, True)
    End Sub
End Class
