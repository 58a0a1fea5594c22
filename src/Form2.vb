' Hides this form as soon as its Closing event fires.
Imports System.ComponentModel

Public Class Form2

    Private Sub Form2_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Me.Hide()
    End Sub

End Class
