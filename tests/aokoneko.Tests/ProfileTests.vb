''' <summary>
''' Covers switching between numbered profiles from the bookshelf, and the profile detail dialog.
''' Each profile keeps its own settings file, written by Save(n) and read by Load(n). Switching
''' stores the active profile and loads the target into the same settings object, so both s and the
''' shelf list show the other profile's books. A per-profile flag makes the arrow keys skip that
''' profile. The last test shows a broken settings file falling back to defaults with a message.
''' </summary>
Public Class ProfileTests

    ''' <summary>
    ''' Saves profile 3 with one book and a list font size of 20, then returns unsaved settings
    ''' holding profile 1's one book; profile 1's file is only written once the catalog switches
    ''' away from it.
    ''' </summary>
    Private Shared Function TwoProfiles(ByVal prof As profile_settings) As aokoneko_settings
        NewHome()
        Dim s3 As aokoneko_settings = NewSettings()
        s3.AddBookitem("three", "three.txt", 0, CDate("1900/01/01"))
        s3.Screen.nListFontSize1 = 20
        s3.Save(3)
        Dim s As aokoneko_settings = NewSettings()
        s.AddBookitem("one", "one.txt", 0, CDate("1900/01/01"))
        Return s
    End Function

    <Fact>
    Sub MenuAndArrowKeysSwitchProfilesSkippingFlaggedOnes()
        Dim prof As profile_settings = NewProfile()
        Dim s As aokoneko_settings = TwoProfiles(prof)
        Dim cat As frmCatalog = OpenCatalog(s, prof)
        cat.mnuSk_profile3.PerformClick()
        Assert.Equal(3, prof.prof.nActiveProfile)
        Assert.Equal("three", s(0))
        Assert.Equal("three", ShelfList(cat).Items(0).strBookName)
        ' Profile 1's books were kept in its own file.
        Dim s1 As New aokoneko_settings
        s1.Load(1)
        Assert.Equal("one", s1(0))

        Dim seen As New List(Of Integer)
        ' Index 4 marks profile 4 to be passed over by the arrow keys.
        prof.prof.bCursorSkipProfile(4) = True
        ' Starting from profile 3, Right skips the flagged 4 and lands on 5; each Left then steps
        ' 3, 2, 1.
        For Each k As Keys In {Keys.Right, Keys.Left, Keys.Left, Keys.Left}
            CallPrivate(cat, "frmCatalog_KeyDown", cat, New KeyEventArgs(k))
            seen.Add(prof.prof.nActiveProfile)
        Next
        Assert.Equal(New Integer() {5, 3, 2, 1}, seen.ToArray)
        ' Left from profile 1 wraps round to 8, and Right from 8 wraps back to 1, which reloads
        ' profile 1's book into s.
        CallPrivate(cat, "frmCatalog_KeyDown", cat, New KeyEventArgs(Keys.Left))
        Assert.Equal(8, prof.prof.nActiveProfile)
        CallPrivate(cat, "frmCatalog_KeyDown", cat, New KeyEventArgs(Keys.Right))
        Assert.Equal(1, prof.prof.nActiveProfile)
        Assert.Equal("one", s(0))
        cat.Close()
    End Sub

    ''' <summary>
    ''' Queues act to run on the profile dialog once it is shown, then opens the dialog from the
    ''' shelf menu.
    ''' </summary>
    Private Shared Sub Detail(ByVal cat As frmCatalog, ByVal act As Action(Of frmProf))
        WhenShown("frmProf", Sub(f) act(CType(f, frmProf)))
        cat.mnuSk_profile_detail.PerformClick()
    End Sub

    <Fact>
    Sub DetailRenamesSetsSkipCopiesAndResets()
        Dim prof As profile_settings = NewProfile()
        Dim s As aokoneko_settings = TwoProfiles(prof)
        Dim cat As frmCatalog = OpenCatalog(s, prof)
        Detail(cat, Sub(f)
                        f.txtProfName.Text = "小説"
                        f.chkProfAccess.Checked = False
                        ' Index 2 selects profile 3 as the copy source, and its item text starts
                        ' with "03:".
                        f.cboProfCopy.SelectedIndex = 2
                        Assert.StartsWith("03:", CStr(f.cboProfCopy.SelectedItem))
                        f.mnuSave.PerformClick()
                    End Sub)
        Assert.Equal("小説", prof.prof.profileName(1))
        Assert.True(prof.prof.bCursorSkipProfile(1))
        ' Profile 3's settings, this profile's books.
        Assert.Equal(20, s.Screen.nListFontSize1)
        Assert.Equal("one", s(0))
        ' The window title is a fixed prefix joined to the new profile name.
        Assert.Equal("青空子猫-小説", cat.Text)

        ' Reset clears the name, the skip flag and the copied settings, but keeps the shelf's
        ' books.
        Detail(cat, Sub(f) f.mnuReset.PerformClick())
        Assert.Equal("", prof.prof.profileName(1))
        Assert.False(prof.prof.bCursorSkipProfile(1))
        Assert.NotEqual(20, s.Screen.nListFontSize1)
        Assert.Equal("one", s(0))
        cat.Close()
    End Sub

    <Fact>
    Sub BrokenSettingsFileStartsWithDefaults()
        NewHome()
        Dim s As aokoneko_settings = NewSettings()
        s.AddBookitem("one", "one.txt", 0, CDate("1900/01/01"))
        s.Save(1)
        ' The file is looked up in the aozorakoneko folder under the Documents folder, where
        ' Save(1) wrote it; Single throws if there is not exactly one.
        Dim file As String = Directory.GetFiles(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "aozorakoneko"), "aokbooks.xml").Single
        ' Truncated XML, so the file can no longer be parsed on Load.
        IO.File.WriteAllText(file, "<booksettings><broken")
        Dim messages As List(Of String) = AnswerMessage(DialogResult.OK)
        Dim r As New aokoneko_settings
        Dim f As New Form
        f.Show()
        r.Load(1)
        f.Close()
        Assert.Contains("壊れています", messages.Single)
        ' After the error report the settings hold no books, and the base font size is back at its
        ' default of 14.
        Assert.Equal(0L, r.GetBookitemCount)
        Assert.Equal(14, r.Screen.nBaseFontSize)
    End Sub

End Class
