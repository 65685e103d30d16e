''' <summary>
''' Runs the program's main entry with command-line arguments and inspects the shelf it opens. Start
''' queues a handler that captures frmCatalog and closes it as soon as it shows, so main returns. It
''' then disposes that form and reads the settings from its private aokset field. The tests cover
''' adding a book path and selecting it again on later starts, reporting an unknown switch and a
''' missing file before the shelf opens, and a /prof switch that loads another profile's saved
''' shelf.
''' </summary>
Public Class StartTests

    ''' <summary>
    ''' Sub main as the program starts it; the shelf is looked at when it shows, then closed.
    ''' </summary>
    Private Function Start(ByVal ParamArray args As String()) As aokoneko_settings
        Dim shelf As Form = Nothing
        WhenShown("frmCatalog", Sub(f)
                                    shelf = f
                                    f.Close()
                                End Sub)
        Global.aokoneko.aokoneko.main(args)
        ' The default instance is made anew by the next start.
        shelf.Dispose()
        Return CType(GetField(shelf, "aokset"), aokoneko_settings)
    End Function

    <Fact>
    Sub BookPathIsAddedThenSelected()
        NewHome()
        WriteBook("books/neko.txt", "吾輩は猫である。" & vbCrLf)
        WriteBook("books/inu.txt", "犬" & vbCrLf)
        ' A book path given on the command line becomes a book named after the file without its
        ' extension.
        Dim s As aokoneko_settings = Start("books/neko.txt")
        Assert.Equal(1L, s.GetBookitemCount)
        Assert.Equal("neko", s(0))
        s = Start("books/inu.txt")
        Assert.Equal(2L, s.GetBookitemCount)
        ' lastReadIndex 1 shows that the second book, just added, is the one selected.
        Assert.Equal(1, s.lastReadIndex)
        ' Already on the shelf: selected, not added again.
        s = Start("BOOKS/NEKO.TXT".ToLower)
        Assert.Equal(2L, s.GetBookitemCount)
        Assert.Equal(0, s.lastReadIndex)
    End Sub

    <Fact>
    Sub MissingBookAndUnknownSwitchAreReportedAndTheShelfOpens()
        NewHome()
        Dim messages As New List(Of String)
        ' The first box is recorded and answered here, and AnswerMessage is queued for the next
        ' one, so both messages land in order.
        WhenShown("MessageBoxForm", Sub(f)
                      messages.Add(MessageText(f))
                      f.DialogResult = DialogResult.OK
                      AnswerMessage(DialogResult.OK, messages)
                  End Sub)
        ' The unknown /nosuch comes first and the missing nothere.txt second; neither adds a book.
        Dim s As aokoneko_settings = Start("/nosuch", "nothere.txt")
        Assert.Equal(0L, s.GetBookitemCount)
        Assert.Contains("解析できないスイッチです", messages(0))
        Assert.Contains("存在しません", messages(1))
    End Sub

    <Fact>
    Sub ProfileSwitchLoadsThatProfilesShelf()
        NewHome()
        WriteBook("b3.txt", "三" & vbCrLf)
        Dim s3 As aokoneko_settings = NewSettings()
        s3.AddBookitem("b3", "b3.txt", 0, CDate("1900/01/01"))
        s3.Save(3)
        ' /prof3 makes the start load the shelf saved for profile 3.
        Dim s As aokoneko_settings = Start("/prof3")
        Assert.Equal(1L, s.GetBookitemCount)
        Assert.Equal("b3", s(0))
        ' Profile 1 never got the book.
        Dim s1 As New aokoneko_settings
        s1.Load(1)
        Assert.Equal(0L, s1.GetBookitemCount)
    End Sub

End Class
