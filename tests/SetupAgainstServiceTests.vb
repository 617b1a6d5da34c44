Imports System.IO
Imports System.Runtime.Remoting.Channels
Imports Xunit

''' <summary>
''' The setup wizard (005) against the service program (012) run as a user runs it, from a copy in a
''' temp folder whose config moves Remoting and WCF to free ports. The form is driven late-bound and
''' unshown, as in SetupWizardTests; building it needs a display (xvfb-run).
''' </summary>
Public Class SetupAgainstServiceTests
    <Fact>
    Public Sub TheWizardLoadsFromTheServiceShowsTheEvaluationAndFinishSavesIntoConfig()
        Dim bin As String = Path.GetDirectoryName(ServiceProgram.Exe)
        Dim folder As String = Path.Combine(Path.GetTempPath(), "LanraLorSetup" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Path.Combine(folder, "data"))
        For Each f As String In Directory.GetFiles(bin)
            File.Copy(f, Path.Combine(folder, Path.GetFileName(f)))
        Next
        Dim port As Integer = MusicServicesDomain.FreePort()
        Dim configFile As String = Path.Combine(folder, "LanraLor.exe.config")
        File.WriteAllText(configFile, File.ReadAllText(configFile).Replace("key=""httpChannel"" value=""7007""", "key=""httpChannel"" value=""" & port & """").Replace("127.0.0.1:8731", "127.0.0.1:" & MusicServicesDomain.FreePort()))
        Dim settings As Object = GetType(SetupHW.ValroRio).Assembly.GetType("SetupHW.My.MySettings").GetProperty("Default").GetValue(Nothing)
        settings("MachineName") = "127.0.0.1"
        settings("HttpChannel") = port.ToString()

        ' A SOAP client channel another class left in this domain would carry the wizard's calls
        For Each channel As IChannel In ChannelServices.RegisteredChannels
            If TypeOf channel Is IChannelSender AndAlso channel.ChannelName <> "http" Then ChannelServices.UnregisterChannel(channel)
        Next

        Dim ct As New SetupHW.LanraLorInterface
        Using service As Process = ServiceProgram.Start(Path.Combine(folder, "LanraLor.exe"), folder)
            Try
                Dim ready As Boolean = False
                Dim deadline As Date = Now.AddSeconds(30)
                Do Until ready OrElse Now > deadline
                    Dim status As Remote.AppStatus = ct.GetLanraLorStatus()
                    ready = status IsNot Nothing AndAlso status.Initialized
                    If Not ready Then Threading.Thread.Sleep(500)
                Loop
                ' A new service has no matrix until setup names a controller
                ct.SetControllerSettings(New Remote.ControllerSettings With {.Type = Remote.ControllerTypeEnum.LanraLorDemo})

                Dim wizard As Object = Activator.CreateInstance(GetType(SetupHW.ValroRio))
                Try
                    Assert.True(wizard.LoadLanraLorConfig())
                    Dim pages As Object = wizard.Controls("MainSetupTabCtl")
                    pages.SelectedTab = pages.Tabs("License")
                    Assert.Equal("Evaluation License will expire in 30 days", wizard.Controls.Find("LicenseTypeLbl", True)(0).Text)
                    pages.SelectedTab = pages.Tabs("Zones")
                    wizard.Controls.Find("ZonesLB", True)(0).SelectedIndex = 0
                    wizard.Controls.Find("ZoneNameTB", True)(0).Text = "Patio"
                    wizard.FinishSetup()
                Finally
                    wizard.Dispose()
                End Try

                service.StandardInput.WriteLine()
                Assert.True(service.WaitForExit(30000))
                Dim config As String = Directory.GetFiles(Path.Combine(folder, "data")).Single(Function(f) Path.GetFileName(f).ToLowerInvariant() = "config.xml")
                Assert.Contains("<Name>Patio</Name>", File.ReadAllText(config))
                Directory.Delete(folder, True)
            Finally
                If Not service.HasExited Then service.Kill()
            End Try
        End Using
    End Sub
End Class
