''' <summary>
''' Drives the settings form through the shelf window's settings menu and checks which edits reach
''' the aokoneko_settings object. Edit builds a one-book shelf and chooses frmSettingNoTab or
''' frmSetting from the smartphone-mode flag. It queues a handler that sets four controls and
''' presses OK or Cancel, and only then clicks the menu that opens the form. A separate test shows
''' frmSetting directly and checks that a letter in a colour field is refused with a message naming
''' the text colour, and that the form stays open and the settings are unchanged.
''' </summary>
Public Class SettingFormTests

    Private Shared Function Edit(ByVal bNoTab As Boolean, ByVal bOk As Boolean) As aokoneko_settings
        NewHome()
        Dim s As aokoneko_settings = NewSettings()
        s.AddBookitem("a", Path.Combine(Home, "a.txt"), 0, CDate("1900/01/01"))
        s.IsSmartPhoneMode = bNoTab
        Dim cat As frmCatalog = OpenCatalog(s)
        ' The handler below casts to frmSetting for both names, so frmSettingNoTab must be
        ' frmSetting or derive from it.
        Dim formType As String = If(bNoTab, "frmSettingNoTab", "frmSetting")
        WhenShown(formType, Sub(f)
                                CType(f.Controls.Find("nTapCenter", True)(0), ComboBox).SelectedIndex = 3
                                CType(f.Controls.Find("bListFullpath", True)(0), CheckBox).Checked = False
                                ' A colour field holds the ARGB integer as decimal text; OK parses
                                ' it back, which is why nBackColor is later compared with
                                ' Color.Beige.ToArgb.
                                f.Controls.Find("nBackColor", True)(0).Text = Color.Beige.ToArgb.ToString
                                CType(f.Controls.Find("nLogFontQuality", True)(0), ComboBox).SelectedItem = "AntiAliased"
                                Dim st As frmSetting = CType(f, frmSetting)
                                If bOk Then st.mnuOk.PerformClick() Else st.mnuCancel.PerformClick()
                            End Sub)
        cat.mnuSk_setting.PerformClick()
        ' This check holds for both OK and Cancel, because the list must follow whatever
        ' bListFullpath ends up holding.
        Assert.Equal(s.Screen.bListFullpath, ShelfList(cat).IsShowFullPath)
        cat.Close()
        Return s
    End Function

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Sub OkWritesTheFieldsBackAndTheShelfRedraws(ByVal bNoTab As Boolean)
        Dim s As aokoneko_settings = Edit(bNoTab, True)
        Assert.Equal(3, s.Misc.nTapCenter)
        Assert.False(s.Screen.bListFullpath)
        Assert.Equal(Color.Beige.ToArgb, s.Screen.nBackColor)
        Assert.Equal(Microsoft.WindowsCE.Forms.LogFontQuality.AntiAliased, s.Screen.nLogFontQuality)
    End Sub

    <Fact>
    Sub OkWithALetterInAColourFieldKeepsTheFormAndTheSettings()
        NewHome()
        Dim s As aokoneko_settings = NewSettings()
        Using f As New frmSetting
            f.SetSettingsObject(s)
            f.Show()
            CType(f.Controls.Find("nTapCenter", True)(0), ComboBox).SelectedIndex = 3
            f.Controls.Find("nTextColor", True)(0).Text = "abc"
            Dim messages As List(Of String) = AnswerMessage(DialogResult.OK)
            f.mnuOk.PerformClick()
            Assert.Contains("文字色", messages.Single)
            Assert.True(f.Visible)
        End Using
        Assert.Equal(0, s.Misc.nTapCenter)
        Assert.Equal(Color.Black.ToArgb, s.Screen.nTextColor)
    End Sub

    <Fact>
    Sub CancelChangesNothing()
        Dim s As aokoneko_settings = Edit(False, False)
        Assert.Equal(0, s.Misc.nTapCenter)
        Assert.True(s.Screen.bListFullpath)
        Assert.Equal(Color.White.ToArgb, s.Screen.nBackColor)
    End Sub

End Class
