''' <summary>
''' Opens the settings form through the menu's options button, as a user would. It then checks that
''' the form shows the current profile's name, and that a click on box 5, and then one on its label,
''' each flip the profile's first random-words value. The clicks are posted, and the test polls the
''' profile through WaitFor. The form is closed in Finally so that the shared menu is back for the
''' next test.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub AClickOnABoxOrItsLabelTogglesTheProfileValue()
        Dim aMenu As MenuForm = Menu()
        ' Posted because this click opens the settings form and does not return while it is open.
        ' The test then polls for a visible SettingsForm.
        Post(Sub() Click(aMenu, CType(GetField(aMenu, "m_OptionsBtn"), SpriteClass).m_Rect))
        Assert.True(WaitFor(Function() UI(Function() Application.OpenForms.OfType(Of SettingsForm)().Any(Function(f) f.Visible))), "settings did not open")
        Dim aForm As SettingsForm = OpenForm(Of SettingsForm)()
        Try
            Assert.Equal(UI(Function() g_Profile.m_Name), CType(GetField(aForm, "m_ProfileName"), SpriteClass).m_Text)

            ' Box 5 is "Words in random order". Posted, so a click that opens a list by mistake
            ' fails the test instead of holding it.
            Dim aBox As SpriteClass = CType(GetField(aForm, "m_CheckColl"), Collection)(5)
            Dim aBefore As Integer = UI(Function() g_Profile.m_RandomWords(0))
            Post(Sub() Click(aForm, aBox.m_Rect))
            ' 1 - aBefore flips a 0/1 value: 0 becomes 1 and 1 becomes 0.
            Assert.True(WaitFor(Function() UI(Function() g_Profile.m_RandomWords(0)) = 1 - aBefore), "the box did not toggle")
            Post(Sub() Click(aForm, aBox.m_TextRect))
            ' The label click must bring back aBefore, so the two clicks leave the profile as it
            ' was found.
            Assert.True(WaitFor(Function() UI(Function() g_Profile.m_RandomWords(0)) = aBefore), "the label did not toggle")
        Finally
            CloseGame(aForm)
        End Try
    End Sub

End Class
