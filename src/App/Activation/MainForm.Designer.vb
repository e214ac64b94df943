Imports Localization

Namespace App.Activation
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Private btnShowReadme As System.Windows.Forms.Button
    Private WebBrowser1 As System.Windows.Forms.WebBrowser
    Private bwMain As System.ComponentModel.BackgroundWorker
    Private lblSrcCount As System.Windows.Forms.Label
    Private lblDstCount As System.Windows.Forms.Label
    Private btnSort As System.Windows.Forms.Button
    Private gbSortFolder As System.Windows.Forms.GroupBox
    Private btnSortFolder As System.Windows.Forms.Button
    Private lblSorted As System.Windows.Forms.Label
    Private btnMoveForward As System.Windows.Forms.Button
    Private btnMoveBack As System.Windows.Forms.Button
    Private lblAll As System.Windows.Forms.Label
    Private cbRemoveGUID As System.Windows.Forms.CheckBox
    Private btnUnsortALL As System.Windows.Forms.Button
    Private statLabel As System.Windows.Forms.ToolStripStatusLabel
    Private ssStatusBar As System.Windows.Forms.StatusStrip
    Private btnUnsort As System.Windows.Forms.Button
    Private btnMoveDown As System.Windows.Forms.Button
    Private btnMoveUp As System.Windows.Forms.Button
    Private tpOverview As System.Windows.Forms.TabPage
    Private lbSrc As System.Windows.Forms.ListBox
    Private lbDst As System.Windows.Forms.ListBox
    Private tpSort As System.Windows.Forms.TabPage
    Private tcMainArea As System.Windows.Forms.TabControl
    Private btnView As System.Windows.Forms.Button

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.btnView = New System.Windows.Forms.Button()
        Me.tcMainArea = New System.Windows.Forms.TabControl()
        Me.tpSort = New System.Windows.Forms.TabPage()
        Me.lblDstCount = New System.Windows.Forms.Label()
        Me.lblSrcCount = New System.Windows.Forms.Label()
        Me.btnSort = New System.Windows.Forms.Button()
        Me.gbSortFolder = New System.Windows.Forms.GroupBox()
        Me.btnSortFolder = New System.Windows.Forms.Button()
        Me.btnUnsortALL = New System.Windows.Forms.Button()
        Me.cbRemoveGUID = New System.Windows.Forms.CheckBox()
        Me.lblSorted = New System.Windows.Forms.Label()
        Me.lblAll = New System.Windows.Forms.Label()
        Me.btnMoveBack = New System.Windows.Forms.Button()
        Me.btnMoveForward = New System.Windows.Forms.Button()
        Me.btnUnsort = New System.Windows.Forms.Button()
        Me.btnMoveDown = New System.Windows.Forms.Button()
        Me.btnMoveUp = New System.Windows.Forms.Button()
        Me.lbDst = New System.Windows.Forms.ListBox()
        Me.lbSrc = New System.Windows.Forms.ListBox()
        Me.tpOverview = New System.Windows.Forms.TabPage()
        Me.btnShowReadme = New System.Windows.Forms.Button()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.ssStatusBar = New System.Windows.Forms.StatusStrip()
        Me.statLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.bwMain = New System.ComponentModel.BackgroundWorker()
        Me.tcMainArea.SuspendLayout()
        Me.tpSort.SuspendLayout()
        Me.gbSortFolder.SuspendLayout()
        Me.tpOverview.SuspendLayout()
        Me.ssStatusBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnView
        '
        Me.btnView.Location = New System.Drawing.Point(572, 474)
        Me.btnView.Name = StringResources.GetString22()
        Me.btnView.Size = New System.Drawing.Size(75, 23)
        Me.btnView.TabIndex = 0
        Me.btnView.Text = StringResources.GetString23()
        Me.btnView.UseVisualStyleBackColor = True
        Me.btnView.Visible = False
        AddHandler Me.btnView.Click, AddressOf Me.RunStressTest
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
        Me.tpSort.Controls.Add(Me.btnSort)
        Me.tpSort.Controls.Add(Me.gbSortFolder)
        Me.tpSort.Controls.Add(Me.lblSorted)
        Me.tpSort.Controls.Add(Me.lblAll)
        Me.tpSort.Controls.Add(Me.btnMoveBack)
        Me.tpSort.Controls.Add(Me.btnMoveForward)
        Me.tpSort.Controls.Add(Me.btnUnsort)
        Me.tpSort.Controls.Add(Me.btnMoveDown)
        Me.tpSort.Controls.Add(Me.btnMoveUp)
        Me.tpSort.Controls.Add(Me.lbDst)
        Me.tpSort.Controls.Add(Me.lbSrc)
        Me.tpSort.Controls.Add(Me.btnView)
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
        'btnSort
        '
        Me.btnSort.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSort.BackColor = System.Drawing.Color.Transparent
        Me.btnSort.Location = New System.Drawing.Point(243, 465)
        Me.btnSort.Name = StringResources.GetString30()
        Me.btnSort.Size = New System.Drawing.Size(120, 40)
        Me.btnSort.TabIndex = 17
        Me.btnSort.Text = StringResources.GetString31()
        Me.btnSort.UseVisualStyleBackColor = False
        AddHandler Me.btnSort.Click, AddressOf Me.OnResetClick
        '
        'gbSortFolder
        '
        Me.gbSortFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbSortFolder.Controls.Add(Me.btnSortFolder)
        Me.gbSortFolder.Controls.Add(Me.btnUnsortALL)
        Me.gbSortFolder.Controls.Add(Me.cbRemoveGUID)
        Me.gbSortFolder.Location = New System.Drawing.Point(413, 413)
        Me.gbSortFolder.Name = StringResources.GetString32()
        Me.gbSortFolder.Size = New System.Drawing.Size(360, 46)
        Me.gbSortFolder.TabIndex = 16
        Me.gbSortFolder.TabStop = False
        Me.gbSortFolder.Text = StringResources.GetString33()
        '
        'btnSortFolder
        '
        Me.btnSortFolder.Location = New System.Drawing.Point(277, 15)
        Me.btnSortFolder.Name = StringResources.GetString34()
        Me.btnSortFolder.Size = New System.Drawing.Size(75, 23)
        Me.btnSortFolder.TabIndex = 15
        Me.btnSortFolder.Text = StringResources.GetString35()
        Me.btnSortFolder.UseVisualStyleBackColor = True
        AddHandler Me.btnSortFolder.Click, AddressOf Me.OnSortDescClick
        '
        'btnUnsortALL
        '
        Me.btnUnsortALL.Location = New System.Drawing.Point(196, 15)
        Me.btnUnsortALL.Name = StringResources.GetString36()
        Me.btnUnsortALL.Size = New System.Drawing.Size(75, 23)
        Me.btnUnsortALL.TabIndex = 10
        Me.btnUnsortALL.Text = StringResources.GetString37()
        Me.btnUnsortALL.UseVisualStyleBackColor = True
        AddHandler Me.btnUnsortALL.Click, AddressOf Me.OnSortAscClick
        '
        'cbRemoveGUID
        '
        Me.cbRemoveGUID.Location = New System.Drawing.Point(10, 15)
        Me.cbRemoveGUID.Name = StringResources.GetString38()
        Me.cbRemoveGUID.Size = New System.Drawing.Size(104, 24)
        Me.cbRemoveGUID.TabIndex = 9
        Me.cbRemoveGUID.Text = StringResources.GetString39()
        Me.cbRemoveGUID.UseVisualStyleBackColor = True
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
        'btnMoveBack
        '
        Me.btnMoveBack.Font = New System.Drawing.Font(StringResources.GetString44(), 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMoveBack.Location = New System.Drawing.Point(368, 190)
        Me.btnMoveBack.Name = StringResources.GetString45()
        Me.btnMoveBack.Size = New System.Drawing.Size(40, 40)
        Me.btnMoveBack.TabIndex = 12
        Me.btnMoveBack.Text = StringResources.GetString46()
        Me.btnMoveBack.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnMoveBack.UseVisualStyleBackColor = True
        AddHandler Me.btnMoveBack.Click, AddressOf Me.OnMoveDownClick
        '
        'btnMoveForward
        '
        Me.btnMoveForward.Font = New System.Drawing.Font(StringResources.GetString44(), 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMoveForward.Location = New System.Drawing.Point(368, 144)
        Me.btnMoveForward.Name = StringResources.GetString47()
        Me.btnMoveForward.Size = New System.Drawing.Size(40, 40)
        Me.btnMoveForward.TabIndex = 11
        Me.btnMoveForward.Text = StringResources.GetString48()
        Me.btnMoveForward.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnMoveForward.UseVisualStyleBackColor = True
        AddHandler Me.btnMoveForward.Click, AddressOf Me.OnMoveUpClick
        '
        'btnUnsort
        '
        Me.btnUnsort.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUnsort.BackColor = System.Drawing.Color.LightSalmon
        Me.btnUnsort.Location = New System.Drawing.Point(653, 465)
        Me.btnUnsort.Name = StringResources.GetString49()
        Me.btnUnsort.Size = New System.Drawing.Size(120, 40)
        Me.btnUnsort.TabIndex = 7
        Me.btnUnsort.Text = StringResources.GetString50()
        Me.btnUnsort.UseVisualStyleBackColor = False
        AddHandler Me.btnUnsort.Click, AddressOf Me.OnStartClick
        '
        'btnMoveDown
        '
        Me.btnMoveDown.Font = New System.Drawing.Font(StringResources.GetString13(), 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMoveDown.Location = New System.Drawing.Point(368, 75)
        Me.btnMoveDown.Name = StringResources.GetString51()
        Me.btnMoveDown.Size = New System.Drawing.Size(40, 40)
        Me.btnMoveDown.TabIndex = 3
        Me.btnMoveDown.Text = StringResources.GetString52()
        Me.btnMoveDown.UseVisualStyleBackColor = True
        AddHandler Me.btnMoveDown.Click, AddressOf Me.OnMoveLeftClick
        '
        'btnMoveUp
        '
        Me.btnMoveUp.Font = New System.Drawing.Font(StringResources.GetString53(), 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMoveUp.Location = New System.Drawing.Point(368, 29)
        Me.btnMoveUp.Name = StringResources.GetString54()
        Me.btnMoveUp.Size = New System.Drawing.Size(40, 40)
        Me.btnMoveUp.TabIndex = 2
        Me.btnMoveUp.Text = StringResources.GetString55()
        Me.btnMoveUp.UseVisualStyleBackColor = True
        AddHandler Me.btnMoveUp.Click, AddressOf Me.OnMoveRightClick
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
        Me.tpOverview.Controls.Add(Me.btnShowReadme)
        Me.tpOverview.Controls.Add(Me.WebBrowser1)
        Me.tpOverview.Location = New System.Drawing.Point(4, 22)
        Me.tpOverview.Name = StringResources.GetString58()
        Me.tpOverview.Padding = New System.Windows.Forms.Padding(3)
        Me.tpOverview.Size = New System.Drawing.Size(776, 511)
        Me.tpOverview.TabIndex = 1
        Me.tpOverview.Text = StringResources.GetString59()
        Me.tpOverview.UseVisualStyleBackColor = True
        '
        'btnShowReadme
        '
        Me.btnShowReadme.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnShowReadme.BackColor = System.Drawing.Color.Transparent
        Me.btnShowReadme.Location = New System.Drawing.Point(650, 465)
        Me.btnShowReadme.Name = StringResources.GetString60()
        Me.btnShowReadme.Size = New System.Drawing.Size(120, 40)
        Me.btnShowReadme.TabIndex = 18
        Me.btnShowReadme.Text = StringResources.GetString61()
        Me.btnShowReadme.UseVisualStyleBackColor = False
        AddHandler Me.btnShowReadme.Click, AddressOf Me.OnOptionsClick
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
        AddHandler Me.Shown, AddressOf Me.OnShown
        Me.tcMainArea.ResumeLayout(False)
        Me.tpSort.ResumeLayout(False)
        Me.gbSortFolder.ResumeLayout(False)
        Me.tpOverview.ResumeLayout(False)
        Me.ssStatusBar.ResumeLayout(False)
        Me.ssStatusBar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
