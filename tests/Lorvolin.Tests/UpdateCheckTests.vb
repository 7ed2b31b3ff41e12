Imports System.Net
Imports Checker = Lorvolin.UpdateCheck.UpdateCheck

Namespace UpdateCheckTests

    ''' <summary>
    ''' The update check (Help, and at start) against a server the test starts on a free loopback
    ''' port, serving the update-information XML the way the stand-in in stubs/UpdateServer does. The
    ''' check asks the address the program names, pointed at that server by the setting
    ''' UpdateServerBaseAddress of its .config, as in each edition's exe.config.
    ''' </summary>
    Public Class UpdateCheckTests

        ''' <summary>
        ''' The running program's version, which CheckStart compares with (the core's
        ''' My.Application.Info: the edition's exe, or the core itself under the test host, which has none).
        ''' </summary>
        Private Shared ReadOnly Running As Version = If(Reflection.Assembly.GetEntryAssembly(), GetType(Checker).Assembly).GetName().Version

        <Fact>
        Public Sub ANewerVersionOnTheServerGivesItsUpdateText()
            Dim check As Object() = Served(New Version(Running.Major + 1, 0, 0, 0), "Version 2 draws risers.")
            Assert.Equal(New Object() {True, False, "Version 2 draws risers."}, check)
        End Sub

        <Fact>
        Public Sub TheRunningVersionOnTheServerIsTheLatest()
            Dim check As Object() = Served(Running, "Not shown.")
            Assert.Equal(New Object() {True, True, Nothing}, check)
        End Sub

        <Fact>
        Public Sub WithNoServerTheCheckFailsAtOnce()
            Dim watch As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
            Dim check As Object() = Checked("http://127.0.0.1:" & FreePort() & "/")
            Assert.True(watch.ElapsedMilliseconds < 2000, watch.ElapsedMilliseconds & " ms")
            Assert.Equal(New Object() {False, False, Nothing}, check)
        End Sub

        ''' <summary>Runs a check against a server that answers with this version and text.</summary>
        Private Shared Function Served(ByVal version As Version, ByVal update As String) As Object()
            Dim address As String = "http://127.0.0.1:" & FreePort() & "/"
            Dim xml As Byte() = Text.Encoding.UTF8.GetBytes("<UpdateInfo><Version>" & version.ToString() & "</Version><Text>" & update & "</Text></UpdateInfo>")
            Using server As New HttpListener()
                server.Prefixes.Add(address)
                server.Start()
                Dim answer = Threading.Tasks.Task.Run(Sub()
                                                          Dim context As HttpListenerContext = server.GetContext()
                                                          context.Response.OutputStream.Write(xml, 0, xml.Length)
                                                          context.Response.Close()
                                                      End Sub)
                Dim check As Object() = Checked(address)
                answer.Wait()
                Return check
            End Using
        End Function

        ''' <summary>
        ''' CheckStart's result, IsLatestVer and UpdateInfo of the Japanese edition's check, run in a
        ''' domain whose .config gives the setting this base address.
        ''' </summary>
        Private Shared Function Checked(ByVal baseAddress As String) As Object()
            Dim config As String = IO.Path.GetTempFileName()
            IO.File.WriteAllText(config, "<configuration><appSettings><add key=""UpdateServerBaseAddress"" value=""" & baseAddress & """/></appSettings></configuration>")
            Dim domain As AppDomain = AppDomain.CreateDomain("UpdateCheck", Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = config})
            Try
                Return CType(domain.CreateInstanceAndUnwrap(GetType(CheckRun).Assembly.FullName, GetType(CheckRun).FullName), CheckRun).Run()
            Finally
                AppDomain.Unload(domain)
                IO.File.Delete(config)
            End Try
        End Function

        Private Shared Function FreePort() As Integer
            Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
            Return port
        End Function
    End Class

    ''' <summary>The check as the Japanese edition's main window makes it, with the address it names.</summary>
    Public Class CheckRun
        Inherits MarshalByRefObject

        Public Function Run() As Object()
            Dim check As New Checker("PPGDSS40JP", "https://update.example/search/tool/PPG40JP_UpdateInfo.xml")
            Return New Object() {check.CheckStart(False), check.IsLatestVer, check.UpdateInfo}
        End Function
    End Class
End Namespace
