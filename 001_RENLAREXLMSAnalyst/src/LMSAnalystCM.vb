' Declares the LMS Analyst menu and toolbar, which group the package's commands for the host. The
' toolbar's single item is the menu, and the menu lists the Zonal Topography command followed by
' the About command, each referenced by an identifier string, so the host resolves the toolbar to
' the menu and the menu to the commands. For each container the host reads ItemCount and then
' calls GetItemInfo once per position, so the count and the Select Case branches must be changed
' together. Only the toolbar registers itself: it writes a component category entry and a per-user
' toolbar entry, and its unregister function removes both.
Option Explicit On

Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports ESRI.ArcObjects.Core

'-----------------------------------------------------------------------
'--------------------- LMS Analyst Menu --------------------------------
'-----------------------------------------------------------------------
<ComClass("3B635ABB-1977-4EA8-8714-C8A59EC94070", "DC16C9F4-2117-424B-B4CD-D1E87D640A81", "61B1AD79-DBFC-4EBB-90E5-02FF2DF1F252")> _
Public Class LMSAnalystMenu
    Implements ESRI.ArcObjects.Core.IMenuDef

    Public ReadOnly Property Caption() As String Implements ESRI.ArcObjects.Core.IMenuDef.Caption
        Get
            Return "LMS Analyst"
        End Get
    End Property

    ''' <summary>
    ''' Positions other than 0 and 1 match no case and leave itemDef as it was received.
    ''' </summary>
    Public Sub GetItemInfo(ByVal pos As Integer, ByVal itemDef As ESRI.ArcObjects.Core.IItemDef) Implements ESRI.ArcObjects.Core.IMenuDef.GetItemInfo

        Select Case pos
            Case 0
                itemDef.ID = "RENLAREX.LMSAnalyst.ZonalTopographyCommand"
                itemDef.Group = False
            Case 1
                itemDef.ID = "RENLAREX.LMSAnalyst.AboutCommand"
                ' Setting Group to True starts a new group at the About item, which separates it
                ' from the command above.
                itemDef.Group = True
        End Select

    End Sub

    Public ReadOnly Property ItemCount() As Integer Implements ESRI.ArcObjects.Core.IMenuDef.ItemCount
        Get
            ' Must equal the number of positions handled in GetItemInfo.
            Return 2
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements ESRI.ArcObjects.Core.IMenuDef.Name
        Get
            Return "RENLAREX_LMSAnalystMenu"
        End Get
    End Property

End Class

'-----------------------------------------------------------------------
'--------------------- LMS Analyst Toolbar -----------------------------
'-----------------------------------------------------------------------
<ComClass("5E4179B2-AD85-4EA5-8D3D-B62303B49602", "8D824734-A7C3-4327-88A0-FC04A50AB31B", "F3DBDC17-EEDD-4542-8A79-BA5ED4249C49")> _
Public Class LMSAnalystToolbar
    Implements ESRI.ArcObjects.Core.IToolBarDef

#Region "Component Category Registration"
    ''' <summary>
    ''' Writes two entries. The first is the category subkey under the class's CLSID. The second is
    ''' a subkey named by the toolbar's own GUID under the current user's ArcMap PremierToolbars
    ''' key. Each entry is written only when its parent key already exists.
    ''' </summary>
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal t As System.Type)

        Dim regKey As RegistryKey

        regKey = Registry.ClassesRoot.OpenSubKey("\CLSID\{" + t.GUID.ToString + "}\Implemented Categories", True)
        If Not (regKey Is Nothing) Then
            Call regKey.CreateSubKey("{B56A7C4A-83D4-11D2-A2E9-080009B6F22B}")
            Call regKey.Close()
        End If

        'Register to be a singleton toolbar
        Dim sKey As String = "\Software\ESRI\ArcMap\Settings\PremierToolbars"
        Dim makeKey As RegistryKey = Registry.CurrentUser.OpenSubKey(sKey, True)
        If Not (makeKey Is Nothing) Then
            makeKey.CreateSubKey("{" + t.GUID.ToString + "}")
            makeKey.Close()
        End If

    End Sub

    ''' <summary>
    ''' Reverses both registration entries in the same order they were written.
    ''' </summary>
    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal t As System.Type)

        Dim regKey As RegistryKey

        regKey = Registry.ClassesRoot.OpenSubKey("\CLSID\{" + t.GUID.ToString + "}\Implemented Categories", True)
        If Not (regKey Is Nothing) Then
            Call regKey.DeleteSubKey("{B56A7C4A-83D4-11D2-A2E9-080009B6F22B}")
            Call regKey.Close()
        End If

        'Delete the singleton toolbar entry
        Dim sKey As String = "\Software\ESRI\ArcMap\Settings\PremierToolbars\"
        Dim removeKey As RegistryKey = Registry.CurrentUser.OpenSubKey(sKey, True)
        If Not (removeKey Is Nothing) Then
            ' An entry that is already gone is passed over.
            removeKey.DeleteSubKey("{" + t.GUID.ToString + "}", False)
            removeKey.Close()
        End If

    End Sub

#End Region

    Public ReadOnly Property Caption() As String Implements ESRI.ArcObjects.Core.IToolBarDef.Caption
        Get
            Return "LMS Analyst"
        End Get
    End Property

    Public Sub GetItemInfo(ByVal pos As Integer, ByVal itemDef As ESRI.ArcObjects.Core.IItemDef) Implements ESRI.ArcObjects.Core.IToolBarDef.GetItemInfo

        Select Case pos
            Case 0
                ' Refers to the menu class by its identifier, so the menu appears as the toolbar's
                ' only item.
                itemDef.ID = "RENLAREX.LMSAnalyst.LMSAnalystMenu"
                itemDef.Group = False
        End Select

    End Sub

    Public ReadOnly Property ItemCount() As Integer Implements ESRI.ArcObjects.Core.IToolBarDef.ItemCount
        Get
            ' Matches the single case handled in GetItemInfo.
            Return 1
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements ESRI.ArcObjects.Core.IToolBarDef.Name
        Get
            Return "RENLAREX_LMSAnalystToolbar"
        End Get
    End Property

End Class
