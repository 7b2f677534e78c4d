Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program once per test process as a user does (My.MyApplication.Run on its own UI
''' thread), and lets tests act on its forms through that
''' thread. Message boxes are closed as they appear and their texts kept in Messages. The demo
''' licence stays in force: each game opens once per process.
''' </summary>
Public Module TestSupport
    Public ReadOnly Messages As New List(Of String)
    Public Home As String
    Private m_Menu As MenuForm
    Private m_Watcher As Threading.Timer

    ''' <summary>The program's MenuForm after its splash, started on the first call.</summary>
    Public Function Menu() As MenuForm
        SyncLock Messages
            If m_Menu Is Nothing Then
                ' The test command points HOME at a new empty folder, the data folder's parent.
                Home = Environment.GetEnvironmentVariable("HOME")
                Dim aThread As New Thread(Sub() Call New Letters_And_More.My.MyApplication().Run(New String() {}))
                aThread.SetApartmentState(ApartmentState.STA)
                aThread.IsBackground = True
                aThread.Start()
                Assert.True(WaitFor(Function() Application.OpenForms.Count > 0 AndAlso Application.OpenForms(0).IsHandleCreated, 20), "MenuForm did not open")
                m_Menu = CType(Application.OpenForms(0), MenuForm)
                m_Watcher = New Threading.Timer(AddressOf CloseMessageBoxes, Nothing, 100, 100)
                ' The program ends as a user ends it, before the test host (or its domain) goes: Mono
                ' crashes when it has to abort a thread that still runs a message loop.
                Dim aEnd As EventHandler = Sub()
                                               m_Watcher.Dispose()
                                               m_Menu.BeginInvoke(New Action(AddressOf m_Menu.Close))
                                               aThread.Join(10000)
                                           End Sub
                AddHandler AppDomain.CurrentDomain.ProcessExit, aEnd
                AddHandler AppDomain.CurrentDomain.DomainUnload, aEnd
                ' The splash ends when the menu lays out its tiles and hides the splash image.
                Assert.True(WaitFor(Function() UI(Function() Not CType(GetField(m_Menu, "m_SplashBg"), SpriteClass).m_bVisible), 20), "the splash did not end")
            End If
        End SyncLock
        Return m_Menu
    End Function

    ''' <summary>Runs aFunc on the program's UI thread and returns its result.</summary>
    Public Function UI(Of T)(ByVal aFunc As Func(Of T)) As T
        Return CType(m_Menu.Invoke(aFunc), T)
    End Function

    Public Sub UI(ByVal anAction As Action)
        m_Menu.Invoke(anAction)
    End Sub

    ''' <summary>Starts anAction on the UI thread without waiting, e.g. a click that opens a modal form.</summary>
    Public Sub Post(ByVal anAction As Action)
        m_Menu.BeginInvoke(anAction)
    End Sub

    Public Function WaitFor(ByVal aCondition As Func(Of Boolean), Optional ByVal aSeconds As Double = 10) As Boolean
        Dim aEnd As DateTime = DateTime.Now.AddSeconds(aSeconds)
        Do
            If aCondition() Then Return True
            Thread.Sleep(50)
        Loop While DateTime.Now < aEnd
        Return aCondition()
    End Function

    ''' <summary>The topmost open form of type T, or Nothing.</summary>
    Public Function OpenForm(Of T As Form)() As T
        Return UI(Function() Application.OpenForms.OfType(Of T)().LastOrDefault())
    End Function

    ''' <summary>
    ''' Clicks menu tile aGameId as a user does and returns the game form once it is shown. The
    ''' menu stays inside the game's ShowDialog until the game closes.
    ''' </summary>
    Public Function OpenGame(Of T As Form)(ByVal aGameId As Integer) As T
        Dim aTile As SpriteClass = CType(GetField(Menu(), "m_MenuColl"), Collection)(aGameId)
        Post(Sub() Click(m_Menu, aTile.GetMiddleX, aTile.GetMiddleY))
        Assert.True(WaitFor(Function() UI(Function() Application.OpenForms.OfType(Of T)().Any(Function(f) f.Visible))), "game " & aGameId & " did not open")
        Return OpenForm(Of T)()
    End Function

    ''' <summary>
    ''' Closes aForm (as its stop button does) and waits until the menu is back: the menu disposes
    ''' the form once its ShowDialog returns, and the form may still act (play, stop a sound) until
    ''' then, though it has left OpenForms.
    ''' </summary>
    Public Sub CloseGame(ByVal aForm As Form)
        UI(Sub() If Not aForm.IsDisposed Then aForm.Close())
        Assert.True(WaitFor(Function() UI(Function() aForm.IsDisposed AndAlso Application.OpenForms.Count = 1)), "the game did not close")
    End Sub

    ''' <summary>A click at (aX, aY) as the mouse gives it: move, down, up, click.</summary>
    Public Sub Click(ByVal aForm As Form, ByVal aX As Integer, ByVal aY As Integer)
        UI(Sub()
               Raise(aForm, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, aX, aY, 0))
               Raise(aForm, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, aX, aY, 0))
               Raise(aForm, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, aX, aY, 0))
               Raise(aForm, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, aX, aY, 0))
           End Sub)
    End Sub

    Public Sub Click(ByVal aForm As Form, ByVal aRect As RectangleF)
        Click(aForm, CInt(aRect.X + aRect.Width / 2), CInt(aRect.Y + aRect.Height / 2))
    End Sub

    ''' <summary>A key as the keyboard gives it: down, press (for a character), up.</summary>
    Public Sub Key(ByVal aForm As Form, ByVal aKey As Keys, Optional ByVal aChar As Char = Nothing)
        UI(Sub()
               Raise(aForm, "OnKeyDown", New KeyEventArgs(aKey))
               If aChar <> Nothing Then Raise(aForm, "OnKeyPress", New KeyPressEventArgs(aChar))
               Raise(aForm, "OnKeyUp", New KeyEventArgs(aKey))
           End Sub)
    End Sub

    Public Sub Type(ByVal aForm As Form, ByVal aText As String)
        For Each c As Char In aText
            Key(aForm, CType(Asc(Char.ToUpper(c)), Keys), c)
        Next
    End Sub

    Public Function GetField(ByVal anObject As Object, ByVal aName As String) As Object
        Return FindField(anObject.GetType, aName).GetValue(anObject)
    End Function

    Public Sub SetField(ByVal anObject As Object, ByVal aName As String, ByVal aValue As Object)
        FindField(anObject.GetType, aName).SetValue(anObject, aValue)
    End Sub

    ''' <summary>Calls a method of anObject by name, private ones included.</summary>
    Public Function CallMethod(ByVal anObject As Object, ByVal aName As String, ParamArray ByVal anArgs() As Object) As Object
        Return anObject.GetType.GetMethod(aName, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(anObject, anArgs)
    End Function

    Private Function FindField(ByVal aType As Type, ByVal aName As String) As FieldInfo
        Dim aField As FieldInfo = Nothing
        While aField Is Nothing AndAlso aType IsNot Nothing
            aField = aType.GetField(aName, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
            aType = aType.BaseType
        End While
        Return aField
    End Function

    Private Sub Raise(ByVal aForm As Form, ByVal aMethod As String, ByVal anArgs As EventArgs)
        GetType(Control).GetMethod(aMethod, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(aForm, New Object() {anArgs})
    End Sub

    ''' <summary>
    ''' Closes every open message box and keeps its text, as a user reading it would, once the box
    ''' has left its modal loop: until then the form under it takes no real click.
    ''' </summary>
    Private Sub CloseMessageBoxes(ByVal aState As Object)
        Try
            Dim aClosed As New Dictionary(Of Form, String)
            m_Menu.Invoke(Sub()
                              For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                  If f.GetType.Name = "MessageBoxForm" AndAlso f.Visible Then
                                      aClosed(f) = CStr(FindField(f.GetType, "msgbox_text").GetValue(f))
                                      f.Close()
                                  End If
                              Next
                          End Sub)
            For Each aBox As KeyValuePair(Of Form, String) In aClosed
                If WaitFor(Function() UI(Function() Not aBox.Key.Modal)) Then
                    SyncLock Messages
                        Messages.Add(aBox.Value)
                    End SyncLock
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
End Module
