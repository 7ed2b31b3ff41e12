Imports System.Net
Imports Checker = Lorvolin.UpdateCheck.UpdateCheck

Namespace UpdateCheckTests

    ''' <summary>
    ''' The update check (Help, and at start) against a server the test starts on a free loopback
    ''' port, serving the update-information XML the way the stand-in in stubs/UpdateServer does.
    ''' </summary>
    Public Class UpdateCheckTests

        ''' <summary>
        ''' The running program's version, which CheckStart compares with (the core's
        ''' My.Application.Info: the edition's exe, or the core itself under the test host, which has none).
        ''' </summary>
        Private Shared ReadOnly Running As Version = If(Reflection.Assembly.GetEntryAssembly(), GetType(Checker).Assembly).GetName().Version

        <Fact>
        Public Sub ANewerVersionOnTheServerGivesItsUpdateText()
            Dim check As Checker = Served(New Version(Running.Major + 1, 0, 0, 0), "Version 2 draws risers.")
            Assert.False(check.IsLatestVer)
            Assert.Equal("Version 2 draws risers.", check.UpdateInfo)
        End Sub

        <Fact>
        Public Sub TheRunningVersionOnTheServerIsTheLatest()
            Dim check As Checker = Served(Running, "Not shown.")
            Assert.True(check.IsLatestVer)
            Assert.Null(check.UpdateInfo)
        End Sub

        <Fact>
        Public Sub WithNoServerTheCheckFailsAtOnce()
            Dim check As New Checker("PPGDSS20ENG", "http://127.0.0.1:" & FreePort() & "/PPG20E_UpdateInfo.xml")
            Dim watch As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
            Assert.False(check.CheckStart(False))
            Assert.True(watch.ElapsedMilliseconds < 2000, watch.ElapsedMilliseconds & " ms")
            Assert.False(check.IsLatestVer)
            Assert.Null(check.UpdateInfo)
        End Sub

        ''' <summary>Runs a check against a server that answers with this version and text.</summary>
        Private Shared Function Served(ByVal version As Version, ByVal update As String) As Checker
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
                Dim check As New Checker("PPGDSS40JP", address & "PPG40JP_UpdateInfo.xml")
                Assert.True(check.CheckStart(False))
                answer.Wait()
                Return check
            End Using
        End Function

        Private Shared Function FreePort() As Integer
            Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
            Return port
        End Function
    End Class
End Namespace
