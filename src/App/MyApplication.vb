' Makes a new MainForm the startup form when the application framework starts.
Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = New Global.App.Activation.MainForm()
        End Sub

    End Class

End Namespace
