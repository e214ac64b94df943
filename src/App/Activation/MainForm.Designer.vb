Imports Localization

Namespace App.Activation
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Private btnMachineKey As System.Windows.Forms.Button
    Private WebBrowser1 As System.Windows.Forms.WebBrowser
    Private bwMain As System.ComponentModel.BackgroundWorker
    Private lblSrcCount As System.Windows.Forms.Label
    Private lblDstCount As System.Windows.Forms.Label
    Private btnReload As System.Windows.Forms.Button
    Private gbOrder As System.Windows.Forms.GroupBox
    Private btnSortDesc As System.Windows.Forms.Button
    Private lblSorted As System.Windows.Forms.Label
    Private btnMoveUp As System.Windows.Forms.Button
    Private btnMoveDown As System.Windows.Forms.Button
    Private lblAll As System.Windows.Forms.Label
    Private cbGroupByKey As System.Windows.Forms.CheckBox
    Private btnSortAsc As System.Windows.Forms.Button
    Private statLabel As System.Windows.Forms.ToolStripStatusLabel
    Private ssStatusBar As System.Windows.Forms.StatusStrip
    Private btnStart As System.Windows.Forms.Button
    Private btnMoveLeft As System.Windows.Forms.Button
    Private btnMoveRight As System.Windows.Forms.Button
    Private tpOverview As System.Windows.Forms.TabPage
    Private lbSrc As System.Windows.Forms.ListBox
    Private lbDst As System.Windows.Forms.ListBox
    Private tpSort As System.Windows.Forms.TabPage
    Private tcMainArea As System.Windows.Forms.TabControl
    Private btnStressTest As System.Windows.Forms.Button

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.btnStressTest = New System.Windows.Forms.Button()
        Me.tcMainArea = New System.Windows.Forms.TabControl()
        Me.tpSort = New System.Windows.Forms.TabPage()
        Me.lblDstCount = New System.Windows.Forms.Label()
        Me.lblSrcCount = New System.Windows.Forms.Label()
        Me.btnReload = New System.Windows.Forms.Button()
        Me.gbOrder = New System.Windows.Forms.GroupBox()
        Me.btnSortDesc = New System.Windows.Forms.Button()
        Me.btnSortAsc = New System.Windows.Forms.Button()
        Me.cbGroupByKey = New System.Windows.Forms.CheckBox()
        Me.lblSorted = New System.Windows.Forms.Label()
        Me.lblAll = New System.Windows.Forms.Label()
        Me.btnMoveDown = New System.Windows.Forms.Button()
        Me.btnMoveUp = New System.Windows.Forms.Button()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.btnMoveLeft = New System.Windows.Forms.Button()
        Me.btnMoveRight = New System.Windows.Forms.Button()
        Me.lbDst = New System.Windows.Forms.ListBox()
        Me.lbSrc = New System.Windows.Forms.ListBox()
        Me.tpOverview = New System.Windows.Forms.TabPage()
        Me.btnMachineKey = New System.Windows.Forms.Button()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.ssStatusBar = New System.Windows.Forms.StatusStrip()
        Me.statLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.bwMain = New System.ComponentModel.BackgroundWorker()
        Me.tcMainArea.SuspendLayout()
        Me.tpSort.SuspendLayout()
        Me.gbOrder.SuspendLayout()
        Me.tpOverview.SuspendLayout()
        Me.ssStatusBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnStressTest
        '
        Me.btnStressTest.Location = New System.Drawing.Point(572, 474)
        Me.btnStressTest.Name = StringResources.GetString22()
        Me.btnStressTest.Size = New System.Drawing.Size(75, 23)
        Me.btnStressTest.TabIndex = 0
        Me.btnStressTest.Text = StringResources.GetString23()
        Me.btnStressTest.UseVisualStyleBackColor = True
        Me.btnStressTest.Visible = False
        AddHandler Me.btnStressTest.Click, AddressOf Me.RunStressTest
        '
        'tcMainArea
        '
        Me.tcMainArea.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tcMainArea.Controls.Add(Me.tpSort)
        Me.tcMainArea.Controls.Add(Me.tpOverview)
        Me.tcMainArea.Location = New System.Drawing.Point(0, 0)
        Me.tcMainArea.Name = StringResources.GetString24()
        Me.tcMainArea.SelectedIndex = 0
        Me.tcMainArea.Size = New System.Drawing.Size(784, 537)
        Me.tcMainArea.TabIndex = 8
        '
        'tpSort
        '
        Me.tpSort.Controls.Add(Me.lblDstCount)
        Me.tpSort.Controls.Add(Me.lblSrcCount)
        Me.tpSort.Controls.Add(Me.btnReload)
        Me.tpSort.Controls.Add(Me.gbOrder)
        Me.tpSort.Controls.Add(Me.lblSorted)
        Me.tpSort.Controls.Add(Me.lblAll)
        Me.tpSort.Controls.Add(Me.btnMoveDown)
        Me.tpSort.Controls.Add(Me.btnMoveUp)
        Me.tpSort.Controls.Add(Me.btnStart)
        Me.tpSort.Controls.Add(Me.btnMoveLeft)
        Me.tpSort.Controls.Add(Me.btnMoveRight)
        Me.tpSort.Controls.Add(Me.lbDst)
        Me.tpSort.Controls.Add(Me.lbSrc)
        Me.tpSort.Controls.Add(Me.btnStressTest)
        Me.tpSort.Location = New System.Drawing.Point(4, 22)
        Me.tpSort.Name = StringResources.GetString25()
        Me.tpSort.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSort.Size = New System.Drawing.Size(776, 511)
        Me.tpSort.TabIndex = 0
        Me.tpSort.Text = StringResources.GetString26()
        Me.tpSort.UseVisualStyleBackColor = True
        '
        'lblDstCount
        '
        Me.lblDstCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblDstCount.Location = New System.Drawing.Point(413, 479)
        Me.lblDstCount.Name = StringResources.GetString27()
        Me.lblDstCount.Size = New System.Drawing.Size(100, 23)
        Me.lblDstCount.TabIndex = 19
        Me.lblDstCount.Text = StringResources.GetString28()
        '
        'lblSrcCount
        '
        Me.lblSrcCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblSrcCount.Location = New System.Drawing.Point(3, 479)
        Me.lblSrcCount.Name = StringResources.GetString29()
        Me.lblSrcCount.Size = New System.Drawing.Size(100, 23)
        Me.lblSrcCount.TabIndex = 18
        Me.lblSrcCount.Text = StringResources.GetString28()
        '
        'btnReload
        '
        Me.btnReload.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReload.BackColor = System.Drawing.Color.Transparent
        Me.btnReload.Location = New System.Drawing.Point(243, 465)
        Me.btnReload.Name = StringResources.GetString30()
        Me.btnReload.Size = New System.Drawing.Size(120, 40)
        Me.btnReload.TabIndex = 17
        Me.btnReload.Text = StringResources.GetString31()
        Me.btnReload.UseVisualStyleBackColor = False
        AddHandler Me.btnReload.Click, AddressOf Me.OnResetClick
        '
        'gbOrder
        '
        Me.gbOrder.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbOrder.Controls.Add(Me.btnSortDesc)
        Me.gbOrder.Controls.Add(Me.btnSortAsc)
        Me.gbOrder.Controls.Add(Me.cbGroupByKey)
        Me.gbOrder.Location = New System.Drawing.Point(413, 413)
        Me.gbOrder.Name = StringResources.GetString32()
        Me.gbOrder.Size = New System.Drawing.Size(360, 46)
        Me.gbOrder.TabIndex = 16
        Me.gbOrder.TabStop = False
        Me.gbOrder.Text = StringResources.GetString33()
        '
        'btnSortDesc
        '
        Me.btnSortDesc.Location = New System.Drawing.Point(277, 15)
        Me.btnSortDesc.Name = StringResources.GetString34()
        Me.btnSortDesc.Size = New System.Drawing.Size(75, 23)
        Me.btnSortDesc.TabIndex = 15
        Me.btnSortDesc.Text = StringResources.GetString35()
        Me.btnSortDesc.UseVisualStyleBackColor = True
        AddHandler Me.btnSortDesc.Click, AddressOf Me.OnSortDescClick
        '
        'btnSortAsc
        '
        Me.btnSortAsc.Location = New System.Drawing.Point(196, 15)
        Me.btnSortAsc.Name = StringResources.GetString36()
        Me.btnSortAsc.Size = New System.Drawing.Size(75, 23)
        Me.btnSortAsc.TabIndex = 10
        Me.btnSortAsc.Text = StringResources.GetString37()
        Me.btnSortAsc.UseVisualStyleBackColor = True
        AddHandler Me.btnSortAsc.Click, AddressOf Me.OnSortAscClick
        '
        'cbGroupByKey
        '
        Me.cbGroupByKey.Location = New System.Drawing.Point(10, 15)
        Me.cbGroupByKey.Name = StringResources.GetString38()
        Me.cbGroupByKey.Size = New System.Drawing.Size(104, 24)
        Me.cbGroupByKey.TabIndex = 9
        Me.cbGroupByKey.Text = StringResources.GetString39()
        Me.cbGroupByKey.UseVisualStyleBackColor = True
        '
        'lblSorted
        '
        Me.lblSorted.Font = New System.Drawing.Font(StringResources.GetString13(), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSorted.Location = New System.Drawing.Point(413, 3)
        Me.lblSorted.Name = StringResources.GetString40()
        Me.lblSorted.Size = New System.Drawing.Size(100, 23)
        Me.lblSorted.TabIndex = 14
        Me.lblSorted.Text = StringResources.GetString41()
        Me.lblSorted.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblAll
        '
        Me.lblAll.Font = New System.Drawing.Font(StringResources.GetString13(), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAll.Location = New System.Drawing.Point(3, 3)
        Me.lblAll.Name = StringResources.GetString42()
        Me.lblAll.Size = New System.Drawing.Size(100, 23)
        Me.lblAll.TabIndex = 13
        Me.lblAll.Text = StringResources.GetString43()
        Me.lblAll.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'btnMoveDown
        '
        Me.btnMoveDown.Font = New System.Drawing.Font(StringResources.GetString44(), 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMoveDown.Location = New System.Drawing.Point(368, 190)
        Me.btnMoveDown.Name = StringResources.GetString45()
        Me.btnMoveDown.Size = New System.Drawing.Size(40, 40)
        Me.btnMoveDown.TabIndex = 12
        Me.btnMoveDown.Text = StringResources.GetString46()
        Me.btnMoveDown.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnMoveDown.UseVisualStyleBackColor = True
        AddHandler Me.btnMoveDown.Click, AddressOf Me.OnMoveDownClick
        '
        'btnMoveUp
        '
        Me.btnMoveUp.Font = New System.Drawing.Font(StringResources.GetString44(), 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMoveUp.Location = New System.Drawing.Point(368, 144)
        Me.btnMoveUp.Name = StringResources.GetString47()
        Me.btnMoveUp.Size = New System.Drawing.Size(40, 40)
        Me.btnMoveUp.TabIndex = 11
        Me.btnMoveUp.Text = StringResources.GetString48()
        Me.btnMoveUp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnMoveUp.UseVisualStyleBackColor = True
        AddHandler Me.btnMoveUp.Click, AddressOf Me.OnMoveUpClick
        '
        'btnStart
        '
        Me.btnStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStart.BackColor = System.Drawing.Color.LightSalmon
        Me.btnStart.Location = New System.Drawing.Point(653, 465)
        Me.btnStart.Name = StringResources.GetString49()
        Me.btnStart.Size = New System.Drawing.Size(120, 40)
        Me.btnStart.TabIndex = 7
        Me.btnStart.Text = StringResources.GetString50()
        Me.btnStart.UseVisualStyleBackColor = False
        AddHandler Me.btnStart.Click, AddressOf Me.OnStartClick
        '
        'btnMoveLeft
        '
        Me.btnMoveLeft.Font = New System.Drawing.Font(StringResources.GetString13(), 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMoveLeft.Location = New System.Drawing.Point(368, 75)
        Me.btnMoveLeft.Name = StringResources.GetString51()
        Me.btnMoveLeft.Size = New System.Drawing.Size(40, 40)
        Me.btnMoveLeft.TabIndex = 3
        Me.btnMoveLeft.Text = StringResources.GetString52()
        Me.btnMoveLeft.UseVisualStyleBackColor = True
        AddHandler Me.btnMoveLeft.Click, AddressOf Me.OnMoveLeftClick
        '
        'btnMoveRight
        '
        Me.btnMoveRight.Font = New System.Drawing.Font(StringResources.GetString53(), 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMoveRight.Location = New System.Drawing.Point(368, 29)
        Me.btnMoveRight.Name = StringResources.GetString54()
        Me.btnMoveRight.Size = New System.Drawing.Size(40, 40)
        Me.btnMoveRight.TabIndex = 2
        Me.btnMoveRight.Text = StringResources.GetString55()
        Me.btnMoveRight.UseVisualStyleBackColor = True
        AddHandler Me.btnMoveRight.Click, AddressOf Me.OnMoveRightClick
        '
        'lbDst
        '
        Me.lbDst.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbDst.FormattingEnabled = True
        Me.lbDst.IntegralHeight = False
        Me.lbDst.Location = New System.Drawing.Point(413, 29)
        Me.lbDst.Name = StringResources.GetString56()
        Me.lbDst.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbDst.Size = New System.Drawing.Size(360, 378)
        Me.lbDst.TabIndex = 1
        '
        'lbSrc
        '
        Me.lbSrc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbSrc.FormattingEnabled = True
        Me.lbSrc.IntegralHeight = False
        Me.lbSrc.Location = New System.Drawing.Point(3, 29)
        Me.lbSrc.Margin = New System.Windows.Forms.Padding(0)
        Me.lbSrc.Name = StringResources.GetString57()
        Me.lbSrc.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbSrc.Size = New System.Drawing.Size(360, 430)
        Me.lbSrc.TabIndex = 0
        '
        'tpOverview
        '
        Me.tpOverview.Controls.Add(Me.btnMachineKey)
        Me.tpOverview.Controls.Add(Me.WebBrowser1)
        Me.tpOverview.Location = New System.Drawing.Point(4, 22)
        Me.tpOverview.Name = StringResources.GetString58()
        Me.tpOverview.Padding = New System.Windows.Forms.Padding(3)
        Me.tpOverview.Size = New System.Drawing.Size(776, 511)
        Me.tpOverview.TabIndex = 1
        Me.tpOverview.Text = StringResources.GetString59()
        Me.tpOverview.UseVisualStyleBackColor = True
        '
        'btnMachineKey
        '
        Me.btnMachineKey.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMachineKey.BackColor = System.Drawing.Color.Transparent
        Me.btnMachineKey.Location = New System.Drawing.Point(650, 465)
        Me.btnMachineKey.Name = StringResources.GetString60()
        Me.btnMachineKey.Size = New System.Drawing.Size(120, 40)
        Me.btnMachineKey.TabIndex = 18
        Me.btnMachineKey.Text = StringResources.GetString61()
        Me.btnMachineKey.UseVisualStyleBackColor = False
        AddHandler Me.btnMachineKey.Click, AddressOf Me.OnMachineKeyClick
        '
        'WebBrowser1
        '
        Me.WebBrowser1.AllowNavigation = False
        Me.WebBrowser1.AllowWebBrowserDrop = False
        Me.WebBrowser1.Dock = System.Windows.Forms.DockStyle.Top
        Me.WebBrowser1.Location = New System.Drawing.Point(3, 3)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = StringResources.GetString62()
        Me.WebBrowser1.ScriptErrorsSuppressed = True
        Me.WebBrowser1.Size = New System.Drawing.Size(770, 456)
        Me.WebBrowser1.TabIndex = 0
        Me.WebBrowser1.WebBrowserShortcutsEnabled = False
        '
        'ssStatusBar
        '
        Me.ssStatusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.statLabel})
        Me.ssStatusBar.Location = New System.Drawing.Point(0, 540)
        Me.ssStatusBar.Name = StringResources.GetString63()
        Me.ssStatusBar.Size = New System.Drawing.Size(784, 22)
        Me.ssStatusBar.TabIndex = 9
        Me.ssStatusBar.Text = StringResources.GetString63()
        '
        'statLabel
        '
        Me.statLabel.Name = StringResources.GetString64()
        Me.statLabel.Size = New System.Drawing.Size(259, 17)
        Me.statLabel.Text = StringResources.GetString65()
        '
        'bwMain
        '
        Me.bwMain.WorkerReportsProgress = True
        Me.bwMain.WorkerSupportsCancellation = True
        AddHandler Me.bwMain.DoWork, AddressOf Me.OnDoWork
        AddHandler Me.bwMain.ProgressChanged, AddressOf Me.OnWorkerProgressChanged
        AddHandler Me.bwMain.RunWorkerCompleted, AddressOf Me.OnWorkerCompleted
        '
        'MainForm
        ' 
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 562)
        Me.Controls.Add(Me.ssStatusBar)
        Me.Controls.Add(Me.tcMainArea)
        Me.Icon = Resources2.GetIcon()
        Me.MaximumSize = New System.Drawing.Size(800, 1600)
        Me.MinimumSize = New System.Drawing.Size(800, 600)
        Me.Name = StringResources.GetString66()
        Me.Text = StringResources.GetString67()
        AddHandler Me.Shown, AddressOf Me.OnFormShown
        Me.tcMainArea.ResumeLayout(False)
        Me.tpSort.ResumeLayout(False)
        Me.gbOrder.ResumeLayout(False)
        Me.tpOverview.ResumeLayout(False)
        Me.ssStatusBar.ResumeLayout(False)
        Me.ssStatusBar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
