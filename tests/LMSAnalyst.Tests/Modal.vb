Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives modal windows as their user does: a timer ticking inside the modal loop hands each newly
''' shown form to a handler, and message boxes are answered by their buttons.
''' </summary>
Friend Module Modal
    ''' <summary>Runs body; each form shown meanwhile goes once to handle, from the form's own
    ''' message queue so that the timer ticks on in any modal loop that handle opens. Returns those
    ''' forms' captions, message boxes as their text.</summary>
    Friend Function WhileOpen(ByVal body As Action, ByVal handle As Action(Of Form)) As List(Of String)
        Dim seen As New List(Of Form)
        Dim texts As New List(Of String)
        Using timer As New Timer With {.Interval = 20}
            AddHandler timer.Tick, Sub()
                                       For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                           If f.Visible AndAlso Not seen.Contains(f) Then
                                               seen.Add(f)
                                               texts.Add(If(MessageText(f), f.Text))
                                               f.BeginInvoke(New Action(Sub() handle(f)))
                                           End If
                                       Next
                                   End Sub
            timer.Start()
            body()
        End Using
        Return texts
    End Function

    ''' <summary>The text of a message box, or Nothing for another form.</summary>
    Friend Function MessageText(ByVal f As Form) As String
        Dim field As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If field Is Nothing Then Return Nothing
        Return CStr(field.GetValue(f))
    End Function

    ''' <summary>Clicks the message box button that gives answer.</summary>
    Friend Sub Answer(ByVal f As Form, ByVal answer As DialogResult)
        For Each b As Button In f.Controls.OfType(Of Button)()
            If b.DialogResult = answer Then
                b.PerformClick()
                Return
            End If
        Next
        f.Close()
    End Sub
End Module
