' Progress form whose OK button disposes the form, which closes it.
Option Explicit On 

Public Class frmProgressBar

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Dispose()
    End Sub
End Class
