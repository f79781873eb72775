Imports System.Net
Imports System.Net.Sockets
Imports System.Threading.Tasks

''' <summary>
''' Debug and crash reports, posted through http_proxy to a receiver on this machine.
''' </summary>
Public Class ReportTests
    ''' <summary>
    ''' Holds every post the receiver takes. It is shared with the receiver's background task, so
    ''' every read and write takes a lock on it.
    ''' </summary>
    Private Shared ReadOnly Posts As New List(Of String)
    ''' <summary>
    ''' The receiver starts on a free port when the type is first used, and the shared constructor
    ''' then points http_proxy at that port.
    ''' </summary>
    Private Shared ReadOnly Port As Integer = StartReceiver(0)

    Shared Sub New()
        ' With http_proxy set, the program's web requests reach the local receiver, which sees the
        ' full target URL in the request line, as a proxy does.
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & Port)
    End Sub

    ''' <summary>
    ''' A receiver on port (any free one for 0) that answers every post and keeps it as text in Posts,
    ''' until a connection comes with nothing to read; the port it listens on.
    ''' </summary>
    Private Shared Function StartReceiver(ByVal onPort As Integer) As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, onPort)
        listener.Start()
        ' A single background task serves connections one at a time. Any read that returns 0 bytes
        ' stops the listener and ends the task.
        Task.Run(Sub()
                     Do
                         Using client = listener.AcceptTcpClient(), stream = client.GetStream()
                             Dim request As New Text.StringBuilder, buffer(65535) As Byte, count As Integer
                             Do
                                 count = stream.Read(buffer, 0, buffer.Length)
                                 If count = 0 Then listener.Stop() : Return
                                 request.Append(Text.Encoding.UTF8.GetString(buffer, 0, count))
                                 ' A request is complete once the blank line after the headers has
                                 ' been seen and the text after it reaches Content-Length. Without
                                 ' a Content-Length header, reading goes on until the client
                                 ' closes, which stops the receiver.
                                 Dim length = Text.RegularExpressions.Regex.Match(request.ToString, "Content-Length: (\d+)", Text.RegularExpressions.RegexOptions.IgnoreCase)
                                 Dim bodyAt = request.ToString.IndexOf(vbCrLf & vbCrLf)
                                 If length.Success And bodyAt > 0 AndAlso request.Length - bodyAt - 4 >= CInt(length.Groups(1).Value) Then Exit Do
                             Loop
                             Dim reply = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Length: 2" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf & "OK")
                             stream.Write(reply, 0, reply.Length)
                             SyncLock Posts
                                 ' The body is form-encoded, so each + becomes a space before
                                 ' unescaping.
                                 Posts.Add(Uri.UnescapeDataString(request.ToString.Replace("+", " ")))
                             End SyncLock
                         End Using
                     Loop
                 End Sub)
        ' With onPort 0 the system picks the port, and this returns the port it chose.
        Return CType(listener.LocalEndpoint, IPEndPoint).Port
    End Function

    Private Shared Function LastPost() As String
        SyncLock Posts
            Return Posts.LastOrDefault
        End SyncLock
    End Function

    <Fact>
    Public Sub SendDebugReportPostsTheAddressVersionSettingsAndDebugLines()
        Dim form = StartMain()
        DebugWriteLine("a debug line")
        ' Dialogs types the address into the program's prompt and answers OK.
        Using shown As New Dialogs(DialogResult.OK, "me@example.org")
            Click(form, "SendDebugInfoToolStripMenuItem_Click")
            Assert.Contains("sent successfully", shown.All)
        End Using
        Dim post = LastPost()
        Assert.StartsWith("POST http://crashreports.example/sendcrash.php", post)
        Assert.Contains("From: me@example.org", post)
        Assert.Contains("Version: " & GetType(frmMain).Assembly.GetName.Version.ToString, post)
        Assert.Contains("[Main]", post)
        Assert.Contains("a debug line", post)
        form.Close()
    End Sub

    <Fact>
    Public Sub AnUnhandledErrorOffersItsReportAndYesPostsIt()
        Dim form = StartMain()
        ' Yes answers the program's offer to send the report.
        Using shown As New Dialogs(DialogResult.Yes)
            Dim test As New frmTest
            test.Show()
            test.btnGo.Enabled = True
            ' A servo number that is not a number makes Go throw a conversion error.
            test.txtServo.Text = "abc"
            test.txtPosition.Text = "1500"
            ' The message loop hands what a handler throws to Application.OnThreadException.
            Dim thrown = Record.Exception(Sub() test.btnGo.PerformClick())
            Application.OnThreadException(thrown)
            Assert.Contains("error report has been sent", shown.All)
            Assert.Contains("Critical Error", shown.All)
            test.Close()
        End Using
        ' The posted report carries the conversion error's message.
        Assert.Contains("Message: Conversion from string ""abc""", LastPost)
        form.Close()
    End Sub

    <Fact>
    Public Sub WithNoReceiverTheProgramSaysItCouldNotSend()
        Dim form = StartMain()
        ' Typing an empty string clears the address box.
        Using shown As New Dialogs(DialogResult.OK, "")
            ' An empty connection stops the receiver.
            Call New TcpClient("127.0.0.1", Port).Close()
            Threading.Thread.Sleep(200)
            Click(form, "SendDebugInfoToolStripMenuItem_Click")
            ' The receiver is started again on the same port, since http_proxy still names that
            ' port for the other tests.
            StartReceiver(Port)
            Assert.Contains("Unable to send the debug report", shown.All)
        End Using
        form.Close()
    End Sub
End Class
