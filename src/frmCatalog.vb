' Runs the bookshelf window: it lists the books of the active profile in an owner-drawn list,
' opens them in a modal frmView or runs .koneko scripts, and lets the user add, remove, reorder,
' sort and rename entries and switch between eight profiles. Book data lives in the shared
' aokoneko_settings object and the profile number lives in profile_settings. Both must be handed
' in through SetSettingsObject and SetProfileObject before the form loads, because FormInit reads
' them. Edits follow one pattern: change aokset, save it under the active profile number, then
' rebuild the list with LoadBooklist or ReloadBooklist, which adds one list item per book in
' order, so a list index is also a book index in aokset. Switching profiles saves the current
' profile's books, then loads the next profile's data into the same aokset object.
Option Strict Off

''' <summary>
''' Option Strict Off lets this class rely on implicit narrowing, such as Long indexes assigned to
''' SelectedIndex, Double results of / assigned to panel positions, and IIf results used as Boolean
''' and String.
''' </summary>
Public Class frmCatalog

    ''' <summary>
    ''' Orders FileInfo objects by Name alone, ignoring case, so Array.Sort in
    ''' _RecursiveFindAddBookFile adds a folder's files in alphabetical order; any argument that is
    ''' not a FileInfo makes the cast throw.
    ''' </summary>
    Public Class FileInfoComparerClass
        Implements IComparer

        ' FileInfo型のオブジェクトを比較する
        Public Function Compare(ByVal x As Object, _
        ByVal y As Object) As Integer _
        Implements System.Collections.IComparer.Compare
            Dim fix As IO.FileInfo = CType(x, IO.FileInfo)
            Dim fiy As IO.FileInfo = CType(y, IO.FileInfo)
            ' 大文字と小文字を区別せずに比較する
            Dim cix As New CaseInsensitiveComparer()
            ' 結果を返す
            Return cix.Compare(fix.Name, fiy.Name)
        End Function
    End Class

    ''' <summary>
    ''' Gives DirectoryInfo objects the same ordering; the recursive scan uses it so subfolders are
    ''' visited, and their files appended, in name order.
    ''' </summary>
    Public Class DirectoryInfoComparerClass
        Implements IComparer

        ' DirectoryInfo型のオブジェクトを比較する
        Public Function Compare(ByVal x As Object, _
        ByVal y As Object) As Integer _
        Implements System.Collections.IComparer.Compare
            Dim dix As IO.DirectoryInfo = CType(x, IO.DirectoryInfo)
            Dim diy As IO.DirectoryInfo = CType(y, IO.DirectoryInfo)
            ' 大文字と小文字を区別せずに比較する
            Dim cix As New CaseInsensitiveComparer()
            ' 結果を返す
            Return cix.Compare(dix.Name, diy.Name)
        End Function
    End Class

#Region " Win Api & ヘルパーメソッド "

    ''' <summary>
    ''' Native call into the Windows CE system library; after a modal viewer, the rename dialog or a
    ''' script finishes, the handlers use it to put this window back in front.
    ''' </summary>
    Private Declare Function SetForegroundWindow Lib "CoreDll.dll" (ByVal hWnd As Integer) As Boolean

#End Region
#Region " 変数定義など "

    ''' <summary>
    ''' Settings of the active profile, including its book list; the default property aokset(m)
    ''' gives a book's name, and the bookitem_* members give its other fields by the same index. The
    ''' object is shared with frmView, frmRename, the settings forms, frmProf and konekoscript, and
    ''' a profile switch loads new data into this same object rather than replacing it.
    ''' </summary>
    Private aokset As aokoneko_settings
    ''' <summary>
    ''' Holds the active profile number, which every Save and Load of aokset in this class is keyed
    ''' on, plus the per-profile names and the cursor-skip flags used by the arrow keys.
    ''' </summary>
    Private profset As profile_settings

    ''' <summary>
    ''' Gates the Resize handler: it becomes True only at the end of FormInit, once the fonts are
    ''' set and the first list load is done, and becomes False on Closed before odlbBook is
    ''' disposed.
    ''' </summary>
    Private bResizeOk As Boolean

#End Region
#Region " 項目描画メソッド "

    ''' <summary>
    ''' Its items are rebuilt from aokset in order by LoadBooklist, so after each rebuild item m
    ''' describes aokset book m; ItemReordered and ItemTapped are handled through WithEvents, and
    ''' KeyPress through the AddHandler in FormInit.
    ''' </summary>
    Private WithEvents odlbBook As New OwnerDrawnListBox

#End Region

