<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProfileForm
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ProfileForm))
        Me.OKPic = New System.Windows.Forms.PictureBox()
        Me.ProfileList = New System.Windows.Forms.ListBox()
        Me.StopPic = New System.Windows.Forms.PictureBox()
        Me.AddPic = New System.Windows.Forms.PictureBox()
        Me.DelPic = New System.Windows.Forms.PictureBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.OKPic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StopPic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AddPic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DelPic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'OKPic
        '
        Me.OKPic.BackColor = System.Drawing.Color.White
        Me.OKPic.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OKPic.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OKPic.Image = CType(resources.GetObject("OKPic.Image"), System.Drawing.Image)
        Me.OKPic.Location = New System.Drawing.Point(382, 236)
        Me.OKPic.Name = "OKPic"
        Me.OKPic.Size = New System.Drawing.Size(62, 62)
        Me.OKPic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.OKPic.TabIndex = 15
        Me.OKPic.TabStop = False
        '
        'ProfileList
        '
        Me.ProfileList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ProfileList.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ProfileList.FormattingEnabled = True
        Me.ProfileList.ItemHeight = 24
        Me.ProfileList.Location = New System.Drawing.Point(12, 12)
        Me.ProfileList.Name = "ProfileList"
        Me.ProfileList.Size = New System.Drawing.Size(432, 218)
        Me.ProfileList.TabIndex = 17
        '
        'StopPic
        '
        Me.StopPic.BackColor = System.Drawing.Color.White
        Me.StopPic.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.StopPic.Cursor = System.Windows.Forms.Cursors.Hand
        Me.StopPic.Image = CType(resources.GetObject("StopPic.Image"), System.Drawing.Image)
        Me.StopPic.Location = New System.Drawing.Point(314, 236)
        Me.StopPic.Name = "StopPic"
        Me.StopPic.Size = New System.Drawing.Size(62, 62)
        Me.StopPic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.StopPic.TabIndex = 18
        Me.StopPic.TabStop = False
        '
        'AddPic
        '
        Me.AddPic.BackColor = System.Drawing.Color.White
        Me.AddPic.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AddPic.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddPic.Image = CType(resources.GetObject("AddPic.Image"), System.Drawing.Image)
        Me.AddPic.Location = New System.Drawing.Point(12, 236)
        Me.AddPic.Name = "AddPic"
        Me.AddPic.Size = New System.Drawing.Size(62, 62)
        Me.AddPic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.AddPic.TabIndex = 20
        Me.AddPic.TabStop = False
        '
        'DelPic
        '
        Me.DelPic.BackColor = System.Drawing.Color.White
        Me.DelPic.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DelPic.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DelPic.Image = CType(resources.GetObject("DelPic.Image"), System.Drawing.Image)
        Me.DelPic.Location = New System.Drawing.Point(80, 236)
        Me.DelPic.Name = "DelPic"
        Me.DelPic.Size = New System.Drawing.Size(62, 62)
        Me.DelPic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.DelPic.TabIndex = 21
        Me.DelPic.TabStop = False
        '
        'ProfileForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Lavender
        Me.ClientSize = New System.Drawing.Size(456, 362)
        Me.ControlBox = False
        Me.Controls.Add(Me.DelPic)
        Me.Controls.Add(Me.AddPic)
        Me.Controls.Add(Me.StopPic)
        Me.Controls.Add(Me.ProfileList)
        Me.Controls.Add(Me.OKPic)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "ProfileForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ProfileForm"
        CType(Me.OKPic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StopPic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AddPic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DelPic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OKPic As System.Windows.Forms.PictureBox
    Friend WithEvents ProfileList As System.Windows.Forms.ListBox
    Friend WithEvents StopPic As System.Windows.Forms.PictureBox
    Friend WithEvents AddPic As System.Windows.Forms.PictureBox
    Friend WithEvents DelPic As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
