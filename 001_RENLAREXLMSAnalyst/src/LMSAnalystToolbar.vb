' Declares the LMS Analyst toolbar, whose single item is the LMS Analyst menu, named by its ProgID
' string. The framework reads ItemCount and asks GetItemInfo for each position from 0 to ItemCount
' minus one, so the two must agree. Registration adds a component-category subkey under the
' class's CLSID and lists the toolbar under the current user's ArcMap PremierToolbars key.
' Unregistration removes both.
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.esriSystem
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

<ComClass(LMSAnalystToolbar.ClassId, LMSAnalystToolbar.InterfaceId, LMSAnalystToolbar.EventsId)> _
Public Class LMSAnalystToolbar
    Implements ESRI.ArcGIS.SystemUI.IToolBarDef
    Public Const ClassId As String = "5E4179B2-AD85-4EA5-8D3D-B62303B49602"
    Public Const InterfaceId As String = "8D824734-A7C3-4327-88A0-FC04A50AB31B"
    Public Const EventsId As String = "F3DBDC17-EEDD-4542-8A79-BA5ED4249C49"

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal t As Type)
        Dim key As RegistryKey

        Dim sKey As String = "\CLSID\{" & t.GUID.ToString & "}\Implemented Categories"
        key = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(sKey, True)
        'add a subkey with your main components category
        If Not (key Is Nothing) Then
            key.CreateSubKey("{B56A7C4A-83D4-11D2-A2E9-080009B6F22B}").Close()
            key.Close()
        End If

        ' In this second step the toolbar's CLSID is added under HKEY_CURRENT_USER. It therefore
        ' applies only to the account that runs registration, and it is skipped when that path
        ' does not yet exist.
        sKey = "\Software\ESRI\ArcMap\Settings\PremierToolbars"
        key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(sKey, True)
        If Not (key Is Nothing) Then
            key.CreateSubKey("{" & t.GUID.ToString & "}").Close()
            key.Close()
        End If
    End Sub

    <ComVisible(False), ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal t As Type)
        Dim key As RegistryKey

        Dim sKey As String = "\CLSID\{" & t.GUID.ToString & "}\Implemented Categories"
        key = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(sKey, True)
        'delete your main components category subkey
        If Not (key Is Nothing) Then
            key.DeleteSubKey("{B56A7C4A-83D4-11D2-A2E9-080009B6F22B}")
            key.Close()
        End If

        ' A toolbar subkey that is absent, for example when registration ran under another account,
        ' is passed over.
        sKey = "\Software\ESRI\ArcMap\Settings\PremierToolbars\"
        key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(sKey, True)
        If Not (key Is Nothing) Then
            key.DeleteSubKey("{" & t.GUID.ToString & "}", False)
            key.Close()
        End If
    End Sub
#End Region

    Public ReadOnly Property Caption() As String Implements ESRI.ArcGIS.SystemUI.IToolBarDef.Caption
        Get
            Return "LMS Analyst"
        End Get
    End Property

    ''' <summary>
    ''' Only position 0 is filled. Group False means the menu does not begin a new group.
    ''' </summary>
    Public Sub GetItemInfo(ByVal pos As Integer, ByVal itemDef As ESRI.ArcGIS.SystemUI.IItemDef) Implements ESRI.ArcGIS.SystemUI.IToolBarDef.GetItemInfo
        Select Case pos
            Case 0
                ' The ID names the menu class by ProgID, and that menu in turn lists the Zonal
                ' Topography and About commands.
                itemDef.ID = "RENLAREX.LMSAnalyst.LMSAnalystMenu"
                itemDef.Group = False
        End Select
    End Sub

    ''' <summary>
    ''' This must stay equal to the number of positions GetItemInfo fills, which is one here.
    ''' </summary>
    Public ReadOnly Property ItemCount() As Integer Implements ESRI.ArcGIS.SystemUI.IToolBarDef.ItemCount
        Get
            Return 1
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.SystemUI.IToolBarDef.Name
        Get
            Return "RENLAREX_LMSAnalystToolbar"
        End Get
    End Property
End Class
