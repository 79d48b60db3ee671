Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Sample.BysonForm
        End Sub
    End Class
End Namespace
