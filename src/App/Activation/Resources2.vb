Namespace App.Activation

    ''' <summary>
    ''' The app's resources: the digit words, the Overview tab's page and the window icon.
    ''' </summary>
    Public Class Resources2

        Public Shared Function GetResourceString() As String
            Return "zero one two three four five six seven eight nine"
        End Function

        ''' <summary>The Overview page, shipped beside the program as Overview.html.</summary>
        Public Shared Function GetBytes() As Byte()
            Return IO.File.ReadAllBytes(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Overview.html"))
        End Function

        Public Shared Function GetIcon() As Icon
            Return SystemIcons.Application
        End Function

    End Class

End Namespace
