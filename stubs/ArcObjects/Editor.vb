' Stand-in for ArcObjects' ESRI.ArcGIS.Editor: an editor that never edits.
Namespace ESRI.ArcGIS.Editor
    Public Enum esriEditState
        esriStateNotEditing = 0
        esriStateEditing = 1
        esriStateEditingUnfocused = 2
    End Enum

    Public Interface IEditor
        ReadOnly Property EditState() As esriEditState
    End Interface

    Public Class Editor
        Implements IEditor, ESRI.ArcGIS.esriSystem.IExtension
        Public ReadOnly Property EditState() As esriEditState Implements IEditor.EditState
            Get
                ' The state is always not editing, unlike ArcMap, whose editor reports its
                ' session.
                Return esriEditState.esriStateNotEditing
            End Get
        End Property
    End Class
End Namespace
