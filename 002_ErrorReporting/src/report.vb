' Reports exceptions: assigning an exception to Ex at once builds a text report and, depending on
' the flags, emails it through an SMTP server and/or shows it in a message box. The report holds
' the custom body, host name, OS version, and the source, method, message and stack trace of the
' exception and of its base exception. Set all configuration properties before assigning Ex,
' because the setter acts immediately. The stored exception field is shared by BuildEmailBody,
' BuildEmailSubject and SendMail.
Imports System.ComponentModel

Public Class report
    Inherits System.ComponentModel.Component

    Private Email As System.Web.Mail.SmtpMail
    ''' <summary>
    ''' Starts as an empty exception, so Ex and the builders have an object to read before the first
    ''' assignment.
    ''' </summary>
    Private x As New System.Exception
    Private bEnabled As Boolean = True
    Private bSend As Boolean = True
    Private sSendTo As String
    Private sCustBody As String
    Private bNotifyLocal As Boolean = False
    Private sSMTPServer As String
    Private sFrom As String

#Region " Component Designer generated code "

    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Runs the parameterless constructor first, so InitializeComponent has run before the
        ' component joins the container.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()
    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region

    Public Property Ex() As System.Exception
        Get
            Return x
        End Get
        Set(ByVal Value As System.Exception)
            ' The value is stored before the checks, so Ex keeps the last assignment even when
            ' reporting is disabled or the value is Nothing.
            x = Value
            If bEnabled = True AndAlso Not Value Is Nothing AndAlso Value.ToString.Length > 0 Then
                Dim sBody As String = BuildEmailBody()
                ' The email is attempted before the dialog, which blocks until the user dismisses
                ' it.
                If Me.SendReport = True Then SendMail()
                If bNotifyLocal = True Then MessageBox.Show(sBody, x.Source, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.ServiceNotification)
            End If
        End Set
    End Property

    Property CustomBody() As String
        Get
            Return sCustBody
        End Get
        Set(ByVal Value As String)
            sCustBody = Value
        End Set
    End Property

    Property Enabled() As Boolean
        Get
            Return bEnabled
        End Get
        Set(ByVal Value As Boolean)
            bEnabled = Value
        End Set
    End Property

    Property SendReport() As Boolean
        Get
            Return bSend
        End Get
        Set(ByVal Value As Boolean)
            bSend = Value
        End Set
    End Property

    Property NotifyLocal() As Boolean
        Get
            Return bNotifyLocal
        End Get
        Set(ByVal Value As Boolean)
            bNotifyLocal = Value
        End Set
    End Property

    Property SendTo() As String
        Get
            Return sSendTo
        End Get
        Set(ByVal Value As String)
            sSendTo = Value
        End Set
    End Property

    Property From() As String
        Get
            ' VB treats Nothing as equal to "", so an unset sender also falls back; for host
            ' "BUILD01" this gives "error_reporting@build01".
            If sFrom = "" Then Return "error_reporting@" & LCase(Me.Host) Else Return sFrom
        End Get
        Set(ByVal Value As String)
            sFrom = Value
        End Set
    End Property

    Property SMTPServer() As String
        Get
            Return sSMTPServer
        End Get
        Set(ByVal Value As String)
            sSMTPServer = Value
        End Set
    End Property

    ReadOnly Property OS() As String
        Get
            Return Environment.OSVersion.ToString
        End Get
    End Property

    ReadOnly Property Host() As String
        Get
            Return System.Net.Dns.GetHostName()
        End Get
    End Property

    Friend Function BuildEmailBody() As String
        Dim s As String = ""
        ' Any failing step is skipped and building continues. For example, an exception that was
        ' never thrown has no TargetSite, so only the method name is left out and the rest of the
        ' report is still returned.
        On Error Resume Next
        s = sCustBody & vbNewLine & vbNewLine
        s &= "Computer: "
        s &= Host
        s &= vbNewLine
        s &= "Operating System: "
        s &= OS
        s &= vbNewLine & vbNewLine
        s &= "Source: " & vbTab & vbTab
        s &= x.Source
        s &= vbNewLine
        s &= "Method Throwing: " & vbTab
        s &= x.TargetSite.Name
        s &= vbNewLine
        s &= "Message: " & vbTab
        s &= x.Message
        s &= vbNewLine & vbNewLine
        s &= "Trace: " & vbNewLine
        s &= x.StackTrace
        s &= vbNewLine & vbNewLine
        s &= "Base Source: " & vbTab
        ' GetBaseException returns the innermost exception, or the exception itself when there is
        ' no inner one, so in that case this section repeats the top-level details.
        If Not x.GetBaseException Is Nothing Then
            s &= x.GetBaseException.Source
            s &= vbNewLine
            s &= "Base Method: " & vbTab
            s &= x.GetBaseException.TargetSite.Name
            s &= vbNewLine
            s &= "Base Message: " & vbTab
            s &= x.GetBaseException.Message
            s &= vbNewLine & vbNewLine
            s &= "Base Trace: " & vbNewLine
            s &= x.GetBaseException.StackTrace
            s &= vbNewLine & vbNewLine
        End If
        Return s
    End Function

    ''' <summary>
    ''' There is no error guard here: for Source "App" and Message "Bad" the subject is "Error
    ''' report for App: Bad".
    ''' </summary>
    Friend Function BuildEmailSubject() As String
        Dim s As String = ""
        s = "Error report for "
        s &= x.Source
        s &= ": "
        s &= x.Message
        Return s
    End Function

    Private Sub SendMail()
        ' Any sending failure is swallowed, so problems with the mail server never propagate out
        ' of the Ex setter.
        Try
            Dim msg As New System.Web.Mail.MailMessage
            msg.Body = BuildEmailBody()
            msg.Subject = BuildEmailSubject()
            msg.From = Me.From
            msg.To = sSendTo
            ' SmtpServer is a shared setting, so this value also applies to any other
            ' SmtpMail.Send call in the process.
            System.Web.Mail.SmtpMail.SmtpServer = sSMTPServer
            System.Web.Mail.SmtpMail.Send(msg)
        Catch ex As Exception
        End Try
    End Sub
End Class
