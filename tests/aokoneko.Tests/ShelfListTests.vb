''' <summary>
''' Checks the owner-drawn shelf list's row text, drag reordering, tap to open, key navigation, and
''' the size and compact labels. Shelf adds books whose files are never written. Mouse feeds a
''' left-button event at x 20 and a given y into the list's private mouse handlers. Tests place
''' their y values in multiples of the private _rowHeight, which they read by reflection.
''' </summary>
Public Class ShelfListTests

    Private Shared Function Shelf(ByVal ParamArray names As String()) As aokoneko_settings
        NewHome()
        Dim s As aokoneko_settings = NewSettings()
        For Each n As String In names
            s.AddBookitem(n, Path.Combine(Home, n & ".txt"), 0, CDate("1900/01/01"))
        Next
        Return s
    End Function

    Private Shared Sub Mouse(ByVal list As OwnerDrawnListBox, ByVal what As String, ByVal y As Integer)
        CallPrivate(list, "OnMouse" & what, New MouseEventArgs(MouseButtons.Left, 1, 20, y, 0))
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Sub RowsShowNameLastReadAndPath(ByVal bFullPath As Boolean)
        Dim s As aokoneko_settings = Shelf("a", "b")
        s.bookitem_lastread(1) = CDate("2006/10/10")
        s.Screen.bListFullpath = bFullPath
        Dim cat As frmCatalog = OpenCatalog(s)
        Dim list As OwnerDrawnListBox = ShelfList(cat)
        Assert.Equal("a", list.Items(0).strBookName)
        Assert.Equal("最後に読んだ日：未読", list.Items(0).strLastRead)
        Assert.Equal("最後に読んだ日：2006/10/10", list.Items(1).strLastRead)
        ' PathText gives the full path when bListFullpath is on and only the file name otherwise.
        Assert.Equal(If(bFullPath, Path.Combine(Home, "b.txt"), "b.txt"), list.PathText(list.Items(1)))
        cat.Close()
    End Sub

    <Fact>
    Sub DragFromFirstRowToAfterThirdReordersTheBooks()
        Dim s As aokoneko_settings = Shelf("A", "B", "C", "D")
        Dim cat As frmCatalog = OpenCatalog(s)
        Dim list As OwnerDrawnListBox = ShelfList(cat)
        Dim h As Integer = CInt(GetField(list, "_rowHeight"))
        list.SelectedIndex = 0
        ' Press mid-row 0, then drag to y = 3h, the top edge of row 3 and so just after the third
        ' row; A is taken out and reinserted at index 2, giving B C A D, and the selection follows
        ' it.
        Mouse(list, "Down", h \ 2)
        Mouse(list, "Move", h * 2)
        Mouse(list, "Move", h * 3)
        Mouse(list, "Up", h * 3)
        Assert.Equal("B C A D", String.Join(" ", s.Booklists.Select(Function(b) b.strBookName)))
        Assert.Equal(2, list.SelectedIndex)
        cat.Close()
    End Sub

    <Fact>
    Sub TapOnTheSelectedRowOpensTheBookWhenTapAndViewIsOn()
        Dim s As aokoneko_settings = Shelf("A", "B")
        s.Misc.bTapAndView = True
        Dim cat As frmCatalog = OpenCatalog(s)
        Dim list As OwnerDrawnListBox = ShelfList(cat)
        Dim h As Integer = CInt(GetField(list, "_rowHeight"))
        Dim messages As List(Of String) = AnswerMessage(DialogResult.OK)
        ' The first tap only selects; the second, on the selected row, opens it.
        Mouse(list, "Down", h + 2)
        Mouse(list, "Up", h + 2)
        Assert.Equal(1, list.SelectedIndex)
        Assert.Empty(messages)
        Mouse(list, "Down", h + 2)
        Mouse(list, "Up", h + 2)
        ' B's file was never written, so opening it reports the missing B.txt.
        Assert.Contains("B.txt", messages.Single)
        Assert.Contains("存在しません", messages.Single)
        cat.Close()
    End Sub

    <Fact>
    Sub KeysMoveTheSelection()
        Dim s As aokoneko_settings = Shelf("A", "B", "C")
        Dim cat As frmCatalog = OpenCatalog(s)
        Dim list As OwnerDrawnListBox = ShelfList(cat)
        list.SelectedIndex = 0
        CallPrivate(list, "OnKeyDown", New KeyEventArgs(Keys.Down))
        Assert.Equal(1, list.SelectedIndex)
        ' Down after End and Up after Home do not move past the ends, so the selection stays at 2
        ' and 0.
        CallPrivate(list, "OnKeyDown", New KeyEventArgs(Keys.End))
        CallPrivate(list, "OnKeyDown", New KeyEventArgs(Keys.Down))
        Assert.Equal(2, list.SelectedIndex)
        CallPrivate(list, "OnKeyDown", New KeyEventArgs(Keys.Home))
        CallPrivate(list, "OnKeyDown", New KeyEventArgs(Keys.Up))
        Assert.Equal(0, list.SelectedIndex)
        cat.Close()
    End Sub

    <Fact>
    Sub SizeIsShownOnceOnBookAndScriptRows()
        Dim s As aokoneko_settings = Shelf()
        ' The same 1024 characters give 2KB for "あ" and 1KB for "a", so the figure follows the
        ' file's bytes, not its character count; it appears once per row, after the last-read
        ' text.
        s.AddBookitem("a", WriteBook("a.txt", New String("あ"c, 1024)), 0, CDate("1900/01/01"))
        s.AddBookitem("s", WriteBook("s.koneko", New String("a"c, 1024)), 0, CDate("1900/01/01"))
        s.Screen.bListShowFileSize = True
        Dim cat As frmCatalog = OpenCatalog(s)
        Assert.Equal(New String() {"最後に読んだ日：未読 / 2KB", "koneko script 最後に読んだ日：未読 / 1KB"}, ShelfList(cat).Items.Select(Function(b) b.strScript & b.strLastRead).ToArray)
        cat.Close()
    End Sub

    <Fact>
    Sub CompactLabelsProgressAndSize()
        Dim s As aokoneko_settings = Shelf("a")
        s.bookitem_filename(0) = WriteBook("a.txt", New String("あ"c, 1024))
        ' 512 of the file's 2048 bytes shows as Mark:25%, and the compact date is written as
        ' yy/MM/dd.
        s.bookitem_bookmarkauto(0) = 512
        s.bookitem_lastread(0) = CDate("2006/10/10")
        s.Screen.bListCompact = True
        s.Screen.bListShowAutoPos = True
        s.Screen.bListShowFileSize = True
        Dim cat As frmCatalog = OpenCatalog(s)
        Assert.Equal("Last:06/10/10 / Mark:25% / 2KB", ShelfList(cat).Items(0).strLastRead)
        cat.Close()
    End Sub

End Class
