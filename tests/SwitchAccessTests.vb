Public Class SwitchAccessTests

    <Fact>
    Public Sub TwoContactsEnterOnTheStopButtonClosesTheMenu()
        Dim aMenu As MenuForm = Menu()
        Dim aContacts As Contacts = CType(GetField(aMenu, "m_Contacts"), Contacts)
        Dim aClosing As Boolean = False
        ' The menu is shared by every test: the close it asks for is taken note of and held back.
        Dim aHandler As FormClosingEventHandler = Sub(s, e)
                                                      aClosing = True
                                                      e.Cancel = True
                                                  End Sub
        UI(Sub()
               AddHandler aMenu.FormClosing, aHandler
               g_Profile.m_TwoContacts = 1
               CallMethod(aMenu, "AddContacts")
               ' The real click goes to the window under the pointer: the menu, kept above any other.
               aMenu.TopMost = True
           End Sub)
        Try
            ' Space steps over the twelve tiles, then onto the stop button; Enter clicks there.
            For i As Integer = 1 To 13
                Key(aMenu, Keys.Space)
            Next
            Dim aStop As SpriteClass = CType(GetField(aMenu, "m_StopBtn"), SpriteClass)
            Assert.True(UI(Function() aStop.IsUnder(Cursor.Position.X, Cursor.Position.Y, False)), "the pointer is not on the stop button")
            Key(aMenu, Keys.Enter)
            Assert.True(WaitFor(Function() aClosing), "the menu did not close")
        Finally
            UI(Sub()
                   RemoveHandler aMenu.FormClosing, aHandler
                   aMenu.TopMost = False
                   g_Profile.m_TwoContacts = 0
                   CallMethod(aMenu, "AddContacts")
               End Sub)
        End Try
    End Sub

End Class
