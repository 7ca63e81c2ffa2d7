' Implements the Zonal Topography command, which checks conditions in the host application and
' then opens the zonal topography form. OnCreate must run first, because it stores the hook as the
' application only when the hook is an ArcMap application, and both Enabled and OnClick read that
' stored reference. Enabled turns the command on only while the focus map holds more than one
' layer. OnClick passes a Spatial Analyst license check and an edit-session check before handing
' the application to the form. The constructor loads an embedded bitmap and keeps its handle for
' the command's image.
Option Explicit On

Imports System
Imports System.Drawing

Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports ESRI.ArcObjects.Core

'-----------------------------------------------------------------------
'------------------- Zonal Topography Command --------------------------
'-----------------------------------------------------------------------
<ComClass("F4EA3153-4A04-4F58-B75F-544200DAA6D6", "6F993CAF-2BD7-489E-ADD0-34DCD99EC7A2", "B2DB5F3C-C3F2-431C-A0A0-13F9D2E54E01")> _
Public Class ZonalTopographyCommand
    Implements ESRI.ArcObjects.Core.ICommand

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Adds the same category subkey that the About command uses under this class's CLSID, and only
    ''' when the Implemented Categories key exists.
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

#Region "Class Private variables"
    Private m_bitmap As System.Drawing.Bitmap
    ''' <summary>
    ''' Native handle created from m_bitmap in the constructor; it stays zero when no bitmap was
    ''' loaded.
    ''' </summary>
    Private m_hBitmap As System.IntPtr
    ''' <summary>
    ''' Written by OnCreate and recomputed from the current layer count on every read of Enabled.
    ''' </summary>
    Private m_enabled As Boolean
    ''' <summary>
    ''' Set only by OnCreate, and only when the hook is an ArcMap application; otherwise it stays
    ''' Nothing.
    ''' </summary>
    Private m_app As ESRI.ArcObjects.Core.IApplication
#End Region

#Region "Class Constructor"

    ' This is the class constructor. Do your initialization here. It's alright to contact
    ' your tool's dependencies here but you must leave the application reference as nothing.
    Public Sub New()
        ' This adds a bitmap resource to your tool.
        m_bitmap = New Bitmap(Me.GetType().Assembly.GetManifestResourceStream("RENLAREX.LMSAnalyst.ZonalTopography.bmp"))

        If Not m_bitmap Is Nothing Then
            ' Takes the color of the pixel at column 1, row 1 as the background and makes every
            ' pixel of that color transparent.
            m_bitmap.MakeTransparent(m_bitmap.GetPixel(1, 1))

            'get the bitmap handle
            m_hBitmap = m_bitmap.GetHbitmap()
        End If
    End Sub

#End Region

