''' <summary>
''' Saves two shelves under profiles 1 and 3 and reloads each into a fresh aokoneko_settings,
''' checking that books, the auto bookmark and bTategaki stay with their own profile. It then
''' round-trips profile_settings' active profile index and a profile name through Save and Load.
''' </summary>
Public Class SettingsTests

    <Fact>
    Sub SaveAndLoadKeepEachProfileApart()
        NewHome()
        Dim s As aokoneko_settings = NewSettings()
        s.AddBookitem("one", "one.txt", 12, CDate("2006/10/10"))
        s.Screen.bTategaki = True
        s.Save(1)
        Dim t As aokoneko_settings = NewSettings()
        t.AddBookitem("three", "three.txt", 0, CDate("1900/01/01"))
        t.Save(3)

        Dim r1 As New aokoneko_settings
        r1.Load(1)
        Assert.Equal("one", r1(0))
        Assert.Equal(12L, r1.bookitem_bookmarkauto(0))
        Assert.True(r1.Screen.bTategaki)
        Assert.Equal(3L, r1.bookitem_bookmarklistcount(0))
        Dim r3 As New aokoneko_settings
        r3.Load(3)
        Assert.Equal("three", r3(0))
        Assert.False(r3.Screen.bTategaki)

        Dim p As profile_settings = NewProfile()
        p.prof.nActiveProfile = 3
        p.prof.profileName(3) = "小説"
        p.Save()
        Dim q As profile_settings = NewProfile()
        q.Load()
        Assert.Equal(3, q.prof.nActiveProfile)
        Assert.Equal("小説", q.prof.profileName(3))
    End Sub

End Class
