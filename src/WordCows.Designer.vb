<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WordCows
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WordCows))
        Me.FlowerTimer = New System.Windows.Forms.Timer(Me.components)
        Me.NewGameTimer = New System.Windows.Forms.Timer(Me.components)
        Me.BeeTimer = New System.Windows.Forms.Timer(Me.components)
        Me.CowTimer = New System.Windows.Forms.Timer(Me.components)
        Me.NewRoundTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'FlowerTimer
        '
        Me.FlowerTimer.Interval = 800
        '
        'NewGameTimer
        '
        Me.NewGameTimer.Interval = 3000
        '
        'BeeTimer
        '
        Me.BeeTimer.Interval = 150
        '
        'CowTimer
        '
        Me.CowTimer.Interval = 150
        '
        'NewRoundTimer
        '
        Me.NewRoundTimer.Interval = 750
        '
        'WordCows
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(792, 566)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "WordCows"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FlowerTimer As System.Windows.Forms.Timer
    Friend WithEvents NewGameTimer As System.Windows.Forms.Timer
    Friend WithEvents BeeTimer As System.Windows.Forms.Timer
    Friend WithEvents CowTimer As System.Windows.Forms.Timer
    Friend WithEvents NewRoundTimer As System.Windows.Forms.Timer
End Class
