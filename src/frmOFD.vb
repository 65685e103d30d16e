' Implements a file-open dialog that lists the subfolders and the .txt or .koneko files of one
' directory, and lets the user pick several of them by checking items. LoadListView rebuilds the
' list from InitialDirectory. Clicking a folder or using the up menu changes InitialDirectory and
' reloads the list. The OK menu copies the checked entries into FileNameList and DirNameList and
' sets Result. Column widths are read from nColWidth on load and written back on close, so the
' same array can carry widths from one showing to the next.
Option Explicit On
Public Class frmOFD
    Public nColWidth(3) As Integer
    Public InitialDirectory As String
    Public IconSize As Integer
    Public FileNameList As New System.Collections.Generic.List(Of String)
    Public DirNameList As New System.Collections.Generic.List(Of String)
    Public Result As DialogResult
    Private _listupdatetimer As System.Windows.Forms.Timer

    ''' <summary>
    ''' Windows CE native call. A nonzero return means the key is down or was pressed since the last
    ''' call.
    ''' </summary>
    Public Declare Function GetAsyncKeyState Lib "coredll.dll" (ByVal vKey As Integer) As Short

    ''' <summary>
    ''' Sorts FileInfo entries by Name, ignoring case. Any other element type makes the CType cast
    ''' throw.
    ''' </summary>
    Public Class FileInfoComparerClass
        Implements System.Collections.IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) _
            As Integer Implements System.Collections.IComparer.Compare

            Dim fx As System.IO.FileInfo = CType(x, System.IO.FileInfo)
            Dim fy As System.IO.FileInfo = CType(y, System.IO.FileInfo)

            Dim comCaseInsensitive As System.Collections.IComparer
            comCaseInsensitive = New System.Collections.CaseInsensitiveComparer()

            Return comCaseInsensitive.Compare(fx.Name, fy.Name)
        End Function
    End Class
    ''' <summary>
    ''' Sorts DirectoryInfo entries the same way as FileInfoComparerClass.
    ''' </summary>
    Public Class DirectoryInfoComparerClass
        Implements System.Collections.IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) _
            As Integer Implements System.Collections.IComparer.Compare

            Dim fx As System.IO.DirectoryInfo = CType(x, System.IO.DirectoryInfo)
            Dim fy As System.IO.DirectoryInfo = CType(y, System.IO.DirectoryInfo)

            Dim comCaseInsensitive As System.Collections.IComparer
            comCaseInsensitive = New System.Collections.CaseInsensitiveComparer()

            Return comCaseInsensitive.Compare(fx.Name, fy.Name)
        End Function
    End Class
    ''' <summary>
    ''' Rebuilds lvFile from InitialDirectory. Sorted folders come first, then sorted files, and the
    ''' first item gets the selection and focus.
    ''' </summary>
    Private Sub LoadListView()
        Cursor.Current = Cursors.WaitCursor
        lvFile.Items.Clear()
        ' Strips a trailing separator so that GetDirectoryName below returns the parent folder
        ' rather than the same folder. A one-character path such as a root separator is left as it
        ' is.
        If 1 < InitialDirectory.Length Then
            If InitialDirectory.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
                InitialDirectory = System.IO.Path.GetDirectoryName(InitialDirectory)
            End If
        End If

        ' Walks up one level at a time until an existing directory is found. If no such directory
        ' is found, it stops at a path of length 1 or less.
        Do While 1 < InitialDirectory.Length
            If System.IO.Directory.Exists(InitialDirectory) Then
                Cursor.Current = Cursors.Default
                Exit Do
            Else
                InitialDirectory = System.IO.Path.GetDirectoryName(InitialDirectory)
            End If
        Loop
        If Not InitialDirectory.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
            lblPath.Text = InitialDirectory & System.IO.Path.DirectorySeparatorChar & "*.txt"
        Else
            lblPath.Text = InitialDirectory & "*.txt"
        End If

        Dim fileComparer As System.Collections.IComparer
        Dim dirComparer As System.Collections.IComparer
        dirComparer = New DirectoryInfoComparerClass()
        fileComparer = New FileInfoComparerClass()
        Dim di As System.IO.DirectoryInfo
        lvFile.BeginUpdate()
        di = New System.IO.DirectoryInfo(InitialDirectory)
        ' Folders get "(folder)" in column 1, and other code in this class uses that text to tell
        ' folders from files.
        Dim dia() As System.IO.DirectoryInfo = di.GetDirectories()
        Array.Sort(dia, dirComparer)
        Dim fia() As System.IO.FileInfo
        Dim lvi As ListViewItem
        For Each thedir As System.IO.DirectoryInfo In dia
            lvi = New ListViewItem(thedir.Name)
            lvi.SubItems.Add("(folder)")
            lvi.SubItems.Add("")
            lvi.ImageIndex = 1
            lvFile.Items.Add(lvi)
        Next
        dia = Nothing

        fia = di.GetFiles("*.*")
        Array.Sort(fia, fileComparer)
        For Each thefile As System.IO.FileInfo In fia
            ' The extension test lowercases the name first, so ".TXT" also matches.
            If thefile.Name.ToLower.EndsWith(".txt") Or thefile.Name.ToLower.EndsWith(".koneko") Then
                lvi = New ListViewItem(thefile.Name)
                ' The thresholds are 0.9 KB (921.6) and 0.9 MB (943718.4). For example, 900 bytes
                ' shows as "900", 1000 bytes shows as 1000/1024, or "1.0K", and 2,000,000 bytes
                ' shows as "1.9M".
                If thefile.Length < 921.6 Then
                    lvi.SubItems.Add(thefile.Length.ToString("#,##0"))
                ElseIf thefile.Length < 943718.4 Then
                    lvi.SubItems.Add((thefile.Length / 1024.0).ToString("#,##0.0K"))
                Else
                    lvi.SubItems.Add((thefile.Length / 1048576.0).ToString("#,##0.0M"))
                End If
                lvi.SubItems.Add(thefile.LastWriteTime.ToString("yyyy/MM/dd HH:mm:ss"))
                lvi.ImageIndex = 0
                lvFile.Items.Add(lvi)
            End If
        Next
        fia = Nothing

        lvFile.EndUpdate()
        If 0 < lvFile.Items.Count Then
            lvFile.Focus()
            lvFile.Items(0).Selected = True
            lvFile.Items(0).Focused = True
        End If
        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Saves the user's column widths so the caller can read them back and pass them to the next
    ''' instance.
    ''' </summary>
    Private Sub frmOFD_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        nColWidth(0) = lvFile.Columns(0).Width
        nColWidth(1) = lvFile.Columns(1).Width
        nColWidth(2) = lvFile.Columns(2).Width

    End Sub

    Private Sub frmOFD_Load(ByVal sender As Object, _
                                ByVal e As System.EventArgs) Handles Me.Load
        ' Defaults to Cancel, so closing the form any way other than the OK menu reports a cancel.
        Result = Windows.Forms.DialogResult.Cancel

        Me.Text = "青空子猫-本を開く"
        lvFile.Activation = ItemActivation.OneClick

        ' Keeps the name column at least 30 pixels wide, for example when nColWidth was never
        ' filled.
        If nColWidth(0) < 30 Then nColWidth(0) = 30
        lvFile.Columns(0).Width = nColWidth(0)
        lvFile.Columns(1).Width = nColWidth(1)
        lvFile.Columns(2).Width = nColWidth(2)

        ' The timer starts disabled. lvFile_ItemActivate enables it to reload the list after a
        ' folder is clicked.
        _listupdatetimer = New Timer
        _listupdatetimer.Enabled = False
        AddHandler _listupdatetimer.Tick, AddressOf _listupdatetimer_Tick

        ' An IconSize of 16 selects the 16-pixel image list. Any other value selects the 32-pixel
        ' list.
        If IconSize = 16 Then
            lvFile.SmallImageList = imgFile16
        Else
            lvFile.SmallImageList = imgFile32
        End If

        LoadListView()

    End Sub

    ''' <summary>
    ''' With one-click activation, a single click on a folder opens it. Holding Ctrl skips
    ''' navigation, so the folder can be checked instead of opened.
    ''' </summary>
    Private Sub lvFile_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvFile.ItemActivate
        Dim lvi As ListViewItem = lvFile.FocusedItem
        If lvi Is Nothing Then Exit Sub
        If lvi.SubItems(1).Text = "(folder)" Then
            If Not GetAsyncKeyState(System.Windows.Forms.Keys.ControlKey) = 0 Then Exit Sub
            If Not InitialDirectory.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
                InitialDirectory = InitialDirectory & System.IO.Path.DirectorySeparatorChar
            End If
            ' No trailing separator is left after the folder name, so mnuOfd_up can go up with
            ' GetDirectoryName.
            InitialDirectory = InitialDirectory & lvi.Text
            lvi.Checked = Not lvi.Checked
            ' The reload is left to a timer tick so the list is not cleared inside its own
            ' ItemActivate handler; this BeginUpdate is matched by the EndUpdate in the timer's tick.
            lvFile.BeginUpdate()
            _listupdatetimer.Enabled = True
        End If
    End Sub

    Private Sub lvFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvFile.KeyDown
        '---文字キーが押されたとき---
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Return
                Dim lvi As ListViewItem = lvFile.FocusedItem
                If lvi Is Nothing Then Exit Sub
                If lvi.SubItems(1).Text = "(folder)" Then
                End If
        End Select
    End Sub

    Private Sub lvFile_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lvFile.KeyPress
    End Sub
    ''' <summary>
    ''' The timer is disabled first so the reload runs once per click. LoadListView's own
    ''' BeginUpdate/EndUpdate pair nests inside the one opened in lvFile_ItemActivate.
    ''' </summary>
    Private Sub _listupdatetimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        _listupdatetimer.Enabled = False
        LoadListView()
        lvFile.EndUpdate()
    End Sub

    Private Sub mnuOfd_up_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOfd_up.Click
        ' LoadListView has already removed any trailing separator, so GetDirectoryName here yields
        ' the parent folder.
        If 1 < InitialDirectory.Length Then
            InitialDirectory = System.IO.Path.GetDirectoryName(InitialDirectory)
            LoadListView()
        End If
    End Sub

    ''' <summary>
    ''' Adds each checked item to DirNameList or FileNameList, using its full path. Checked folders
    ''' need confirmation because their whole subtree will be read. If nothing is checked, a warning
    ''' is shown and the dialog stays open.
    ''' </summary>
    Private Sub mnuOfd_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOfd_ok.Click

        Dim i As Integer
        Dim folder_count As Integer
        Dim file_count As Integer
        folder_count = 0
        file_count = 0

        For i = 0 To lvFile.Items.Count - 1
            If lvFile.Items(i).Checked Then
                If lvFile.Items(i).SubItems(1).Text = "(folder)" Then
                    folder_count = folder_count + 1
                    DirNameList.Add(System.IO.Path.Combine(InitialDirectory, lvFile.Items(i).Text))
                Else
                    file_count = file_count + 1
                    FileNameList.Add(System.IO.Path.Combine(InitialDirectory, lvFile.Items(i).Text))
                End If
            End If
        Next
        If 0 < folder_count Then
            If MessageBox.Show("対象にフォルダが選択されています。" & _
                               "そのフォルダ以下の全て(サブフォルダの先も含む" & _
                               "全て)のテキストファイルが対象になります。" & _
                               "このまま読み込みますか?", "実行の確認", _
                               MessageBoxButtons.OKCancel, _
                               MessageBoxIcon.Question, _
                               MessageBoxDefaultButton.Button2) = _
                               Windows.Forms.DialogResult.Cancel Then
                ' On cancel, both lists are emptied so the next OK starts clean, and the dialog
                ' stays open.
                FileNameList.Clear()
                DirNameList.Clear()
                Exit Sub
            End If
        ElseIf file_count = 0 Then
            MessageBox.Show("読み込み対象が選択されていません。" & _
                               "読み込みたいファイルにチェックを入れて、決定を押してください。", "エラー", _
                               MessageBoxButtons.OK, _
                               MessageBoxIcon.Warning, _
                               MessageBoxDefaultButton.Button1)
            Exit Sub
        End If
        ' Result becomes OK only here, after at least one item is checked and any folder prompt is
        ' accepted.
        Result = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub
End Class