#Region " 本棚表示メソッド "

    ''' <summary>
    ''' Called from Load. Fonts and the full-path flag are pushed into the list before the first
    ''' LoadBooklist so the items are built with them, and the saved lastReadIndex is applied
    ''' afterwards because loading clears the items.
    ''' </summary>
    Private Sub FormInit()
        ' The overlay panel stays hidden until a profile switch or ShowStatus brings it up.
        pnlProfName.Visible = False
        odlbBook.Parent = Me
        odlbBook.Name = "lbcFont"
        odlbBook.Enabled = True
        odlbBook.Visible = True
        odlbBook.IsShowFullPath = aokset.Screen.bListFullpath
        odlbBook.SetFont1Name(aokset.Screen.strListFont1)
        odlbBook.SetFont1Size(aokset.Screen.nListFontSize1)
        odlbBook.SetFont2Name(aokset.Screen.strListFont2)
        odlbBook.SetFont2Size(aokset.Screen.nListFontSize2)
        odlbBook.SetLogFontQuality(aokset.Screen.nListLogFontQuality)
        AddHandler odlbBook.KeyPress, AddressOf odlbBook_KeyPress

        LoadBooklist()
        ' lastReadIndex is written back in frmCatalog_Closed, so the list reopens on the book that
        ' was selected when the form last closed.
        odlbBook.SelectedIndex = aokset.lastReadIndex

        bResizeOk = True
    End Sub

    ''' <summary>
    ''' Rebuilds every list item from aokset and resizes the list to the client area, keeping the
    ''' selected index when it is still non-negative; it also sets the window title from the active
    ''' profile. Resize, font changes, sorting, reordering and the return from the viewer and rename
    ''' dialogs all call it.
    ''' </summary>
    Private Sub LoadBooklist()
        Dim bookitem As OwnerDrawnListBox.bookItem
        Dim m As Long
        Dim ns As Long = -1
        Dim strLastReadTitle As String
        Dim strScriptMark As String

        ' Compact mode swaps the Japanese labels for short English ones and, further down, prints
        ' the date with a two-digit year.
        If aokset.Screen.bListCompact = False Then
            strLastReadTitle = "最後に読んだ日："
            strScriptMark = "自動しおり："
        Else
            strLastReadTitle = "Last:"
            strScriptMark = "Mark:"
        End If

        odlbBook.IsShowFullPath = aokset.Screen.bListFullpath
        With odlbBook
            ' The bounds are recomputed on every call, which is how the list follows the form when
            ' Resize triggers a reload.
            .Bounds = New Rectangle(0, 0, Me.ClientRectangle.Width - 1, Me.ClientRectangle.Height - 1)
            ' Clearing the items loses the selection, so it is kept in ns and restored at the end
            ' only when ns is 0 or more and items exist; a selection of -1 set by the sort
            ' handlers therefore stays cleared.
            ns = .SelectedIndex
            .Items.Clear()

            For m = 0 To aokset.GetBookitemCount - 1
                bookitem = New OwnerDrawnListBox.bookItem
                bookitem.strBookName = aokset(m)
                bookitem.strBookFileName = aokset.bookitem_filename(m)
                ' The extension test ignores case, so Foo.KONEKO is marked as a script too; the
                ' same test in odlbBook_KeyPress and mnuSk_open_Popup decides whether Enter runs
                ' the file or opens it as text.
                If bookitem.strBookFileName.ToLower.EndsWith(".koneko") Then
                    bookitem.strScript = "koneko script "
                End If
                ' 1900/01/01 is the placeholder last-read date that every AddBookitem call in this
                ' class passes for a new book; comparing the formatted string ignores the time of
                ' day.
                If aokset.bookitem_lastread(m).ToString("yyyy/MM/dd") = "1900/01/01" Then
                    bookitem.strLastRead = strLastReadTitle & "未読"
                Else
                    If aokset.Screen.bListCompact = False Then
                        bookitem.strLastRead = strLastReadTitle & aokset.bookitem_lastread(m).ToString("yyyy/MM/dd")
                    Else
                        bookitem.strLastRead = strLastReadTitle & aokset.bookitem_lastread(m).ToString("yy/MM/dd")
                    End If
                End If

                ' New IO.FileInfo does not touch the disk, but reading .Length for a missing or
                ' unreadable file throws; the empty Catch then keeps the text built so far, and
                ' the book is still listed.
                Try
                    If aokset.Screen.bListShowAutoPos Or aokset.Screen.bListShowFileSize Then
                        With New IO.FileInfo(aokset.bookitem_filename(m))
                            If aokset.Screen.bListShowAutoPos Then
                                ' The auto bookmark is shown as a share of the file's byte length,
                                ' truncated by Fix: a bookmark of 5000 in a 20000-byte file gives
                                ' 5000*100/20000 = 25, shown as "25%".
                                bookitem.strLastRead = _
                                    bookitem.strLastRead & " / " & strScriptMark & _
                                    Fix(((aokset.bookitem_bookmarkauto(m) * 100) / .Length)) & "%"
                            End If
                            If aokset.Screen.bListShowFileSize Then
                                ' Shows the size in kilobytes of 1024 bytes, truncated and with a
                                ' group separator: 1,536,000 bytes gives 1500, shown as "1,500KB",
                                ' and anything under 1024 bytes shows "0KB".
                                bookitem.strLastRead = bookitem.strLastRead & " / " & Fix(.Length / 1024).ToString("#,##0") & "KB"
                            End If
                        End With
                    End If
                Catch ex As Exception

                End Try

                .Items.Add(bookitem)
            Next

            ' Restores the saved index; ns is not compared with the new item count here, and
            ' ReloadBooklist clamps it after a removal.
            If 0 < .Items.Count And 0 <= ns Then .SelectedIndex = ns
            ' The row after the selection is also scrolled into view, so the next row is shown
            ' below the selected one as well.
            .EnsureVisible(.SelectedIndex)
            .EnsureVisible(.SelectedIndex + 1)
            .Refresh()
        End With

        ' An unnamed profile falls back to its number: profile 3 with an empty name gives the
        ' title 青空子猫-本棚3.
        If profset.prof.profileName(profset.prof.nActiveProfile) = "" Then
            Me.Text = "青空子猫-本棚" & profset.prof.nActiveProfile
        Else
            Me.Text = "青空子猫-" & profset.prof.profileName(profset.prof.nActiveProfile)
        End If
    End Sub

    ''' <summary>
    ''' Used when the book count may have shrunk: it reloads, then clamps the old index to the last
    ''' item. With 5 books and index 4 selected, removing that book leaves 4 items; 4 is not below
    ''' 4, so index 3 is selected. An emptied list gets -1. ReCalcItem on the list runs last.
    ''' </summary>
    Private Sub ReloadBooklist()
        Dim ns As Long

        ns = odlbBook.SelectedIndex
        LoadBooklist()
        If ns < odlbBook.Items.Count Then
            odlbBook.SelectedIndex = ns
        Else
            odlbBook.SelectedIndex = odlbBook.Items.Count - 1
        End If
        odlbBook.ReCalcItem()
    End Sub
#End Region
#Region " 基本コマンドメニュー "

    ''' <summary>
    ''' Must be called before the form loads, because FormInit and every handler read aokset.
    ''' </summary>
    Public Sub SetSettingsObject(ByRef obj As aokoneko_settings)
        aokset = obj
    End Sub
    ''' <summary>
    ''' Must likewise be set before Load; LoadBooklist reads the active profile number and name from
    ''' it.
    ''' </summary>
    Public Sub SetProfileObject(ByRef obj As profile_settings)
        profset = obj
    End Sub

    Private Sub mnuSk_menu_exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSk_menu_exit.Click
        Close()
    End Sub

    ''' <summary>
    ''' Stores the selected index and saves the active profile while the list still exists, and
    ''' clears bResizeOk before disposing it so a late Resize cannot rebuild a disposed list.
    ''' </summary>
    Private Sub frmCatalog_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        aokset.lastReadIndex = odlbBook.SelectedIndex
        aokset.Save(profset.prof.nActiveProfile)
        bResizeOk = False
        With odlbBook
            .Dispose()
        End With
    End Sub

    ''' <summary>
    ''' Right and Left step to the next or previous profile in 1..8, wrapping around and skipping
    ''' those flagged in bCursorSkipProfile, then switch through mnuSk_profile_Click with the
    ''' matching menu item as sender; other keys are ignored.
    ''' </summary>
    Private Sub frmCatalog_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim nTmpIndex As Integer

        Select Case e.KeyCode
            Case Keys.Right
                For m As Integer = 1 To 8
                    ' Wraps past 8: with profile 7 active, m=1 gives 8 and m=2 gives 9-8=1, so if
                    ' 8 is flagged to skip, profile 1 is chosen. At m=8 the index returns to the
                    ' active profile, so when every other profile is skipped the current one is
                    ' simply reloaded; if it is skipped too, nothing happens.
                    nTmpIndex = profset.prof.nActiveProfile + m
                    If nTmpIndex > 8 Then nTmpIndex = nTmpIndex - 8
                    If profset.prof.bCursorSkipProfile(nTmpIndex) Then Continue For
                    Select Case nTmpIndex
                        Case 1
                            Call mnuSk_profile_Click(mnuSk_profile1, Nothing)
                            Exit For
                        Case 2
                            Call mnuSk_profile_Click(mnuSk_profile2, Nothing)
                            Exit For
                        Case 3
                            Call mnuSk_profile_Click(mnuSk_profile3, Nothing)
                            Exit For
                        Case 4
                            Call mnuSk_profile_Click(mnuSk_profile4, Nothing)
                            Exit For
                        Case 5
                            Call mnuSk_profile_Click(mnuSk_profile5, Nothing)
                            Exit For
                        Case 6
                            Call mnuSk_profile_Click(mnuSk_profile6, Nothing)
                            Exit For
                        Case 7
                            Call mnuSk_profile_Click(mnuSk_profile7, Nothing)
                            Exit For
                        Case 8
                            Call mnuSk_profile_Click(mnuSk_profile8, Nothing)
                            Exit For
                        Case Else
                            Exit For
                    End Select
                Next
            Case Keys.Left
                For m As Integer = 1 To 8
                    ' Wraps below 1: with profile 1 active, m=1 gives 0+8=8 and m=2 gives 7.
                    nTmpIndex = profset.prof.nActiveProfile - m
                    If nTmpIndex < 1 Then nTmpIndex = nTmpIndex + 8
                    If profset.prof.bCursorSkipProfile(nTmpIndex) Then Continue For
                    Select Case nTmpIndex
                        Case 1
                            Call mnuSk_profile_Click(mnuSk_profile1, Nothing)
                            Exit For
                        Case 2
                            Call mnuSk_profile_Click(mnuSk_profile2, Nothing)
                            Exit For
                        Case 3
                            Call mnuSk_profile_Click(mnuSk_profile3, Nothing)
                            Exit For
                        Case 4
                            Call mnuSk_profile_Click(mnuSk_profile4, Nothing)
                            Exit For
                        Case 5
                            Call mnuSk_profile_Click(mnuSk_profile5, Nothing)
                            Exit For
                        Case 6
                            Call mnuSk_profile_Click(mnuSk_profile6, Nothing)
                            Exit For
                        Case 7
                            Call mnuSk_profile_Click(mnuSk_profile7, Nothing)
                            Exit For
                        Case 8
                            Call mnuSk_profile_Click(mnuSk_profile8, Nothing)
                            Exit For
                        Case Else
                            Exit For
                    End Select
                Next
        End Select
    End Sub
    Private Sub frmCatalog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        FormInit()
    End Sub

