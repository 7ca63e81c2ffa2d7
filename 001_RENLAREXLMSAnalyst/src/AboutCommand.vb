' Defines the About entry for the add-in, a COM-visible command whose click opens frmAbout as a
' modal dialog. The framework reads the caption, message, tooltip and name properties to present
' the command. Enabled always reports True, so the command keeps no state and needs no hook. The
' two shared routines run during COM registration and unregistration to add or remove a
' component-category subkey under the class's CLSID.
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.SystemUI
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

<ComClass(AboutCommand.ClassId, AboutCommand.InterfaceId, AboutCommand.EventsId)> _
Public Class AboutCommand
    Implements ESRI.ArcGIS.SystemUI.ICommand

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs when the assembly is registered for COM. t is this class, so the key opened is
    ''' HKEY_CLASSES_ROOT\CLSID\{ClassId}\Implemented Categories, and if that key is absent nothing
    ''' is written.
    ''' </summary>
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal t As Type)
        Dim key As RegistryKey

        Dim sKey As String = "\CLSID\{" & t.GUID.ToString & "}\Implemented Categories"
        key = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(sKey, True)
        'add a subkey with your main components category
        If Not (key Is Nothing) Then
            ' CreateSubKey returns an open key, which is closed at once because only the subkey's
            ' presence is needed.
            key.CreateSubKey("{B56A7C42-83D4-11D2-A2E9-080009B6F22B}").Close()
            key.Close()
        End If
    End Sub

    ''' <summary>
    ''' Reverses RegisterFunction on the same key path, and does nothing when the Implemented
    ''' Categories key is absent.
    ''' </summary>
    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal t As Type)
        Dim key As RegistryKey

        Dim sKey As String = "\CLSID\{" & t.GUID.ToString & "}\Implemented Categories"
        key = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(sKey, True)
        'delete your main components category subkey
        If Not (key Is Nothing) Then
            key.DeleteSubKey("{B56A7C42-83D4-11D2-A2E9-080009B6F22B}")
            key.Close()
        End If
    End Sub

#End Region
#Region "COM GUIDs"
    ''' <summary>
    ''' The ComClass attribute takes these constants, so ClassId is also the GUID that both
    ''' registration routines read from t.
    ''' </summary>
    Public Const ClassId As String = "451D8CA3-7AD3-40EC-9A86-E3C7E975CBBB"
    Public Const InterfaceId As String = "9C266009-EEED-4932-9259-67AC500C3329"
    Public Const EventsId As String = "EBD88C1F-DE72-49BB-9A8F-D6344D3E89AD"
#End Region
    ''' <summary>
    ''' Bitmap, Category, HelpContextID and HelpFile have empty getters, so they return 0 or
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property Bitmap() As Integer Implements ESRI.ArcGIS.SystemUI.ICommand.Bitmap
        Get

        End Get
    End Property

    Public ReadOnly Property Category() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Category
        Get

        End Get
    End Property

    Public ReadOnly Property Caption() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Caption
        Get
            Return "About LMS Analyst..."
        End Get
    End Property
    Public ReadOnly Property Checked() As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Checked
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property Enabled() As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Enabled
        Get
            Return True
        End Get
    End Property
    Public ReadOnly Property HelpContextID() As Integer Implements ESRI.ArcGIS.SystemUI.ICommand.HelpContextID
        Get

        End Get
    End Property
    Public ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.SystemUI.ICommand.HelpFile
        Get

        End Get
    End Property
    Public ReadOnly Property Message() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Message
        Get
            Return "About LMS Analyst"
        End Get
    End Property
    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Name
        Get
            Return "RENLAREX_LMSAnalyst_AboutCommand"
        End Get
    End Property
    ''' <summary>
    ''' Each click builds a new frmAbout and blocks until the dialog closes.
    ''' </summary>
    Public Sub OnClick() Implements ESRI.ArcGIS.SystemUI.ICommand.OnClick
        Dim objAbout As New frmAbout
        objAbout.ShowDialog()
    End Sub

    ''' <summary>
    ''' The hook is ignored because no member of this command uses the application.
    ''' </summary>
    Public Sub OnCreate(ByVal hook As Object) Implements ESRI.ArcGIS.SystemUI.ICommand.OnCreate

    End Sub


    Public ReadOnly Property Tooltip() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Tooltip
        Get
            Return "About LMS Analyst"
        End Get
    End Property
End Class
