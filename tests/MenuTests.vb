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

End Class
