<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FlyingWords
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FlyingWords))
        Me.BeeTimer = New System.Windows.Forms.Timer(Me.components)
        Me.HeapTimer = New System.Windows.Forms.Timer(Me.components)
        Me.FlowerTimer = New System.Windows.Forms.Timer(Me.components)
        Me.AnimalTimer = New System.Windows.Forms.Timer(Me.components)
        Me.NewGameTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'BeeTimer
        '
        Me.BeeTimer.Interval = 20
        '
        'HeapTimer
        '
        Me.HeapTimer.Interval = 250
        '
        'FlowerTimer
        '
        Me.FlowerTimer.Interval = 250
        '
        'AnimalTimer
        '
        Me.AnimalTimer.Interval = 200
        '
        'NewGameTimer
        '
        Me.NewGameTimer.Interval = 2000
        '
        'FlyingWords
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(792, 566)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FlyingWords"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BeeTimer As System.Windows.Forms.Timer
    Friend WithEvents HeapTimer As System.Windows.Forms.Timer
    Friend WithEvents FlowerTimer As System.Windows.Forms.Timer
    Friend WithEvents AnimalTimer As System.Windows.Forms.Timer
    Friend WithEvents NewGameTimer As System.Windows.Forms.Timer
End Class
