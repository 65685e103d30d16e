''' <summary>
''' Checks which items of the bookshelf's open submenu are enabled, and what happens when a book is
''' opened through them. Each test builds fresh settings in a new home folder, adds book entries,
''' opens the catalog form on them and clicks its menu items. A reader form is closed from inside
''' the callback run when it is shown, and the assertions after each click rely on that callback
''' having run. Message boxes are answered before the click that raises them, and their texts are
''' collected for the checks at the end.
''' </summary>
Public Class OpenBookTests

    <Fact>
    Sub OpenItemsAreEnabledByTheSelectionAndTheBookmarks()
        NewHome()
        Dim s As aokoneko_settings = NewSettings()
        s.AddBookitem("neko", WriteBook("neko.txt", ReaderTests.SampleBook()), 0, CDate("1900/01/01"))
        s.AddBookitem("run", WriteBook("run.koneko", "# nothing" & vbCrLf), 0, CDate("1900/01/01"))
        s.bookitem_bookmarklist(0, 1) = 300
        Dim cat As frmCatalog = OpenCatalog(s)
        Dim list As OwnerDrawnListBox = ShelfList(cat)
        ' Calls the submenu's private OnPopup handler, which sets the enabled states, then packs
        ' six items into a flag string in the order start, resume, execute script, bookmark 1,
        ' bookmark 2, bookmark 3; for example "110010" means start, resume and bookmark 2.
        Dim popup As Func(Of String) = Function()
                                           CallPrivate(cat.mnuSk_open, "OnPopup", EventArgs.Empty)
                                           Return String.Join("", {cat.mnuSk_open_start, cat.mnuSk_open_resume, cat.mnuSk_open_execscript, cat.mnuSk_open_bookmark1, cat.mnuSk_open_bookmark2, cat.mnuSk_open_bookmark3}.Select(Function(m) If(m.Enabled, "1", "0")))
                                       End Function
        ' With nothing selected, every open item is off.
        list.SelectedIndex = -1
        Assert.Equal("000000", popup())
        ' The text book has only bookmark slot index 1 set (position 300), so only bookmark 2 of
        ' the three bookmark items turns on, and execute script stays off.
        list.SelectedIndex = 0
        Assert.Equal("110010", popup())
        ' The .koneko entry enables start and execute script, but not resume or any bookmark.
        list.SelectedIndex = 1
        Assert.Equal("101000", popup())

        ' Bookmark 2 opens at its position.
        list.SelectedIndex = 0
        ' Stays -1 if no reader is shown, so the check below fails rather than passing by accident
        ' on 0.
        Dim start As Long = -1
        WhenShown("frmView", Sub(f)
                                 ' The reader's first page must start at the byte position held in
                                 ' the bookmark.
                                 start = CLng(GetField(f, "posPageStartBlock"))
                                 CType(f, frmView).mnuCx_close.PerformClick()
                             End Sub)
        cat.mnuSk_open_bookmark2.PerformClick()
        Assert.Equal(300L, start)
        ' Closing without saving keeps the book unread.
        Assert.Equal("1900/01/01", s.bookitem_lastread(0).ToString("yyyy/MM/dd"))
        cat.Close()
    End Sub

    <Fact>
    Sub BookOfPlainLettersOpensFromABookmark()
        NewHome()
        Dim s As aokoneko_settings = NewSettings()
        s.AddBookitem("plain", WriteBook("plain.txt", "Plain letters only." & vbCrLf), 0, CDate("1900/01/01"))
        ' Slot index 0 is set so that bookmark 1 is enabled; position 5 lies inside the book's
        ' single short line.
        s.bookitem_bookmarklist(0, 0) = 5
        Dim cat As frmCatalog = OpenCatalog(s)
        ShelfList(cat).SelectedIndex = 0
        ' Set only from the shown callback, so it stays False if opening from the bookmark is
        ' refused.
        Dim opened As Boolean = False
        WhenShown("frmView", Sub(f)
                                 opened = True
                                 CType(f, frmView).mnuCx_close.PerformClick()
                             End Sub)
        cat.mnuSk_open_bookmark1.PerformClick()
        Assert.True(opened)
        cat.Close()
    End Sub

    <Fact>
    Sub MissingAndNonShiftJisBooksAreRefused()
        NewHome()
        Dim s As aokoneko_settings = NewSettings()
        ' Nothing is written at this path, so the entry points at a missing file.
        s.AddBookitem("gone", Path.Combine(Home, "gone.txt"), 0, CDate("1900/01/01"))
        Dim utf8 As String = Path.Combine(Home, "utf8.txt")
        ' Written as UTF-8, which the reader must reject because it expects Shift-JIS.
        File.WriteAllText(utf8, "これはUTF-8で書かれた本です。ルビも傍点もありません。", System.Text.Encoding.UTF8)
        s.AddBookitem("utf8", utf8, 0, CDate("1900/01/01"))
        Dim cat As frmCatalog = OpenCatalog(s)
        Dim messages As New List(Of String)
        ShelfList(cat).SelectedIndex = 0
        ' Each answer is queued just before the click that raises its box, so messages fill in
        ' order: missing file, UTF-8 book opened from the start, then the same book resumed.
        AnswerMessage(DialogResult.OK, messages)
        cat.mnuSk_open_start.PerformClick()
        ShelfList(cat).SelectedIndex = 1
        AnswerMessage(DialogResult.OK, messages)
        cat.mnuSk_open_start.PerformClick()
        AnswerMessage(DialogResult.OK, messages)
        ' Resume goes through the same encoding check as opening from the start.
        cat.mnuSk_open_resume.PerformClick()
        Assert.Contains("存在しません", messages(0))
        Assert.Contains("SHIFT-JIS形式ではありません", messages(1))
        Assert.Contains("SHIFT-JIS形式ではありません", messages(2))
        cat.Close()
    End Sub

End Class
