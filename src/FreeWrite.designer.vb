<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FreeWrite
    Inherits System.Windows.Forms.Form

    'Formen overskrider dispose för att rengöra komponentlistan.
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

    'Krävs av Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'OBS: Följande procedur krävs av Windows Form Designer
    'Den kan ändras med Windows Form Designer.  
    'Använd inte kodredigeraren för att göra ändringar.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FreeWrite))
        Me.OKBtnTimer = New System.Windows.Forms.Timer(Me.components)
        Me.LetterTimer = New System.Windows.Forms.Timer(Me.components)
        Me.NewGameTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'OKBtnTimer
        '
        Me.OKBtnTimer.Interval = 500
        '
        'LetterTimer
        '
        Me.LetterTimer.Interval = 1200
        '
        'NewGameTimer
        '
        Me.NewGameTimer.Interval = 3000
        '
        'FreeWrite
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(792, 566)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FreeWrite"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OKBtnTimer As System.Windows.Forms.Timer
    Friend WithEvents LetterTimer As System.Windows.Forms.Timer
    Friend WithEvents NewGameTimer As System.Windows.Forms.Timer
End Class
