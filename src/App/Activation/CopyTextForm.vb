' Shows the text passed to the constructor in Display, then copies Display's current text to the
' clipboard or closes the form on request.
Namespace App.Activation
Partial Public Class CopyTextForm

    Public Sub New(Entry As String)
        InitializeComponent()
        Display.Text = Entry
    End Sub
    Public Sub OnCloseClick(sender As Object, e As System.EventArgs)
        Me.Close()
    End Sub

    Public Sub OnCopyClick(sender As Object, e As System.EventArgs)
        Clipboard.SetText(Display.Text)

    End Sub
End Class
End Namespace
