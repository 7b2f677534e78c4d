''' <summary>
''' Shows a per-game help banner across the top of a form for three seconds, then hides it.
''' ShowHelpText sizes and styles a text sprite, marks that game's help as shown, repaints the form
''' and starts a timer. The timer's Tick runs HideHelpText, which calls Reset and repaints the form.
''' The caller's paint code draws the banner through DrawString. Help appears once per game unless
''' the profile's m_AlwaysHelp is nonzero, and CleanUp stops, detaches and disposes the timer.
''' </summary>
Public Class HelpTextClass

    Private m_Timer As Timer
    Private m_HelpSprite As New SpriteClass

    ''' <summary>
    ''' Index 0 is never used: only game ids 1 to NUM_GAMES are stored.
    ''' </summary>
    Private m_HelpShown(NUM_GAMES) As Boolean
    Private m_GameId As Integer = 0
    Private m_Form As Form = Nothing

    Sub New()
        m_Timer = New Timer()
        m_Timer.Enabled = False
        m_Timer.Interval = 3000
        AddHandler m_Timer.Tick, AddressOf HideHelpText

        For i As Integer = 0 To NUM_GAMES
            m_HelpShown(i) = False
        Next


    End Sub

    Sub CleanUp()
        m_Timer.Stop()
        RemoveHandler m_Timer.Tick, AddressOf HideHelpText
        m_Timer.Dispose()
        m_HelpSprite.CleanUp()
    End Sub

    Public Sub ShowHelpText(ByVal aGameId As Integer, ByRef aForm As Form)

        ' Ids outside 1 to NUM_GAMES are ignored, which keeps the m_HelpShown index valid.
        If aGameId < 1 Or aGameId > NUM_GAMES Then Exit Sub
        If m_HelpShown(aGameId) And g_Profile.m_AlwaysHelp = 0 Then Exit Sub
        Dim aX, aY, aWidth, aHeight As Single
        ' The banner spans the middle 60% of the width, starting 20% in, and 5% of the height just
        ' below the top; a 1000x800 client gives a box at (200,8) sized 600x40.
        aX = aForm.ClientRectangle.Width * 0.2
        aY = aForm.ClientRectangle.Height * 0.01
        aWidth = aForm.ClientRectangle.Width * 0.6
        aHeight = aForm.ClientRectangle.Height * 0.05

        ' The form is kept so that the timer's tick can repaint it, so HideHelpText relies on an
        ' earlier ShowHelpText having set it.
        m_Form = aForm

        m_HelpSprite.m_TextRect = New Rectangle(aX, aY, aWidth, aHeight)

        m_HelpSprite.FitDrawText(g_HelpStrings(aGameId), aForm)
        m_HelpSprite.SetTextBackground(Color.White)
        m_HelpSprite.SetTextBorder(Color.Black, 2)

        m_HelpSprite.m_bTextVisible = True
        m_HelpShown(aGameId) = True
        m_Form.Refresh()
        ' Each call re-arms the three-second timer.
        m_Timer.Interval = 3000
        m_Timer.Start()

    End Sub

    Public Sub HideHelpText(sender As Object, e As System.EventArgs)

        Reset()
        m_Form.Refresh()

    End Sub

    Public Sub Reset()

        m_Timer.Stop()
        m_HelpSprite.m_bTextVisible = False
    End Sub

    Public Sub DrawString(ByRef aGraphics As Graphics)
        m_HelpSprite.DrawString(aGraphics, False)
    End Sub

End Class
