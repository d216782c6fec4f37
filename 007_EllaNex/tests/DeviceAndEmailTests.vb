Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading
Imports Xunit

''' <summary>
''' E-mail notes through the G2UserSetups stand-in to an SMTP sink on 127.0.0.1 that keeps each
''' message it is given.
''' </summary>
Public Class CEmailNoteTests
    Inherits Scratch

    Private Class SmtpSink
        Implements IDisposable
        Private ReadOnly _listener As New TcpListener(IPAddress.Loopback, 0)
        Private ReadOnly _messages As New BlockingCollection(Of String)
        Public ReadOnly Port As Integer

        Public Sub New()
            _listener.Start()
            Port = CType(_listener.LocalEndpoint, IPEndPoint).Port
            ' The thread is a background thread, so a test run can end while Serve is still
            ' blocked in AcceptTcpClient.
            Dim t As New Thread(AddressOf Serve)
            t.IsBackground = True
            t.Start()
        End Sub

        ''' <summary>
        ''' Waits up to 10000 ms and fails the test if no message arrives. This makes each send pair
        ''' with exactly one Take.
        ''' </summary>
        Public Function Take() As String
            Dim message As String = Nothing
            Assert.True(_messages.TryTake(message, 10000), "no message reached the SMTP sink")
            ' Undo the quoted-printable soft line breaks and =3D, so the tests can look for text.
            Return message.Replace("=" & vbCrLf, "").Replace("=3D", "=")
        End Function

        ''' <summary>
        ''' Serves one client at a time. The greeting is 220; DATA gets 354, and lines are gathered
        ''' until a lone "." before 250 is sent. Every other command gets 250, and QUIT gets 221. A
        ''' client that disconnects makes ReadLine return Nothing and gets no reply.
        ''' </summary>
        Private Sub Serve()
            Try
                Do
                    Using client As TcpClient = _listener.AcceptTcpClient()
                        Dim reader As New StreamReader(client.GetStream(), Encoding.ASCII)
                        Dim writer As New StreamWriter(client.GetStream(), Encoding.ASCII)
                        writer.AutoFlush = True
                        writer.NewLine = vbCrLf
                        writer.WriteLine("220 sink")
                        Dim line As String = reader.ReadLine()
                        Do Until line Is Nothing OrElse line.ToUpperInvariant() = "QUIT"
                            If line.ToUpperInvariant() = "DATA" Then
                                writer.WriteLine("354 go on")
                                Dim data As New StringBuilder
                                line = reader.ReadLine()
                                Do Until line = "."
                                    data.Append(line).Append(vbCrLf)
                                    line = reader.ReadLine()
                                Loop
                                _messages.Add(data.ToString())
                            End If
                            writer.WriteLine("250 ok")
                            line = reader.ReadLine()
                        Loop
                        If line IsNot Nothing Then writer.WriteLine("221 bye")
                    End Using
                Loop
            Catch ex As Exception
                ' the listener was stopped
            End Try
        End Sub

        ''' <summary>
        ''' Stopping the listener makes the blocked AcceptTcpClient throw, which ends Serve through
        ''' its Catch.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            _listener.Stop()
        End Sub
    End Class

    Private Function Note(ByVal port As Integer) As CEmailNote
        Put("C:\MCMG2\Email\G2EmailNote.ini", String.Join(vbCrLf,
            "sName=Shipping Desk", "sEmailAddr=shipping@example.com", "sSMTP=127.0.0.1", "sSMTPPort=" & port,
            "sSubjectLineShipped=Your order has shipped", "sSubjectLineDelivered=Your order was delivered",
            "sHeaderShipped=Thank you for your order", "sHeaderDelivered=Your order has arrived",
            "bDisplayShipToShipped=True", "bDisplayShipToDelivered=True", "bDisplayChrgsDelivered=True"))
        Dim n As New CEmailNote
        n.SendToName = "Pat Doe"
        n.SendToEmailAddr = "pat@example.com"
        n.PackageID = "PO-1001"
        n.ShipDate = "12/01/2026"
        n.ClassOfService = "UPS Ground"
        n.Attn = "Pat Doe"
        n.ShipName = "Doe Supply"
        n.Addr1 = "1 Main St"
        n.City = "Austin"
        n.State = "TX"
        n.ZipCode = "78701"
        n.TrackingNum = "1z999aa10123456784"
        n.CarrierCode = 1
        n.EstDeliveryDate = "12/04/2026"
        n.EstTotalCharges = 1234.5D
        n.G2Version = "2.0"
        Return n
    End Function

    <Fact>
    Public Sub SendsShippedDeliveredAndLateNotices()
        Using sink As New SmtpSink
            Dim n = Note(sink.Port)

            ' shipped: the plain text, laid out by the caller's settings (no send has loaded any yet)
            n.DisplayShipToShipped = True
            ' Notice type 0 gives the shipped text. The assertions pin that the lower-case
            ' tracking number is upper-cased in the link and that city, state and ZIP are laid out
            ' as "City, ST  ZIP" with two spaces before the ZIP.
            Dim text = n.BuildSimpleEmailText(0)
            Assert.True(n.QuickiG2EMail(0, text))
            Dim mail = sink.Take()
            Assert.Contains("Subject: Your order has shipped", mail)
            Assert.Contains("To: ""Pat Doe"" <pat@example.com>", mail)
            Assert.Contains("Your Order #: [PO-1001] shipped on [12/01/2026] via [UPS Ground]", mail)
            Assert.Contains("Austin, TX  78701", mail)
            Assert.Contains("tracknum=1Z999AA10123456784&", mail)
            Assert.Contains("Expected Delivery: 12/04/2026", mail)
            ' The version line is checked on the built text itself, which ends with it.
            Assert.EndsWith("iMCM G2 Version 2.0", text)

            ' delivered: HTML, with actual delivery and charges
            n.ActualDeliveryDate = "12/03/2026"
            n.SignedBy = "P DOE"
            ' Type 1 sends the delivered notice as HTML. With no lateness set, no lateness line
            ' appears.
            Assert.True(n.HTMLG2Email(1))
            mail = sink.Take()
            Assert.Contains("Subject: Your order was delivered", mail)
            Assert.Contains("Your order has arrived", mail)
            Assert.Contains("Actual Delivery Date:&nbsp;&nbsp;&nbsp;12/03/2026", mail)
            Assert.Contains("Shipping Charges:&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp; $1,234.50", mail)
            Assert.DoesNotContain("delivered late", mail)

            ' late: a delivered notice that carries the lateness
            n.DaysLate = 1
            n.HoursLate = 3
            n.MinutesLate = 20
            Assert.True(n.HTMLG2Email(1))
            Assert.Contains("this package was delivered late by: 1 Days, 3 Hrs, 20 Mins", sink.Take())
        End Using
    End Sub

    <Fact>
    Public Sub SendToAServerThatIsDownAnswersFalse()
        Dim port As Integer
        ' The sink is disposed at once, giving a port with nothing listening, so both sends must
        ' return False rather than throw.
        Using sink As New SmtpSink
            port = sink.Port
        End Using
        Dim n = Note(port)
        Assert.False(n.QuickiG2EMail(0, "body"))
        Assert.False(n.HTMLG2Email(1))
    End Sub
