''' <summary>
''' Drives the reader's context menu, mouse wheel, keys, taps, scratch bar and helper dialogs on the
''' sample book, reading the reader's private fields before and after each step. Each test opens the
''' first book through ReaderTests.WithReader, which runs the callback while the reader is shown and
''' then saves and closes it. Settings changed by the menus can therefore be checked on s after
''' WithReader returns. A page's position is its byte offset in posPageStartBlock; the find tests
''' work out the expected offset by counting code page 932 (Shift-JIS) bytes of the sample text.
''' </summary>
Public Class ReaderMenuTests

    ''' <summary>
    ''' A fresh home folder with one text book built from ReaderTests.SampleBook.
    ''' </summary>
    Private Shared Function Settings() As aokoneko_settings
        NewHome()
        Dim s As aokoneko_settings = NewSettings()
        s.AddBookitem("neko", WriteBook("neko.txt", ReaderTests.SampleBook()), 0, CDate("1900/01/01"))
        Return s
    End Function

    ''' <summary>
    ''' Byte offset of the first block on the page now shown.
    ''' </summary>
    Private Shared Function StartPos(ByVal v As frmView) As Long
        Return CLng(GetField(v, "posPageStartBlock"))
    End Function

    <Fact>
    Sub FontSizeItemChangesTheSizeAndLaysThePageOut()
        Dim s As aokoneko_settings = Settings()
        Dim rows As New List(Of Integer)
        ReaderTests.WithReader(s, Sub(v)
                                      rows.Add(CInt(GetField(v, "nRowsPerPage")))
                                      ' The size submenu is looked up only after SetupContextMenu
                                      ' has run; First throws if no item reads exactly "28p".
                                      CallPrivate(v, "SetupContextMenu")
                                      v.mnuCx_font_basesize.MenuItems.Cast(Of MenuItem).First(Function(m) m.Text = "28p").PerformClick()
                                      rows.Add(CInt(GetField(v, "nRowsPerPage")))
                                  End Sub)
        Assert.Equal(28, s.Screen.nBaseFontSize)
        ' A larger base font must fit fewer rows on a page, which shows the page was laid out
        ' again.
        Assert.True(rows(1) < rows(0))
    End Sub

    <Fact>
    Sub AozoraItemTogglesTheStyle()
        Dim s As aokoneko_settings = Settings()
        Dim text As String = Nothing
        ReaderTests.WithReader(s, Sub(v)
                                      ' Aozora style starts on for the sample book, so a single
                                      ' click turns it off.
                                      v.mnuCx_disp_aozora.PerformClick()
                                      text = GetField(v, "strThisText").ToString
                                  End Sub)
        Assert.False(s.Screen.bAozoraStyle)
        ' With the style off, the ruby markup stays in the page text exactly as written in the
        ' file.
        Assert.Contains("｜猫《ねこ》", text)
    End Sub

    <Fact>
    Sub BookmarkTwoIsSetAndJumpedTo()
        Dim s As aokoneko_settings = Settings()
        Dim seen As New List(Of Long)
        ReaderTests.WithReader(s, Sub(v)
                                      CallPrivate(v, "SetupContextMenu")
                                      ' Jump 2 is off before any mark is set, and is recorded as 0
                                      ' (1 once on).
                                      seen.Add(If(v.mnuCx_page_jump2.Enabled, 1, 0))
                                      ' Going to the last page gives a nonzero position to mark.
                                      v.mnuCx_page_end.PerformClick()
                                      v.mnuCx_page_mark2.PerformClick()
                                      seen.Add(StartPos(v))
                                      v.mnuCx_page_start.PerformClick()
                                      CallPrivate(v, "SetupContextMenu")
                                      seen.Add(If(v.mnuCx_page_jump2.Enabled, 1, 0))
                                      v.mnuCx_page_jump2.PerformClick()
                                      seen.Add(StartPos(v))
                                  End Sub)
        ' Expected sequence is {0, p, 1, p}, where p is the marked end position: jumping from the
        ' first page must return to p exactly.
        Assert.Equal(New Long() {0, seen(1), 1, seen(1)}, seen.ToArray)
        ' Setting the mark also stores p in slot index 1 of the first book's bookmark list.
        Assert.Equal(seen(1), s.bookitem_bookmarklist(0, 1))
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Sub WheelTurnsPages(ByVal bNoKeyRepeat As Boolean)
        Dim s As aokoneko_settings = Settings()
        ' Uses the same numbers that ReaderTests passes to DoAction for next page (3) and previous
        ' page (4).
        s.Misc.nScrollNext = 3
        s.Misc.nScrollPrev = 4
        s.Misc.bNoKeyRepeat = bNoKeyRepeat
        Dim seen As New List(Of Long)
        ReaderTests.WithReader(s, Sub(v)
                                      ' Each wheel event records the start twice: straight away,
                                      ' and again after 200 ms, once any timer-driven turn has had
                                      ' time to fire.
                                      Dim wheel As Action(Of Integer) = Sub(d)
                                                                            CallPrivate(v, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 0, 0, d))
                                                                             seen.Add(StartPos(v))
                                                                             Wait(200)
                                                                             seen.Add(StartPos(v))
                                                                         End Sub
                                      ' A delta of -120 turns forward, and 120 then brings the
                                      ' page back to the start.
                                      wheel(-120)
                                      wheel(120)
                                  End Sub)
        Assert.True(seen(1) > 0)
        Assert.Equal(0L, seen(3))
        ' Without key repeat the page turns only when the timer fires.
        Assert.Equal(If(bNoKeyRepeat, 0L, seen(1)), seen(0))
    End Sub

    <Fact>
    Sub FindJumpsToTheHitsLine()
        Dim s As aokoneko_settings = Settings()
        Dim pos As Long
        ReaderTests.WithReader(s, Sub(v)
                                      ' Inside the reader's shown callback, the find dialog
                                      ' searches, selects the first hit and jumps to it.
                                      WhenShown("frmFind", Sub(f)
                                                               Dim ff As frmFind = CType(f, frmFind)
                                                               ff.txtFind.Text = "45行目"
                                                               ff.btnFind.PerformClick()
                                                               ff.lbFind.SelectedIndex = 0
                                                               ff.mnuFind_jump.PerformClick()
                                                           End Sub)
                                      v.mnuCx_find.PerformClick()
                                      pos = StartPos(v)
                                  End Sub)
        Dim book As String = ReaderTests.SampleBook()
        Assert.Equal(System.Text.Encoding.GetEncoding(932).GetByteCount(book.Substring(0, book.IndexOf("45行目"))), pos)
    End Sub

    <Fact>
    Sub FindSearchesTheLastLine()
        Dim s As aokoneko_settings = Settings()
        Using ff As New frmFind
            ff.SetSettingsObject(s)
            ff.txtFind.Text = "60行目"
            CallPrivate(ff, "FindString")
            Assert.Equal(1, ff.lbFind.Items.Count)
        End Using
    End Sub

    <Fact>
    Sub NextFontVisitsEveryInstalledFamily()
        Dim s As aokoneko_settings = Settings()
        Dim families As List(Of String)
        Using fc As New System.Drawing.Text.InstalledFontCollection
            ' Names are de-duplicated and sorted, so the visited fonts can be compared as the same
            ' set.
            families = fc.Families.Select(Function(ff) ff.Name).Distinct.OrderBy(Function(n) n).ToList
        End Using
        Dim seen As New List(Of String)
        ReaderTests.WithReader(s, Sub(v)
                                      For i As Integer = 1 To families.Count
                                          ' Action 5 moves the base font to another family;
                                          ' calling it once per family must visit each family
                                          ' exactly once, in whatever order.
                                          CallPrivate(v, "DoAction", 5, 0, 0)
                                          seen.Add(s.Screen.strBaseFont)
                                      Next
                                  End Sub)
        Assert.Equal(families, seen.OrderBy(Function(n) n).ToList)
    End Sub

    <Fact>
    Sub TextViewGetsThePageTextAndItsImages()
        NewHome()
        Dim s As aokoneko_settings = NewSettings()
        ' A one-line book whose image tag names fig1.png; a 40 by 30 PNG with that name is then
        ' written to the home folder.
        s.AddBookitem("e", WriteBook("e.txt", "絵の頁［＃挿絵（fig1.png）入る］" & vbCrLf), 0, CDate("1900/01/01"))
        Using b As New Bitmap(40, 30)
            b.Save(Path.Combine(Home, "fig1.png"), Imaging.ImageFormat.Png)
        End Using
        Dim text As String = Nothing
        Dim tabs As New List(Of String)
        Dim picopen As New List(Of Boolean)
        ReaderTests.WithReader(s, Sub(v)
                                      WhenShown("frmContents", Sub(f)
                                                                   Dim fc As frmContents = CType(f, frmContents)
                                                                   text = fc.txtText.Text
                                                                   ' Open-picture is off on the text tab and on after
                                                                   ' the tab-page item is clicked, giving {False,
                                                                   ' True}.
                                                                   picopen.Add(fc.mnuCt_menu_picopen.Enabled)
                                                                   fc.mnuCt_tabpage.PerformClick()
                                                                   picopen.Add(fc.mnuCt_menu_picopen.Enabled)
                                                                   ' The tab control is a private field; its last tab
                                                                   ' must be titled with the image's file name.
                                                                   For Each tp As TabPage In CType(GetField(fc, "_tabctl"), TabControl).TabPages
                                                                       tabs.Add(tp.Text)
                                                                   Next
                                                                   fc.mnuCt_menu_close.PerformClick()
                                                               End Sub)
                                      v.mnuCx_text.PerformClick()
                                  End Sub)
        Assert.Contains("絵の頁", text)
        Assert.Equal("fig1.png", tabs.Last)
        Assert.Equal(New Boolean() {False, True}, picopen.ToArray)
    End Sub

    <Fact>
    Sub SmartPhoneMenuFontSizeReachesTheScreen()
        Dim s As aokoneko_settings = Settings()
        ' In this mode action 0 brings up a separate menu form, and the font size chosen there
        ' must still reach the reader's layout.
        s.IsSmartPhoneMode = True
        Dim rows As New List(Of Integer)
        ReaderTests.WithReader(s, Sub(v)
                                      rows.Add(CInt(GetField(v, "nRowsPerPage")))
                                      WhenShown("frmMenu", Sub(f)
                                                               Wait(200)
                                                               ' The menu form holds its own font size item in a
                                                               ' private field.
                                                               Dim m As MenuItem = CType(GetField(f, "_mnuCx_font_basesize"), MenuItem)
                                                               m.MenuItems.Cast(Of MenuItem).First(Function(x) x.Text = "28p").PerformClick()
                                                           End Sub)
                                      CallPrivate(v, "DoAction", 0, 0, 0)
                                      rows.Add(CInt(GetField(v, "nRowsPerPage")))
                                  End Sub)
        Assert.Equal(28, s.Screen.nBaseFontSize)
        Assert.True(rows(1) < rows(0))
    End Sub

    <Fact>
    Sub KeysAndTapZonesTurnPages()
        Dim s As aokoneko_settings = Settings()
        ' The tap zones get the same numbers ReaderTests passes to DoAction for next page (3) and
        ' previous page (4).
        s.Misc.nTapRight = 3
        s.Misc.nTapLeft = 4
        Dim seen As New List(Of Long)
        ReaderTests.WithReader(s, Sub(v)
                                      ' PageDown turns forward; then Right goes back to 0, and
                                      ' PageUp at the first page stays at 0.
                                      CallPrivate(v, "frmView_KeyDown", v, New KeyEventArgs(Keys.PageDown))
                                      seen.Add(StartPos(v))
                                      CallPrivate(v, "frmView_KeyDown", v, New KeyEventArgs(Keys.Right))
                                      seen.Add(StartPos(v))
                                      CallPrivate(v, "frmView_KeyDown", v, New KeyEventArgs(Keys.PageUp))
                                      seen.Add(StartPos(v))
                                      Dim tap As Action(Of Integer) = Sub(x)
                                                                          ' Left-button taps at y=20, 2 pixels in from each
                                                                          ' edge: the right edge turns forward to the PageDown
                                                                          ' position, and the left edge turns back to 0.
                                                                          CallPrivate(v, "frmView_MouseDown", v, New MouseEventArgs(MouseButtons.Left, 1, x, 20, 0))
                                                                          seen.Add(StartPos(v))
                                                                      End Sub
                                      tap(v.ClientSize.Width - 2)
                                      tap(2)
                                  End Sub)
        ' The right key is "previous page" by default.
        Assert.True(seen(0) > 0)
        Assert.Equal(0L, seen(1))
        Assert.Equal(0L, seen(2))
        Assert.Equal(seen(0), seen(3))
        Assert.Equal(0L, seen(4))
    End Sub

    <Fact>
    Sub ScratchPreviewsAndJumps()
        Dim s As aokoneko_settings = Settings()
        Dim preview As String = Nothing
        Dim pos As Long
        Dim map As Long() = Nothing
        ReaderTests.WithReader(s, Sub(v)
                                      ' The press, the drag and the release all stay on a row 2
                                      ' pixels above the bottom edge, moving from x=100 to
                                      ' mid-width.
                                      Dim h As Integer = v.ClientSize.Height - 2
                                      CallPrivate(v, "frmView_MouseDown", v, New MouseEventArgs(MouseButtons.Left, 1, 100, h, 0))
                                      CallPrivate(v, "frmView_MouseMove", v, New MouseEventArgs(MouseButtons.Left, 1, v.ClientSize.Width \ 2, h, 0))
                                      ' While dragging, the scratch text box shows a preview of
                                      ' the text at that point.
                                      preview = v.txtScratch.Text
                                      ' Queued before the release so that its confirmation box is
                                      ' answered Yes and the jump goes ahead.
                                      AnswerMessage(DialogResult.Yes)
                                      CallPrivate(v, "frmView_MouseUp", v, New MouseEventArgs(MouseButtons.Left, 1, v.ClientSize.Width \ 2, h, 0))
                                      pos = StartPos(v)
                                      map = CType(GetField(v, "nScratchAddr"), Long())
                                  End Sub)
        Assert.Contains("行目", preview)
        ' The jump must land on one of the positions in the scratch address map.
        Assert.Contains(pos, map)
        Assert.True(pos > 0)
    End Sub

    <Fact>
    Sub MemoryInformationIsShown()
        Dim s As aokoneko_settings = Settings()
        Dim messages As List(Of String) = Nothing
        ReaderTests.WithReader(s, Sub(v)
                                      messages = AnswerMessage(DialogResult.OK)
                                      ' Action 21 shows a box of memory figures, which is answered
                                      ' OK and its text kept.
                                      CallPrivate(v, "DoAction", 21, 0, 0)
                                  End Sub)
        ' The line starting with "Total Physical: " (16 characters) must end in a positive number
        ' that CLng can parse.
        Dim total As String = messages.Single.Split(New String() {vbCrLf}, StringSplitOptions.None).First(Function(l) l.StartsWith("Total Physical: "))
        Assert.True(CLng(total.Substring(16)) > 0)
    End Sub

    ''' <summary>
    ''' Xvfb runs no window manager, so the maximized state is asked for but not seen back: the
    ''' item's check mark shows the request.
    ''' </summary>
    <Fact>
    Sub FullScreenAndBoldToggle()
        Dim s As aokoneko_settings = Settings()
        Dim bFull As Boolean
        ReaderTests.WithReader(s, Sub(v)
                                      v.mnuCx_fullscreen.PerformClick()
                                      bFull = v.mnuCx_fullscreen.Checked
                                      v.mnuCx_font_basebold.PerformClick()
                                  End Sub)
        Assert.True(bFull)
        ' Bold sets the base font style to 1, the value of FontStyle.Bold.
        Assert.Equal(1, s.Screen.nBaseFontStyle)
    End Sub

End Class
