<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HiddenLetter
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(HiddenLetter))
        Me.ShowLetterTimer = New System.Windows.Forms.Timer(Me.components)
        Me.NewGameTimer = New System.Windows.Forms.Timer(Me.components)
        Me.RewardTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'ShowLetterTimer
        '
        Me.ShowLetterTimer.Interval = 1000
        '
        'NewGameTimer
        '
        Me.NewGameTimer.Interval = 1000
        '
        'RewardTimer
        '
        Me.RewardTimer.Interval = 250
        '
        'HiddenLetter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(792, 566)
        Me.ControlBox = False
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "HiddenLetter"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ShowLetterTimer As System.Windows.Forms.Timer
    Friend WithEvents NewGameTimer As System.Windows.Forms.Timer
    Friend WithEvents RewardTimer As System.Windows.Forms.Timer
End Class
