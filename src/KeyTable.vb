''' <summary>
''' An on-screen keyboard row that draws its keys and turns mouse positions into highlighting or
''' typing. AddKey builds one text sprite per key, and SetupTable lays them out after all keys are
''' added. Draw paints the keys, SetActiveUnder highlights the key under a point and Click sends
''' that key's text as keystrokes. Keys live in 1-based Collections, so key indexes start at 1 and 0
''' means no key. m_bActive switches off drawing, highlighting and clicking together.
''' </summary>
Public Class KeyTable

    ''' <summary>
    ''' Filled in step with m_KeyStrings, so item i of each belongs to the same key.
    ''' </summary>
    Private m_KeySprites As New Collection
    Private m_KeyStrings As New Collection
    ''' <summary>
    ''' This is the background given back to keys that are not under the pointer, and
    ''' SetAlfabetBackground replaces it.
    ''' </summary>
    Private m_DefaultColor As Color = Color.White
    Public m_SelectedColor As Color = Color.FromArgb(255, 255, 100)

    Public m_bActive As Boolean = True

    Sub New()

    End Sub

    Public Sub AddKey(ByVal aKey As String, ByRef aForm As Form, Optional ByVal aUseCaps As Boolean = True)
        Dim aSprite As New SpriteClass

        ' With aUseCaps the sprite gets the upper-case text, while m_KeyStrings keeps the key
        ' exactly as passed.
        If aUseCaps Then
            aSprite.SetDrawText(UCase(aKey), aForm)
        Else
            aSprite.SetDrawText(aKey, aForm)
        End If

        m_KeySprites.Add(aSprite)
        m_KeyStrings.Add(aKey)

    End Sub

    ''' <summary>
    ''' Lays the keys out in AddKey's order as one row in the top strip, between the Stop and Next
    ''' buttons (10% in from each side) and above the game area that starts at 10% of the height.
    ''' Example: 1024x768 and 26 keys with gap 5 give keys of about 26x67.
    ''' </summary>
    Public Sub SetupTable(ByRef aForm As Form, ByVal aGap As Integer)
        Dim aRectColl As New Collection
        Dim aArea As New RectangleF(aForm.ClientRectangle.Width * 0.1, 0, aForm.ClientRectangle.Width * 0.8, aForm.ClientRectangle.Height * 0.1)
        Dim i As Integer

        ' Asks for one row of m_KeySprites.Count cells, using aGap as the spacing both ways.
        FitRectCollToArea(aRectColl, aArea, m_KeySprites.Count, 1, aGap, aGap, False, 0, 0, True)

        For i = 1 To m_KeySprites.Count
            Dim aSprite As SpriteClass = m_KeySprites(i)
            aSprite.m_Rect = aRectColl(i)
            ' The text box is made equal to the cell and the text is set again, so it refits the
            ' new size.
            aSprite.m_TextRect = aSprite.m_Rect
            aSprite.SetDrawText(aSprite.m_Text, aForm)
        Next

        ' Runs once over the whole set, after every key has been refitted.
        SetSmallestFont(m_KeySprites)

    End Sub

    Public Sub CleanUp()
        For Each aSprite As SpriteClass In m_KeySprites
            aSprite.CleanUp()
            aSprite = Nothing
        Next
        m_KeySprites.Clear()
        m_KeyStrings.Clear()
    End Sub

    ''' <summary>
    ''' Returns the key rectangles in AddKey order, indexed from 1 like KeyIndexUnder.
    ''' </summary>
    Public Function GetRectColl() As Collection

        Dim retColl As New Collection

        For Each aSprite As SpriteClass In m_KeySprites
            retColl.Add(aSprite.m_Rect)
        Next

        Return retColl

    End Function

    Public Sub Draw(ByRef aGraphics As Graphics, Optional ByVal aCentered As Boolean = False)
        If Not m_bActive Then Exit Sub

        For Each aSprite As SpriteClass In m_KeySprites
            aSprite.DrawString(aGraphics, False)
        Next
    End Sub

    Public Function SetActiveUnder(ByVal aX As Integer, ByVal aY As Integer) As Boolean

        If Not m_bActive Then Return False
        ' Every key is first reset to the default background, so only keys containing the point
        ' end up highlighted. The result is True if at least one key was hit.
        SetActiveUnder = False

        For Each aSprite As SpriteClass In m_KeySprites
            aSprite.m_TextBgBrush.Color = m_DefaultColor
            If aSprite.IsUnder(aX, aY, False) Then
                aSprite.m_TextBgBrush.Color = m_SelectedColor
                SetActiveUnder = True
            End If
        Next

    End Function

    ''' <summary>
    ''' Returns the 1-based index of the first key containing the point, or 0 when none does; Click
    ''' uses this.
    ''' </summary>
    Public Function KeyIndexUnder(ByVal aX As Integer, ByVal aY As Integer) As Integer
        For i As Integer = 1 To m_KeySprites.Count

            Dim aSprite As SpriteClass = m_KeySprites(i)

            If aSprite.IsUnder(aX, aY, False) Then
                Return i
            End If

        Next
        Return 0
    End Function

    Public Sub Click(ByVal aX As Integer, ByVal aY As Integer)
        If Not m_bActive Then Exit Sub


        Dim aIndex As Integer = KeyIndexUnder(aX, aY)

        If aIndex > 0 Then
            Dim aSprite As SpriteClass = m_KeySprites(aIndex)
            ' SendKeys.Send types the text into the window that has focus; characters such as +,
            ' ^, %, ~, braces and parentheses have special meanings to SendKeys.
            SendKeys.Send(aSprite.m_Text)
        End If

    End Sub

    Public Sub SetAlfabetBorder(ByVal aColor As Color, ByVal aSize As Integer)

        For Each aSprite As SpriteClass In m_KeySprites
            aSprite.m_bUseTextBorder = True
            aSprite.m_TextBorderPen.Color = aColor
            aSprite.m_TextBorderPen.Width = aSize
        Next

    End Sub

    Public Sub SetAlfabetBackground(ByVal aUseFlag As Boolean, ByVal aColor As Color)

        For Each aSprite As SpriteClass In m_KeySprites
            aSprite.m_bUseTextBgColor = aUseFlag
            aSprite.m_TextBgBrush.Color = aColor
        Next

        ' Stored so that SetActiveUnder restores this color to unhighlighted keys instead of
        ' white.
        m_DefaultColor = aColor

    End Sub

End Class
