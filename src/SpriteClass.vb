' Represents a sprite on a Windows Forms form: one or more bitmap frames held in a 1-based
' Collection, a layout rectangle with an inner image area, an optional rotated drawing,
' background, border and a separately placed text box. Frames come from Load, LoadFiles, AddBitmap
' or SetExternalImages, and sizing calls such as SetHeight, SetWidth and FitToRect read frame 1,
' so a frame must be added first. Draw and DrawString only paint onto a Graphics the caller
' supplies; Invalidate, NextFrame and the animation timer only ask the stored form to repaint.
' Option Strict Off lets ClearItem call Dispose late-bound and lets Collection items be assigned
' to Bitmap without casts. CleanUp stops the timer and disposes the owned resources at the end of
' the object's life.
Option Strict Off

Imports System.Drawing.Drawing2D

Public Class SpriteClass

    '-----------------------------------------------------------------------------
    ' === MEMBER VARIABLES ===
    '-----------------------------------------------------------------------------

    Private m_ImageColl As New Collection
    ''' <summary>
    ''' Holds the frame time given to Load, stored under the same path key as the bitmap in
    ''' m_ImageColl.
    ''' </summary>
    Private m_TimeColl As New Collection
    ''' <summary>
    ''' Current frame. It is 1-based because the VB Collection is indexed from 1.
    ''' </summary>
    Private m_FrameIndex As Integer = 1

    ' Appearance
    Public m_bVisible As Boolean = True             ' Is this image visible?
    ''' <summary>
    ''' Lets the animation tick play m_Speech. StartAnim overwrites it.
    ''' </summary>
    Public m_bUseSpeech As Boolean = True
    Public m_bTextVisible As Boolean = False        ' Is the assigned text visible?

    'Cleanup
    Public m_bExternal As Boolean = False

    ' IDs and optional strings
    Public m_ID As String                   ' Identification
    Public m_Path As String                 ' Image path, for temp ref after image load
    Public m_Sound As String                ' Path to sound file
    Public m_Speech As String
    ''' <summary>
    ''' Empty means DrawString draws nothing.
    ''' </summary>
    Public m_Text As String = ""            ' Optional text displayed with image

    Private m_DefaultFontName As String = "Comic Sans MS"
    Private m_DefaultFontSize As Integer = 12
    Private m_MaxFontSize As Integer = 120

    ''' <summary>
    ''' Created in pixel units by SetFont, SetFontSize, SetText and FitDrawText. Stays Nothing until
    ''' one of them runs, and DrawString skips drawing while it is Nothing.
    ''' </summary>
    Private m_Font As Font = Nothing
    Private m_StringBrush As New SolidBrush(Color.Black)
    Private m_StringFormat As New StringFormat(StringFormat.GenericTypographic)
    ''' <summary>
    ''' When True, IsUnder hides the text before each hit test and shows it again on a hit.
    ''' </summary>
    Private m_bIsPopupText As Boolean = False

    ' Colors
    Public m_bUseBgColor As Boolean = False
    Public m_bUseBorder As Boolean = False
    Public m_BgBrush As New SolidBrush(Color.White)
    Public m_BorderPen As New Pen(Color.Black, 2)

    Public m_bActive As Boolean = False             ' If this image currently active, this is true
    ''' <summary>
    ''' Fills the background instead of m_BgBrush while m_bActive is set and m_bUseBgColor is on.
    ''' </summary>
    Public m_ActiveBrush As New SolidBrush(Color.FromArgb(217, 236, 255))

    Public m_bUseTextBgColor As Boolean = False
    Public m_bUseTextBorder As Boolean = False
    Public m_TextBgBrush As New SolidBrush(Color.White)
    Public m_TextBorderPen As New Pen(Color.Black, 2)

    ' Placement and dimensions
    Public m_Rect As New RectangleF
    ''' <summary>
    ''' m_Rect is the layout and hit area of the sprite. m_ImageRect only supplies the drawn image's
    ''' width and height; the image's offset inside m_Rect comes from m_ImgX and m_ImgY.
    ''' </summary>
    Public m_ImageRect As New RectangleF
    Public m_BgRect As New RectangleF
    Public m_TextRect As New RectangleF
    ''' <summary>
    ''' Area last painted, grown by one pixel for the border. Invalidate repaints it so the old
    ''' position is erased after a move.
    ''' </summary>
    Public m_LastRect As RectangleF
    ''' <summary>
    ''' Rotation about the pivot, built by SetAngle. Its OffsetX/OffsetY hold the pivot point used
    ''' by Draw and IsUnder.
    ''' </summary>
    Public m_AngleMatrix As New Matrix

    ''' <summary>
    ''' Offset of the image inside m_Rect. SetImageHeight and SetImageWidth set it to centre a
    ''' scaled image.
    ''' </summary>
    Public m_ImgX As Single = 0.0F
    Public m_ImgY As Single = 0.0F
    ''' <summary>
    ''' Scale of m_ImageRect relative to m_Rect, applied whenever the rect is resized.
    ''' </summary>
    Public m_ImgWRatio As Single = 1.0F
    Public m_ImgHRatio As Single = 1.0F
    ''' <summary>
    ''' Pixel size of the most recently loaded or added bitmap. FitToRect resets to it, and
    ''' SetImageHeight/SetImageWidth use it for the aspect ratio.
    ''' </summary>
    Public m_OrigW As Double = 0.0
    Public m_OrigH As Double = 0.0

    'Area where mouse over will reveal text, normally simply the whole image
    Public m_bUseHitArea As Boolean = False
    Public m_HitX As Double = 0.0
    Public m_HitY As Double = 0.0
    Public m_HitW As Double = 0.0
    Public m_HitH As Double = 0.0

    ' Movement
    Private m_LastTick As Long = 0
    ''' <summary>
    ''' Speed in pixels per second, applied by Update.
    ''' </summary>
    Public m_XMov As Double = 0.0
    Public m_YMov As Double = 0.0
    Public m_AMov As Double = 0.0
    Public m_ZMov As Double = 0.0
    ''' <summary>
    ''' Circle speeds stored by SetCircleSpeed. UpdateCircleMovement takes its step as a parameter
    ''' instead.
    ''' </summary>
    Public m_XCMov As Double = 0.0
    Public m_YCMov As Double = 0.0
    Public m_Radius As Double = 0.0
    ''' <summary>
    ''' Angle on the circle in degrees; it is converted with PI/180 before Cos and Sin.
    ''' </summary>
    Public m_Radian As Double = 0.0
    ''' <summary>
    ''' Rotation in degrees, passed to Matrix.Rotate. Zero turns off the transform in Draw and
    ''' IsUnder.
    ''' </summary>
    Public m_Angle As Single = 0
    Public m_XOrigin As Double = 0.0
    Public m_YOrigin As Double = 0.0

    ' Animation
    Private m_Timer As New System.Windows.Forms.Timer
    Private m_DrawForm As Form
    ''' <summary>
    ''' Milliseconds between frames, set by StartAnim.
    ''' </summary>
    Private m_FrameTime As Integer = 500
    Public m_HideAfterAnim As Boolean = False
    ''' <summary>
    ''' Passed to NextFrame at the end of the animation. True leaves the sprite on frame 1, False
    ''' leaves it on the last frame.
    ''' </summary>
    Public m_RestartAnim As Boolean = True

    ''' <summary>
    ''' Starts a one-pass animation. The form is stored so frame changes can invalidate it. Because
    ''' the interval is still 1 ms, the first tick fires almost at once; from then on ticks come
    ''' every aFrameTimer milliseconds.
    ''' </summary>
    Public Sub StartAnim(ByVal aFrameTimer As Integer, ByRef aDrawForm As Form, Optional ByVal anUseSpeech As Boolean = True)

        m_DrawForm = aDrawForm
        m_FrameTime = aFrameTimer
        m_bUseSpeech = anUseSpeech
        m_Timer.Start()

    End Sub

    ''' <summary>
    ''' Each tick first sets the real frame interval, then advances a frame. With three frames,
    ''' ticks move 1→2 (speech plays here), 2→3, then 3→past the end. NextFrame returns False there
    ''' for either restart mode, so the animation runs once: the timer stops and the interval goes
    ''' back to 1 ms ready for the next StartAnim.
    ''' </summary>
    Public Sub OnTimerEvent(ByVal sender As Object, ByVal e As System.EventArgs)

        m_Timer.Interval = m_FrameTime
        If Not NextFrame(m_RestartAnim) Then
            If m_HideAfterAnim Then m_bVisible = False
            m_Timer.Stop()
            m_Timer.Interval = 1
        End If
        ' Frame index 2 is reached by the first advance, so speech starts with the animation's
        ' first step.
        If m_FrameIndex = 2 And m_Speech <> "" And m_bUseSpeech Then
            PlaySpeech()
        End If

    End Sub

    ''' <summary>
    ''' Asks the form to repaint the current area, the previously drawn area and the visible text
    ''' area. Ceiling rounds outward to whole pixels. Without the last rect, a moved sprite would
    ''' leave its old image behind. Does nothing before a form has been stored.
    ''' </summary>
    Public Sub Invalidate()
        If m_DrawForm Is Nothing Then
            Return
        End If
        m_DrawForm.Invalidate(System.Drawing.Rectangle.Ceiling(m_Rect))
        m_DrawForm.Invalidate(System.Drawing.Rectangle.Ceiling(m_LastRect))
        If m_bTextVisible Then m_DrawForm.Invalidate(System.Drawing.Rectangle.Ceiling(m_TextRect))

    End Sub

    '-----------------------------------------------------------------------------
    ' === CONSTRUCTOR ===
    '-----------------------------------------------------------------------------

    Public Sub New()

        ' Centres text in both directions by default; SetDrawTextAlignment can change this.
        m_StringFormat.Alignment = StringAlignment.Center
        m_StringFormat.LineAlignment = StringAlignment.Center
        AddHandler m_Timer.Tick, AddressOf Me.OnTimerEvent
        ' A 1 ms first interval makes the first tick after StartAnim come almost at once.
        m_Timer.Interval = 1

    End Sub

    '-----------------------------------------------------------------------------
    ' === LOADING FILES ===
    '-----------------------------------------------------------------------------

    Public Function Load(ByVal aPath As String, ByRef aDrawForm As Form, Optional ByVal aFrameTime As Long = 0) As Boolean

        ' Adds one frame from a file, using the path as its Collection key. Loading the same path
        ' twice makes Collection.Add raise an error for the duplicate key.
        Dim bitmap As Bitmap
        Try
            ' Backslashes are turned into the platform's separator so stored paths work on any OS.
            bitmap = New Bitmap(aPath.Replace("\", IO.Path.DirectorySeparatorChar))
            Load = True
        Catch ex As Exception
            ' An unreadable file becomes a blank 60x60 frame with a thin black border. The
            ' function then returns its default False; it returns True only on success.
            bitmap = New Bitmap(60, 60)
            SetBorder(Color.Black, 1)
        End Try

        m_DrawForm = aDrawForm
        m_Path = aPath
        m_ImageColl.Add(bitmap, aPath)
        m_TimeColl.Add(aFrameTime, aPath)

        ' Every Load resets the layout, image and text rects and the original size to this bitmap.
        ' After several loads, the last frame's size decides the geometry.
        m_Rect = New Rectangle(0, 0, bitmap.Width, bitmap.Height)
        m_ImageRect = m_Rect
        m_TextRect = m_Rect
        m_LastRect = m_Rect
        m_ImgWRatio = 1.0F
        m_ImgHRatio = 1.0F
        m_OrigW = bitmap.Width
        m_OrigH = bitmap.Height

    End Function

    ''' <summary>
    ''' aFilePart is a search pattern for Directory.GetFiles. Each matching file becomes a frame
    ''' with the same frame time. A directory with no matches leaves the sprite unchanged.
    ''' </summary>
    Public Sub LoadFiles(ByVal aDirPath As String, ByVal aFilePart As String, ByRef aDrawForm As Form, Optional ByVal aFrameTime As Long = 0)

        Dim fileNames() As String = IO.Directory.GetFiles(aDirPath, aFilePart)
        If fileNames.Length = 0 Then Return

        Dim LoadPath As String
        For Each LoadPath In fileNames
            Load(LoadPath, aDrawForm, aFrameTime)
        Next

    End Sub

    '-----------------------------------------------------------------------------
    ' === CLEAN UP ===
    '-----------------------------------------------------------------------------

    ' Call when object life ends
    Public Sub CleanUp()

        ' Stops the timer and removes the handler first, so a late tick cannot touch disposed
        ' objects.
        m_Timer.Stop()
        RemoveHandler m_Timer.Tick, AddressOf Me.OnTimerEvent
        CleanBitmaps()
        m_ImageColl.Clear()
        m_TimeColl.Clear()
        ClearItem(m_BgBrush)
        ClearItem(m_BorderPen)

        ClearItem(m_TextBgBrush)
        ClearItem(m_TextBorderPen)
        ClearItem(m_ActiveBrush)

        ClearItem(m_Font)
        ClearItem(m_StringBrush)
        ClearItem(m_StringFormat)
        ClearItem(m_AngleMatrix)

        ' Resets the frame index so a reused object starts at frame 1. The collections are already
        ' empty at this point.
        m_FrameIndex = 1
    End Sub

    ''' <summary>
    ''' Disposes each frame unless the frames belong to another sprite, then empties the collection.
    ''' The Collection is cleared in both cases.
    ''' </summary>
    Public Sub CleanBitmaps()

        For Each item As Bitmap In m_ImageColl
            If Not m_bExternal Then ClearItem(item)
        Next
        m_ImageColl.Clear()

    End Sub

    ' Clears object
    Private Sub ClearItem(ByRef anItem As Object)

        Try
            If Not anItem Is Nothing Then
                anItem.Dispose()
                anItem = Nothing
            End If
        Catch ex As Exception
            ' Ignore, assume that the issue was because of the missing object
        End Try
        anItem = Nothing

    End Sub

    '-----------------------------------------------------------------------------
    ' === GENERAL FUNCTIONS ===
    '-----------------------------------------------------------------------------

    Public Function Update() As Boolean

        Dim LastTicks As Long = 0
        If m_LastTick > 0 Then LastTicks = Environment.TickCount - m_LastTick

        m_Rect.X = CSng(m_Rect.X + m_XMov * LastTicks / 1000)
        m_Rect.Y = CSng(m_Rect.Y + m_YMov * LastTicks / 1000)

        m_LastTick = Environment.TickCount
        Return True

    End Function

    ''' <summary>
    ''' Call before resuming movement so the pause is not counted as elapsed time in the next
    ''' Update.
    ''' </summary>
    Public Sub ResetTimer()

        m_LastTick = 0

    End Sub

    ''' <summary>
    ''' Adds a frame without a key and takes its size as the original size. m_Rect is not changed,
    ''' so size the sprite afterwards.
    ''' </summary>
    Public Sub AddBitmap(ByRef aBitmap As Bitmap, ByRef aForm As Form)

        m_ImageColl.Add(aBitmap)
        m_DrawForm = aForm
        m_OrigW = aBitmap.Width
        m_OrigH = aBitmap.Height

    End Sub

    ''' <summary>
    ''' Shares the other sprite's bitmaps and form. CleanBitmaps runs before m_bExternal is set, so
    ''' the sprite's own previous bitmaps are still disposed. After this call, CleanBitmaps leaves
    ''' the shared bitmaps for their owner to dispose.
    ''' </summary>
    Public Sub SetExternalImages(ByRef aSpriteClass As SpriteClass, Optional ByVal aCleanOld As Boolean = True)

        If aCleanOld Then CleanBitmaps()
        For Each item As Bitmap In aSpriteClass.m_ImageColl
            AddBitmap(item, aSpriteClass.m_DrawForm)
        Next

        m_bExternal = True

    End Sub

    Public Sub SetBackground(ByVal aBgColor As Color)

        m_bUseBgColor = True
        m_BgBrush.Color = aBgColor

    End Sub

    Public Sub SetBorder(ByVal aColor As Color, ByVal aPenSize As Integer)

        m_bUseBorder = True

        ' The pen is rebuilt if it has been cleared; otherwise the existing pen is reused.
        If m_BorderPen Is Nothing Then
            m_BorderPen = New Pen(aColor, aPenSize)
        Else
            m_BorderPen.Color = aColor
            m_BorderPen.Width = aPenSize
        End If

    End Sub

    ''' <summary>
    ''' Position first, then size. SetDim keeps the image rect in step with the ratios.
    ''' </summary>
    Public Sub Setup(ByVal anX As Integer, ByVal anY As Integer, ByVal anW As Integer, ByVal anH As Integer)

        SetPos(anX, anY)
        SetDim(anW, anH)

    End Sub

    Public Sub SetPos(ByVal anX As Integer, ByVal anY As Integer)

        m_Rect.X = anX
        m_Rect.Y = anY

    End Sub

    ''' <summary>
    ''' The float overload rounds to whole pixels and then uses the integer versions.
    ''' </summary>
    Public Sub CenterRect(ByVal aRect As System.Drawing.RectangleF)

        CenterRect(Rectangle.Round(aRect))

    End Sub

    Public Sub CenterRect(ByVal aRect As System.Drawing.Rectangle)

        CenterRectX(aRect)
        CenterRectY(aRect)

    End Sub

    Public Sub CenterRectX(ByVal aRect As System.Drawing.RectangleF)

        CenterRectX(Rectangle.Round(aRect))

    End Sub

    ''' <summary>
    ''' Puts the sprite's horizontal centre on aRect's centre. With aRect X=0, W=200 and a sprite
    ''' width of 50, X becomes 100 − 25 = 75.
    ''' </summary>
    Public Sub CenterRectX(ByVal aRect As System.Drawing.Rectangle)

        m_Rect.X = CSng(aRect.X + aRect.Width / 2 - m_Rect.Width / 2)

    End Sub

    Public Sub CenterRectY(ByVal aRect As System.Drawing.RectangleF)

        CenterRectY(Rectangle.Round(aRect))

    End Sub

    Public Sub CenterRectY(ByVal aRect As System.Drawing.Rectangle)

        m_Rect.Y = CSng(aRect.Y + aRect.Height / 2 - m_Rect.Height / 2)

    End Sub

    ''' <summary>
    ''' The pivot is the sprite's centre unless an offset above zero is given, so 0 cannot be chosen
    ''' as a pivot coordinate. Rotate comes first, then the appended Translate, so drawing relative
    ''' to the pivot rotates about the origin and is then moved to the pivot. SetAngle has to be
    ''' called again after the sprite moves, because the pivot is fixed here.
    ''' </summary>
    Public Sub SetAngle(ByVal anAngle As Single, ByVal aForm As Form, Optional ByVal offX As Single = 0.0F, Optional ByVal offY As Single = 0.0F)

        m_Angle = anAngle
        Dim middleX As Single = m_Rect.X + m_Rect.Width / 2
        Dim middleY As Single = m_Rect.Y + m_Rect.Height / 2
        If offX > 0.0F Then middleX = offX
        If offY > 0.0F Then middleY = offY
        m_AngleMatrix.Reset()
        m_AngleMatrix.Rotate(m_Angle)
        m_AngleMatrix.Translate(middleX, middleY, MatrixOrder.Append)

    End Sub

    ''' <summary>
    ''' Puts the sprite's centre on a circle around the origin. Example: origin (200,200), radius
    ''' 50, angle 90, size 20x20 gives X ≈ 200 − 10 + 0 = 190 and Y = 200 − 10 + 50 = 240. A start
    ''' angle of 0 keeps the current angle instead of resetting it.
    ''' </summary>
    Public Sub SetCircleSpeed(ByVal aXOrigin As Single, ByVal aYOrigin As Single, ByVal aXSpeed As Single, ByVal aYSpeed As Single, ByVal aRadius As Single, ByVal aStartRadian As Single)

        m_XOrigin = aXOrigin
        m_YOrigin = aYOrigin
        m_XCMov = aXSpeed
        m_YCMov = aYSpeed
        m_Radius = aRadius
        If aStartRadian <> 0.0F Then m_Radian = aStartRadian
        m_Rect.X = m_XOrigin - (m_Rect.Width / 2) + (m_Radius * Math.Cos(m_Radian * Math.PI / 180))
        m_Rect.Y = m_YOrigin - (m_Rect.Height / 2) + (m_Radius * Math.Sin(m_Radian * Math.PI / 180))

    End Sub

    ''' <summary>
    ''' Advances the angle in degrees and places the centre again. Going past 360 snaps to 0 instead
    ''' of carrying the remainder. Negative steps are not wrapped.
    ''' </summary>
    Public Sub UpdateCircleMovement(ByVal aRadianChange As Single)

        m_Radian += aRadianChange
        If m_Radian > 360 Then m_Radian = 0

        m_Rect.X = m_XOrigin - (m_Rect.Width / 2) + (m_Radius * Math.Cos(m_Radian * Math.PI / 180))
        m_Rect.Y = m_YOrigin - (m_Rect.Height / 2) + (m_Radius * Math.Sin(m_Radian * Math.PI / 180))

    End Sub

    ' It is recommended to fire a CorrectToRatio call after this one
    Public Sub SetDim(ByVal anW As Integer, ByVal anH As Integer)

        m_Rect.Width = anW
        m_Rect.Height = anH
        m_ImageRect.Width = m_Rect.Width * m_ImgWRatio
        m_ImageRect.Height = m_Rect.Height * m_ImgHRatio

    End Sub

    Public Sub SetRect(ByVal aRect As System.Drawing.RectangleF)

        m_Rect = aRect
        m_ImageRect.Width = m_Rect.Width * m_ImgWRatio
        m_ImageRect.Height = m_Rect.Height * m_ImgHRatio

    End Sub

    ''' <summary>
    ''' Derives the width from frame 1's pixel proportions, not from m_OrigW/H. A 200x100 bitmap
    ''' with anH = 50 gives a width of 200 × 50 / 100 = 100. Does nothing when there are no frames.
    ''' </summary>
    Public Sub SetHeight(ByVal anH As Integer, Optional ByVal aKeepRatio As Boolean = True)

        If m_ImageColl.Count < 1 Then Return
        Dim aBitmap As Bitmap = m_ImageColl(1)
        If aBitmap Is Nothing Then Return

        m_Rect.Height = anH
        m_ImageRect.Height = m_Rect.Height * m_ImgHRatio
        If aKeepRatio Then
            m_Rect.Width = aBitmap.Width * (anH / aBitmap.Height)
            m_ImageRect.Width = m_Rect.Width * m_ImgWRatio
        End If

    End Sub

    ''' <summary>
    ''' Mirror of SetHeight. A 200x100 bitmap with anW = 50 gives a height of 100 × 50 / 200 = 25.
    ''' </summary>
    Public Sub SetWidth(ByVal anW As Integer, Optional ByVal aKeepRatio As Boolean = True)

        If m_ImageColl.Count < 1 Then Return
        Dim aBitmap As Bitmap = m_ImageColl(1)
        If aBitmap Is Nothing Then Return

        m_Rect.Width = anW
        m_ImageRect.Width = m_Rect.Width * m_ImgWRatio
        If aKeepRatio Then
            m_Rect.Height = aBitmap.Height * (anW / aBitmap.Width)
            m_ImageRect.Height = m_Rect.Height * m_ImgHRatio
        End If

    End Sub

    ''' <summary>
    ''' Scales the image to a percentage of the rect height, keeps the original aspect and centres
    ''' it. Rect 100x80, original 200x100, 50% → height 40, width 80, offsets (10, 20).
    ''' </summary>
    Public Sub SetImageHeight(ByVal aPerc As Single)

        Dim newH As Single = m_Rect.Height * aPerc / 100
        m_ImageRect.Width = newH / m_OrigH * m_OrigW
        m_ImageRect.Height = newH
        m_ImgX = (m_Rect.Width - m_ImageRect.Width) / 2
        m_ImgY = (m_Rect.Height - m_ImageRect.Height) / 2

    End Sub

    ''' <summary>
    ''' Same as SetImageHeight, but the percentage is taken from the rect width and the height
    ''' follows the original aspect.
    ''' </summary>
    Public Sub SetImageWidth(ByVal aPerc As Single)

        Dim newW As Single = m_Rect.Width * aPerc / 100
        m_ImageRect.Width = newW
        m_ImageRect.Height = newW / m_OrigW * m_OrigH
        m_ImgX = (m_Rect.Width - m_ImageRect.Width) / 2
        m_ImgY = (m_Rect.Height - m_ImageRect.Height) / 2

    End Sub

    Public Function GetMiddleX() As Single

        Return (m_Rect.X + (m_Rect.Width / 2))

    End Function

    Public Function GetMiddleY() As Single

        Return (m_Rect.Y + (m_Rect.Height / 2))

    End Function

    ''' <summary>
    ''' Placement codes: 0 centre, 1–4 corners. Any other value leaves the offsets at 0, which is
    ''' the same as top-left. The offsets are Integers, so odd halves are rounded. Example: aRect
    ''' 100 wide, sprite 45 wide, centre → 27.5 rounds to 28. The image rect is resized at the end
    ''' to follow the new rect.
    ''' </summary>
    Public Sub PlaceInRect(ByVal aRect As System.Drawing.RectangleF, Optional ByVal aPlacement As Integer = 0, Optional ByVal aChangeSize As Boolean = True)

        If aChangeSize Then FitToRect(aRect)

        Dim newX As Integer = 0
        Dim newY As Integer = 0

        Select Case aPlacement
            Case 0 ' center (middle)
                newX = (aRect.Width - m_Rect.Width) / 2
                newY = (aRect.Height - m_Rect.Height) / 2
            Case 1 ' top/left (North-West)
                newX = 0
                newY = 0
            Case 2 ' top/right (North-East)
                newX = aRect.Width - m_Rect.Width
                newY = 0
            Case 3 ' bottom/left (South-West)
                newX = 0
                newY = aRect.Height - m_Rect.Height
            Case 4 ' bottom/right (South-East)
                newX = aRect.Width - m_Rect.Width
                newY = aRect.Height - m_Rect.Height
        End Select

        m_Rect.X = aRect.X + newX
        m_Rect.Y = aRect.Y + newY

        ' Take image into account
        m_ImageRect.Width = m_Rect.Width * m_ImgWRatio
        m_ImageRect.Height = m_Rect.Height * m_ImgHRatio

    End Sub

    ''' <summary>
    ''' Starts from the original size, matches the target height, then takes one pixel off the
    ''' height until the width fits. Original 200x100 in an 80x60 area: height 60 gives width 120,
    ''' and the loop goes down to height 40, width 80. The loop also stops when the width reaches 1.
    ''' </summary>
    Public Sub FitToRect(ByVal aRect As System.Drawing.RectangleF)

        m_Rect.Width = m_OrigW
        m_Rect.Height = m_OrigH
        SetHeight(aRect.Height)
        Do While m_Rect.Width > aRect.Width And m_Rect.Width > 1
            SetHeight(m_Rect.Height - 1)
        Loop

    End Sub

    ''' <summary>
    ''' Coordinates are in frame 1's pixel space, not screen space. Points past the right or bottom
    ''' edge return Color.Empty, and a sprite without frames returns the default Color.
    ''' </summary>
    Public Function GetPixelColor(ByVal aX As Integer, ByVal aY As Integer) As System.Drawing.Color

        If m_ImageColl.Count < 1 Then Return Nothing
        Dim aBitmap As Bitmap = m_ImageColl(1)
        If aBitmap Is Nothing Then Return Nothing
        If aX >= aBitmap.Width Or aY >= aBitmap.Height Then Return Color.Empty
        Return aBitmap.GetPixel(aX, aY)

    End Function

    ' Function finds the top-most visible (alpha value > 0) pixel, and return its y-position
    Public Function GetPixelTop() As Single

        If m_ImageColl.Count < 1 Then Return Nothing
        Dim aBitmap As Bitmap = m_ImageColl(1)
        If aBitmap Is Nothing Then Return Nothing

        Dim PixelColor As System.Drawing.Color
        For aY As Single = 1 To aBitmap.Height - 1
            For aX As Single = 1 To aBitmap.Width - 1
                PixelColor = aBitmap.GetPixel(aX, aY)
                If PixelColor.A > 0 Then
                    Return aY
                End If
            Next
        Next

    End Function

    ' Function finds the bottom-most visible (alpha value > 0) pixel, and return its y-position
    Public Function GetPixelBottom() As Single

        If m_ImageColl.Count < 1 Then Return Nothing
        Dim aBitmap As Bitmap = m_ImageColl(1)
        If aBitmap Is Nothing Then Return Nothing

        Dim PixelColor As System.Drawing.Color
        For aY As Single = aBitmap.Height - 1 To 1 Step -1
            For aX As Single = 1 To aBitmap.Width - 1
                PixelColor = aBitmap.GetPixel(aX, aY)
                If PixelColor.A > 0 Then
                    Return aY
                End If
            Next
        Next

    End Function

    ''' <summary>
    ''' Treats a point as a 1x1 rectangle.
    ''' </summary>
    Public Function IsUnder(ByVal aX As Integer, ByVal aY As Integer, Optional ByVal aCheckHidden As Boolean = False) As Boolean

        Return IsUnder(New Rectangle(aX, aY, 1, 1), aCheckHidden)

    End Function

    ''' <summary>
    ''' Hidden sprites do not count as hit unless aCheckHidden is set. In popup-text mode the test
    ''' also sets text visibility as a side effect.
    ''' </summary>
    Public Function IsUnder(ByVal aRect As System.Drawing.Rectangle, Optional ByVal aCheckHidden As Boolean = False) As Boolean

        If Not m_bVisible And Not aCheckHidden Then Return False
        If m_bIsPopupText Then m_bTextVisible = False ' Reset for new check

        ' If rotated, turn aRect back about the pivot that Draw rotates around,
        ' otherwise check against a non-rotated object
        If m_Angle <> 0.0F Then
            ' Only the rectangle's location is rotated back, by −angle about the pivot used in
            ' Draw, so a point on the rotated image maps onto the unrotated m_Rect.
            Using tempMatrix As New Matrix()
                tempMatrix.RotateAt(-m_Angle, New PointF(m_AngleMatrix.OffsetX, m_AngleMatrix.OffsetY))
                Dim aPoints() As Point = {aRect.Location}
                tempMatrix.TransformPoints(aPoints)
                aRect.Location = aPoints(0)
            End Using
        End If

        If m_Rect.IntersectsWith(aRect) Then
            If m_bIsPopupText Then m_bTextVisible = True
            Return True
        End If
        Return False

    End Function

    ' Text's position is independent of sprite's
    Public Function IsTextUnder(ByVal aX As Integer, ByVal aY As Integer, Optional ByVal aCheckHidden As Boolean = False) As Boolean

        If Not m_bVisible And Not aCheckHidden Then Return False
        If aX >= m_TextRect.X And aX <= m_TextRect.X + m_TextRect.Width And _
            aY >= m_TextRect.Y And aY <= m_TextRect.Y + m_TextRect.Height Then Return True
        Return False

    End Function

    Public Sub SetTextBackground(ByVal aBgColor As Color)

        m_bUseTextBgColor = True
        m_TextBgBrush.Color = aBgColor

    End Sub

    Public Sub SetTextBorder(ByVal aColor As Color, ByVal aPenSize As Integer)

        m_bUseTextBorder = True
        If m_TextBorderPen Is Nothing Then
            m_TextBorderPen = New Pen(aColor, aPenSize)
        Else
            m_TextBorderPen.Color = aColor
            m_TextBorderPen.Width = aPenSize
        End If

    End Sub

    ''' <summary>
    ''' Copies name, size and style into a new font in pixel units. The caller keeps ownership of
    ''' aFont. Passing Nothing just removes the current font.
    ''' </summary>
    Public Sub SetFont(ByRef aFont As Font)

        ClearItem(m_Font)
        If aFont Is Nothing Then Return
        m_Font = New Font(aFont.Name, aFont.Size, aFont.Style, GraphicsUnit.Pixel)

    End Sub

    Public Function GetFont() As Font

        Return m_Font

    End Function

    ''' <summary>
    ''' Keeps only the font name; the style is always set to Bold. Does nothing when no font is set.
    ''' </summary>
    Public Sub SetFontSize(ByVal aSize As Integer)

        If m_Font Is Nothing Then Return
        Dim FontName As String = m_Font.Name
        ClearItem(m_Font)
        m_Font = New Font(FontName, aSize, FontStyle.Bold, GraphicsUnit.Pixel)

    End Sub

    ''' <summary>
    ''' Returns −1 when no font is set. The Single size is rounded to an Integer.
    ''' </summary>
    Public Function GetFontSize() As Integer

        If m_Font Is Nothing Then Return -1
        Return m_Font.Size

    End Function

    Public Sub SetFontColor(ByVal aColor As Color)

        If m_StringBrush Is Nothing Then
            m_StringBrush = New SolidBrush(Color.Black)
        End If
        m_StringBrush.Color = aColor

    End Sub

    ' Keeps current font size if available
    Public Sub SetText(ByVal aText As String, ByRef aForm As Form)

        If m_Font Is Nothing Then m_Font = New Font(m_DefaultFontName, m_DefaultFontSize, FontStyle.Bold, GraphicsUnit.Pixel)
        m_Text = aText : m_TextRect = m_Rect
        m_bTextVisible = True

    End Sub

    ' Directly fit text to draw region, rect tied to bitmap
    Public Sub SetDrawText(ByVal aText As String, ByRef aForm As Form)

        FitDrawText(aText, aForm)

    End Sub

    ''' <summary>
    ''' Tries bold sizes from 120 px down to 8 px and keeps the first size whose measured text fits
    ''' inside m_TextRect. If none fits, the font ends at 8 px. m_TextRect must already be set, for
    ''' example by Load, SetText or SetTextPos.
    ''' </summary>
    Public Sub FitDrawText(ByVal aText As String, ByRef aForm As Form)

        ' Reset to default sizes
        Dim FontName As String = m_DefaultFontName
        ' A temporary Graphics from the form is needed to measure the text; it is disposed at the
        ' end.
        Dim aGraphics As Graphics = aForm.CreateGraphics()
        If Not m_Font Is Nothing Then FontName = m_Font.Name
        m_Text = aText
        For i As Integer = m_MaxFontSize To 8 Step -1
            ClearItem(m_Font)
            m_Font = New Font(FontName, i, FontStyle.Bold, GraphicsUnit.Pixel)
            Dim newSize As SizeF = aGraphics.MeasureString(m_Text, m_Font)
            If newSize.Width <= m_TextRect.Width And newSize.Height <= m_TextRect.Height Then Exit For
        Next
        m_bTextVisible = True
        aGraphics.Dispose()

    End Sub

    Public Sub SetTextPos(ByVal aX As Single, ByVal aY As Single)

        m_TextRect.X = aX : m_TextRect.Y = aY

    End Sub

    Public Sub SetDrawTextAlignment(ByVal horAlign As StringAlignment, ByVal vertAlign As StringAlignment)
        m_StringFormat.Alignment = horAlign
        m_StringFormat.LineAlignment = vertAlign

    End Sub

    Public Sub RotateTest(ByVal anAngle As Single)

    End Sub

    ''' <summary>
    ''' Drawing order is background, image, then border, so the border stays on top. With
    ''' aDrawBgIfHidden on a hidden sprite, only the background and border are drawn.
    ''' </summary>
    Public Sub Draw(ByRef aGraphics As Graphics, Optional ByVal aDrawBgIfHidden As Boolean = False)

        If Not m_bVisible And Not aDrawBgIfHidden Then Return
        If m_ImageColl.Count < 1 Then Return
        If m_ImageColl(m_FrameIndex) Is Nothing Then Return

        Dim aBitmap As Bitmap = m_ImageColl(m_FrameIndex)
        Dim DrawRect As System.Drawing.RectangleF = m_Rect
        ' Shifts the rect so it is relative to the pivot. The matrix then rotates about the origin
        ' and moves back to the pivot. Example: rect (100,50,40,20) with pivot (120,60) is drawn
        ' at (−20,−10).
        If m_Angle <> 0.0F Then
            DrawRect.X -= m_AngleMatrix.OffsetX
            DrawRect.Y -= m_AngleMatrix.OffsetY
            aGraphics.Transform = m_AngleMatrix
        End If

        ' Fill background
        If m_bUseBgColor Then
            If m_bActive Then
                If Not m_ActiveBrush Is Nothing Then aGraphics.FillRectangle(m_ActiveBrush, DrawRect)
            Else
                If Not m_BgBrush Is Nothing Then aGraphics.FillRectangle(m_BgBrush, DrawRect)
            End If
        End If

        If m_bVisible AndAlso Not aBitmap Is Nothing Then
            aGraphics.DrawImage(aBitmap, DrawRect.X + m_ImgX, DrawRect.Y + m_ImgY, m_ImageRect.Width, m_ImageRect.Height)
        End If

        ' Draw border
        If m_bUseBorder AndAlso Not m_BorderPen Is Nothing Then aGraphics.DrawRectangle(m_BorderPen, System.Drawing.Rectangle.Round(DrawRect))

        ' Update last rect incl. border (bounds rect), used to handle object hide - need not handle image, as it's always small than rect
        m_LastRect = m_Rect : m_LastRect.Inflate(1, 1)

        ' Leaves the Graphics with an identity transform, so later drawing on it is not rotated.
        If m_Angle <> 0.0F Then aGraphics.ResetTransform()

    End Sub

    ''' <summary>
    ''' Draws with a temporary rect and then restores both rects. m_LastRect keeps the temporary
    ''' area, because Draw updates it.
    ''' </summary>
    Public Sub DrawAt(ByRef aGraphics As Graphics, ByVal aRect As System.Drawing.RectangleF)

        Dim mRect As RectangleF = m_Rect
        Dim mImageRect As RectangleF = m_ImageRect
        m_Rect = aRect
        Draw(aGraphics)
        m_Rect = mRect
        m_ImageRect = mImageRect

    End Sub

    ''' <summary>
    ''' Fills the text background even while the text is hidden if aDrawBgIfHidden is set. The text
    ''' itself is drawn only while visible.
    ''' </summary>
    Public Sub DrawString(ByRef aGraphics As Graphics, Optional ByVal aDrawBgIfHidden As Boolean = False)

        If Not m_bTextVisible And Not aDrawBgIfHidden Then Return
        If m_Text.Length = 0 Then Return
        If m_StringBrush Is Nothing Then Return
        If m_Font Is Nothing Then Return

        ' Draw background and border
        If m_bUseTextBgColor Then aGraphics.FillRectangle(m_TextBgBrush, m_TextRect)
        If m_bTextVisible Then
            aGraphics.DrawString(m_Text, m_Font, m_StringBrush, m_TextRect, m_StringFormat)
        End If
        If m_bUseTextBorder Then aGraphics.DrawRectangle(m_TextBorderPen, System.Drawing.Rectangle.Round(m_TextRect))

    End Sub

    ''' <summary>
    ''' aIsSync only decides whether SND_ASYNC is added to the flags passed for m_Speech.
    ''' </summary>
    Public Sub PlaySpeech(Optional ByVal aIsSync As Boolean = False)
        If aIsSync Then
            PlaySound.PlaySoundAPI(m_Speech, 0, PlaySound.SND_NODEFAULT Or PlaySound.SND_NOWAIT)
        Else
            PlaySound.PlaySoundAPI(m_Speech, 0, PlaySound.SND_ASYNC Or PlaySound.SND_NODEFAULT Or PlaySound.SND_NOWAIT)
        End If
    End Sub

    '-----------------------------------------------------------------------------
    ' === FRAME FUNCTIONS ===
    '-----------------------------------------------------------------------------

    Public Function NumFrames() As Integer

        Return m_ImageColl.Count

    End Function

    ''' <summary>
    ''' Out-of-range values and the current frame are ignored, and then no repaint is requested.
    ''' </summary>
    Public Sub SetFrame(ByVal aFrame As Integer, Optional ByVal anInvalidate As Boolean = True)

        If aFrame < 1 Or aFrame > m_ImageColl.Count Or aFrame = m_FrameIndex Then Return
        m_FrameIndex = aFrame
        If anInvalidate Then Invalidate()

    End Sub

    ''' <summary>
    ''' On a sprite with no frames this sets the index to 0.
    ''' </summary>
    Public Sub SetLastFrame(Optional ByVal anInvalidate As Boolean = True)

        m_FrameIndex = m_ImageColl.Count
        If anInvalidate Then Invalidate()

    End Sub

    Public Function GetFrame() As Integer

        Return m_FrameIndex

    End Function

    ''' <summary>
    ''' Returns False when stepping past the last frame. aRestart chooses whether to wrap to 1 or
    ''' stay on the last frame. The repaint request is made in both cases.
    ''' </summary>
    Public Function NextFrame(Optional ByVal aRestart As Boolean = True, Optional ByVal anInvalidate As Boolean = True) As Boolean

        Dim retVal As Boolean = True
        m_FrameIndex += 1
        If m_FrameIndex > m_ImageColl.Count Then
            If aRestart Then
                m_FrameIndex = 1
            Else
                m_FrameIndex = m_ImageColl.Count
            End If
            retVal = False
        End If
        If anInvalidate Then Invalidate()
        Return retVal

    End Function

    ''' <summary>
    ''' Mirror of NextFrame: before frame 1 it wraps to the last frame or stays on 1, and it returns
    ''' False.
    ''' </summary>
    Public Function PreviousFrame(Optional ByVal aRestart As Boolean = True, Optional ByVal anInvalidate As Boolean = True) As Boolean

        Dim retVal As Boolean = True
        m_FrameIndex -= 1
        If m_FrameIndex < 1 Then
            If aRestart Then
                m_FrameIndex = m_ImageColl.Count
            Else
                m_FrameIndex = 1
            End If
            retVal = False
        End If
        If anInvalidate Then Invalidate()
        Return retVal

    End Function

    Public Function IsLastFrame() As Boolean

        If m_FrameIndex = m_ImageColl.Count Then Return True
        Return False

    End Function

End Class
