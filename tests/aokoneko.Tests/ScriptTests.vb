''' <summary>
''' Runs .koneko shelf scripts from the bookshelf and checks the books, files, messages and log they
''' leave behind. WithScript writes the script with {Home} replaced by the test folder, and creates
''' three text files at different depths under lib. It also turns off the dialogs at script start
''' and end, and saves profile 1 so the folder for the log exists. Each test selects the script
''' entry at index 0 and runs it with Enter or the execute item; the shelf's book names are then
''' compared as one space-separated string.
''' </summary>
Public Class ScriptTests

    Private Shared Function WithScript(ByVal script As String) As aokoneko_settings
        NewHome()
        Dim s As aokoneko_settings = NewSettings()
        s.Misc.bShowScriptDialogAtStart = False
        s.Misc.bShowScriptDialogAtEnd = False
        s.AddBookitem("run", WriteBook("run.koneko", script.Replace("{Home}", Home)), 0, CDate("1900/01/01"))
        WriteBook("lib/a.txt", "a")
        WriteBook("lib/sub/x.txt", "x")
        WriteBook("lib/sub/deeper/z.txt", "z")
        ' The log goes into the settings folder, which the first save makes.
        s.Save(1)
        Return s
    End Function

    <Fact>
    Sub ScriptManagesTheShelfAndItsLogIsAdded()
        Dim s As aokoneko_settings = WithScript(
            "# shelf" & vbCrLf &
            "addbookfile ""{Home}/lib/a.txt"", name_filename" & vbCrLf &
            "addbooksubfolder ""{Home}/lib/sub"", ""*.txt"", name_filename" & vbCrLf &
            "removebook ""*/x.txt""" & vbCrLf &
            "deletebook ""*/z.txt""" & vbCrLf &
            "sortbook name" & vbCrLf &
            "resetallbookmark" & vbCrLf &
            "selectbook ""*a.txt""" & vbCrLf &
            "endscript" & vbCrLf &
            "removebook ""*""" & vbCrLf)
        ' The script's own entry gets an auto bookmark of 10; after sorting it sits at index 1,
        ' and resetallbookmark must have cleared it to 0.
        s.bookitem_bookmarkauto(0) = 10
        Dim cat As frmCatalog = OpenCatalog(s)
        ShelfList(cat).SelectedIndex = 0
        ' Enter on the list runs the selected script, like the execute item does.
        CallPrivate(cat, "odlbBook_KeyPress", Nothing, New KeyPressEventArgs(vbCr))
        ' Only a is left of the library files, sorted before run; endscript stops the final
        ' removebook, and the log entry is added after the sorted books.
        Assert.Equal("a run konekoscript_1_log", Names(s))
        ' deletebook removes z's file from disk as well as the book from the shelf.
        Assert.False(File.Exists(Path.Combine(Home, "lib/sub/deeper/z.txt")))
        Assert.Equal(0L, s.bookitem_bookmarkauto(1))
        ' The log is read as code page 932 from konekoscript_1_log.txt in the settings folder.
        Assert.Contains("sortbook: 名前順にソートしました", File.ReadAllText(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "aozorakoneko", "konekoscript_1_log.txt"), System.Text.Encoding.GetEncoding(932)))
        cat.Close()
    End Sub

    <Fact>
    Sub ScriptSelectsABookItHasJustAdded()
        Dim s As aokoneko_settings = WithScript(
            "addbookfile ""{Home}/lib/a.txt"", name_filename" & vbCrLf &
            "addbookfile ""{Home}/lib/sub/x.txt"", name_filename" & vbCrLf &
            "selectbook ""*x.txt""" & vbCrLf)
        Dim cat As frmCatalog = OpenCatalog(s)
        ShelfList(cat).SelectedIndex = 0
        cat.mnuSk_open_execscript.PerformClick()
        ' selectbook moves the shelf selection to x, which was added earlier in the same run.
        Assert.Equal("x", s.Booklists(ShelfList(cat).SelectedIndex).strBookName)
        cat.Close()
    End Sub

    <Fact>
    Sub SyntaxErrorRejectsTheWholeScript()
        Dim s As aokoneko_settings = WithScript(
            "addbookfile ""{Home}/lib/a.txt"", name_filename" & vbCrLf &
            "nosuchcommand 1" & vbCrLf)
        Dim cat As frmCatalog = OpenCatalog(s)
        ShelfList(cat).SelectedIndex = 0
        Dim messages As List(Of String) = AnswerMessage(DialogResult.OK)
        cat.mnuSk_open_execscript.PerformClick()
        Assert.Contains("実行できませんでした", messages.Single)
        ' None of the script ran, so a was never added, yet the log entry is still put on the
        ' shelf.
        Assert.Equal("run konekoscript_1_log", Names(s))
        cat.Close()
    End Sub

    <Fact>
    Sub QuestionRunsItsBlocksAndRestartRunsAgain()
        Dim s As aokoneko_settings = WithScript(
            "addbookfile ""{Home}/lib/a.txt"", name_filename" & vbCrLf &
            "question ""again?"", {restartscript}, {message ""done""}" & vbCrLf)
        ' No log entry is added this time, so the shelf holds only books.
        s.Misc.bAutoScriptLogRegist = False
        Dim cat As frmCatalog = OpenCatalog(s)
        ShelfList(cat).SelectedIndex = 0
        Dim messages As New List(Of String)
        ' The first question is answered Yes, which restarts the script; its handler then queues
        ' No for the second question and OK for the following "done" message.
        WhenShown("MessageBoxForm", Sub(f)
                                        messages.Add(MessageText(f))
                                        f.DialogResult = DialogResult.Yes
                                        WhenShown("MessageBoxForm", Sub(g)
                                                                        messages.Add(MessageText(g))
                                                                        g.DialogResult = DialogResult.No
                                                                        AnswerMessage(DialogResult.OK, messages)
                                                                    End Sub)
                                    End Sub)
        cat.mnuSk_open_execscript.PerformClick()
        Assert.Equal(New String() {"again?", "again?", "done"}, messages.ToArray)
        ' Restarting ran addbookfile twice.
        Assert.Equal("run a a", Names(s))
        cat.Close()
    End Sub

    <Fact>
    Sub EndApplicationClosesTheShelf()
        Dim s As aokoneko_settings = WithScript("endapplication" & vbCrLf)
        Dim cat As frmCatalog = OpenCatalog(s)
        ShelfList(cat).SelectedIndex = 0
        cat.mnuSk_open_execscript.PerformClick()
        ' endapplication leaves the catalog form hidden.
        Assert.False(cat.Visible)
    End Sub

End Class
