Imports System.Reflection

Public Class ProfileTests

    Private Shared Function ProFile(ByVal aName As String) As String
        Return UI(Function() g_DataPath & aName & ".pro")
    End Function

    <Fact>
    Public Sub SaveThenLoadGivesEveryValueBack()
        Dim aSaved As New Profile
        Dim aFile As String = IO.Path.GetTempFileName()
        Dim n As Integer = 0
        For Each f As FieldInfo In GetType(Profile).GetFields()
            n += 1
            If f.FieldType Is GetType(String) Then f.SetValue(aSaved, "Name " & n)
            If f.FieldType Is GetType(Integer) Then f.SetValue(aSaved, n)
            If f.FieldType.IsArray Then
                For i As Integer = 0 To NUM_GAMES
                    CType(f.GetValue(aSaved), Array).SetValue(If(f.FieldType Is GetType(String()), CObj("w" & n & "-" & i), CObj(n * 20 + i)), i)
                Next
            End If
        Next
        aSaved.Save(aFile)
        Dim aLoaded As New Profile
        aLoaded.Load(aFile)
        For Each f As FieldInfo In GetType(Profile).GetFields()
            Assert.Equal(f.GetValue(aSaved), f.GetValue(aLoaded))
        Next
        IO.File.Delete(aFile)
    End Sub

    <Fact>
    Public Sub SetDefaultKeepsTheNameWhenEmptyAndGivesPlayableGameSettings()
        Menu()
        Dim p As New Profile
        p.m_Name = "Anna"
        UI(Sub() p.SetDefault(""))
        Assert.Equal("Anna", p.m_Name)
        Assert.Equal("All words", p.m_WordList(4))
        Assert.Equal("a", p.m_StartLetter(4))
        Assert.Equal("z", p.m_EndLetter(4))
        ' The game settings are values that SettingsForm offers for each game.
        Assert.Contains(p.m_GameSettingA(1), {10, 20, 30, 40, 50, 60, 70, 80, 90, 100})
        Assert.Contains(p.m_GameSettingA(2), {2, 4, 6, 8})
        Assert.Contains(p.m_GameSettingA(3), {2, 4, 6})
        Assert.Contains(p.m_GameSettingA(6), {4, 8, 12, 16, 20})
        Assert.InRange(p.m_GameSettingC(6), 1, 6)
        Assert.Contains(p.m_GameSettingA(7), {2, 4, 6})
        Assert.Contains(p.m_GameSettingA(8), {2, 4, 6})
        Assert.InRange(p.m_GameSettingA(9), 10, 120)
        Assert.Contains(p.m_GameSettingA(10), {10, 20, 30, 40, 50, 60, 70, 80, 90, 100})
        Assert.InRange(p.m_GameSettingA(11), 3, 6)
        Assert.InRange(p.m_GameSettingC(11), 1, 5)
        Assert.InRange(p.m_ContactTime, 1, 10)
        UI(Sub() p.SetDefault("Bert"))
        Assert.Equal("Bert", p.m_Name)
    End Sub

    <Fact>
    Public Sub LoadLastWithoutAFileOrItsProfileGivesEmpty()
        Menu()
        Dim anEmpty As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N")) & "/"
        Dim aDataPath As String = UI(Function() g_DataPath)
        Try
            UI(Sub() g_DataPath = anEmpty)
            Assert.Equal(String.Empty, UI(Function() g_Profile.LoadLast()))
            ' lastprofile.txt names a profile whose file was deleted.
            IO.Directory.CreateDirectory(anEmpty)
            IO.File.WriteAllText(anEmpty & "lastprofile.txt", "Anna" & vbCrLf)
            Assert.Equal(String.Empty, UI(Function() g_Profile.LoadLast()))
        Finally
            UI(Sub() g_DataPath = aDataPath)
        End Try
    End Sub

    <Fact>
    Public Sub TheNextStartLoadsTheLastProfileWithAValueChangedInItsFile()
        Dim aMenu As MenuForm = Menu()
        Dim aFile As String = ProFile(UI(Function() g_Title))
        Dim aLines() As String = IO.File.ReadAllLines(aFile)
        Try
            Dim aChanged() As String = CType(aLines.Clone(), String())
            aChanged(6) = "9" 'm_ContactTime
            IO.File.WriteAllLines(aFile, aChanged)
            UI(Sub() CallMethod(aMenu, "LoadLastProfile"))
            Assert.Equal(9, UI(Function() g_Profile.m_ContactTime))
        Finally
            IO.File.WriteAllLines(aFile, aLines)
            UI(Sub() CallMethod(aMenu, "LoadLastProfile"))
        End Try
    End Sub

    <Fact>
    Public Sub TheProfileScreenListsDeletesAndLoadsProfiles()
        Dim aMenu As MenuForm = Menu()
        UI(Sub()
               For Each aName As String In {"Anna", "Bert"}
                   Dim p As New Profile
                   p.SetDefault(aName)
                   p.Save(g_DataPath & aName & ".pro")
               Next
           End Sub)
        Post(Sub() Click(aMenu, CType(GetField(aMenu, "m_ProfileBtn"), SpriteClass).m_Rect))
        Assert.True(WaitFor(Function() OpenForm(Of ProfileForm)() IsNot Nothing AndAlso UI(Function() OpenForm(Of ProfileForm).Visible)))
        Dim aForm As ProfileForm = OpenForm(Of ProfileForm)()
        Dim Names As Func(Of String()) = Function() UI(Function() aForm.ProfileList.Items.Cast(Of Object).Select(Function(o) o.ToString).ToArray())
        Assert.Equal({"Anna", "Bert", "Letters And More"}, Names().OrderBy(Function(s) s).ToArray())

        For Each aName As String In {"Anna", "Letters And More"}
            UI(Sub() aForm.ProfileList.Text = aName)
            UI(Sub() CallMethod(aForm.DelPic, "OnClick", EventArgs.Empty))
        Next
        Assert.Equal({"Bert", "Letters And More"}, Names().OrderBy(Function(s) s).ToArray())

        SyncLock Messages
            Messages.Clear()
        End SyncLock
        Post(Sub() CallMethod(aForm.AddPic, "OnClick", EventArgs.Empty))
        Assert.True(WaitFor(Function() Messages.Contains("DEMO - DEMO - DEMO")))
        ' The screen takes clicks again once the message box has returned.
        Assert.True(WaitFor(Function() UI(Function() Not CBool(GetField(aForm, "inEvent")))))

        UI(Sub() aForm.ProfileList.Text = "Bert")
        Post(Sub() CallMethod(aForm.OKPic, "OnClick", EventArgs.Empty))
        ' Closed, and out of its modal loop: the menu takes real clicks again.
        Assert.True(WaitFor(Function() OpenForm(Of ProfileForm)() Is Nothing AndAlso UI(Function() Not aForm.Modal)))
        Assert.Equal("Bert", UI(Function() g_Profile.m_Name))
        Assert.Equal("Bert", UI(Function() g_Profile.LoadLast()))

        UI(Sub()
               g_Profile.Load(g_DataPath & g_Title & ".pro")
               g_Profile.SaveLast()
           End Sub)
        IO.File.Delete(ProFile("Bert"))
    End Sub

    <Fact>
    Public Sub TheSettingsScreenResetsAndSavesTheDefaultsInDemo()
        Dim aMenu As MenuForm = Menu()
        Post(Sub() Click(aMenu, CType(GetField(aMenu, "m_OptionsBtn"), SpriteClass).m_Rect))
        Assert.True(WaitFor(Function() OpenForm(Of SettingsForm)() IsNot Nothing AndAlso UI(Function() OpenForm(Of SettingsForm).Visible)))
        Dim aForm As SettingsForm = OpenForm(Of SettingsForm)()

        UI(Sub() g_Profile.m_ContactTime = 9)
        Click(aForm, CType(GetField(aForm, "m_ResetBtn"), SpriteClass).m_Rect)
        Assert.Equal(4, UI(Function() g_Profile.m_ContactTime))

        UI(Sub() g_Profile.m_GameSettingA(7) = 6)
        Post(Sub() Click(aForm, CType(GetField(aForm, "m_StopBtn"), SpriteClass).m_Rect))
        Assert.True(WaitFor(Function() aForm.IsDisposed))
        Dim aSaved As New Profile
        aSaved.Load(ProFile(UI(Function() g_Title)))
        Assert.Equal(4, aSaved.m_GameSettingA(7))
        Assert.Equal(4, UI(Function() g_Profile.m_GameSettingA(7)))
    End Sub

End Class
