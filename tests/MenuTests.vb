Public Class MenuTests

    <Fact>
    Public Sub FirstStartCreatesAndRemembersTheDefaultProfile()
        Menu()
        Dim aDataPath As String = UI(Function() g_DataPath)
        Assert.Equal("Letters And More", UI(Function() g_Title))
        Assert.Equal("Letters And More", UI(Function() g_Profile.m_Name))
        Assert.Equal(Home & "/Letters And More/", aDataPath.Replace("\", "/"))
        Assert.True(IO.File.Exists(Home & "/Letters And More/Letters And More.pro"))
        Assert.Equal("Letters And More", UI(Function() g_Profile.LoadLast()))
    End Sub

    <Fact>
    Public Sub TheStopButtonAndEscapeCloseTheMenu()
        Dim aMenu As MenuForm = Menu()
        Dim aCloses As Integer = 0
        ' The menu is shared by every test: the close it asks for is counted and held back.
        Dim aHandler As FormClosingEventHandler = Sub(s, e)
                                                      aCloses += 1
                                                      e.Cancel = True
                                                  End Sub
        UI(Sub() AddHandler aMenu.FormClosing, aHandler)
        Try
            Click(aMenu, CType(GetField(aMenu, "m_StopBtn"), SpriteClass).m_Rect)
            Assert.Equal(1, aCloses)
            Key(aMenu, Keys.Escape)
            Assert.Equal(2, aCloses)
        Finally
            UI(Sub() RemoveHandler aMenu.FormClosing, aHandler)
        End Try
    End Sub

End Class
