''' <summary>
''' Exercises the shelf window's editing menus against a temporary home folder: adding through
''' frmOFD or the standard dialog, replacing, removing, renaming, clearing, moving, sorting and the
''' list-font submenus. Shelf makes books whose files hold two known lines and points the last
''' dialog folder at lib. MakeLibrary fills lib with files and nested folders. Each test queues a
''' handler for the dialog it expects, clicks the menu item, and then compares Names(s) with a
''' space-separated list.
''' </summary>
Public Class ShelfEditTests

    Private Shared Function Shelf(ByVal ParamArray names As String()) As aokoneko_settings
        NewHome()
        Dim s As aokoneko_settings = NewSettings()
        For Each n As String In names
            ' Each book n gets the file n.txt with the lines "nの一行目" and "nの二行目", which the rename
            ' test reads back; 1900/01/01 is the date the list shows as unread.
            s.AddBookitem(n, WriteBook(n & ".txt", n & "の一行目" & vbCrLf & n & "の二行目" & vbCrLf), 0, CDate("1900/01/01"))
        Next
        ' Dialogs open at lib, so the files from MakeLibrary are the ones listed.
        s.lastopendlgpath = Path.Combine(Home, "lib")
        Return s
    End Function

    ''' <summary>
    ''' Ticks the named rows of frmOFD and presses OK, the first time with nothing ticked.
    ''' </summary>
    Private Shared Sub TickInOwnDialog(ByVal messages As List(Of String), ByVal ParamArray rows As String())
        WhenShown("frmOFD", Sub(f)
                                Dim ofd As frmOFD = CType(f, frmOFD)
                                ' Pressing OK with nothing ticked must raise a message; it is
                                ' answered OK and recorded first in messages.
                                AnswerMessage(DialogResult.OK, messages)
                                ofd.mnuOfd_ok.PerformClick()
                                For Each it As ListViewItem In ofd.lvFile.Items
                                    it.Checked = rows.Contains(it.Text)
                                Next
                                ' Ticking the sub folder raises a second, folder-related question,
                                ' so a second answer is queued only in that case.
                                If rows.Contains("sub") Then AnswerMessage(DialogResult.OK, messages)
                                ofd.mnuOfd_ok.PerformClick()
                            End Sub)
    End Sub

    ''' <summary>
    ''' Gives lib one .txt file, one .doc file, and a sub folder holding a .koneko script, a .txt
    ''' file and a deeper folder, so a folder tick has nested content.
    ''' </summary>
    Private Shared Sub MakeLibrary()
        WriteBook("lib/a.txt", "a")
        WriteBook("lib/note.doc", "x")
        WriteBook("lib/sub/y.koneko", "# y")
        WriteBook("lib/sub/x.txt", "x")
        WriteBook("lib/sub/deeper/z.txt", "z")
    End Sub

    <Fact>
    Sub AddWithOwnDialogTicksFilesAndFolders()
        Dim s As aokoneko_settings = Shelf("old")
        MakeLibrary()
        Dim messages As New List(Of String)
        Dim cat As frmCatalog = OpenCatalog(s)
        TickInOwnDialog(messages, "a.txt", "sub")
        cat.mnuSk_menu_addbook.PerformClick()
        ' The sub tick brings in files from sub and sub/deeper alike, the .koneko script included;
        ' note.doc was not ticked and is not added.
        Assert.Equal("old a x y z", Names(s))
        Assert.Contains("選択されていません", messages(0))
        Assert.Contains("フォルダ", messages(1))
        ' Adding the same again adds nothing.
        TickInOwnDialog(messages, "a.txt", "sub")
        cat.mnuSk_menu_addbook.PerformClick()
        ' The count stays at five (old plus a, x, y, z), so books already on the shelf are not
        ' added twice.
        Assert.Equal(5L, s.GetBookitemCount)
        cat.Close()
    End Sub

    <Fact>
    Sub FolderCancelledAtTheQuestionIsNotAddedLater()
        Dim s As aokoneko_settings = Shelf("old")
        MakeLibrary()
        Dim cat As frmCatalog = OpenCatalog(s)
        WhenShown("frmOFD", Sub(f)
                                Dim ofd As frmOFD = CType(f, frmOFD)
                                ' Both passes run within one showing: first only sub is ticked and
                                ' its question cancelled, which leaves the dialog open; then only
                                ' a.txt is ticked and accepted.
                                For Each row As String In {"sub", "a.txt"}
                                    For Each it As ListViewItem In ofd.lvFile.Items
                                        it.Checked = it.Text = row
                                    Next
                                    If row = "sub" Then AnswerMessage(DialogResult.Cancel)
                                    ofd.mnuOfd_ok.PerformClick()
                                Next
                            End Sub)
        cat.mnuSk_menu_addbook.PerformClick()
        ' Only a is added, so the cancelled folder tick leaves nothing behind for the later OK.
        Assert.Equal("old a", Names(s))
        cat.Close()
    End Sub

    <Fact>
    Sub ReplaceTakesTheTickedBooksInstead()
        Dim s As aokoneko_settings = Shelf("old1", "old2")
        MakeLibrary()
        Dim cat As frmCatalog = OpenCatalog(s)
        TickInOwnDialog(New List(Of String), "a.txt")
        cat.mnuSk_menu_replacebook.PerformClick()
        Assert.Equal("a", Names(s))
        cat.Close()
    End Sub

    <Fact>
    Sub StandardDialogAddsOneFile()
        Dim s As aokoneko_settings = Shelf()
        MakeLibrary()
        ' With bMyOFDUse off, the add menu uses the standard open dialog, so the handler waits for
        ' DialogForm instead of frmOFD.
        s.Misc.bMyOFDUse = False
        Dim cat As frmCatalog = OpenCatalog(s)
        WhenShown("DialogForm", Sub(f)
                                    ' Reflection reaches private framework fields: the form's
                                    ' owner gives the dialog object, whose FileDialog fields
                                    ' fileNameComboBox and openSaveButton are used to type a.txt
                                    ' and press open.
                                    Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
                                    Dim dlg As Object = f.GetType.GetField("owner", flags).GetValue(f)
                                    Dim fd As Type = GetType(FileDialog)
                                    CType(fd.GetField("fileNameComboBox", flags).GetValue(dlg), ComboBox).Text = "a.txt"
                                    CType(fd.GetField("openSaveButton", flags).GetValue(dlg), Button).PerformClick()
                                End Sub)
        cat.mnuSk_menu_addbook.PerformClick()
        Assert.Equal("a", Names(s))
        ' The bare name is resolved against lib, the last dialog folder, and stored as a full
        ' path.
        Assert.Equal(Path.Combine(Home, "lib", "a.txt"), s.bookitem_filename(0))
        cat.Close()
    End Sub

    <Theory>
    <InlineData(DialogResult.Yes)>
    <InlineData(DialogResult.No)>
    Sub RemoveAsksWhetherToDeleteTheFile(ByVal answer As DialogResult)
        Dim s As aokoneko_settings = Shelf("a", "b")
        ' With bFileDelete on, removing a book asks whether to delete its file; Yes deletes a.txt,
        ' No keeps it, and either way the book leaves the shelf.
        s.Misc.bFileDelete = True
        Dim cat As frmCatalog = OpenCatalog(s)
        ShelfList(cat).SelectedIndex = 0
        AnswerMessage(answer)
        cat.mnuSk_menu_removebook.PerformClick()
        Assert.Equal("b", Names(s))
        Assert.Equal(answer = DialogResult.No, File.Exists(Path.Combine(Home, "a.txt")))
        cat.Close()
    End Sub

    <Fact>
    Sub RenameTakesLinesOrTheFileNameWithinNinetyNineLetters()
        Dim s As aokoneko_settings = Shelf("a")
        Dim cat As frmCatalog = OpenCatalog(s)
        ShelfList(cat).SelectedIndex = 0
        Dim renamed As New List(Of String)
        ' Each round applies pick, presses OK, and presses Cancel if OK left the form visible
        ' because it refused the name; it then records the first book's name.
        Dim rename As Action(Of Action(Of frmRename)) = Sub(pick)
                                                            WhenShown("frmRename", Sub(f)
                                                                                       Dim fr As frmRename = CType(f, frmRename)
                                                                                       pick(fr)
                                                                                       fr.mnuRen_ok.PerformClick()
                                                                                       If fr.Visible Then fr.mnuRen_cancel.PerformClick()
                                                                                   End Sub)
                                                            cat.mnuSk_menu_rename.PerformClick()
                                                            renamed.Add(s(0))
                                                        End Sub
        ' Trace: get1st gives the first line, get1st_2nd gives the first and second lines joined
        ' by a space, get2nd_1st gives them reversed, and getFileName gives "a" without its
        ' extension.
        rename(Sub(fr) fr.mnuRen_get1st.PerformClick())
        rename(Sub(fr) fr.mnuRen_get1st_2nd.PerformClick())
        rename(Sub(fr) fr.mnuRen_get2nd_1st.PerformClick())
        rename(Sub(fr) fr.mnuRen_getFileName.PerformClick())
        ' An empty name and a 100-letter name, one over the 99 allowed, are both refused, so these
        ' two rounds keep the "a" from the round before.
        rename(Sub(fr) fr.txtName.Text = "")
        rename(Sub(fr) fr.txtName.Text = New String("長"c, 100))
        Assert.Equal(New String() {"aの一行目", "aの一行目 aの二行目", "aの二行目 aの一行目", "a", "a", "a"}, renamed.ToArray)
        cat.Close()
    End Sub

    <Fact>
    Sub ClearEmptiesTheProfilesList()
        Dim s As aokoneko_settings = Shelf("a", "b")
        Dim cat As frmCatalog = OpenCatalog(s)
        ' Clearing asks for confirmation, so Yes is queued before the click.
        AnswerMessage(DialogResult.Yes)
        cat.mnuSk_profile_listclear.PerformClick()
        Assert.Equal(0L, s.GetBookitemCount)
        Assert.Empty(ShelfList(cat).Items)
        cat.Close()
    End Sub

    <Fact>
    Sub UpDownTopBottomMoveTheSelectedBook()
        Dim s As aokoneko_settings = Shelf("A", "B", "C", "D")
        Dim cat As frmCatalog = OpenCatalog(s)
        Dim list As OwnerDrawnListBox = ShelfList(cat)
        Dim seen As New List(Of String)
        ' Trace from A B C D with B selected: down gives A C B D/2, up gives A B C D/1, bottom
        ' gives A C D B/3, top gives B A C D/0.
        list.SelectedIndex = 1
        cat.mnuSk_sort_down.PerformClick()
        seen.Add(Names(s) & "/" & list.SelectedIndex)
        cat.mnuSk_sort_up.PerformClick()
        seen.Add(Names(s) & "/" & list.SelectedIndex)
        cat.mnuSk_sort_bottom.PerformClick()
        seen.Add(Names(s) & "/" & list.SelectedIndex)
        cat.mnuSk_sort_top.PerformClick()
        seen.Add(Names(s) & "/" & list.SelectedIndex)
        ' Up on the first row changes nothing, so both the order and the selection stay at 0.
        cat.mnuSk_sort_up.PerformClick()
        seen.Add(Names(s) & "/" & list.SelectedIndex)
        Assert.Equal(New String() {"A C B D/2", "A B C D/1", "A C D B/3", "B A C D/0", "B A C D/0"}, seen.ToArray)
        cat.Close()
    End Sub

    <Fact>
    Sub SortsByNamePathLastReadAndUpdate()
        Dim s As aokoneko_settings = Shelf("b", "c", "a")
        ' b's file moves into a missing z folder, so b sorts last by full path and has no update
        ' time.
        s.bookitem_filename(0) = Path.Combine(Home, "z", "b.txt")
        s.bookitem_lastread(0) = CDate("2006/01/01")
        s.bookitem_lastread(2) = CDate("2006/02/01")
        File.SetLastWriteTime(Path.Combine(Home, "c.txt"), CDate("2001/01/01"))
        File.SetLastWriteTime(Path.Combine(Home, "a.txt"), CDate("2002/01/01"))
        Dim cat As frmCatalog = OpenCatalog(s)
        Dim seen As New List(Of String)
        ' Last read sorts newest first (a in February, then b in January, then unread c); last
        ' update sorts oldest first (b, c in 2001, a in 2002), and the inverted item reverses that
        ' order.
        For Each m As MenuItem In {cat.mnuSk_sort_name, cat.mnuSk_sort_fullpath, cat.mnuSk_sort_lastread, cat.mnuSk_sort_lastupdate, cat.mnuSk_sort_lastupdateinvert}
            m.PerformClick()
            seen.Add(Names(s))
        Next
        ' Unread books go last; a missing file sorts as the oldest.
        Assert.Equal(New String() {"a b c", "a c b", "a b c", "b c a", "a c b"}, seen.ToArray)
        cat.Close()
    End Sub

    <Fact>
    Sub ShelfFontItemsChangeTheSettingsAndTheList()
        Dim s As aokoneko_settings = Shelf("a")
        Dim cat As frmCatalog = OpenCatalog(s)
        ' The menu's popup handler is raised by reflection before the font submenu items are
        ' searched by their text.
        CallPrivate(cat.mnuSk_menu, "OnPopup", EventArgs.Empty)
        cat.mnuSk_font_size1.MenuItems.Cast(Of MenuItem).First(Function(m) m.Text = "24p").PerformClick()
        cat.mnuSk_font_size2.MenuItems.Cast(Of MenuItem).First(Function(m) m.Text = "12p").PerformClick()
        Dim name As MenuItem = cat.mnuSk_font_name2.MenuItems(0)
        name.PerformClick()
        Assert.Equal(24, s.Screen.nListFontSize1)
        Assert.Equal(12, s.Screen.nListFontSize2)
        Assert.Equal(name.Text, s.Screen.strListFont2)
        ' The list's private _font1 already has the new size, so the list picks up the font
        ' without the window being reopened.
        Assert.Equal(24.0F, CType(GetField(ShelfList(cat), "_font1"), Font).Size)
        cat.Close()
    End Sub

End Class
