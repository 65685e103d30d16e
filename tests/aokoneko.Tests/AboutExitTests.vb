''' <summary>
''' Opens the shelf with one book, reads the About title as the dialog is answered, then exits by
''' menu and reloads the settings to check the book was saved.
''' </summary>
Public Class AboutExitTests

    <Fact>
    Sub AboutShowsTheVersionAndExitSaves()
        NewHome()
        Dim s As aokoneko_settings = NewSettings()
        s.AddBookitem("one", "one.txt", 0, CDate("1900/01/01"))
        Dim cat As frmCatalog = OpenCatalog(s)
        Dim title As String = Nothing
        ' Registered before the click, since the timer must answer the dialog while the click's
        ' call is still running.
        WhenShown("frmAbout", Sub(f)
                                  title = CType(f, frmAbout).lblTitle.Text
                                  CType(f, frmAbout).mnu_ok.PerformClick()
                              End Sub)
        cat.mnuSk_ver.PerformClick()
        Assert.EndsWith("ver1.54", title)
        cat.mnuSk_menu_exit.PerformClick()
        Dim r As New aokoneko_settings
        r.Load(1)
        Assert.Equal("one", r(0))
    End Sub

End Class
