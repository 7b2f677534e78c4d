<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WordLaundry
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WordLaundry))
		Me.LetterTimer = New System.Windows.Forms.Timer(Me.components)
		Me.BirdQuestionTimer = New System.Windows.Forms.Timer(Me.components)
		Me.BirdWrongTimer = New System.Windows.Forms.Timer(Me.components)
		Me.BirdCorrectTimer = New System.Windows.Forms.Timer(Me.components)
		Me.NewGameTimer = New System.Windows.Forms.Timer(Me.components)
		Me.RewardTimer = New System.Windows.Forms.Timer(Me.components)
		Me.SuspendLayout()
		'
		'LetterTimer
		'
		Me.LetterTimer.Interval = 750
		'
		'BirdQuestionTimer
		'
		Me.BirdQuestionTimer.Interval = 150
		'
		'BirdWrongTimer
		'
		Me.BirdWrongTimer.Interval = 150
		'
		'BirdCorrectTimer
		'
		Me.BirdCorrectTimer.Interval = 150
		'
		'NewGameTimer
		'
		Me.NewGameTimer.Interval = 2000
		'
		'RewardTimer
		'
		Me.RewardTimer.Interval = 200
		'
		'WordLaundry
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(792, 566)
		Me.DoubleBuffered = True
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Name = "WordLaundry"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents LetterTimer As System.Windows.Forms.Timer
	Friend WithEvents BirdQuestionTimer As System.Windows.Forms.Timer
	Friend WithEvents BirdWrongTimer As System.Windows.Forms.Timer
	Friend WithEvents BirdCorrectTimer As System.Windows.Forms.Timer
	Friend WithEvents NewGameTimer As System.Windows.Forms.Timer
	Friend WithEvents RewardTimer As System.Windows.Forms.Timer

End Class
