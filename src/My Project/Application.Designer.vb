Namespace My

    Partial Friend Class MyApplication

        Public Sub New()
            Me.EnableVisualStyles = True
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.WAVView.Form1
        End Sub
    End Class
End Namespace
