Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports Xunit

''' <summary>
''' Sends through CEmail to Python's smtpd DebuggingServer on 127.0.0.1, which prints each message
''' it receives.
''' </summary>
Public Class EmailTests
    Inherits Scratch

    <Fact>
    Public Sub RtsNoticeIsSentToTheSmtpSink()
        ' Binding to port 0 lets the operating system pick an unused loopback port; the listener
        ' is stopped at once so the Python sink can bind the same number.
        Dim free As New TcpListener(IPAddress.Loopback, 0)
        free.Start()
        Dim port As Integer = CType(free.LocalEndpoint, IPEndPoint).Port
        free.Stop()

        Dim output As New StringBuilder()
        Dim sink As New Process()
        ' -u keeps the sink's standard output unbuffered, so each printed line reaches
        ' OutputDataReceived as it is written rather than when the process exits; -n skips the
        ' setuid step.
        sink.StartInfo = New ProcessStartInfo("python3", "-u -W ignore -m smtpd -n -c DebuggingServer 127.0.0.1:" & port) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        ' The handler runs on a thread-pool thread while the test thread reads the buffer in
        ' WaitFor, so both sides lock the same StringBuilder.
        AddHandler sink.OutputDataReceived, Sub(s, e)
                                                SyncLock output
                                                    output.AppendLine(e.Data)
                                                End SyncLock
                                            End Sub
        sink.Start()
        sink.BeginOutputReadLine()
        Try
            ' Sending before the sink accepts connections would fail, so the test polls until a
            ' plain TCP connect succeeds.
            WaitFor(Function() CanConnect(port))

            Dim configFile As String = Path.Combine(Dir, "RentaRaConfig.xml")
            Dim config As New CConfig(configFile)
            config.SendEmail = True
            config.FromEmailAddress = "webview@example.com"
            config.ToEmailAddress = "shipping@example.com; desk@example.com"
            config.SMTPHost = "127.0.0.1"
            config.SMTPPort = port
            ' CEmail is given only the file path, so the settings must be saved to the XML file
            ' before it is constructed.
            config.UpdateConfigFile()

            ' The @-prefixed placeholders are replaced with the RTS_ properties set below, as the
            ' body assertion checks.
            File.WriteAllText(Path.Combine(Dir, "RTSEmail.txt"), "RTS @RTSID by @User ships @ShipDate via @CarClass.")
            Dim mail As New CEmail(configFile)
            Assert.True(mail.SendEmail)
            mail.EmailFilePath = Path.Combine(Dir, "RTSEmail.txt")
            mail.RTS_ID = "1042"
            mail.RTS_MachineOperator = "jdoe"
            mail.RTS_ShipDate = "05/06/2024"
            mail.RTS_CarrierClass = "USPS Priority"
            mail.SendEmailSynchronously()

            ' DebuggingServer prints END MESSAGE after the whole message, so once it appears the
            ' headers and body are already in the buffer.
            WaitFor(Function() output.ToString().Contains("END MESSAGE"))
            Dim text As String = output.ToString()
            Assert.Contains("Subject: EMS WebView RTS Submitted", text)
            Assert.Contains("To: shipping@example.com, desk@example.com", text)
            Assert.Contains("RTS 1042 by jdoe ships 05/06/2024 via USPS Priority.", text)
        Finally
            ' Killing the sink in Finally keeps the Python process from outliving a failed
            ' assertion; WaitForExit lets it finish exiting before the test returns.
            sink.Kill()
            sink.WaitForExit()
        End Try
    End Sub

    Private Shared Function CanConnect(ByVal port As Integer) As Boolean
        Try
            ' A successful connect means the sink is listening; a refused connection raises
            ' SocketException and counts as not ready.
            Using c As New TcpClient()
                c.Connect(IPAddress.Loopback, port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    Private Shared Sub WaitFor(ByVal done As Func(Of Boolean))
        ' Up to 100 tries 100 ms apart give about ten seconds; the last assert checks once more,
        ' so a timeout fails the test with a message instead of returning quietly.
        For i As Integer = 1 To 100
            If done() Then Return
            Threading.Thread.Sleep(100)
        Next
        Assert.True(done(), "timed out")
    End Sub
End Class
