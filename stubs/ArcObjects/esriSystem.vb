' Stand-in for ArcObjects' ESRI.ArcGIS.esriSystem: UIDs, extensions and licences (which always
' refuse), progress and cancel tracking.
Imports System.Runtime.InteropServices

Namespace ESRI.ArcGIS.esriSystem
    <ComImport(), Guid("3F1E7C2A-5C1B-4C4E-9E4B-2A9D1F0B7A01"), CoClass(GetType(UIDClass))> _
    Public Interface UID
        Property Value() As Object
    End Interface

    Public Class UIDClass
        Implements UID
        Private m_value As Object
        Public Property Value() As Object Implements UID.Value
            Get
                Return m_value
            End Get
            Set(ByVal value As Object)
                m_value = value
            End Set
        End Property
    End Class

    Public Interface IExtension
    End Interface

    Public Enum esriExtensionState
        esriESEnabled = 1
        esriESDisabled = 2
        esriESUnavailable = 4
    End Enum

    Public Interface IExtensionConfig
        Property State() As esriExtensionState
    End Interface

    Public Interface IExtensionManager
        Function FindExtension(ByVal nameOrID As Object) As IExtension
    End Interface

    Public Interface IExtensionManagerAdmin
        Sub AddExtension(ByVal extensionCLSID As UID, ByRef initializationData As Object)
    End Interface

    ''' <summary>Holds the extensions added to it, each found again by its UID's value.</summary>
    Public Class ExtensionManagerClass
        Implements IExtensionManager, IExtensionManagerAdmin
        Private ReadOnly m_extensions As New Dictionary(Of String, IExtension)(StringComparer.OrdinalIgnoreCase)

        Public Sub AddExtension(ByVal extensionCLSID As UID, ByRef initializationData As Object) Implements IExtensionManagerAdmin.AddExtension
            ' Ignores initializationData and stores an UnlicensedExtension whatever the CLSID,
            ' whereas ArcObjects creates the extension that the UID names.
            m_extensions(CStr(extensionCLSID.Value)) = New UnlicensedExtension
        End Sub

        Public Function FindExtension(ByVal nameOrID As Object) As IExtension Implements IExtensionManager.FindExtension
            Dim key As String = CStr(If(TypeOf nameOrID Is UID, CType(nameOrID, UID).Value, nameOrID))
            If m_extensions.ContainsKey(key) Then Return m_extensions(key)
            Return Nothing
        End Function
    End Class

    ''' <summary>An extension this machine holds no licence for: it is unavailable and stays so.</summary>
    Friend Class UnlicensedExtension
        Implements IExtension, IExtensionConfig
        Public Property State() As esriExtensionState Implements IExtensionConfig.State
            Get
                Return esriExtensionState.esriESUnavailable
            End Get
            Set(ByVal value As esriExtensionState)
                Throw New COMException("The extension is not licensed on this machine.")
            End Set
        End Property
    End Class

    Public Enum esriProductCode
        esriProductCodeArcView = 40
        esriProductCodeArcEditor = 50
        esriProductCodeArcInfo = 60
    End Enum

    Public Interface IESRILicenseInfo
        Function IsLicensed(ByVal productCode As esriProductCode) As Boolean
    End Interface

    ''' <summary>No product is licensed on this machine.</summary>
    Public Class ESRILicenseInfo
        Implements IESRILicenseInfo
        Public Function IsLicensed(ByVal productCode As esriProductCode) As Boolean Implements IESRILicenseInfo.IsLicensed
            ' Returns False for every product, unlike ArcObjects, which reports the licences
            ' actually available.
            Return False
        End Function
    End Class

    Public Interface IStepProgressor
        Property MinRange() As Integer
        Property MaxRange() As Integer
        Property StepValue() As Integer
        Property Message() As String
        Sub [Step]()
        Sub Hide()
    End Interface

    Public Interface ITrackCancel
        Function [Continue]() As Boolean
    End Interface
End Namespace
