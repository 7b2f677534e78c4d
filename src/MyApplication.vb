Namespace My
    ' The application framework starts the program with MenuForm as its main form.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Letters_And_More.MenuForm
        End Sub

        ' A second start while the program runs ends here, before any form opens.
        Protected Overrides Function OnStartup(ByVal eventArgs As ApplicationServices.StartupEventArgs) As Boolean
            If IsAppRunning() Then Return False
            Return MyBase.OnStartup(eventArgs)
        End Function

        ' Controls draw their text with GDI+ (as SpriteClass does): under Mono the GDI text
        ' renderer draws no label text at all.
        Protected Shared Shadows ReadOnly Property UseCompatibleTextRendering() As Boolean
            Get
                Return True
            End Get
        End Property
    End Class
End Namespace
