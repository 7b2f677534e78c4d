''' <summary>
''' Steps the mouse cursor through a list of screen points and can click on whichever point it is
''' currently at. Points are added directly or taken from rectangles and sprite rectangles. A form
''' timer calls NextPoint on each tick, which moves Cursor.Position to the next point and wraps back
''' to the first. ClickOnPoint sends a left button down and up for the current point. m_bActive
''' gates ticks, NextPoint and ClickOnPoint, so clearing it pauses the stepping without stopping the
''' timer.
''' </summary>
Public Class Contacts
    Private Declare Sub MouseEvent Lib "user32" Alias "mouse_event" (ByVal dwFlags As Integer, ByVal dx As Integer, ByVal dy As Integer, ByVal cButtons As Integer, ByVal dwExtraInfo As Integer)

    Private Const MOUSEEVENTF_LEFTDOWN = &H2
    Private Const MOUSEEVENTF_LEFTUP = &H4

    ''' <summary>
    ''' Points are kept 1-based as the Collection requires, and m_PointIndex 0 means no point has
    ''' been visited yet.
    ''' </summary>
    Private m_PointColl As Collection
    Private m_PointIndex As Integer
    Private m_Timer As Timer
    Public m_bActive As Boolean


    Public Sub New()
        m_PointColl = New Collection
        m_PointIndex = 0
        m_bActive = True
        m_Timer = New Timer
        m_Timer.Enabled = False
        ' The interval stays at 2000 ms until SetTickTime or StartOneContact changes it.
        m_Timer.Interval = 2000
        AddHandler m_Timer.Tick, AddressOf NextPointTick
    End Sub  'New

    Public Sub CleanUp()
        m_Timer.Enabled = False
        RemoveHandler m_Timer.Tick, AddressOf NextPointTick
        m_Timer.Dispose()
        m_PointColl.Clear()
        m_PointIndex = 0
    End Sub 'CleanUp


    Public Sub AddPoint(ByVal aPoint As Point)
        m_PointColl.Add(aPoint)
    End Sub

    'Adds a point in the middle of the rectangle
    Public Sub AddRect(ByVal aRect As RectangleF, Optional ByVal anAlign As Integer = 0)
        Dim lPoint As Point

        ' For X=10, Y=20, W=100, H=50, align 0 gives the centre (60,45), align 1 gives the last
        ' inner pixel (109,69) and align 2 gives (60,30), one fifth down. Any other value adds
        ' Point(0,0).
        If anAlign = 0 Then lPoint = New Point(aRect.X + aRect.Width / 2, aRect.Y + aRect.Height / 2)
        If anAlign = 1 Then lPoint = New Point(aRect.X + aRect.Width - 1, aRect.Y + aRect.Height - 1)
        If anAlign = 2 Then lPoint = New Point(aRect.X + aRect.Width / 2, aRect.Y + aRect.Height * 1 / 5)
        m_PointColl.Add(lPoint)
    End Sub

    'Adds the rect collection to the cursor transitions
    Public Sub AddRectColl(ByRef aRectColl As Collection)
        Dim tmpRect As RectangleF
        Dim tmpRectangle As Rectangle
        Dim rectType As Type

        ClearPoints() 'Clear old collection
        If aRectColl.Count = 0 Then Exit Sub

        ' Only the first item's type picks the loop, so the collection is expected to hold one
        ' type. Rectangle items are widened to RectangleF before being passed to AddRect.
        rectType = aRectColl.Item(1).GetType
        If rectType.Name = "Rectangle" Then 'Check if item is type of rectangle
            For Each tmpRectangle In aRectColl
                tmpRect = tmpRectangle
                AddRect(tmpRect)
            Next
        Else
            For Each tmpRect In aRectColl
                AddRect(tmpRect)
            Next
        End If
    End Sub 'AddRectColl

    'Adds sprites rect collection to the cursor transitions
    Public Sub AddSpriteRectColl(ByRef aSpriteColl As Collection, Optional ByVal anAddHidden As Boolean = False)
        Dim tmpSprite As SpriteClass
        For Each tmpSprite In aSpriteColl
            ' Hidden sprites are skipped unless anAddHidden is set, so the cursor never stops on
            ' them by default.
            If tmpSprite.m_bVisible Or anAddHidden Then
                AddRect(tmpSprite.m_Rect)
            End If
        Next
    End Sub 'AddSpriteRectColl

    Public Sub ResetIndex()
        m_PointIndex = 0
    End Sub 'ResetIndex

    Public Sub SetTickTime(ByVal aTickMS As Integer)
        m_Timer.Interval = aTickMS
    End Sub 'SetTickTime

    Public Sub NextPointTick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not m_bActive Then Exit Sub
        NextPoint()
    End Sub 'NextPointTick

    Public Sub NextPoint()
        Dim aPoint As Point

        If Not m_bActive Then Exit Sub
        If m_PointColl.Count = 0 Then Exit Sub
        ' The index is incremented before use, so the first call goes to point 1. With three
        ' points the sequence is 1,2,3,1.
        m_PointIndex = m_PointIndex + 1
        If m_PointIndex > m_PointColl.Count Then
            m_PointIndex = 1
        End If
        aPoint = m_PointColl.Item(m_PointIndex)
        Cursor.Position = aPoint
    End Sub 'NextPoint

    Public Sub ClickOnPoint()
        Dim lCntX As Integer
        Dim lCntY As Integer

        If Not m_bActive Then Exit Sub
        ' After ResetIndex or ClearPoints the index is 0, so no click is sent until NextPoint has
        ' run.
        If m_PointIndex > m_PointColl.Count Or m_PointIndex < 1 Then Exit Sub

        lCntX = m_PointColl.Item(m_PointIndex).x
        lCntY = m_PointColl.Item(m_PointIndex).y
        MouseEvent(MOUSEEVENTF_LEFTDOWN, lCntX, lCntY, 0, 0)
        MouseEvent(MOUSEEVENTF_LEFTUP, lCntX, lCntY, 0, 0)
    End Sub 'ClickOnPoint

    Public Sub ClearPoints()
        m_PointColl.Clear()
        m_PointIndex = 0
    End Sub 'ClearPoints

    Public Sub StartOneContact(ByVal anInterval As Integer, Optional ByVal anIsSeconds As Boolean = False)
        m_bActive = True
        ' The interval is in milliseconds unless anIsSeconds is set, in which case 3 becomes 3000
        ' ms.
        m_Timer.Interval = anInterval
        If anIsSeconds Then
            m_Timer.Interval = m_Timer.Interval * 1000
        End If
        StartOneContact()
    End Sub

    Public Sub StartOneContact()
        m_Timer.Enabled = True
    End Sub

    Public Sub StopOneContact()
        m_Timer.Enabled = False
    End Sub

End Class
