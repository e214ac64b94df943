Namespace App.Activation
    Partial Class ProgressForm
        Inherits System.Windows.Forms.Form

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private components As System.ComponentModel.IContainer

        Private Sub InitializeComponent()
            Me._progressBar = New System.Windows.Forms.ProgressBar()
            Me._statusLabel = New System.Windows.Forms.Label()
            Me.SuspendLayout()
            Me._progressBar.Dock = System.Windows.Forms.DockStyle.Bottom
            Me._progressBar.Location = New System.Drawing.Point(0, 33)
            Me._progressBar.Name = Localization.StringResources.GetString83()
            Me._progressBar.Size = New System.Drawing.Size(495, 40)
            Me._progressBar.TabIndex = 0
            Me._statusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
            Me._statusLabel.Font = New System.Drawing.Font(Localization.StringResources.GetString53(), 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(238, Byte))
            Me._statusLabel.Location = New System.Drawing.Point(0, 10)
            Me._statusLabel.Name = Localization.StringResources.GetString42()
            Me._statusLabel.Size = New System.Drawing.Size(495, 23)
            Me._statusLabel.TabIndex = 1
            Me._statusLabel.Text = Localization.StringResources.GetString84()
            Me._statusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(495, 73)
            Me.ControlBox = False
            Me.Controls.Add(Me._statusLabel)
            Me.Controls.Add(Me._progressBar)
            Me.Name = Localization.StringResources.GetString85()
            Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
            Me.Text = Localization.StringResources.GetString86()
            Me.TopMost = True
            Me.ResumeLayout(False)

        End Sub

        Public _statusLabel As System.Windows.Forms.Label
        Public _progressBar As System.Windows.Forms.ProgressBar

    End Class
End Namespace
