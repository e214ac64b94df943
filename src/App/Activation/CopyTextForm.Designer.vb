Namespace App.Activation
Partial Public Class CopyTextForm
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer = Nothing

    ''' <summary> 
    ''' Clean up any resources being used. 
    ''' </summary> 
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param> 
    Protected Overloads Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Windows Form Designer generated code"

    ''' <summary> 
    ''' Required method for Designer support - do not modify 
    ''' the contents of this method with the code editor. 
    ''' </summary> 
    Private Sub InitializeComponent()
        Me.Display = New System.Windows.Forms.TextBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnCopy = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Display
        '
        Me.Display.Font = New System.Drawing.Font(Localization.StringResources.GetString13(), 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Display.Location = New System.Drawing.Point(12, 12)
        Me.Display.Name = Localization.StringResources.GetString14()
        Me.Display.ReadOnly = True
        Me.Display.Size = New System.Drawing.Size(369, 30)
        Me.Display.TabIndex = 0
        Me.Display.Text = Localization.StringResources.GetString15()
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(306, 48)
        Me.btnClose.Name = Localization.StringResources.GetString16()
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 1
        Me.btnClose.Text = Localization.StringResources.GetString17()
        Me.btnClose.UseVisualStyleBackColor = True
        AddHandler Me.btnClose.Click, AddressOf Me.OnCloseClick
        '
        'btnCopy
        '
        Me.btnCopy.Location = New System.Drawing.Point(12, 48)
        Me.btnCopy.Name = Localization.StringResources.GetString18()
        Me.btnCopy.Size = New System.Drawing.Size(110, 23)
        Me.btnCopy.TabIndex = 2
        Me.btnCopy.Text = Localization.StringResources.GetString19()
        Me.btnCopy.UseVisualStyleBackColor = True
        AddHandler Me.btnCopy.Click, AddressOf Me.OnCopyClick
        '
        'CopyTextForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(393, 79)
        Me.Controls.Add(Me.btnCopy)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.Display)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = Resources2.GetIcon()
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = Localization.StringResources.GetString20()
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = Localization.StringResources.GetString21()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private btnCopy As Button
    Private btnClose As Button
    Private Display As TextBox
#End Region
End Class
End Namespace
