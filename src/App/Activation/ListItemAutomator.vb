Namespace App.Activation

    ''' <summary>
    ''' Reads and orders the worksheets of the workbook that ComObjects found, through the host's
    ''' own object model, late bound.
    ''' </summary>
    Public Class ListItemAutomator

        Public Event ProgressChanged As ComAutomationRunner.ProgressCallback

        Private _expectedNames As New List(Of String)

        ''' <summary>The worksheets' names in tab order.</summary>
        Public Function ReadAllItemNames() As List(Of String)
            Dim names As New List(Of String)
            For Each sheet In ComObjects._activeWorkbook.Worksheets
                names.Add(sheet.Name)
            Next
            Return names
        End Function

        Public Sub SetExpectedNames(names As List(Of String))
            _expectedNames = New List(Of String)(names)
        End Sub

        ''' <summary>
        ''' Moves the first expected worksheet to the front and each next one right after the one
        ''' before it, reporting progress after each.
        ''' </summary>
        Public Sub RunSelectionSweep()
            ComObjects._automationObject.ScreenUpdating = False
            Dim sheets = ComObjects._activeWorkbook.Worksheets
            For index = 0 To _expectedNames.Count - 1
                Dim sheet = sheets(_expectedNames(index))
                If index = 0 Then
                    sheet.Move(Before:=sheets(1))
                Else
                    sheet.Move(After:=sheets(_expectedNames(index - 1)))
                End If
                RaiseEvent ProgressChanged(Me, New ProgressEventArgs((index + 1) * 100 / _expectedNames.Count, index + 1))
            Next
        End Sub

        ''' <summary>Activates the first of the expected worksheets.</summary>
        Public Sub InvokeCheck()
            ComObjects._activeWorkbook.Worksheets(_expectedNames(0)).Activate()
        End Sub

        ''' <summary>Turns the host's screen updating back on.</summary>
        Public Sub InvokeToolbar()
            ComObjects._automationObject.ScreenUpdating = True
        End Sub

    End Class

End Namespace
