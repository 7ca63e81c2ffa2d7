' Stand-in for ArcObjects' ESRI.ArcGIS.SystemUI: the interfaces that ArcMap calls on commands,
' menus and toolbars.
Namespace ESRI.ArcGIS.SystemUI
    Public Interface ICommand
        ReadOnly Property Bitmap() As Integer
        ReadOnly Property Caption() As String
        ReadOnly Property Category() As String
        ReadOnly Property Checked() As Boolean
        ReadOnly Property Enabled() As Boolean
        ReadOnly Property HelpContextID() As Integer
        ReadOnly Property HelpFile() As String
        ReadOnly Property Message() As String
        ReadOnly Property Name() As String
        Sub OnClick()
        Sub OnCreate(ByVal hook As Object)
        ReadOnly Property Tooltip() As String
    End Interface

    Public Interface IItemDef
        ''' <summary>
        ''' Unlike ArcObjects' IItemDef, this stub has no SubType property.
        ''' </summary>
        Property ID() As String
        Property Group() As Boolean
    End Interface

    Public Interface IMenuDef
        ReadOnly Property Caption() As String
        Sub GetItemInfo(ByVal pos As Integer, ByVal itemDef As IItemDef)
        ReadOnly Property ItemCount() As Integer
        ReadOnly Property Name() As String
    End Interface

    Public Interface IToolBarDef
        ReadOnly Property Caption() As String
        Sub GetItemInfo(ByVal pos As Integer, ByVal itemDef As IItemDef)
        ReadOnly Property ItemCount() As Integer
        ReadOnly Property Name() As String
    End Interface
End Namespace
