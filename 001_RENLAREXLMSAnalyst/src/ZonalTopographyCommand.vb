' Implements the Zonal Topography command for ArcMap. It keeps the application handed to OnCreate,
' enables itself only while the focus map holds more than one layer, and on click opens
' frmZonalTopography. A click must pass two gates in order: SpatialAnalystEnabled must end with
' the Spatial Analyst extension enabled, offering to enable it if it is disabled, and the editor
' must not be in an edit session. The constructor loads the icon from an embedded resource once
' and keeps its GDI handle for Bitmap.
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ArcMapUI
Imports System.Runtime.InteropServices

Imports Microsoft.Win32

<ComClass(ZonalTopographyCommand.ClassId, ZonalTopographyCommand.InterfaceId, ZonalTopographyCommand.EventsId)> _
Public Class ZonalTopographyCommand
    Implements ESRI.ArcGIS.SystemUI.ICommand

    Public Const ClassId As String = "F4EA3153-4A04-4F58-B75F-544200DAA6D6"
    Public Const InterfaceId As String = "6F993CAF-2BD7-489E-ADD0-34DCD99EC7A2"
    Public Const EventsId As String = "B2DB5F3C-C3F2-431C-A0A0-13F9D2E54E01"

#Region "COM Registration Function(s)"
    <ComVisible(False)> _
    <ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal t As Type)
        Dim key As RegistryKey

        Dim sKey As String = "\CLSID\{" & t.GUID.ToString & "}\Implemented Categories"
        key = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(sKey, True)
        'add a subkey with your main components category
        If Not (key Is Nothing) Then
            key.CreateSubKey("{B56A7C42-83D4-11D2-A2E9-080009B6F22B}").Close()
            key.Close()
        End If
    End Sub

    <ComUnregisterFunction()> _
    <ComVisible(False)> _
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

    ''' <summary>
    ''' m_app is set only by OnCreate and is read by Enabled and OnClick; m_enabled is recomputed on
    ''' every read of Enabled.
    ''' </summary>
    Private m_enabled As Boolean
    Private m_app As ESRI.ArcGIS.Framework.IApplication
    Private m_bitmap As System.Drawing.Bitmap
    Private m_hBitmap As System.IntPtr

    ''' <summary>
    ''' Loads the embedded bitmap by its full manifest resource name. The colour of the pixel at
    ''' (1,1) is made transparent, and GetHbitmap creates the handle that Bitmap returns.
    ''' </summary>
    Public Sub New()
        m_bitmap = New System.Drawing.Bitmap(Me.GetType.Assembly.GetManifestResourceStream("RENLAREX.LMSAnalyst.ZonalTopography.bmp"))
        If Not m_bitmap Is Nothing Then
            m_bitmap.MakeTransparent(m_bitmap.GetPixel(1, 1))
            m_hBitmap = m_bitmap.GetHbitmap()
        End If
    End Sub

    Public ReadOnly Property Bitmap() As Integer Implements ESRI.ArcGIS.SystemUI.ICommand.Bitmap
        Get
            ' Both branches yield the handle value, which stays 0 when the constructor produced no
            ' handle.
            If m_hBitmap.ToInt32 <> 0 Then
                Return m_hBitmap.ToInt32
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property Caption() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Caption
        Get
            Return "Zonal Topography"
        End Get
    End Property
    Public ReadOnly Property Category() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Category
        Get
            Return "LMS Analyst"
        End Get
    End Property
    Public ReadOnly Property Checked() As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Checked
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' The framework polls this to grey out the button. With 0 or 1 layers in the focus map it
    ''' returns False, and with 2 or more it returns True. The document is reached through m_app, so
    ''' OnCreate must already have stored an ArcMap application.
    ''' </summary>
    Public ReadOnly Property Enabled() As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Enabled
        Get
            Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
            pMxDoc = CType(m_app.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
            Dim iLayers As Integer
            iLayers = pMxDoc.FocusMap.LayerCount
            If iLayers > 1 Then
                m_enabled = True
            Else
                m_enabled = False
            End If
            ' Assigning to the property name sets the getter's return value; the lines after it
            ' only clear locals.
            Enabled = m_enabled
            ReleaseComObject(pMxDoc)
            pMxDoc = Nothing
            iLayers = 0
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
            Return "Calculate Zonal Topography"
        End Get
    End Property
    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Name
        Get
            Return "RENLAREX_LMSAnalyst_ZonalTopographyCommand"
        End Get
    End Property
    ''' <summary>
    ''' The extension prompt comes before the edit-session check. If either gate fails, the sub
    ''' exits without opening the form.
    ''' </summary>
    Public Sub OnClick() Implements ESRI.ArcGIS.SystemUI.ICommand.OnClick
        If Not SpatialAnalystEnabled() Then Exit Sub
        Dim uid As ESRI.ArcGIS.esriSystem.UID
        uid = New ESRI.ArcGIS.esriSystem.UIDClass
        uid.Value = "{F8842F20-BB23-11D0-802B-0000F8037368}" ' Edit Extension
        Dim editor As ESRI.ArcGIS.Editor.IEditor
        ' The editor extension is found by the class ID above. While it reports esriStateEditing,
        ' the form is not opened.
        editor = CType(m_app.FindExtensionByCLSID(uid), ESRI.ArcGIS.Editor.IEditor)
        If editor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateEditing Then
            MsgBox("LMS Analyst can not be run during an edit session." & _
                   " Stop editing and re-run.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        ' Show the Zonal Topography form here
        Dim pZonalTopoForm As New frmZonalTopography
        ' Application is assigned before PopulateControls and ShowDialog. The form is disposed
        ' explicitly because a form shown with ShowDialog is not disposed when it closes.
        With pZonalTopoForm
            .Application = m_app
            .PopulateControls()
            .ShowDialog()
            .Dispose()
        End With
        pZonalTopoForm = Nothing

        editor = Nothing
        uid = Nothing
    End Sub
    ''' <summary>
    ''' Stores the hook only when it is an ArcMap application, so a null or any other hook leaves
    ''' m_app Nothing.
    ''' </summary>
    Public Sub OnCreate(ByVal hook As Object) Implements ESRI.ArcGIS.SystemUI.ICommand.OnCreate
        If hook Is Nothing Then Exit Sub
        If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
            m_app = CType(hook, ESRI.ArcGIS.Framework.IApplication)
            m_enabled = True
        End If
    End Sub
    Public ReadOnly Property Tooltip() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Tooltip
        Get
            Return "Calculate Zonal Topography for polygon feature class"
        End Get
    End Property
    ''' <summary>
    ''' Finds the Spatial Analyst extension by its ProgID through a new extension manager and turns
    ''' its state into a result. Enabled gives True. Disabled asks the user and turns the extension
    ''' on after a Yes. Unavailable shows a licensing message and gives False. A state matching none
    ''' of the three branches leaves the default False.
    ''' </summary>
    Function SpatialAnalystEnabled() As Boolean
        On Error GoTo eh
        Dim extensionUID As New ESRI.ArcGIS.esriSystem.UID
        extensionUID.Value = "esriCore.SAExtension.1"
        Dim extMgrAdmin As ESRI.ArcGIS.esriSystem.IExtensionManagerAdmin = New ESRI.ArcGIS.esriSystem.ExtensionManagerClass
        Dim dummy As Object = Nothing
        ' The extension is added to this manager before FindExtension looks it up with the same
        ' UID; dummy is passed as the initialization data.
        extMgrAdmin.AddExtension(extensionUID, dummy)
        Dim extensionManager As ESRI.ArcGIS.esriSystem.IExtensionManager = CType(extMgrAdmin, ESRI.ArcGIS.esriSystem.IExtensionManager)
        'Get the extension by CLSID.
        Dim extension As ESRI.ArcGIS.esriSystem.IExtension
        extension = extensionManager.FindExtension(extensionUID)
        Dim extensionConfig As ESRI.ArcGIS.esriSystem.IExtensionConfig
        extensionConfig = CType(extension, ESRI.ArcGIS.esriSystem.IExtensionConfig)
        If extensionConfig.State = esriExtensionState.esriESEnabled Then
            SpatialAnalystEnabled = True
        ElseIf extensionConfig.State = ESRI.ArcGIS.esriSystem.esriExtensionState.esriESDisabled Then
            If MsgBox("The Spatial Analyst Extension is required for LMS Analyst." _
                      & vbCrLf & "Would you like to enable Spatial Analyst?", MsgBoxStyle.YesNo, _
                      "Enable Spatial Analyst?") = MsgBoxResult.Yes Then
                ' Setting State to enabled lets a Yes answer carry the click on to the form.
                extensionConfig.State = ESRI.ArcGIS.esriSystem.esriExtensionState.esriESEnabled
                SpatialAnalystEnabled = True
            Else
                SpatialAnalystEnabled = False
            End If
        ElseIf extensionConfig.State = ESRI.ArcGIS.esriSystem.esriExtensionState.esriESUnavailable Then
            MsgBox("The Spatial Analyst Extension is required for LMS Analyst." _
                   & vbCrLf & "This machine is not currently licensed for Spatial Analyst.", _
                   MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
            SpatialAnalystEnabled = False
        End If
        extensionUID = Nothing
        dummy = Nothing
        extMgrAdmin = Nothing
        extensionManager = Nothing
        extension = Nothing
        extensionConfig = Nothing
        Exit Function
' Any error along the way lands here. The description is appended right after the text with no
' separator, and the function returns whatever value was assigned so far, or False if none was.
eh:
        MsgBox("Failed in License Checking" & Err.Description)
    End Function
End Class
