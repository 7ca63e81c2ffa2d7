' Stand-in for ArcObjects' ESRI.ArcGIS.Display: the cancel tracker of the progress dialog.
Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.Display
    Public Class CancelTracker
        Implements ITrackCancel
        Friend Cancelled As Boolean

        ''' <summary>Handles pending window events, then tells whether Cancel is still unclicked.</summary>
        Public Function [Continue]() As Boolean Implements ITrackCancel.Continue
            System.Windows.Forms.Application.DoEvents()
            Return Not Cancelled
        End Function
    End Class
End Namespace
