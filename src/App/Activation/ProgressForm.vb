' Form whose constructor only calls InitializeComponent to build its controls.
Namespace App.Activation
    Public Class ProgressForm

        Public Sub New()
            InitializeComponent()
        End Sub

    End Class
End Namespace