#End Region
#Region " 本棚メニュー "

    ''' <summary>
    ''' Shared by the add and replace menu items. With the system OpenFileDialog, one file is added
    ''' without a duplicate check and the replace item behaves like add. With frmOFD, several files
    ''' and whole folders can be chosen, existing paths are skipped, and replace first empties the
    ''' list.
    ''' </summary>
    Private Sub mnuSk_menu_addbook_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSk_menu_addbook.Click, _
        mnuSk_menu_replacebook.Click
        Dim bEqualList As Boolean
        Dim m As Integer
        Dim strFn As String
        Dim ofd As OpenFileDialog
        Dim efd As frmOFD
        Dim strlist As List(Of String)

        If aokset.Misc.bMyOFDUse = False Then
            ofd = New OpenFileDialog
            ofd.InitialDirectory = aokset.lastopendlgpath
            ofd.Filter = "Text files (*.txt)|*.txt|koneko script (*.koneko)|*.koneko|All files (*.*)|*.*"
            If ofd.ShowDialog = Windows.Forms.DialogResult.OK Then
                strFn = ofd.FileName
                ' A new book takes the file name without extension as its title, bookmark 0 and
                ' the unread placeholder date.
                aokset.AddBookitem(IO.Path.GetFileNameWithoutExtension(strFn), strFn, 0, "1900/01/01")
                aokset.lastopendlgpath = IO.Path.GetDirectoryName(strFn)
                aokset.Save(profset.prof.nActiveProfile)
                ReloadBooklist()
            End If
        Else
            efd = New frmOFD
            ' frmOFD starts in the folder used last, and its column widths come from settings; the
            ' widths are written back and saved whether or not the dialog returns OK.
            efd.InitialDirectory = aokset.lastopendlgpath
            If aokset.Misc.bMyOFD_icon16 Then
                efd.IconSize = 16
            Else
                efd.IconSize = 32
            End If
            efd.nColWidth(0) = aokset.Misc.nMyOFD_Col0Width
            efd.nColWidth(1) = aokset.Misc.nMyOFD_Col1Width
            efd.nColWidth(2) = aokset.Misc.nMyOFD_Col2Width

            efd.ShowDialog()
            ' The wait cursor covers the folder scan and the saving after the dialog closes, and
            ' it is reset before efd is disposed.
            Cursor.Current = Cursors.WaitCursor
            If efd.Result = Windows.Forms.DialogResult.OK Then
                If sender Is mnuSk_menu_replacebook Then
                    ' Removes from the last index down so the lower indexes stay valid while
                    ' entries go; the list count equals the book count because the list was built
                    ' from aokset.
                    For m = odlbBook.Items.Count - 1 To 0 Step -1
                        aokset.RemoveBookitem(m)
                    Next
                End If

                aokset.lastopendlgpath = efd.InitialDirectory

                strlist = New List(Of String)
                ' Explicitly picked files come first, then each picked folder's files from the
                ' recursive scan, in that order.
                strlist.AddRange(efd.FileNameList)

                For Each strPath As String In efd.DirNameList
                    _RecursiveFindAddBookFile(strPath, strlist)
                Next

                For Each strFile As String In strlist
                    bEqualList = False

                    ' Checks for duplicates on the full path, ignoring case; books added earlier
                    ' in this loop are included, so a file picked twice, or found under both a
                    ' folder and its picked subfolder, is added once.
                    For m = 0 To aokset.GetBookitemCount - 1
                        If aokset.bookitem_filename(m).ToLower = strFile.ToLower Then
                            bEqualList = True
                            Exit For
                        End If
                    Next

                    If bEqualList = False Then
                        aokset.AddBookitem(IO.Path.GetFileNameWithoutExtension(strFile), strFile, 0, "1900/01/01")
                    End If
                Next
                aokset.Misc.nMyOFD_Col0Width = efd.nColWidth(0)
                aokset.Misc.nMyOFD_Col1Width = efd.nColWidth(1)
                aokset.Misc.nMyOFD_Col2Width = efd.nColWidth(2)
                aokset.Save(profset.prof.nActiveProfile)
                ReloadBooklist()
            Else
                aokset.Misc.nMyOFD_Col0Width = efd.nColWidth(0)
                aokset.Misc.nMyOFD_Col1Width = efd.nColWidth(1)
                aokset.Misc.nMyOFD_Col2Width = efd.nColWidth(2)
                aokset.Save(profset.prof.nActiveProfile)
            End If

            Cursor.Current = Cursors.Default
            efd.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Scans depth-first: a folder's own .txt and .koneko files, sorted by name, are appended
    ''' before its subfolders, which are also visited in name order. strList is passed ByRef but
    ''' only added to, so every level appends to the same list.
    ''' </summary>
    Private Sub _RecursiveFindAddBookFile(ByVal strPath As String, ByRef strList As List(Of String))
        Dim dic As DirectoryInfoComparerClass
        Dim fic As FileInfoComparerClass
        Dim di As IO.DirectoryInfo

        fic = New FileInfoComparerClass
        dic = New DirectoryInfoComparerClass

        di = New IO.DirectoryInfo(strPath)

        Dim fi As IO.FileInfo()
        ' Lists all files and applies the extension filter in code, ignoring case.
        fi = di.GetFiles("*.*")
        Array.Sort(fi, fic)
        For Each f As IO.FileInfo In fi
            ' Only the final extension counts: Story.TXT is kept, notes.txt.bak is not.
            If f.FullName.ToLower.EndsWith(".txt") Or f.FullName.ToLower.EndsWith(".koneko") Then
                strList.Add(f.FullName)
            End If
        Next

        Dim ds As IO.DirectoryInfo()
        ds = di.GetDirectories
        Array.Sort(ds, dic)
        For Each d As IO.DirectoryInfo In ds
            _RecursiveFindAddBookFile(d.FullName, strList)
        Next
    End Sub

    ''' <summary>
    ''' Acts only on a valid selection. With bFileDelete set, the user picks Yes to delete the file
    ''' and the entry, No to drop only the entry, or Cancel to keep both, with No as the default;
    ''' without the option the entry alone is removed.
    ''' </summary>
    Private Sub mnuSk_menu_removebook_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSk_menu_removebook.Click
        Dim dr As DialogResult
        If 0 < odlbBook.Items.Count Then
            If 0 <= odlbBook.SelectedIndex And odlbBook.SelectedIndex < odlbBook.Items.Count Then
                If aokset.Misc.bFileDelete Then
                    dr = MessageBox.Show("リスト項目の削除と同時にファイルも削除しますか？", "削除", _
                        MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                    If dr = Windows.Forms.DialogResult.Yes Then
                        Try
                            ' If deleting the file fails, an error box is shown, but the entry is
                            ' still removed and saved below.
                            IO.File.Delete(aokset.bookitem_filename(odlbBook.SelectedIndex))
                        Catch ex As Exception
                            MessageBox.Show("ファイルの削除ができませんでした。", "操作の失敗", _
                            MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                        End Try
                        aokset.RemoveBookitem(odlbBook.SelectedIndex)
                        aokset.Save(profset.prof.nActiveProfile)
                        ReloadBooklist()
                    ElseIf dr = Windows.Forms.DialogResult.No Then
                        aokset.RemoveBookitem(odlbBook.SelectedIndex)
                        aokset.Save(profset.prof.nActiveProfile)
                        ReloadBooklist()
                    End If
                Else
                    aokset.RemoveBookitem(odlbBook.SelectedIndex)
                    aokset.Save(profset.prof.nActiveProfile)
                    ReloadBooklist()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the selected book in frmView at its automatic bookmark. The CheckCode result is
    ''' refused only when it equals code page 51932, UTF-7, UTF-8 or Encoding.Unicode (UTF-16
    ''' little-endian); Nothing or any other encoding goes on to the viewer.
    ''' </summary>
    Private Sub mnuSk_open_resume_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSk_open_resume.Click
        Dim ns As Long
        Dim encodingFound As System.Text.Encoding

        ns = odlbBook.SelectedIndex
        If 0 <= ns And 0 < odlbBook.Items.Count Then
            If IO.File.Exists(aokset.bookitem_filename(ns)) = False Then
                MessageBox.Show("""" & aokset.bookitem_filename(ns) & """" & vbNewLine _
                    & "指定したファイルが存在しません。", "読み込みエラー", _
                    MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If

            ' The viewer is created before the check only to use its CheckCode, so each early exit
            ' from here on disposes it.
            Dim FormView As New frmView
            encodingFound = FormView.CheckCode(aokset.bookitem_filename(ns))
            If encodingFound IsNot Nothing Then
                If encodingFound.Equals(System.Text.Encoding.GetEncoding(51932)) Or _
                        encodingFound.Equals(System.Text.Encoding.UTF7) Or _
                        encodingFound.Equals(System.Text.Encoding.UTF8) Or _
                        encodingFound.Equals(System.Text.Encoding.Unicode) Then
                    MessageBox.Show("""" & aokset.bookitem_filename(ns) & """" & vbNewLine & vbNewLine _
                        & "指定したファイルの形式がSHIFT-JIS形式ではありません。", "読み込みエラー", _
                        MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    FormView.Dispose()
                    Exit Sub
                End If
            End If

            Cursor.Current = Cursors.WaitCursor
            FormView.SetSettingsObject(aokset)
            ' nBook ties the viewer to the book index, and the bookmark and indent flag are read
            ' from the same index of aokset.
            FormView.nBook = ns
            FormView.posBookMark = aokset.bookitem_bookmarkauto(ns)
            FormView.bPageStartIndented = aokset.bookitem_pageStartIndented(ns)
            FormView.ShowDialog()
            FormView.Dispose()
            ' After the modal viewer closes, aokset is saved and the list rebuilt, so whatever the
            ' viewer changed in the shared settings is stored and shown.
            aokset.Save(profset.prof.nActiveProfile)

            LoadBooklist()
            ' Returns focus to the catalog after the separate modal window closes.
            SetForegroundWindow(Me.Handle)
        End If
    End Sub

    ''' <summary>
    ''' Selects the given book and opens it at its automatic bookmark; if the index is out of range,
    ''' SelectBook leaves the selection alone and the currently selected book opens instead.
    ''' </summary>
    Public Sub OpenBook(ByVal bookItem As Integer)
        SelectBook(bookItem)
        mnuSk_open_resume_Click(odlbBook, Nothing)
    End Sub

    ''' <summary>
    ''' Checks bounds against aokset's count, which matches the list after a rebuild.
    ''' </summary>
    Public Sub SelectBook(ByVal bookItem As Integer)
        If 0 <= bookItem And bookItem < aokset.GetBookitemCount Then
            odlbBook.SelectedIndex = bookItem
        End If
    End Sub

    ''' <summary>
    ''' Shows a message centred in the overlay panel; Refresh paints it at once, so it stays visible
    ''' while the calling code keeps working on the UI thread. The script run path calls HideStatus
    ''' afterwards.
    ''' </summary>
    Public Sub ShowStatus(ByVal message As String)
        lblProfName.Text = message
        ' The / operator yields a Double that is rounded to an Integer on assignment: a 240-pixel
        ' client with a 201-pixel panel gives 19.5, stored as 20.
        pnlProfName.Left = (Me.ClientSize.Width - pnlProfName.Width) / 2
        pnlProfName.Top = (Me.ClientSize.Height - pnlProfName.Height) / 2
        pnlProfName.BringToFront()
        pnlProfName.Visible = True
        Me.Refresh()
    End Sub

    Public Sub HideStatus()
        pnlProfName.Visible = False
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Runs the selected .koneko script: an optional confirmation, a file-existence check and a
    ''' non-empty check come first; then konekoscript parses the file and runs it only if parsing
    ''' succeeded. Afterwards the script's log file may be registered as a book, settings are saved
    ''' and the list reloaded, and the form closes if the script asks for it.
    ''' </summary>
    Private Sub mnuSk_open_execscript_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSk_open_execscript.Click

        ' Holds the auto bookmark copied from a book whose file is the script's log file; it
        ' becomes the starting bookmark if the log is added as a new book.
        Dim nIndicateParentAppAutoLogBookmark As Long = 0
        Dim bExecOk As Boolean = False
        Dim bEndOk As Boolean = False
        Dim ns As Long

        ns = odlbBook.SelectedIndex
        If aokset.Misc.bShowScriptDialogAtStart Then
            If MsgBox(String.Format("{0} を実行しますか?", aokset.Booklists.Item(odlbBook.SelectedIndex).strBookName), _
                MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub
        End If
        If 0 <= ns And ns < odlbBook.Items.Count Then
            If IO.File.Exists(aokset.bookitem_filename(ns)) = False Then
                MessageBox.Show("""" & aokset.bookitem_filename(ns) & """" & vbNewLine & vbNewLine _
                    & "指定したファイルが存在しません。", "読み込みエラー", _
                    MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If

            ' Opens the file only to read its length; Exit Sub inside Using still closes the
            ' stream.
            Using fsFile As IO.FileStream = IO.File.OpenRead(aokset.bookitem_filename(ns))
                If fsFile.Length = 0 Then
                    MessageBox.Show("""" & aokset.bookitem_filename(ns) & """" & vbNewLine & vbNewLine _
                        & "指定したファイルは空です。", "読み込みエラー", _
                        MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    Exit Sub
                End If
            End Using

            ' The script gets aokset, profset and this form; HideStatus further down runs after
            ' each attempt, so any status overlay the script left showing is removed.
            With New konekoscript(aokset, profset, Me)
                Dim i As Integer
                Dim bLogBookmarkExists As Boolean
                Dim m As Integer
                Dim strLogFileName As String
                Dim strScriptName As String = aokset.Booklists.Item(ns).strBookName

                'スクリプトの解析メソッドを呼ぶ
                bExecOk = .Analyze(aokset.Booklists.Item(ns).strBookFileName)
                If bExecOk = True Then
                    'スクリプトの親指定が解析成功したら親Logにスルー。
                    'ただし、親Logがsettingからは分からない・・・むにゅ
                    For i = 0 To aokset.Booklists.Count - 1
                        If aokset.Booklists.Item(i).strBookFileName.ToLower = .Log.LogFileName.ToLower Then
                            nIndicateParentAppAutoLogBookmark = aokset.Booklists.Item(i).posBookMarkAuto
                        End If
                    Next

                    ' Exec runs only after a successful Analyze, and its result picks the end
                    ' message.
                    bEndOk = .Exec()
                Else
                    MsgBox(String.Format("{0} は実行できませんでした。ログを確認してください。", strScriptName), vbCritical)
                End If

                ' Log registration happens whether or not the script ran, as long as the option is
                ' on and no book already points at the log file (compared ignoring case).
                If aokset.Misc.bAutoScriptLogRegist Then
                    bLogBookmarkExists = False
                    For m = 0 To aokset.Booklists.Count - 1
                        If aokset.Booklists.Item(m).strBookFileName.ToLower = .Log.LogFileName.ToLower Then
                            bLogBookmarkExists = True
                        End If
                    Next

                    If bLogBookmarkExists = False And aokset.Misc.bAutoScriptLogRegist Then
                        strLogFileName = .Log.LogFileName
                        aokset.AddBookitem( _
                                IO.Path.GetFileNameWithoutExtension(strLogFileName), strLogFileName, _
                                nIndicateParentAppAutoLogBookmark, "1900/01/01" _
                                )
                    End If
                End If

                ' Save and ReloadBooklist come before the end-of-application check, so changes to
                ' aokset are stored even when the form closes.
                HideStatus()
                aokset.Save(profset.prof.nActiveProfile)
                ReloadBooklist()

                'アプリケーションを操作させるスクリプトの場合、本棚を終了.
                If .IndicateEndApplication Then
                    Me.Close()
                    Exit Sub
                End If

                If bExecOk = True Then
                    If aokset.Misc.bShowScriptDialogAtEnd Then
                        If bEndOk Then
                            MsgBox(String.Format("{0} は正常に終了しました", strScriptName), vbOKOnly)
                        Else
                            MsgBox(String.Format("{0} は実行時に1つ以上のエラーが発生しました。ログを確認してください。", strScriptName), vbExclamation)
                        End If
                    End If
                End If
            End With
            SetForegroundWindow(Me.Handle)
        End If
    End Sub

    ''' <summary>
    ''' Opens the selected book from position 0. The encoding check here is stricter than resume's:
    ''' anything CheckCode reports other than code page 932, which the message calls SHIFT-JIS, is
    ''' refused.
    ''' </summary>
    Private Sub mnuSk_open_start_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSk_open_start.Click
        Dim ns As Long

        ns = odlbBook.SelectedIndex

        If 0 <= ns And 0 < odlbBook.Items.Count Then
            If IO.File.Exists(aokset.bookitem_filename(ns)) = False Then
                MessageBox.Show("""" & aokset.bookitem_filename(ns) & """" & vbNewLine & vbNewLine _
                    & "指定したファイルが存在しません。", "読み込みエラー", _
                    MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If

            Using fsFile As IO.FileStream = IO.File.OpenRead(aokset.bookitem_filename(ns))
                If fsFile.Length = 0 Then
                    MessageBox.Show("""" & aokset.bookitem_filename(ns) & """" & vbNewLine & vbNewLine _
                        & "指定したファイルは空です。", "読み込みエラー", _
                        MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    Exit Sub
                End If
            End Using

            Dim FormView As New frmView
            Try
                If FormView.CheckCode(aokset.bookitem_filename(ns)).Equals(System.Text.Encoding.GetEncoding(932)) = False Then
                    MessageBox.Show("""" & aokset.bookitem_filename(ns) & """" & vbNewLine & vbNewLine _
                        & "指定したファイルはSHIFT-JIS形式ではありません。", "読み込みエラー", _
                        MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    FormView.Dispose()
                    Exit Sub
                End If
            Catch ex As Exception
            End Try

            Cursor.Current = Cursors.WaitCursor
            FormView.SetSettingsObject(aokset)
            FormView.nBook = ns
            ' Starting at 0 ignores the book's saved automatic bookmark.
            FormView.posBookMark = 0
            FormView.ShowDialog()
            FormView.Dispose()
            aokset.Save(profset.prof.nActiveProfile)

            LoadBooklist()
            SetForegroundWindow(Me.Handle)
        End If
    End Sub
    ''' <summary>
    ''' Opens the selected book at one of its three saved bookmarks; the clicked item picks slot 0,
    ''' 1 or 2 of bookitem_bookmarklist. mnuSk_open_Popup enables an item only when its slot is not
    ''' -1.
    ''' </summary>
    Private Sub mnuSk_open_bookmark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSk_open_bookmark3.Click, mnuSk_open_bookmark1.Click, mnuSk_open_bookmark2.Click
        Dim ns As Long

        ns = odlbBook.SelectedIndex
        If 0 <= ns And 0 < odlbBook.Items.Count Then
            If IO.File.Exists(aokset.bookitem_filename(ns)) = False Then
                MessageBox.Show("""" & aokset.bookitem_filename(ns) & """" & vbNewLine _
                    & "指定したファイルが存在しません。", "読み込みエラー", _
                    MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If

            Dim FormView As New frmView
            ' As when opening from the start, a CheckCode result of Nothing throws on Equals and
            ' is caught, and the book still opens.
            Try
                If FormView.CheckCode(aokset.bookitem_filename(ns)).Equals(System.Text.Encoding.GetEncoding(932)) = False Then
                    MessageBox.Show("""" & aokset.bookitem_filename(ns) & """" & vbNewLine & vbNewLine _
                        & "指定したファイルはSHIFT-JIS形式ではありません。", "読み込みエラー", _
                        MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    FormView.Dispose()
                    Exit Sub
                End If
            Catch ex As Exception
            End Try

            Cursor.Current = Cursors.WaitCursor
            FormView.SetSettingsObject(aokset)
            FormView.nBook = ns
            ' The sender test picks the slot, and each of the three items handled here matches
            ' exactly one of these lines.
            If sender Is mnuSk_open_bookmark1 Then FormView.posBookMark = aokset.bookitem_bookmarklist(ns, 0)
            If sender Is mnuSk_open_bookmark2 Then FormView.posBookMark = aokset.bookitem_bookmarklist(ns, 1)
            If sender Is mnuSk_open_bookmark3 Then FormView.posBookMark = aokset.bookitem_bookmarklist(ns, 2)
            FormView.ShowDialog()
            FormView.Dispose()
            aokset.Save(profset.prof.nActiveProfile)

            LoadBooklist()
            SetForegroundWindow(Me.Handle)
        End If
    End Sub
    ''' <summary>
    ''' Enter opens the selected book: .koneko files are run as scripts and other files resume at
    ''' their automatic bookmark. This is also reached from a tap through odlbBook_ItemTapped.
    ''' </summary>
    Private Sub odlbBook_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Select Case e.KeyChar
            Case vbCr
                If 0 <= odlbBook.SelectedIndex And odlbBook.SelectedIndex < odlbBook.Items.Count Then
                    If aokset.Booklists.Item(odlbBook.SelectedIndex).strBookFileName.ToLower.EndsWith(".koneko") Then
                        mnuSk_open_execscript_Click(Nothing, Nothing)
                    Else
                        mnuSk_open_resume_Click(odlbBook, Nothing)
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Handles a drag in the list. The book moves to DragMarkerIndex and the selection follows it,
    ''' set one below the marker when moving down: dragging index 0 to marker 3 selects 2, while
    ''' dragging index 4 to marker 1 selects 1. The selection set here survives because LoadBooklist
    ''' keeps it.
    ''' </summary>
    Private Sub odlbBook_ItemReordered(ByVal sender As Object, ByVal e As System.EventArgs) Handles odlbBook.ItemReordered
        If odlbBook.SelectedIndex < odlbBook.DragMarkerIndex Then
            aokset.MoveBookItem(odlbBook.SelectedIndex, odlbBook.DragMarkerIndex)
            odlbBook.SelectedIndex = odlbBook.DragMarkerIndex - 1
        Else
            aokset.MoveBookItem(odlbBook.SelectedIndex, odlbBook.DragMarkerIndex)
            odlbBook.SelectedIndex = odlbBook.DragMarkerIndex
        End If
        LoadBooklist()
    End Sub

    ''' <summary>
    ''' With bTapAndView set, a tap acts like pressing Enter.
    ''' </summary>
    Private Sub odlbBook_ItemTapped(ByVal sender As Object, ByVal e As System.EventArgs) Handles odlbBook.ItemTapped
        If aokset.Misc.bTapAndView Then
            odlbBook_KeyPress(sender, New System.Windows.Forms.KeyPressEventArgs(vbCr))
        End If
    End Sub

    ''' <summary>
    ''' Enables the Open items for the current selection: start for any book, execute only for
    ''' .koneko files, and resume and the bookmark items only for other files. Each bookmark item is
    ''' enabled only when its slot is not -1.
    ''' </summary>
    Private Sub mnuSk_open_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSk_open.Popup
        Dim ns As Long

        ns = odlbBook.SelectedIndex
        mnuSk_open_start.Enabled = False
        mnuSk_open_resume.Enabled = False
        mnuSk_open_execscript.Enabled = False
        mnuSk_open_bookmark1.Enabled = False
        mnuSk_open_bookmark2.Enabled = False
        mnuSk_open_bookmark3.Enabled = False

        If 0 <= ns And ns < odlbBook.Items.Count Then
            mnuSk_open_start.Enabled = True
            If aokset.Booklists.Item(ns).strBookFileName.ToLower.EndsWith(".koneko") Then
                mnuSk_open_resume.Enabled = False
                mnuSk_open_execscript.Enabled = True
            Else
                mnuSk_open_resume.Enabled = True
                mnuSk_open_execscript.Enabled = False

                If aokset.bookitem_bookmarklist(ns, 0) <> -1 Then mnuSk_open_bookmark1.Enabled = True
                If aokset.bookitem_bookmarklist(ns, 1) <> -1 Then mnuSk_open_bookmark2.Enabled = True
                If aokset.bookitem_bookmarklist(ns, 2) <> -1 Then mnuSk_open_bookmark3.Enabled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the submenus each time the menu opens: font names come from the installed font
    ''' families, with sizes 6-30 for the first list font and 4-20 for the second, each with the
    ''' current value checked. It also enables the move items for the selection and labels the eight
    ''' profile items.
    ''' </summary>
    Private Sub mnuSk_menu_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSk_menu.Popup
        Dim strFontList As List(Of String)
        Dim ccInstFont As System.Drawing.Text.InstalledFontCollection
        Dim fonts As System.Drawing.FontFamily()
        Dim ff As System.Drawing.FontFamily
        Dim strtemp As String
        Dim mia As MenuItem
        ' Nine slots so that mpsPro(n) is profile n; slot 0 stays unused.
        Dim mpsPro(8) As MenuItem
        Dim l As Long

        strFontList = New List(Of String)
        ccInstFont = New System.Drawing.Text.InstalledFontCollection
        fonts = ccInstFont.Families
        strFontList.Clear()
        For Each ff In fonts
            strFontList.Add(ff.Name)
        Next

        ccInstFont.Dispose()

        mnuSk_font_name1.MenuItems.Clear()
        For Each strtemp In strFontList
            mia = New MenuItem
            mia.Text = strtemp
            ' CompareTo is a culture-sensitive comparison, and only an equal name gets the check
            ' mark.
            If strtemp.CompareTo(aokset.Screen.strListFont1) = 0 Then
                mia.Checked = True
            End If
            AddHandler mia.Click, AddressOf mnuSk_font_name1_Click
            mnuSk_font_name1.MenuItems.Add(mia)
        Next

        mnuSk_font_size1.MenuItems.Clear()
        For l = 6 To 30
            mia = New MenuItem
            ' The size is stored in the item text, e.g. 12p; the click handlers strip the p to
            ' read it back.
            mia.Text = l.ToString & "p"
            If aokset.Screen.nListFontSize1 = l Then mia.Checked = True
            AddHandler mia.Click, AddressOf mnuSk_font_size1_Click
            mnuSk_font_size1.MenuItems.Add(mia)
        Next

        mnuSk_font_name2.MenuItems.Clear()
        For Each strtemp In strFontList
            mia = New MenuItem
            mia.Text = strtemp
            If strtemp.CompareTo(aokset.Screen.strListFont2) = 0 Then
                mia.Checked = True
            End If
            AddHandler mia.Click, AddressOf mnuSk_font_name2_Click
            mnuSk_font_name2.MenuItems.Add(mia)
        Next

        mnuSk_font_size2.MenuItems.Clear()
        For l = 4 To 20
            mia = New MenuItem
            mia.Text = l.ToString & "p"
            If aokset.Screen.nListFontSize2 = l Then mia.Checked = True
            AddHandler mia.Click, AddressOf mnuSk_font_size2_Click
            mnuSk_font_size2.MenuItems.Add(mia)
        Next

        ' Top and Up need a row above the selection, so index 0 disables them; Bottom and Down
        ' need a row below, so the last index disables them.
        If 0 < odlbBook.SelectedIndex And odlbBook.SelectedIndex < odlbBook.Items.Count Then
            mnuSk_sort_top.Enabled = True
            mnuSk_sort_up.Enabled = True
        Else
            mnuSk_sort_top.Enabled = False
            mnuSk_sort_up.Enabled = False
        End If
        If 0 <= odlbBook.SelectedIndex And odlbBook.SelectedIndex < odlbBook.Items.Count - 1 Then
            mnuSk_sort_bottom.Enabled = True
            mnuSk_sort_down.Enabled = True
        Else
            mnuSk_sort_bottom.Enabled = False
            mnuSk_sort_down.Enabled = False
        End If

        mpsPro(1) = mnuSk_profile1
        mpsPro(2) = mnuSk_profile2
        mpsPro(3) = mnuSk_profile3
        mpsPro(4) = mnuSk_profile4
        mpsPro(5) = mnuSk_profile5
        mpsPro(6) = mnuSk_profile6
        mpsPro(7) = mnuSk_profile7
        mpsPro(8) = mnuSk_profile8
        For l = 1 To 8
            ' Checks the active profile; unnamed profiles show 本棚 and their number, and
            ' skip-flagged ones get a trailing asterisk.
            mpsPro(l).Checked = IIf(profset.prof.nActiveProfile = l, True, False)
            mpsPro(l).Text = IIf(profset.prof.profileName(l) = "", "本棚" & l, profset.prof.profileName(l))
            If profset.prof.bCursorSkipProfile(l) Then mpsPro(l).Text = mpsPro(l).Text & " *"
        Next


        strFontList.Clear()
    End Sub
    ''' <summary>
    ''' Applies the chosen first font and rebuilds the list; the choice is stored in aokset but
    ''' written only when aokset is next saved, such as on close or a profile switch.
    ''' </summary>
    Private Sub mnuSk_font_name1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim item As MenuItem

        item = CType(sender, MenuItem)
        aokset.Screen.strListFont1 = item.Text
        odlbBook.SetFont1Name(item.Text)
        LoadBooklist()
    End Sub
    Private Sub mnuSk_font_size1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim item As MenuItem

        item = CType(sender, MenuItem)
        ' "12p" becomes 12 after removing the p.
        aokset.Screen.nListFontSize1 = CSng(item.Text.Replace("p", ""))
        odlbBook.SetFont1Size(aokset.Screen.nListFontSize1)
        LoadBooklist()
    End Sub
    Private Sub mnuSk_font_name2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim item As MenuItem

        item = CType(sender, MenuItem)
        aokset.Screen.strListFont2 = item.Text
        odlbBook.SetFont2Name(item.Text)
        LoadBooklist()
    End Sub
    Private Sub mnuSk_font_size2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim item As MenuItem

        item = CType(sender, MenuItem)
        aokset.Screen.nListFontSize2 = CSng(item.Text.Replace("p", ""))
        odlbBook.SetFont2Size(aokset.Screen.nListFontSize2)
        LoadBooklist()
    End Sub

    ''' <summary>
    ''' Rebuilding on resize refits the list bounds; bResizeOk keeps this from running before
    ''' FormInit or after Closed.
    ''' </summary>
    Private Sub frmCatalog_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If bResizeOk Then
            LoadBooklist()
        End If
    End Sub

    ''' <summary>
    ''' Sorting changes every position, so the selection is cleared before the rebuild, and
    ''' LoadBooklist does not restore a negative index. The new order stays in aokset and is written
    ''' with the next Save.
    ''' </summary>
    Private Sub mnuSk_sort_name_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSk_sort_name.Click
        aokset.SortBookName()
        odlbBook.SelectedIndex = -1
        LoadBooklist()
    End Sub
    Private Sub mnuSk_sort_fullpath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSk_sort_fullpath.Click
        aokset.SortFullPath()
        odlbBook.SelectedIndex = -1
        LoadBooklist()
    End Sub
    Private Sub mnuSk_sort_lastread_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSk_sort_lastread.Click
        aokset.SortLastRead()
        odlbBook.SelectedIndex = -1
        LoadBooklist()
    End Sub
    ''' <summary>
    ''' One handler serves both orders, told apart by sender.
    ''' </summary>
    Private Sub mnuSk_sort_lastupdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSk_sort_lastupdate.Click, mnuSk_sort_lastupdateinvert.Click
        If sender Is mnuSk_sort_lastupdate Then
            aokset.SortLastUpdate()
            odlbBook.SelectedIndex = -1
            LoadBooklist()
        End If
        If sender Is mnuSk_sort_lastupdateinvert Then
            aokset.SortLastUpdateInvert()
            odlbBook.SelectedIndex = -1
            LoadBooklist()
        End If
    End Sub

    ''' <summary>
    ''' Swaps the selected book with the one above and moves the selection with it; the range test
    ''' matches the one that enables the menu item.
    ''' </summary>
    Private Sub mnuSk_sort_up_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSk_sort_up.Click
        Dim nSelectedIndex As Integer

        nSelectedIndex = Me.odlbBook.SelectedIndex
        If 0 < nSelectedIndex And nSelectedIndex < aokset.GetBookitemCount Then
            aokset.SwapBookitem(nSelectedIndex, nSelectedIndex - 1)
            odlbBook.SelectedIndex = nSelectedIndex - 1
            LoadBooklist()
        End If
    End Sub
    Private Sub mnuSk_sort_down_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSk_sort_down.Click
        Dim nSelectedIndex As Integer

        nSelectedIndex = Me.odlbBook.SelectedIndex
        ' Needs a row below, so index count-1 is excluded.
        If 0 <= nSelectedIndex And nSelectedIndex < aokset.GetBookitemCount - 1 Then
            aokset.SwapBookitem(nSelectedIndex, nSelectedIndex + 1)
            odlbBook.SelectedIndex = nSelectedIndex + 1
            LoadBooklist()
        End If
    End Sub
    Private Sub mnuSk_sort_top_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSk_sort_top.Click
        Dim nSelectedIndex As Integer

        nSelectedIndex = Me.odlbBook.SelectedIndex
        If 0 < nSelectedIndex And nSelectedIndex < aokset.GetBookitemCount Then
            aokset.MoveBookItem(nSelectedIndex, 0)
            odlbBook.SelectedIndex = 0
            LoadBooklist()
        End If
    End Sub
    Private Sub mnuSk_sort_bottom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSk_sort_bottom.Click
        Dim nSelectedIndex As Integer

        nSelectedIndex = Me.odlbBook.SelectedIndex
        If 0 <= nSelectedIndex And nSelectedIndex < aokset.GetBookitemCount - 1 Then
            ' The target is the book count and the selection becomes count-1: with 5 books and
            ' index 1 selected, MoveBookItem(1, 5) runs and index 4 is selected.
            aokset.MoveBookItem(nSelectedIndex, aokset.GetBookitemCount)
            odlbBook.SelectedIndex = aokset.GetBookitemCount - 1
            LoadBooklist()
        End If
    End Sub

#End Region
#Region " そのほかのメニュー "

    Private Sub mnuSk_ver_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSk_ver.Click
        Dim fa As frmAbout
        fa = New frmAbout
        fa.ShowDialog()
        fa.Dispose()
    End Sub

    Private Sub mnuSk_open_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSk_open.Click

    End Sub

    ''' <summary>
    ''' frmRename edits book ns through the shared aokset; the result is saved and the list rebuilt.
    ''' </summary>
    Private Sub mnuSk_menu_rename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSk_menu_rename.Click
        Dim ns As Long

        ns = odlbBook.SelectedIndex

        If 0 <= ns And 0 < odlbBook.Items.Count Then
            Dim FormRename As New frmRename
            FormRename.SetSettingsObject(aokset)
            FormRename.nBook = ns
            FormRename.ShowDialog()
            FormRename.Dispose()
            aokset.Save(profset.prof.nActiveProfile)

            LoadBooklist()
            SetForegroundWindow(Me.Handle)
        End If
    End Sub

    ''' <summary>
    ''' Tries the tabbed settings form unless IsSmartPhoneMode is set. If creating or showing that
    ''' form throws, IsSmartPhoneMode is set to True and the tab-less form opens in the same call;
    ''' later calls go straight to it while the flag stays set. Afterwards only the font quality is
    ''' pushed to the list before the reload.
    ''' </summary>
    Private Sub mnuSk_setting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSk_setting.Click
        If aokset.IsSmartPhoneMode = False Then
            Try
                Dim aokosetForm As New frmSetting
                aokosetForm.SetSettingsObject(aokset)
                aokosetForm.ShowDialog()
                aokosetForm.Dispose()
            Catch ex As Exception
                aokset.IsSmartPhoneMode = True
            End Try
        End If

        If aokset.IsSmartPhoneMode Then
            Try
                Dim aokosetForm As New frmSettingNoTab
                aokosetForm.SetSettingsObject(aokset)
                aokosetForm.ShowDialog()
                aokosetForm.Dispose()
            Catch ex As Exception
                MessageBox.Show("設定画面を開けませんでした", "エラー")
            End Try
        End If

        odlbBook.SetLogFontQuality(aokset.Screen.nListLogFontQuality)
        ReloadBooklist()
    End Sub

    ''' <summary>
    ''' Switches to the chosen profile, with mnuSk_profile1..8 giving 1..8. For a different profile
    ''' it shows the name overlay, saves the current books under the old number, switches and saves
    ''' profset, then loads the new profile into the same aokset. In every case the fonts are
    ''' reapplied and the list rebuilt, so choosing the active profile just refreshes it.
    ''' </summary>
    Private Sub mnuSk_profile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
                        mnuSk_profile.Click, _
                        mnuSk_profile1.Click, _
                        mnuSk_profile2.Click, _
                        mnuSk_profile3.Click, _
                        mnuSk_profile4.Click, _
                        mnuSk_profile5.Click, _
                        mnuSk_profile6.Click, _
                        mnuSk_profile7.Click, _
                        mnuSk_profile8.Click

        Dim m As Integer

        Select Case True
            Case sender Is mnuSk_profile1 : m = 1
            Case sender Is mnuSk_profile2 : m = 2
            Case sender Is mnuSk_profile3 : m = 3
            Case sender Is mnuSk_profile4 : m = 4
            Case sender Is mnuSk_profile5 : m = 5
            Case sender Is mnuSk_profile6 : m = 6
            Case sender Is mnuSk_profile7 : m = 7
            Case sender Is mnuSk_profile8 : m = 8
        End Select

        If profset.prof.nActiveProfile <> m Then
            Me.lblProfName.Text = profset.prof.profileName(m)
            If lblProfName.Text = "" Then lblProfName.Text = "本棚" & m
            pnlProfName.Left = (Me.ClientSize.Width - pnlProfName.Width) / 2
            pnlProfName.Top = (Me.ClientSize.Height - pnlProfName.Height) / 2
            pnlProfName.BringToFront()
            ' The list is hidden and Refresh paints the overlay before the save and load, so the
            ' profile name shows while they run.
            odlbBook.Visible = False
            pnlProfName.Visible = True

            Me.Refresh()
            ' This Save must run before nActiveProfile changes; otherwise the current books would
            ' be written under the new profile's number.
            aokset.Save(profset.prof.nActiveProfile)
            profset.prof.nActiveProfile = m
            profset.Save()
            ' Loads the new profile into the existing aokset object, which every later handler
            ' reads.
            aokset.Load(profset.prof.nActiveProfile)
        End If

        odlbBook.SetFont1Name(aokset.Screen.strListFont1)
        odlbBook.SetFont1Size(aokset.Screen.nListFontSize1)
        odlbBook.SetFont2Name(aokset.Screen.strListFont2)
        odlbBook.SetFont2Size(aokset.Screen.nListFontSize2)
        odlbBook.SetLogFontQuality(aokset.Screen.nListLogFontQuality)

        ReloadBooklist()
        pnlProfName.Visible = False
        odlbBook.Visible = True
        odlbBook.Focus()
    End Sub

    ''' <summary>
    ''' After a Yes (No is the default), removes every book of the active profile from the last
    ''' index down, then saves.
    ''' </summary>
    Private Sub mnuSk_profile_listclear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSk_profile_listclear.Click
        Dim m As Integer
        If MessageBox.Show("現在選択しているプロファイルの本を全てクリアします。よろしいですか？", "リストクリアの確認", _
                MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            For m = odlbBook.Items.Count - 1 To 0 Step -1
                aokset.RemoveBookitem(m)
            Next

            aokset.Save(profset.prof.nActiveProfile)
            ReloadBooklist()
        End If
    End Sub

    ''' <summary>
    ''' frmProf edits the active profile with both settings objects. Afterwards the list is emptied,
    ''' the possibly changed fonts are applied and the books reloaded. Any exception in this
    ''' sequence shows a single error box.
    ''' </summary>
    Private Sub mnuSk_profile_detail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSk_profile_detail.Click
        Try
            Dim frm As New frmProf
            frm.EditProfNo = profset.prof.nActiveProfile
            frm.SetSettingsObject(aokset)
            frm.SetProfileObject(profset)
            frm.ShowDialog()
            frm.Dispose()

            odlbBook.Items.Clear()
            odlbBook.SetFont1Name(aokset.Screen.strListFont1)
            odlbBook.SetFont1Size(aokset.Screen.nListFontSize1)
            odlbBook.SetFont2Name(aokset.Screen.strListFont2)
            odlbBook.SetFont2Size(aokset.Screen.nListFontSize2)
            odlbBook.SetLogFontQuality(aokset.Screen.nListLogFontQuality)
            ReloadBooklist()
        Catch ex As Exception
            MessageBox.Show("プロファイル設定画面を開けませんでした", "エラー")
        End Try
    End Sub

#End Region

End Class
