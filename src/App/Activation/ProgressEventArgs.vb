' Immutable progress payload: the constructor stores both values once and the getters only read
' them, so one instance can go to every ProgressChanged handler.
Namespace App.Activation

    ''' <summary>What ListItemAutomator reports after each item: percent done and the item's 1-based index.</summary>
    Public Class ProgressEventArgs
        Inherits EventArgs

        Private ReadOnly _percentComplete As Double
        Private ReadOnly _currentIndex As Integer

        ''' <summary>
        ''' Percent is a Double because the runner divides with /, so three names give 33.33…,
        ''' 66.66… and 100.
        ''' </summary>
        Public Sub New(percentComplete As Double, currentIndex As Integer)
            _percentComplete = percentComplete
            _currentIndex = currentIndex
        End Sub

        Public Function GetPercentComplete() As Double
            Return _percentComplete
        End Function

        Public Function GetCurrentIndex() As Integer
            Return _currentIndex
        End Function

    End Class

End Namespace