#Region "ICommand Interface Implementations"

    Public ReadOnly Property Bitmap() As Integer Implements ESRI.ArcObjects.Core.ICommand.Bitmap
        Get
            ' When the handle is zero, no Return runs and the getter yields 0, the default
            ' Integer.
            If Not (m_hBitmap.ToInt32 = 0) Then
                Return m_hBitmap.ToInt32
            End If

        End Get
    End Property

    Public ReadOnly Property Caption() As String Implements ESRI.ArcObjects.Core.ICommand.Caption
        Get
            Return "Zonal Topography"
        End Get
    End Property

    Public ReadOnly Property Category() As String Implements ESRI.ArcObjects.Core.ICommand.Category
        Get
            Return "LMS Analyst"
        End Get
    End Property

    Public ReadOnly Property Checked() As Boolean Implements ESRI.ArcObjects.Core.ICommand.Checked
        Get
            Checked = False
        End Get
    End Property

    Public ReadOnly Property Enabled() As Boolean Implements ESRI.ArcObjects.Core.ICommand.Enabled
        Get
            Dim mxdoc As IMxDocument
            Dim layerCount As Integer

            ' Reads the document through the application stored by OnCreate, so this getter relies
            ' on OnCreate having received an ArcMap hook.
            mxdoc = m_app.Document

            ' For example, a map with 2 layers enables the command, and a map with 1 or 0 layers
            ' disables it.
            layerCount = mxdoc.FocusMap.LayerCount

            ' Require at least two layers before enabling this command
            If layerCount > 1 Then
                m_enabled = True
            Else
                m_enabled = False
            End If

            Enabled = m_enabled

            ' Releases the runtime wrapper around the document after the layer count has been
            ' read.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(mxdoc)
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
            Dim helpFilePath As String
            Return helpFilePath 'No Help for this command
        End Get
    End Property

    Public ReadOnly Property Message() As String Implements ESRI.ArcObjects.Core.ICommand.Message
        Get
            Return "Calculate Zonal Topography"
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements ESRI.ArcObjects.Core.ICommand.Name
        Get
            Return "RENLAREX_LMSAnalyst_ZonalTopographyCommand"
        End Get
    End Property

    Public Sub OnClick() Implements ESRI.ArcObjects.Core.ICommand.OnClick

        'exit sub if spatial analyst is not enabled 
        If Not Me.SpatialAnalystEnabled = True Then
            ' SpatialAnalystEnabled has already shown whatever message applies, so leaving here
            ' needs no further notice.
            Exit Sub
        End If

        'determine if anything is being edited
        Dim pid As New UID()
        pid.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}"
        ' Finds the extension registered under that CLSID and views it as IEditor so its edit
        ' state can be read.
        Dim edit As IEditor = CType(m_app.FindExtensionByCLSID(pid), IEditor)

        'if the app is being edited then exit sub
        If edit.EditState = esriEditState.esriStateEditing Then
            ' This check comes after the license check, so a user may enable Spatial Analyst and
            ' still be stopped here.
            Call MsgBox("LMS Analyst can not be run during an edit session. Stop editing and re-run.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        'launch zonal topography form
        Dim zonalTopoCommand As New frmZonalTopography
        ' The application is handed to the form before PopulateControls runs, and ShowDialog then
        ' blocks until the form closes.
        zonalTopoCommand.Application = m_app
        zonalTopoCommand.PopulateControls()
        zonalTopoCommand.ShowDialog()
    End Sub

    Public Sub OnCreate(ByVal hook As Object) Implements ESRI.ArcObjects.Core.ICommand.OnCreate
        If Not hook Is Nothing Then
            ' Any other hook type is ignored, which leaves m_app as Nothing.
            If TypeOf hook Is ESRI.ArcObjects.Core.IMxApplication Then
                m_app = hook
                'disable if it is not ArcMap
                m_enabled = True
            End If
        End If
    End Sub

    Public ReadOnly Property Tooltip() As String Implements ESRI.ArcObjects.Core.ICommand.Tooltip
        Get
            Return "Calculate Zonal Topography for polygon feature class"
        End Get
    End Property

#End Region

#Region "Check Extension License"
    ''' <summary>
    ''' Returns True only when the Spatial Analyst extension is enabled or the user agrees to enable
    ''' it. The extension is added to an extension manager by its ProgID and then looked up again as
    ''' IExtensionConfig, whose State decides the branch.
    ''' </summary>
    Function SpatialAnalystEnabled() As Boolean
        On Error GoTo ErrorHandler

        'Request the Spatial Analyst extension
        Dim configKeyUID As New UID
        configKeyUID.Value = "esriCore.SAExtension.1"

        Dim NoneUsed = Nothing
        Dim extMgrAdmin As IExtensionManagerAdmin = New ExtensionManagerClass
        extMgrAdmin.AddExtension(configKeyUID, NoneUsed)
        Dim extMgr As IExtensionManager = CType(extMgrAdmin, IExtensionManager)
        Dim extConfig As IExtensionConfig = CType(extMgr.FindExtension(configKeyUID), IExtensionConfig)


        ' State 1 counts as enabled, state 2 prompts the user, and state 4 reports the missing
        ' license. Any other state falls through with the default False result.
        If extConfig.State = 1 Then
            SpatialAnalystEnabled = True '/******* Enabled ********/
        ElseIf extConfig.State = 2 Then
            Dim response As MsgBoxResult
            response = MsgBox("The Spatial Analyst Extension is required for LMS Analyst." + vbCrLf + "Would you like to enable Spatial Analyst?", MsgBoxStyle.YesNo, "Enable Spatial Analyst?")
            If response = MsgBoxResult.Yes Then
                'Turn it on
                extConfig.State = esriExtensionState.esriESEnabled
                SpatialAnalystEnabled = True
            Else
                SpatialAnalystEnabled = False
            End If
        ElseIf extConfig.State = 4 Then
            MsgBox("The Spatial Analyst Extension is required for LMS Analyst." + vbCrLf + "This machine is not currently licensed for Spatial Analyst.", MsgBoxStyle.Critical)
            SpatialAnalystEnabled = False
        End If

        ' Drops the local references once the result is set.
        configKeyUID = Nothing : NoneUsed = Nothing : extMgrAdmin = Nothing
        extMgr = Nothing : extConfig = Nothing

        Exit Function
ErrorHandler:
        ' Any failure above jumps here, shows the error text, and ends the function with its
        ' default False result.
        MsgBox("Failed in License Checking" + Err.Description)
    End Function

#End Region

End Class
