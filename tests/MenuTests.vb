Public Class MenuTests

    <Fact>
    Public Sub FirstStartCreatesAndRemembersTheDefaultProfile()
        Menu()
        Dim aDataPath As String = UI(Function() g_DataPath)
        Assert.Equal("Letters And More", UI(Function() g_Title))
        Assert.Equal("Letters And More", UI(Function() g_Profile.m_Name))
        Assert.True(IO.File.Exists(IO.Path.Combine(Home, "Letters And More", "Letters And More.pro").Replace("\", "/")) OrElse
                    IO.File.Exists(aDataPath.Replace("\", "/") & "Letters And More.pro"))
        Assert.Equal("Letters And More", UI(Function() g_Profile.LoadLast()))
    End Sub

End Class
