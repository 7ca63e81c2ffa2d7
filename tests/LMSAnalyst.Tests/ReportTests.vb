Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading.Tasks

''' <summary>
''' Checks that assigning a report's Ex mails the error over SMTP, by running a minimal
''' one-connection SMTP server on loopback and recording everything the client sends. ReceiveMail
''' starts listening before send runs. Serve gives each command a fixed reply and switches into DATA
''' mode until the lone dot. The tests then search the recorded text for envelope addresses, headers
''' and body lines.
''' </summary>
Public Class ReportTests
    ''' <summary>A one-connection SMTP listener on this machine's port 25, where the report's mail
    ''' goes; it gives the whole dialogue, or Nothing when no mail came within the wait.</summary>
    Private Shared Function ReceiveMail(ByVal send As Action, ByVal waitMs As Integer) As String
        ' Loopback port 25 is the default SMTP port on the report's SMTPServer of localhost; the
        ' listener must be running before send, or the connection is refused.
        Dim listener As New TcpListener(IPAddress.Loopback, 25)
        listener.Start()
        Try
            ' AcceptTcpClient blocks, so it runs on a pool thread while send runs on this one.
            Dim served As Task(Of String) = Task.Run(Function() Serve(listener.AcceptTcpClient()))
            send()
            ' A timed-out wait gives Nothing, which the disabled case expects; listener.Stop in
            ' Finally ends any accept still waiting.
            If Not served.Wait(waitMs) Then Return Nothing
            Return served.Result
        Finally
            listener.Stop()
        End Try
    End Function

    Private Shared Function Serve(ByVal connection As TcpClient) As String
        Using client As TcpClient = connection, reader As New StreamReader(client.GetStream()), writer As New StreamWriter(client.GetStream()) With {.AutoFlush = True, .NewLine = vbCrLf}
            Dim dialogue As New System.Text.StringBuilder
            writer.WriteLine("220 localhost")
            Dim inData As Boolean = False
            Do
                Dim line As String = reader.ReadLine()
                If line Is Nothing Then Exit Do
                dialogue.AppendLine(line)
                If inData Then
                    ' Inside DATA, headers and body lines are recorded with no reply until the
                    ' lone dot ends the message.
                    If line = "." Then inData = False : writer.WriteLine("250 queued")
                ElseIf line.StartsWith("DATA", StringComparison.OrdinalIgnoreCase) Then
                    inData = True : writer.WriteLine("354 go on")
                ElseIf line.StartsWith("QUIT", StringComparison.OrdinalIgnoreCase) Then
                    writer.WriteLine("221 bye") : Exit Do
                Else
                    writer.WriteLine("250 ok")
                End If
            Loop
            Return dialogue.ToString()
        End Using
    End Function

    ''' <summary>
    ''' The exception is actually thrown so that its Source is filled in, which the subject
    ''' assertion uses.
    ''' </summary>
    Private Shared Function Thrown() As Exception
        Try
            Throw New InvalidOperationException("The zone layer is gone")
        Catch ex As Exception
            Return ex
        End Try
    End Function

    Private Shared Function NewReport(ByVal from As String) As ErrorReporting.report
        Return New ErrorReporting.report With {.CustomBody = "LMS Analyst has encountered an fatal error.", .NotifyLocal = False, _
                                               .SendTo = "help@mail.example", .From = from, .SMTPServer = "localhost"}
    End Function

    <Fact()> Public Sub SettingExMailsTheReportToSendTo()
        Dim ex As Exception = Thrown()
        ' Assigning Ex is what sends the mail, so the assignment itself is the send action.
        Dim mail As String = ReceiveMail(Sub() NewReport("lmsanalyst@forestlab.example").Ex = ex, 10000)
        Assert.NotNull(mail)
        Assert.Contains("lmsanalyst@forestlab.example", mail.Split(ControlChars.Lf).First(Function(l) l.StartsWith("MAIL FROM", StringComparison.OrdinalIgnoreCase)))
        Assert.Contains("help@mail.example", mail.Split(ControlChars.Lf).First(Function(l) l.StartsWith("RCPT TO", StringComparison.OrdinalIgnoreCase)))
        Assert.Contains("Subject: Error report for " & ex.Source & ": The zone layer is gone", mail)
        Assert.Contains("LMS Analyst has encountered an fatal error.", mail)
        Assert.Contains("Computer: " & Dns.GetHostName(), mail)
        Assert.Contains("Message: " & vbTab & "The zone layer is gone", mail)
    End Sub

    <Fact()> Public Sub DisabledReportSendsNothingAndAnEmptyFromFallsBackToTheHost()
        Dim report As ErrorReporting.report = NewReport("")
        report.Enabled = False
        ' With Enabled False, no connection should come within one second.
        Assert.Null(ReceiveMail(Sub() report.Ex = Thrown(), 1000))
        report.Enabled = True
        Dim mail As String = ReceiveMail(Sub() report.Ex = Thrown(), 10000)
        ' From was empty, so the sender falls back to error_reporting at the lower-cased host
        ' name.
        Assert.Contains("error_reporting@" & Dns.GetHostName().ToLower(), mail)
    End Sub
End Class
