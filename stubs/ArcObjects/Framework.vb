' Stand-in for ArcObjects' ESRI.ArcGIS.Framework: the application as the plug-in sees it, its
' status bar, the mouse cursor and the progress dialog.
Imports System.Windows.Forms
Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.Framework
    Public Interface IApplication
        ReadOnly Property Document() As Object
        Function FindExtensionByCLSID(ByVal extensionCLSID As UID) As IExtension
        ReadOnly Property hWnd() As Integer
        ReadOnly Property StatusBar() As IStatusBar
    End Interface

    Public Interface IStatusBar
        Property Message(ByVal pane As Integer) As String
    End Interface

    Public Interface IMouseCursor
        Sub SetCursor(ByVal cursorID As Object)
    End Interface

    ''' <summary>Cursor 2 is the wait cursor; any other is the default one.</summary>
    Public Class MouseCursor
        Implements IMouseCursor
        Public Sub SetCursor(ByVal cursorID As Object) Implements IMouseCursor.SetCursor
            Cursor.Current = If(CInt(cursorID) = 2, Cursors.WaitCursor, Cursors.Default)
        End Sub
    End Class

    Public Enum esriProgressAnimationTypes
        esriProgressSpiral = 0
        esriDownloadFile = 1
        esriProgressGlobe = 2
    End Enum

    Public Interface IProgressDialog2
        Property CancelEnabled() As Boolean
        Property Description() As String
        Property Title() As String
        Property Animation() As esriProgressAnimationTypes
        Sub HideDialog()
    End Interface

    Public Interface IProgressDialogFactory
        Function Create(ByVal trackCancel As ITrackCancel, ByVal parentHWND As Integer) As IStepProgressor
    End Interface

    Public Class ProgressDialogFactory
        Implements IProgressDialogFactory
        Public Function Create(ByVal trackCancel As ITrackCancel, ByVal parentHWND As Integer) As IStepProgressor Implements IProgressDialogFactory.Create
            ' parentHWND is ignored, so the dialog has no owner window, and a tracker that is not
            ' this CancelTracker becomes Nothing, so Cancel then does nothing, unlike ArcMap,
            ' which parents the dialog to the given window.
            Return New ProgressDialog(TryCast(trackCancel, ESRI.ArcGIS.Display.CancelTracker))
        End Function
    End Class

    ''' <summary>A small window with the title, description, message, a bar and Cancel.</summary>
    Friend Class ProgressDialog
        Inherits Form
        Implements IProgressDialog2, IStepProgressor

        Private ReadOnly m_tracker As ESRI.ArcGIS.Display.CancelTracker
        Private ReadOnly m_description As New Label With {.Left = 8, .Top = 8, .Width = 300}
        Private ReadOnly m_message As New Label With {.Left = 8, .Top = 32, .Width = 300}
        Private ReadOnly m_bar As New ProgressBar With {.Left = 8, .Top = 56, .Width = 300}
        Friend ReadOnly CancelButtonControl As New Button With {.Left = 116, .Top = 88, .Text = "Cancel", .Visible = False}
        Private m_animation As esriProgressAnimationTypes

        Friend Sub New(ByVal tracker As ESRI.ArcGIS.Display.CancelTracker)
            m_tracker = tracker
            ClientSize = New System.Drawing.Size(316, 120)
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterScreen
            Controls.AddRange(New Control() {m_description, m_message, m_bar, CancelButtonControl})
            AddHandler CancelButtonControl.Click, Sub() If m_tracker IsNot Nothing Then m_tracker.Cancelled = True
            Show()
        End Sub

        Public Property CancelEnabled() As Boolean Implements IProgressDialog2.CancelEnabled
            Get
                Return CancelButtonControl.Visible
            End Get
            Set(ByVal value As Boolean)
                CancelButtonControl.Visible = value
            End Set
        End Property

        Public Property Description() As String Implements IProgressDialog2.Description
            Get
                Return m_description.Text
            End Get
            Set(ByVal value As String)
                m_description.Text = value
            End Set
        End Property

        Public Property Title() As String Implements IProgressDialog2.Title
            Get
                Return Text
            End Get
            Set(ByVal value As String)
                Text = value
            End Set
        End Property

        Public Property Animation() As esriProgressAnimationTypes Implements IProgressDialog2.Animation
            Get
                Return m_animation
            End Get
            Set(ByVal value As esriProgressAnimationTypes)
                ' The animation is only stored and nothing is drawn for it, while ArcMap shows the
                ' chosen animation in the dialog.
                m_animation = value
            End Set
        End Property

        Public Sub HideDialog() Implements IProgressDialog2.HideDialog
            ' Close disposes a form shown with Show, so the dialog cannot appear again, while
            ' ArcObjects' HideDialog only hides it.
            Close()
        End Sub

        Public Property MinRange() As Integer Implements IStepProgressor.MinRange
            Get
                Return m_bar.Minimum
            End Get
            Set(ByVal value As Integer)
                m_bar.Minimum = value
            End Set
        End Property

        Public Property MaxRange() As Integer Implements IStepProgressor.MaxRange
            Get
                Return m_bar.Maximum
            End Get
            Set(ByVal value As Integer)
                m_bar.Maximum = value
            End Set
        End Property

        Public Property StepValue() As Integer Implements IStepProgressor.StepValue
            Get
                Return m_bar.Step
            End Get
            Set(ByVal value As Integer)
                m_bar.Step = value
            End Set
        End Property

        Public Property Message() As String Implements IStepProgressor.Message
            Get
                Return m_message.Text
            End Get
            Set(ByVal value As String)
                m_message.Text = value
                Refresh()
            End Set
        End Property

        Public Sub [Step]() Implements IStepProgressor.Step
            m_bar.PerformStep()
        End Sub

        Public Sub HideProgressor() Implements IStepProgressor.Hide
            m_bar.Visible = False
        End Sub
    End Class
End Namespace
