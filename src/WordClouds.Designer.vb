<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WordClouds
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WordClouds))
        Me.AnimTimer = New System.Windows.Forms.Timer(Me.components)
        Me.NewGameTimer = New System.Windows.Forms.Timer(Me.components)
        Me.NextLetterTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'NewGameTimer
        '
        Me.NewGameTimer.Interval = 2500
        '
        'NextLetterTimer
        '
        Me.NextLetterTimer.Interval = 1200
        '
        'WordClouds
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(792, 566)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "WordClouds"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents AnimTimer As System.Windows.Forms.Timer
    Friend WithEvents NewGameTimer As System.Windows.Forms.Timer
    Friend WithEvents NextLetterTimer As System.Windows.Forms.Timer
End Class
