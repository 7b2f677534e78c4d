<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents VersionLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents ManualLink As System.Windows.Forms.LinkLabel
    Friend WithEvents HintsLabel As System.Windows.Forms.LinkLabel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SettingsForm))
        Me.VersionLabel = New System.Windows.Forms.LinkLabel
        Me.ManualLink = New System.Windows.Forms.LinkLabel
        Me.HintsLabel = New System.Windows.Forms.LinkLabel
        Me.SuspendLayout()
        '
        'VersionLabel
        '
        Me.VersionLabel.ActiveLinkColor = System.Drawing.Color.Blue
        Me.VersionLabel.AutoSize = True
        Me.VersionLabel.BackColor = System.Drawing.Color.Transparent
        Me.VersionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.VersionLabel.LinkColor = System.Drawing.Color.Blue
        Me.VersionLabel.Location = New System.Drawing.Point(12, 568)
        Me.VersionLabel.Name = "VersionLabel"
        Me.VersionLabel.Size = New System.Drawing.Size(101, 22)
        Me.VersionLabel.TabIndex = 4
        Me.VersionLabel.TabStop = True
        Me.VersionLabel.Text = "Version 1.0"
        Me.VersionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ManualLink
        '
        Me.ManualLink.ActiveLinkColor = System.Drawing.Color.Blue
        Me.ManualLink.AutoSize = True
        Me.ManualLink.BackColor = System.Drawing.Color.Transparent
        Me.ManualLink.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.ManualLink.LinkColor = System.Drawing.Color.Blue
        Me.ManualLink.Location = New System.Drawing.Point(366, 569)
        Me.ManualLink.Name = "ManualLink"
        Me.ManualLink.Size = New System.Drawing.Size(68, 22)
        Me.ManualLink.TabIndex = 5
        Me.ManualLink.TabStop = True
        Me.ManualLink.Text = "Manual"
        Me.ManualLink.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ManualLink.Visible = False
        '
        'HintsLabel
        '
        Me.HintsLabel.ActiveLinkColor = System.Drawing.Color.Blue
        Me.HintsLabel.AutoSize = True
        Me.HintsLabel.BackColor = System.Drawing.Color.Transparent
        Me.HintsLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.HintsLabel.LinkColor = System.Drawing.Color.Blue
        Me.HintsLabel.Location = New System.Drawing.Point(720, 568)
        Me.HintsLabel.Name = "HintsLabel"
        Me.HintsLabel.Size = New System.Drawing.Size(51, 22)
        Me.HintsLabel.TabIndex = 6
        Me.HintsLabel.TabStop = True
        Me.HintsLabel.Text = "Hints"
        Me.HintsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.HintsLabel.Visible = False
        '
        'SettingsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.SkyBlue
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.HintsLabel)
        Me.Controls.Add(Me.ManualLink)
        Me.Controls.Add(Me.VersionLabel)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "SettingsForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
