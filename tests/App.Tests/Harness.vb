Imports System.Reflection
Imports System.Threading
Imports App.Activation

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Opens MainForm as the program does, over a workbook of 25 sheets in the spreadsheet stand-in.
''' </summary>
Public Module Harness

    Sub New()
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "app-tests-workbook.txt")
        Dim names = Enumerable.Range(1, 20).Select(Function(n) "Sheet" & n).Concat({"Data 1", "Data 2", "Data 3", "Summary", "Notes"})
        IO.File.WriteAllLines(path, names)
        Environment.SetEnvironmentVariable("SPREADSHEET_WORKBOOK", path)
    End Sub

    Public Function OpenForm() As MainForm
        ' Lets BackgroundWorker events be posted back to this thread, where Pump's DoEvents runs
        ' them.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim form As New MainForm()
        form.Show()
        Pump(Function() form.Visible)
        Return form
    End Function

    ''' <summary>Runs the message loop until the condition holds, for five seconds at most.</summary>
    Public Sub Pump(condition As Func(Of Boolean))
        ' Waits at least 200 ms even if the condition holds at once, and after five seconds
        ' returns without failing, leaving the caller's asserts to catch it.
        Dim watch = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            Thread.Sleep(20)
        Loop Until (condition() AndAlso watch.ElapsedMilliseconds > 200) OrElse watch.ElapsedMilliseconds > 5000
    End Sub

    Public Function Find(Of T)(form As Control, name As String) As T
        Return CType(CObj(form.Controls.Find(name, True)(0)), T)
    End Function

    Public Function Field(Of T)(form As Object, name As String) As T
        Return CType(form.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), T)
    End Function

    Public Function Items(list As ListBox) As String()
        Return list.Items.Cast(Of String)().ToArray()
    End Function

    Public Sub Fill(list As ListBox, ParamArray names As String())
        list.Items.Clear()
        list.Items.AddRange(names)
    End Sub

    ''' <summary>The stand-in workbook's worksheet names in tab order.</summary>
    Public Function HostSheetNames() As List(Of String)
        Dim names As New List(Of String)
        ' GetObject caches one instance per ProgId, so this reads the same workbook the form
        ' drives.
        For Each sheet In GetObject(, Localization.StringResources.GetString120()).ActiveWorkbook.Worksheets
            names.Add(sheet.Name)
        Next
        Return names
    End Function

End Module
