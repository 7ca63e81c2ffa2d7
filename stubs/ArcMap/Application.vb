' Stand-in for the ArcMap application object that ArcMap hands to a command's OnCreate: its
' document with the focus map, the status bar, its window handle and the Editor extension.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework

Public Class ArcMapApplication
    Implements IApplication, IMxApplication
    Private Const EditorCLSID As String = "{F8842F20-BB23-11D0-802B-0000F8037368}"
    Private ReadOnly m_document As New MxDocument
    Private ReadOnly m_statusBar As New Panes
    Private ReadOnly m_editor As New ESRI.ArcGIS.Editor.Editor
    Friend Window As Form

    Public ReadOnly Property Document() As Object Implements IApplication.Document
        Get
            Return m_document
        End Get
    End Property

    Public ReadOnly Property Map() As ESRI.ArcGIS.Carto.Map
        Get
            Return CType(m_document.FocusMap, ESRI.ArcGIS.Carto.Map)
        End Get
    End Property

    Public Function FindExtensionByCLSID(ByVal extensionCLSID As UID) As IExtension Implements IApplication.FindExtensionByCLSID
        ' Only the Editor is known here, so any other CLSID gives Nothing, while ArcMap finds any
        ' loaded extension by its CLSID.
        If String.Equals(CStr(extensionCLSID.Value), EditorCLSID, StringComparison.OrdinalIgnoreCase) Then Return m_editor
        Return Nothing
    End Function

    Public ReadOnly Property hWnd() As Integer Implements IApplication.hWnd
        Get
            If Window Is Nothing Then Return 0
            Return Window.Handle.ToInt32()
        End Get
    End Property

    Public ReadOnly Property StatusBar() As IStatusBar Implements IApplication.StatusBar
        Get
            Return m_statusBar
        End Get
    End Property

    ''' <summary>Pane 0 is the main window's status text.</summary>
    Public Class Panes
        Implements IStatusBar
        Private ReadOnly m_panes As New Dictionary(Of Integer, String)
        Friend Event Changed(ByVal pane As Integer, ByVal text As String)

        Public Property Message(ByVal pane As Integer) As String Implements IStatusBar.Message
            Get
                Dim text As String = Nothing
                m_panes.TryGetValue(pane, text)
                Return text
            End Get
            Set(ByVal value As String)
                m_panes(pane) = value
                RaiseEvent Changed(pane, value)
            End Set
        End Property
    End Class
End Class
