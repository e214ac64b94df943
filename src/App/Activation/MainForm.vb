' A two-list form for picking text items and ordering them before a batch run. The source list is
' filled by a ComAutomationRunner when the form is shown or reset. Items move between the lists
' one by one or, when cbGroupByKey is checked, as whole groups sharing an ExtractKey value. The
' right-hand list can be reordered or naturally sorted. Start processes it on the bwMain
' background worker through another runner, with progressForm kept in step by the worker's events.
' The license data read in the constructor decides whether that run is capped.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports Localization

Namespace App.Activation
Public Class MainForm

    Private copyForm As CopyTextForm
    Private progressForm As ProgressForm

    Public Sub NoOpHandler(ByVal sender As Object, ByVal e As ProgressEventArgs)

    End Sub

    Public Sub New()
        Me.InitializeComponent()

        ' The window title joins the assembly name with the first two parts of its version.
        Me.Text = String.Format(StringResources.GetString68(), Me.GetType.Assembly.GetName.Name, Me.GetType.Assembly.GetName.Version.ToString(2))

        ' Only slots 0, 1, 2 and 4 of the returned array are read, so it must hold at least five
        ' entries.
        Dim settings As String() = MachineFingerprint.ReadLicenseFile()

        ' VB runs field initializers before the rest of the constructor body, so the Nothing
        ' initializers below do not undo these assignments.
        machineKey = settings(2)
        ' VB compares Nothing as an empty string, so the license code and status text are taken
        ' only when slot 0 is non-empty; otherwise licenseCode stays Nothing and OnDoWork caps the
        ' run.
        If (settings(0) <> Nothing) Then

            licenseCode = settings(1)
            statLabel.Text = settings(4)
        End If

        progressForm = New ProgressForm()
        copyForm = New CopyTextForm(machineKey)
        LoadContent()


    End Sub


    Private machineKey As String = Nothing
    Private licenseCode As String = Nothing

    Public Sub RunStressTest(ByVal sender As Object, ByVal e As EventArgs)
        Dim watch As New Stopwatch
        watch.Start()
        ' The inclusive bounds give 1,000,001 iterations, each running five inputs through
        ' ExtractFallbackKey.
        For index As Integer = 0 To 1000000
            ExtractFallbackKey(StringResources.GetString69() & index)
            ExtractFallbackKey(StringResources.GetString70() & index)
            ExtractFallbackKey(StringResources.GetString71() & index)
            ExtractFallbackKey(StringResources.GetString72() & index)
            ExtractFallbackKey(StringResources.GetString73() & index)
        Next

    End Sub

    Public Sub UpdateCounts()
        lblSrcCount.Text = String.Format(StringResources.GetString74(), lbSrc.Items.Count)
        lblDstCount.Text = String.Format(StringResources.GetString74(), lbDst.Items.Count)
    End Sub



    Public Sub OnMoveRightClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.TransferToRight(cbGroupByKey.Checked)
        Me.UpdateCounts()
    End Sub

    Public Sub OnMoveLeftClick(ByVal sender As Object, ByVal e As EventArgs)
        Me.TransferToLeft(cbGroupByKey.Checked)
        Me.UpdateCounts()
    End Sub

    ''' <summary>
    ''' Selected items are copied into a list first, because lbSrc.Items changes only after the
    ''' loop. With grouping, each selected item brings every source item that shares its key,
    ''' naturally sorted. Each group is then struck from allItems, so a second selected item with
    ''' the same key adds an empty group instead of duplicates.
    ''' </summary>
    Public Sub TransferToRight(ByVal groupByKey As Boolean)

        Dim insertList As New List(Of String)
        Dim selectedItems As New List(Of String)


        Dim allItems = (From entry In lbSrc.Items Select text = entry.ToString).ToList()

        For Each selection In lbSrc.SelectedItems

            selectedItems.Add(selection.ToString())

        Next
        For Each item In selectedItems
            If groupByKey Then
                Dim key = ExtractKey(item.ToString())
                Dim group = New List(Of String)
                For Each candidate As String In allItems
                    If ExtractKey(candidate) = key Then
                        group.Add(candidate)
                    End If
                Next
                group.Sort(New NaturalStringComparer)
                insertList.AddRange(group)
                For Each moved As String In insertList
                    allItems.Remove(moved)
                Next
            Else
                insertList.Add(item)
            End If
        Next

        ' Items.Remove drops the first equal string, so of two identical entries the top one goes.
        For Each inserted As String In insertList
            lbDst.Items.Add(inserted)
            lbSrc.Items.Remove(inserted)
        Next
    End Sub

    ''' <summary>
    ''' Mirrors TransferToRight with the lists swapped, moving items from lbDst back to lbSrc.
    ''' </summary>
    Public Sub TransferToLeft(ByVal groupByKey As Boolean)

        Dim insertList As New List(Of String)
        Dim selectedItems As New List(Of String)
        Dim allItems = (From entry In lbDst.Items Select text = entry.ToString).ToList()

        For Each selection In lbDst.SelectedItems

            selectedItems.Add(selection.ToString())

        Next
        For Each item In selectedItems
            If groupByKey Then
                Dim key = ExtractKey(item.ToString())
                Dim group = New List(Of String)
                For Each candidate As String In allItems
                    If ExtractKey(candidate) = key Then
                        group.Add(candidate)
                    End If
                Next
                group.Sort(New NaturalStringComparer)
                insertList.AddRange(group)
                For Each moved As String In insertList
                    allItems.Remove(moved)
                Next
            Else
                insertList.Add(item)
            End If
        Next

        For Each inserted As String In insertList
            lbSrc.Items.Add(inserted)
            lbDst.Items.Remove(inserted)
        Next

    End Sub

    Public Sub MoveSelectedUp(ByVal groupByKey As Boolean)

        ' Inserting a copy above pushes the original down to index + 1, which is then removed. For
        ' A,B,C with index 2 this gives A,C,B,C and then A,C,B, leaving index 1 selected.
        Dim moveUp As Action(Of Integer) = Sub(index As Integer)
                                               Dim target As Integer = index - 1
                                               Dim text As String = lbDst.Items(index)
                                               lbDst.Items.Insert(target, text)
                                               lbDst.Items.RemoveAt(index + 1)
                                               lbDst.SelectedIndex = target
                                           End Sub
        If lbDst.SelectedItems.Count > 1 Then

            Dim indices As New List(Of Integer)
            For Each selectedIndex As Integer In lbDst.SelectedIndices
                indices.Add(selectedIndex)
            Next

            ' SelectedIndices come in ascending order, so moving the topmost first leaves the
            ' later indices in place. The whole block moves only when none of it is already at the
            ' top.
            If indices.Min() > 0 Then
                For Each index As Integer In indices
                    moveUp(index)
                Next
            End If

        ElseIf lbDst.SelectedItems.Count = 1 AndAlso lbDst.SelectedIndex > 0 Then
            If groupByKey Then
                Dim key = ExtractKey(lbDst.SelectedItem)
                ' IndexOf gives the first equal entry, so duplicate strings map to one index.
                Dim indices As List(Of Integer) = (From entry In lbDst.Items Where ExtractKey(entry) = key
                                                   Select lbDst.Items.IndexOf(entry)).ToList()
                ' Setting SelectedIndex on each match builds the group selection. If more than one
                ' item ends up selected, the call recurses into the multi-item branch.
                indices.ForEach(Sub(index) lbDst.SelectedIndex = index)
                If lbDst.SelectedItems.Count > 1 Then
                    Me.MoveSelectedUp(groupByKey)
                Else
                    moveUp(lbDst.SelectedIndex)
                End If
            Else
                moveUp(lbDst.SelectedIndex)
            End If
        End If
    End Sub


    Public Sub MoveSelectedDown(ByVal groupByKey As Boolean)

        Dim moveDown As Action(Of Integer) = Sub(index As Integer)

                                                 ' Inserting two below and then removing the original
                                                 ' lands the item one lower. For A,B,C with index 0
                                                 ' this gives A,B,A,C and then B,A,C, leaving index 1
                                                 ' selected.
                                                 Dim target As Integer = index + 2
                                                 Dim text As String = lbDst.Items(index)
                                                 lbDst.Items.Insert(target, text)
                                                 lbDst.Items.RemoveAt(index)
                                                 lbDst.SelectedIndex = target - 1
                                             End Sub
        If lbDst.SelectedItems.Count > 1 Then

            Dim indices As New List(Of Integer)
            For Each selectedIndex As Integer In lbDst.SelectedIndices
                indices.Add(selectedIndex)
            Next
            ' Reversed so the bottom item moves first and the items still to move keep their
            ' indices. The Max check stops the block at the end of the list.
            indices.Reverse()
            If indices.Max() < lbDst.Items.Count - 1 Then
                For Each index As Integer In indices
                    moveDown(index)
                Next
            End If

        ElseIf lbDst.SelectedItems.Count = 1 AndAlso lbDst.SelectedIndex < lbDst.Items.Count - 1 Then

            If groupByKey Then
                Dim key = ExtractKey(lbDst.SelectedItem)
                Dim indices As List(Of Integer) = (From entry In lbDst.Items Where ExtractKey(entry) = key
                                                   Select lbDst.Items.IndexOf(entry)).ToList()
                indices.ForEach(Sub(index) lbDst.SelectedIndex = index)
                If lbDst.SelectedItems.Count > 1 Then
                    Me.MoveSelectedDown(groupByKey)
                Else
                    moveDown(lbDst.SelectedIndex)
                End If
            Else
                moveDown(lbDst.SelectedIndex)
            End If
        End If
    End Sub

    Public Sub OnSortAscClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.SortRightList(True)
    End Sub
    Public Sub OnSortDescClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.SortRightList(False)
    End Sub

    Public Sub OnMoveUpClick(ByVal sender As Object, ByVal e As EventArgs)
        Me.MoveSelectedUp(cbGroupByKey.Checked)
    End Sub

    Public Sub OnMoveDownClick(ByVal sender As Object, ByVal e As EventArgs)
        Me.MoveSelectedDown(cbGroupByKey.Checked)
    End Sub

    Public Sub OnResetClick(ByVal sender As Object, ByVal e As EventArgs)
        ' ReleaseComObjects sits in Finally so the runner is released even when filling fails. The
        ' right list is then emptied and both counts refreshed.
        Dim runner As New ComAutomationRunner
        Try
            runner.Start()
            runner.FillListBox(lbSrc)
        Finally
            runner.ReleaseComObjects()
        End Try
        lbDst.Items.Clear()
        Me.UpdateCounts()
    End Sub

    Public Sub SortRightList(Optional ByVal ascending As Boolean = True)

        ' With fewer than two items the order cannot change.
        If lbDst.Items.Count < 2 Then Exit Sub

        Dim items As New List(Of String)
        For Each entry In lbDst.Items
            items.Add(entry)
        Next

        items.Sort(New NaturalStringComparer)
        ' Descending order is the natural ascending order reversed.
        If Not ascending Then
            items.Reverse()
        End If

        lbDst.Items.Clear()
        For Each item In items
            lbDst.Items.Add(item)
        Next

    End Sub

    ''' <summary>
    ''' Two Like patterns are tested in turn and the later match wins. Its regex capture group 1
    ''' becomes the key, and GetString10 is returned when neither pattern fits or the regex fails.
    ''' Items with no recognized key all share that fallback value, so grouping treats them as one
    ''' group.
    ''' </summary>
    Public Shared Function ExtractKey(ByVal value As String) As String
        Dim pattern As String = Nothing
        Dim match As Match

        If value Like StringResources.GetString75() Then
            pattern = StringResources.GetString76()
        End If

        If value Like StringResources.GetString77() Then
            pattern = StringResources.GetString78()
        End If

        If pattern Is Nothing Then Return StringResources.GetString10()
        match = Regex.Match(value, pattern)

        If match.Success Then
            Return match.Groups(1).Value
        End If
        Return StringResources.GetString10()
    End Function

    ''' <summary>
    ''' Returns capture group 1 of a single fixed regex, or GetString10 when it does not match.
    ''' </summary>
    Public Shared Function ExtractFallbackKey(ByVal value As String) As String

        Dim pattern = StringResources.GetString79()

        Dim match = Regex.Match(value, pattern)


        Dim result = StringResources.GetString10()
        If match.Success Then
            result = match.Groups(1).Value
        End If
        Return result
    End Function


    Public Sub CenterOver(ByVal child As Form)
        ' The halved widths and heights are Doubles, rounded back to Integer when the Point is
        ' built.
        child.Location = New Point(Me.Location.X + Me.Width / 2 - child.Width / 2, Me.Location.Y + Me.Height / 2 - child.Height / 2)
    End Sub

    Public Sub OnStartClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Both buttons stay disabled until OnWorkerCompleted, so a second run cannot start while
        ' one is active.
        btnStart.Enabled = False
        btnReload.Enabled = False
        Me.CenterOver(progressForm)
        progressForm._progressBar.Value = 0

        progressForm.Show()
        bwMain.RunWorkerAsync()

    End Sub

    Public Sub OnWorkerProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)

        progressForm._statusLabel.Text = String.Format(StringResources.GetString80(), (e.UserState))
        ' The bar takes ProgressPercentage directly, so reported values must lie within its range.
        progressForm._progressBar.Value = e.ProgressPercentage
    End Sub

    Public Sub OnWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)

        btnStart.Enabled = True
        btnReload.Enabled = True
        progressForm.Hide()
        progressForm._statusLabel.Text = StringResources.GetString81()
        ' An exception thrown in OnDoWork reaches this handler as e.Error and is shown in a
        ' message box.
        If e.[Error] IsNot Nothing Then
            MsgBox(e.[Error].Message, MsgBoxStyle.Exclamation, StringResources.GetString118())
        End If

    End Sub

    Public Sub OnDoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)

        Dim items = (From entry In lbDst.Items Select text = entry.ToString).ToList()

        ' Without a license code, only the first 20 items of the right list are processed. For 35
        ' items, count becomes 20 and Take keeps items 0–19.
        If (licenseCode = Nothing) Then
            Dim count = items.Count
            If count > 20 Then
                count = 20
            End If
            items = items.Take(count).ToList()
        End If


        ' The runner is given bwMain. ReleaseComObjects in Finally runs even when processing
        ' throws.
        Dim runner As New ComAutomationRunner(bwMain)
        Try
            runner.Start()
            runner.ProcessSelection(items)
        Finally
            runner.ReleaseComObjects()
        End Try
    End Sub

    Public Sub OnMachineKeyClick(ByVal sender As Object, ByVal e As EventArgs)
        copyForm.ShowDialog(Me)
    End Sub

    Public Sub LoadContent()
        ' The bytes are decoded as UTF-8 and shown as the browser's document text after the
        ' navigation call.
        Dim content As Byte() = Resources2.GetBytes()
        Dim html As String = System.Text.Encoding.UTF8.GetString(content)

        WebBrowser1.Navigate(StringResources.GetString82())
        WebBrowser1.DocumentText = html

    End Sub

    Public Sub OnFormShown(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Fills the source list once the form is visible, using the same start, fill and release
        ' order as OnResetClick.
        Dim runner As New ComAutomationRunner
        Try
            runner.Start()
            runner.FillListBox(lbSrc)
        Finally
            runner.ReleaseComObjects()
        End Try
        Me.UpdateCounts()
    End Sub
End Class
End Namespace
