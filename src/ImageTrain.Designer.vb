<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImageTrain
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ImageTrain))
        Me.TrainFrameTimer = New System.Windows.Forms.Timer(Me.components)
        Me.TrainMoveTimer = New System.Windows.Forms.Timer(Me.components)
        Me.NewGameTimer = New System.Windows.Forms.Timer(Me.components)
        Me.WreckTimer = New System.Windows.Forms.Timer(Me.components)
        Me.DoneTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'TrainFrameTimer
        '
        Me.TrainFrameTimer.Interval = 250
        '
        'TrainMoveTimer
        '
        Me.TrainMoveTimer.Interval = 30
        '
        'NewGameTimer
        '
        Me.NewGameTimer.Interval = 500
        '
        'WreckTimer
        '
        Me.WreckTimer.Interval = 1500
        '
        'DoneTimer
        '
        Me.DoneTimer.Interval = 1500
        '
        'ImageTrain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoValidate = System.Windows.Forms.AutoValidate.Disable
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.CausesValidation = False
        Me.ClientSize = New System.Drawing.Size(748, 522)
        Me.ControlBox = False
        Me.DoubleBuffered = True
        Me.ForeColor = System.Drawing.SystemColors.Control
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ImageTrain"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TrainFrameTimer As System.Windows.Forms.Timer
    Friend WithEvents TrainMoveTimer As System.Windows.Forms.Timer
    Friend WithEvents NewGameTimer As System.Windows.Forms.Timer
    Friend WithEvents WreckTimer As System.Windows.Forms.Timer
    Friend WithEvents DoneTimer As System.Windows.Forms.Timer
End Class
