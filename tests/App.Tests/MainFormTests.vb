Imports System.ComponentModel
Imports App.Activation
Imports Localization

Public Class MainFormTests

    <Fact>
    Public Sub WindowOpensUnlicensedWithoutLicenceFileAndWithAWrongSignature()
        ' Deleting first makes the first form open with no licence file at all.
        Dim path = IO.Path.Combine(Application.StartupPath, MachineFingerprint.FileName & MachineFingerprint.FileExtension)
        IO.File.Delete(path)
        Dim opened = {OpenForm(), Nothing}
        ' BinaryWriter writes each string length-prefixed; the three values only need to make a
        ' licence file whose signature does not verify, so the second form must also come up
        ' unlicensed.
        Using writer As New IO.BinaryWriter(IO.File.Create(path))
            writer.Write("header")
            writer.Write(New String("0"c, 59) & "41-42")
            writer.Write("41-42")
        End Using
        Try
            opened(1) = OpenForm()
        Finally
            IO.File.Delete(path)
        End Try
        For Each form As MainForm In opened
            Assert.Equal("App 1.0", form.Text)
            Assert.Equal({"Sort", "Overview"}, Find(Of TabControl)(form, "tcMainArea").TabPages.Cast(Of TabPage).Select(Function(page) page.Text))
            Assert.Equal(StringResources.GetString65(), Field(Of ToolStripStatusLabel)(form, "statLabel").Text)
            Assert.Null(Field(Of String)(form, "licenseCode"))
            Assert.Equal("Start", Find(Of Button)(form, "btnStart").Text)
            form.Close()
        Next
    End Sub

    <Fact>
    Public Sub KeyDialogShowsAndCopiesThisMachinesKey()
        Dim form = OpenForm()
        Dim shown As String = Nothing, copied As String = Nothing
        ' ShowDialog blocks inside PerformClick, so this timer, serviced by the dialog's own
        ' message loop, reads the key, copies it and closes the dialog so the click can return.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim dialog = Application.OpenForms.OfType(Of CopyTextForm).FirstOrDefault()
                                   If dialog Is Nothing OrElse Not dialog.Visible Then Return
                                   timer.Stop()
                                   shown = Find(Of TextBox)(dialog, "Display").Text
                                   Find(Of Button)(dialog, "btnCopy").PerformClick()
                                   copied = Clipboard.GetText()
                                   Find(Of Button)(dialog, "btnClose").PerformClick()
                               End Sub
        timer.Start()
        ' PerformClick does nothing for a button that cannot be selected, so the second tab is
        ' shown first to make btnMachineKey clickable.
        Find(Of TabControl)(form, "tcMainArea").SelectedIndex = 1
        Find(Of Button)(form, "btnMachineKey").PerformClick()
        Assert.Equal(MachineFingerprint.ComputeFingerprint(), shown)
        Assert.Matches("^[0-9A-Z]+(-[0-9A-Z]+){3}$", shown)
        Assert.Equal(shown, copied)
        form.Close()
    End Sub

    <Fact>
    Public Sub ShowAndReloadFillTheSourceFromTheHostAndEmptyTheDestination()
        Dim form = OpenForm()
        Dim source = Find(Of ListBox)(form, "lbSrc"), destination = Find(Of ListBox)(form, "lbDst")
        Assert.Equal(HostSheetNames(), Items(source))
        Assert.Equal("25 items", Find(Of Label)(form, "lblSrcCount").Text)
        ' Leftover items in both lists show that Reload clears the destination and refills the
        ' source from the host, not from what was there.
        Fill(destination, "Sheet1")
        Fill(source)
        Find(Of Button)(form, "btnReload").PerformClick()
        Assert.Equal(HostSheetNames(), Items(source))
        Assert.Empty(destination.Items)
        Assert.Equal("0 items", Find(Of Label)(form, "lblDstCount").Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub MoveRightAndLeftOneItemOrItsKeyGroupInNaturalOrder()
        Dim form = OpenForm()
        Dim source = Find(Of ListBox)(form, "lbSrc"), destination = Find(Of ListBox)(form, "lbDst")
        Dim right = Find(Of Button)(form, "btnMoveRight"), left = Find(Of Button)(form, "btnMoveLeft")
        Fill(source, "Sheet10", "Data 1", "Sheet2", "Summary", "Sheet1")
        Fill(destination)
        source.SetSelected(2, True)
        right.PerformClick()
        Assert.Equal({"Sheet2"}, Items(destination))
        Assert.Equal({"Sheet10", "Data 1", "Summary", "Sheet1"}, Items(source))
        Assert.Equal("4 items", Find(Of Label)(form, "lblSrcCount").Text)
        destination.SetSelected(0, True)
        ' A name moved back is appended at the end of the source, not restored to its old place.
        left.PerformClick()
        Assert.Equal({"Sheet10", "Data 1", "Summary", "Sheet1", "Sheet2"}, Items(source))

        Find(Of CheckBox)(form, "cbGroupByKey").Checked = True
        source.ClearSelected()
        source.SetSelected(0, True)
        ' With grouping on, selecting Sheet10 moves every name with key "Sheet" in natural order,
        ' Sheet1, Sheet2, Sheet10, where ordinal order would put Sheet10 before Sheet2; Data 1 and
        ' Summary stay.
        right.PerformClick()
        Assert.Equal({"Sheet1", "Sheet2", "Sheet10"}, Items(destination))
        Assert.Equal({"Data 1", "Summary"}, Items(source))
        destination.ClearSelected()
        destination.SetSelected(1, True)
        ' Selecting one member, Sheet2, brings the whole group back, appended after the names left
        ' in the source.
        left.PerformClick()
        Assert.Empty(destination.Items)
        Assert.Equal({"Data 1", "Summary", "Sheet1", "Sheet2", "Sheet10"}, Items(source))
        form.Close()
    End Sub

    <Fact>
    Public Sub MoveUpAndDownAsABlockOrAKeyGroupAndNotPastTheEdges()
        Dim form = OpenForm()
        Dim destination = Find(Of ListBox)(form, "lbDst")
        Dim up = Find(Of Button)(form, "btnMoveUp"), down = Find(Of Button)(form, "btnMoveDown")
        Fill(destination, "A1", "B1", "B2", "C1", "A2")
        destination.SetSelected(2, True)
        destination.SetSelected(3, True)
        ' B2 and C1 move up together as a block past B1, giving A1, B2, C1, B1, A2; Down then
        ' undoes it exactly.
        up.PerformClick()
        Assert.Equal({"A1", "B2", "C1", "B1", "A2"}, Items(destination))
        down.PerformClick()
        Assert.Equal({"A1", "B1", "B2", "C1", "A2"}, Items(destination))

        destination.ClearSelected()
        destination.SetSelected(0, True)
        ' Up on the first item and Down on the last leave the list unchanged rather than wrapping.
        up.PerformClick()
        destination.ClearSelected()
        destination.SetSelected(4, True)
        down.PerformClick()
        Assert.Equal({"A1", "B1", "B2", "C1", "A2"}, Items(destination))

        Find(Of CheckBox)(form, "cbGroupByKey").Checked = True
        Fill(destination, "B1", "A1", "A2", "C1")
        destination.SetSelected(1, True)
        ' Down on A1 moves its whole group, A1 and A2, past the next item C1.
        down.PerformClick()
        Assert.Equal({"B1", "C1", "A1", "A2"}, Items(destination))
        destination.ClearSelected()
        destination.SetSelected(3, True)
        ' Up on A2 likewise takes A1 with it, back in front of C1.
        up.PerformClick()
        Assert.Equal({"B1", "A1", "A2", "C1"}, Items(destination))
        form.Close()
    End Sub

    <Fact>
    Public Sub SortTheDestinationAscendingAndDescendingInNaturalOrder()
        Dim form = OpenForm()
        Dim destination = Find(Of ListBox)(form, "lbDst")
        Fill(destination, "Sheet10", "Sheet2", "Data", "Sheet1")
        ' Natural order compares trailing numbers by value, so Sheet2 comes before Sheet10;
        ' descending is the exact reverse.
        Find(Of Button)(form, "btnSortAsc").PerformClick()
        Assert.Equal({"Data", "Sheet1", "Sheet2", "Sheet10"}, Items(destination))
        Find(Of Button)(form, "btnSortDesc").PerformClick()
        Assert.Equal({"Sheet10", "Sheet2", "Sheet1", "Data"}, Items(destination))
        form.Close()
    End Sub

    ''' <summary>Clicks Start and waits for the worker; returns the progress it reported.</summary>
    Private Function Start(form As MainForm, ParamArray destinationNames As String()) As List(Of ProgressChangedEventArgs)
        Dim reports As New List(Of ProgressChangedEventArgs)
        AddHandler Field(Of BackgroundWorker)(form, "bwMain").ProgressChanged, Sub(sender, e) reports.Add(e)
        Fill(Find(Of ListBox)(form, "lbDst"), destinationNames)
        Dim startButton = Find(Of Button)(form, "btnStart")
        startButton.PerformClick()
        ' Start stays disabled while the worker runs; both Start and Reload being enabled again
        ' marks the end of the run.
        Assert.False(startButton.Enabled)
        Pump(Function() startButton.Enabled AndAlso Find(Of Button)(form, "btnReload").Enabled)
        Assert.True(startButton.Enabled)
        Assert.False(Field(Of ProgressForm)(form, "progressForm").Visible)
        Return reports
    End Function

    <Fact>
    Public Sub StartAppliesTheDestinationOrderInTheHostWithProgressAndReportsAFailedRun()
        Dim form = OpenForm()
        Dim reports = Start(form, "Summary", "Sheet3", "Data 1")
        Assert.Equal({"Summary", "Sheet3", "Data 1"}, HostSheetNames().Take(3))
        Assert.Equal(25, HostSheetNames().Count)
        ' For three names the last report is 100 percent with index 3, as (index + 1) * 100 /
        ' Count gives 3 * 100 / 3.
        Assert.Equal(100, reports.Last().ProgressPercentage)
        Assert.Equal(3, reports.Last().UserState)
        Assert.Equal("Done", Field(Of ProgressForm)(form, "progressForm")._statusLabel.Text)

        ' The workbook is closed before the next run, so the run fails on the worker.
        Dim host = GetObject(, StringResources.GetString120())
        Dim workbook = host.ActiveWorkbook
        Dim caption As String = Nothing
        ' The failed run shows a message box captioned Sheet order; this timer finds it among the
        ' open forms and closes it so the run can finish.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim box = Application.OpenForms.OfType(Of Form).FirstOrDefault(Function(open) open.Text = StringResources.GetString118())
                                   If box Is Nothing Then Return
                                   timer.Stop()
                                   caption = box.Text
                                   box.Close()
                               End Sub
        host.ActiveWorkbook = Nothing
        Try
            timer.Start()
            Start(form, "Summary", "Sheet3")
        Finally
            timer.Stop()
            ' Restoring the same workbook object matters because later tests reach the host
            ' through GetObject's cache.
            host.ActiveWorkbook = workbook
        End Try
        Assert.Equal(StringResources.GetString118(), caption)
        form.Close()
    End Sub

    <Fact>
    Public Sub UnlicensedStartAppliesOnlyTheFirstTwentyAndFewerThanTwoDoNothing()
        Dim form = OpenForm()
        Dim before = HostSheetNames()
        Dim reversed = Enumerable.Reverse(before).ToArray()
        ' All 25 names are passed in reverse, but only the first 20 are applied; the five left
        ' over keep their previous relative order behind them, the first five of before.
        Start(form, reversed)
        Assert.Equal(reversed.Take(20).Concat(before.Take(5)), HostSheetNames())

        Dim applied = HostSheetNames()
        ' A single name is fewer than two, so no move happens and the worker reports no progress.
        Dim reports = Start(form, applied(7))
        Assert.Equal(applied, HostSheetNames())
        Assert.Empty(reports)
        form.Close()
    End Sub

End Class
