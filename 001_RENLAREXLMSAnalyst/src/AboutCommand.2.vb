' Defines a COM-visible command that opens the About dialog for LMS Analyst. The host reads the
' fixed caption, message, tooltip and name through the ICommand properties, calls OnCreate with a
' hook that this class does not keep, and calls OnClick when the user picks the command. COM
' registration adds one component category entry under the class's CLSID key, and unregistration
' removes it, so the two shared functions must stay paired on the same category GUID.
Option Explicit On 

Imports System
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports ESRI.ArcObjects.Core

<ComClass("451D8CA3-7AD3-40EC-9A86-E3C7E975CBBB", "9C266009-EEED-4932-9259-67AC500C3329", "EBD88C1F-DE72-49BB-9A8F-D6344D3E89AD")> _
Public Class AboutCommand
    Implements ESRI.ArcObjects.Core.ICommand

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs during COM registration with the type being registered. It writes only when the class's
    ''' Implemented Categories key already exists, so a missing key leaves the registry unchanged.
    ''' </summary>
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal t As System.Type)
        Dim regKey As RegistryKey

        regKey = Registry.ClassesRoot.OpenSubKey("\CLSID\{" + t.GUID.ToString + "}\Implemented Categories", True)
        If Not (regKey Is Nothing) Then
            Call regKey.CreateSubKey("{B56A7C42-83D4-11D2-A2E9-080009B6F22B}")
            Call regKey.Close()
        End If

    End Sub

    ''' <summary>
    ''' Undoes RegisterFunction by deleting the same category subkey, again only when the
    ''' Implemented Categories key can be opened for writing.
    ''' </summary>
    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal t As System.Type)
        Dim regKey As RegistryKey

        regKey = Registry.ClassesRoot.OpenSubKey("\CLSID\{" + t.GUID.ToString + "}\Implemented Categories", True)
        If Not (regKey Is Nothing) Then
            Call regKey.DeleteSubKey("{B56A7C42-83D4-11D2-A2E9-080009B6F22B}")
            Call regKey.Close()
        End If
    End Sub

#End Region

#Region "Class Constructor"

    ' This is the class constructor. Do your initialization here. It's alright to contact
    ' your tool's dependencies here but you must leave the application reference as nothing.
    Public Sub New()

    End Sub

#End Region

#Region "ICommand Interface Implementations"

    Public ReadOnly Property Bitmap() As Integer Implements ESRI.ArcObjects.Core.ICommand.Bitmap
        Get
            ' This variable is never assigned, so the getter returns 0, which the host receives as
            ' an empty bitmap handle.
            Dim hBitmap As Integer
            Return hBitmap 'No Bitmap for this command
        End Get
    End Property

    Public ReadOnly Property Caption() As String Implements ESRI.ArcObjects.Core.ICommand.Caption
        Get
            Return "About LMS Analyst..."
        End Get
    End Property

    Public ReadOnly Property Category() As String Implements ESRI.ArcObjects.Core.ICommand.Category
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property Checked() As Boolean Implements ESRI.ArcObjects.Core.ICommand.Checked
        Get
            Checked = False
        End Get
    End Property

    Public ReadOnly Property Enabled() As Boolean Implements ESRI.ArcObjects.Core.ICommand.Enabled
        Get
            Enabled = True
        End Get
    End Property

    Public ReadOnly Property HelpContextID() As Integer Implements ESRI.ArcObjects.Core.ICommand.HelpContextID
        Get
            Dim contextId As Integer
            Return contextId 'No Help for this command
        End Get
    End Property

    Public ReadOnly Property HelpFile() As String Implements ESRI.ArcObjects.Core.ICommand.HelpFile
        Get
            ' This variable is left unassigned, so HelpFile returns Nothing rather than a path.
            Dim helpFilePath As String
            Return helpFilePath 'No Help for this command
        End Get
    End Property

    Public ReadOnly Property Message() As String Implements ESRI.ArcObjects.Core.ICommand.Message
        Get
            Return "About LMS Analyst"
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements ESRI.ArcObjects.Core.ICommand.Name
        Get
            Return "RENLAREX_LMSAnalyst_AboutCommand"
        End Get
    End Property

    ''' <summary>
    ''' Creates a new About form on every click and shows it modally, so the call returns only after
    ''' the user closes the form.
    ''' </summary>
    Public Sub OnClick() Implements ESRI.ArcObjects.Core.ICommand.OnClick
        Dim aboutDialog As New frmAbout
        aboutDialog.ShowDialog()
    End Sub

    ''' <summary>
    ''' The hook is not stored, because no member of this command uses the application.
    ''' </summary>
    Public Sub OnCreate(ByVal hook As Object) Implements ESRI.ArcObjects.Core.ICommand.OnCreate



    End Sub

    Public ReadOnly Property Tooltip() As String Implements ESRI.ArcObjects.Core.ICommand.Tooltip
        Get
            Return "About LMS Analyst"
        End Get
    End Property

#End Region
End Class
