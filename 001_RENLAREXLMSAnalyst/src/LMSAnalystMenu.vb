Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.esriSystem


<ComClass(LMSAnalystMenu.ClassId, LMSAnalystMenu.InterfaceId, LMSAnalystMenu.EventsId)> _
Public Class LMSAnalystMenu
    Implements ESRI.ArcGIS.SystemUI.IMenuDef
    Public Const ClassId As String = "3B635ABB-1977-4EA8-8714-C8A59EC94070"
    Public Const InterfaceId As String = "DC16C9F4-2117-424B-B4CD-D1E87D640A81"
    Public Const EventsId As String = "61B1AD79-DBFC-4EBB-90E5-02FF2DF1F252"

    Public ReadOnly Property Caption() As String Implements ESRI.ArcGIS.SystemUI.IMenuDef.Caption
        Get
            Return "LMS Analyst"
        End Get
    End Property

    ''' <summary>
    ''' This is called for each position from 0 to ItemCount - 1. Any other position leaves itemDef
    ''' unset.
    ''' </summary>
    Public Sub GetItemInfo(ByVal pos As Integer, ByVal itemDef As ESRI.ArcGIS.SystemUI.IItemDef) Implements ESRI.ArcGIS.SystemUI.IMenuDef.GetItemInfo
        Select Case pos
            Case 0
                'Add a command to our menu as the first item
                'Specify the full name for which the Name property is defined in the command
                itemDef.ID = "RENLAREX.LMSAnalyst.ZonalTopographyCommand"
                'do not begin a GROUP on the main menu command
                itemDef.Group = False
            ' Group = True starts a new group, which sets the About item apart from the command
            ' above it.
            Case 1
                ' Item IDs are namespace-qualified class names, so renaming a class or the
                ' namespace must be repeated here.
                itemDef.ID = "RENLAREX.LMSAnalyst.AboutCommand"
                itemDef.Group = True
        End Select
    End Sub

    ''' <summary>
    ''' This must equal the number of Case branches in GetItemInfo.
    ''' </summary>
    Public ReadOnly Property ItemCount() As Integer Implements ESRI.ArcGIS.SystemUI.IMenuDef.ItemCount
        Get
            Return 2
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.SystemUI.IMenuDef.Name
        Get
            Return "RENLAREX_LMSAnalystMenu"
        End Get
    End Property
End Class
