<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsListForm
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SettingsListForm))
        Me.SettingsListBox = New System.Windows.Forms.ListBox
        Me.OKBtn = New System.Windows.Forms.Button
        Me.CancelBtn = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'SettingsListBox
        '
        Me.SettingsListBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.SettingsListBox.FormattingEnabled = True
        Me.SettingsListBox.ItemHeight = 20
        Me.SettingsListBox.Location = New System.Drawing.Point(35, 12)
        Me.SettingsListBox.Name = "SettingsListBox"
        Me.SettingsListBox.Size = New System.Drawing.Size(185, 244)
        Me.SettingsListBox.TabIndex = 1
        '
        'OKBtn
        '
        Me.OKBtn.BackgroundImage = CType(resources.GetObject("OKBtn.BackgroundImage"), System.Drawing.Image)
        Me.OKBtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.OKBtn.Location = New System.Drawing.Point(35, 269)
        Me.OKBtn.Name = "OKBtn"
        Me.OKBtn.Size = New System.Drawing.Size(60, 60)
        Me.OKBtn.TabIndex = 2
        Me.OKBtn.UseVisualStyleBackColor = True
        '
        'CancelBtn
        '
        Me.CancelBtn.BackgroundImage = CType(resources.GetObject("CancelBtn.BackgroundImage"), System.Drawing.Image)
        Me.CancelBtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CancelBtn.Location = New System.Drawing.Point(160, 269)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(60, 60)
        Me.CancelBtn.TabIndex = 3
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'SettingsListForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(254, 337)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.OKBtn)
        Me.Controls.Add(Me.SettingsListBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SettingsListForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select..."
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SettingsListBox As System.Windows.Forms.ListBox
    Friend WithEvents OKBtn As System.Windows.Forms.Button
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
End Class