End Class

''' <summary>
''' Printing through the winspool stand-in: a printer is the folder printers/NAME in the working
''' directory and each document lands in it as jobN.prn.
''' </summary>
Public Class CRawPrinterTests
    Inherits Scratch

    <Fact>
    Public Sub PrintsStringBytesAndFile()
        ' The printer folder must exist before printing. The three sends then become job1, job2
        ' and job3 in the order they were made.
        Directory.CreateDirectory("printers/Zebra")
        Dim printer As New CRawPrinter
        Dim label = "^XA^FO50,50^ADN,36,20^FDPO-1001^FS^XZ"
        Assert.True(printer.SendStringToPrinter("Zebra", label))

        ' The bytes include 0x00 and 0xFF to show that raw bytes reach the job unchanged, with no
        ' stop at the zero byte.
        Dim bytes = New Byte() {&H1B, &H40, &H41, &H0, &HFF, &HA}
        ' SendBytesToPrinter takes a pointer and a length, so the bytes are copied into unmanaged
        ' memory, which is freed after the call.
        Dim p = Marshal.AllocCoTaskMem(bytes.Length)
        Marshal.Copy(bytes, 0, p, bytes.Length)
        Assert.True(printer.SendBytesToPrinter("Zebra", p, bytes.Length))
        Marshal.FreeCoTaskMem(p)

        File.WriteAllText("label.epl", "N" & vbLf & "A50,50,0,3,1,1,N,""PO-1001""" & vbLf & "P1" & vbLf)
        Assert.True(printer.SendFileToPrinter("Zebra", "label.epl"))

        Assert.Equal(label, File.ReadAllText("printers/Zebra/job1.prn"))
        Assert.Equal(bytes, File.ReadAllBytes("printers/Zebra/job2.prn"))
        Assert.Equal(File.ReadAllBytes("label.epl"), File.ReadAllBytes("printers/Zebra/job3.prn"))
    End Sub

    <Fact>
    Public Sub UnknownPrinterAnswersFalse()
        Dim printer As New CRawPrinter
        Assert.False(printer.SendStringToPrinter("NoSuchPrinter", "^XA^XZ"))
        File.WriteAllText("label.epl", "P1")
        Assert.False(printer.SendFileToPrinter("NoSuchPrinter", "label.epl"))
    End Sub
End Class

''' <summary>
''' The USB scale through the HID stand-in: each file in hid/ of the working directory is a device.
''' </summary>
Public Class CUSBScaleTests
    Inherits Scratch

    <Fact>
    Public Sub ReadsTheScaleSerialNumber()
        ' Two devices are present. Only the one whose vendor and product IDs the class looks for
        ' yields its serial number, so the keyboard entry must be passed over.
        Directory.CreateDirectory("hid")
        File.WriteAllText("hid/0-keyboard", "VendorID=046D" & vbLf & "ProductID=C31C" & vbLf & "VersionNumber=6400" & vbLf & "SerialNumber=KB0001" & vbLf)
        File.WriteAllText("hid/1-scale", "VendorID=0EB8" & vbLf & "ProductID=F003" & vbLf & "VersionNumber=0226" & vbLf & "SerialNumber=B312345678" & vbLf)
        Assert.Equal("B312345678", New CUSBScale().GetMettlerScaleSerialNumber())
    End Sub
End Class
