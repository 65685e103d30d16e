' A form that shows a book's text on its first tab and one image per extra tab. Each image's file
' name is taken from strFileNameList and joined to the directory of the book file. Before Load
' runs, the caller must set the settings object, nBook, strContent and strFileNameList. Load
' builds the tabs and then calls tabctl_SelectedIndexChanged, and the scale toggle and Resize call
' it again to rebuild the current tab. One PictureBox and one Label are moved onto whichever tab
' is selected. Dragging the picture scrolls the page, and the Up and Down keys scroll it by an
' eighth of the page height.
Imports System.IO


Public Class frmContents
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化処理を追加します。
        AddHandler pic.MouseDown, AddressOf pic_MouseDown
    End Sub


    '=============================
    ' 外部インターフェース
    '	・フォームが内包する構造体・クラスの設定
    '=============================
    Private aokset As aokoneko_settings
    ''' <summary>
    ''' Must be called before the form loads, because Load reads the book's file name and the scale
    ''' setting from this object.
    ''' </summary>
    Public Sub SetSettingsObject(ByRef obj As aokoneko_settings)
        aokset = obj
    End Sub

    '=============================
    ' 外部インターフェース
    '	・フォームが内包する構造体・クラスの設定
    '=============================
    Public nBook As Long    '呼び出し元からの情報伝達用変数(書籍インデックス番号)
    ''' <summary>
    ''' Set to True only at the end of Load and back to False on Close. This stops Resize from
    ''' rebuilding the view before the image tabs exist or while the form is closing.
    ''' </summary>
    Private bResizeOk As Boolean
    Public strContent As String
    ''' <summary>
    ''' Image file names, where element i is shown on tab i+1. Tab 0 is always the text.
    ''' </summary>
    Public strFileNameList As New List(Of String)
    Private strPath As String

    ' 画像移動用変数
    Private ptDrag As Point

    ''' <summary>
    ''' Imported from coredll.dll, the Windows CE system library. It is used only to read the
    ''' vertical scroll bar width, which is subtracted when a scaled image will need vertical
    ''' scrolling.
    ''' </summary>
    Private Declare Function GetSystemMetrics Lib "coredll.dll" (ByVal nIndex As Int32) As Int32

    Const SM_CYHSCROLL = 3
    Const SM_CXVSCROLL = 2

    '=============================
    ' メニュー[タブページ送り]
    Private Sub mnuCt_tabpage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCt_tabpage.Click
        ' Paging does nothing when only the text tab exists, and it wraps from the last tab back
        ' to the text tab. For example, with 3 tabs, index 2 goes to 0.
        If (1 < tabctl.TabPages.Count) Then
            If ((tabctl.TabPages.Count - 1) <= tabctl.SelectedIndex) Then
                tabctl.SelectedIndex = 0
            Else
                tabctl.SelectedIndex += 1
            End If
        End If
    End Sub

    '=============================
    ' 
	' メニュー[メニュー][テキストのコピー]
    Private Sub mnuCt_menu_copy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCt_menu_copy.Click
        ' Copies only the selection when there is one, and otherwise the whole text.
        If (0 < (txtText.SelectionLength)) Then
            Clipboard.SetDataObject(txtText.SelectedText)
        Else
            Clipboard.SetDataObject(txtText.Text)
        End If
    End Sub

    '=============================
    ' 
    Private Sub mnuCt_menu_close_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCt_menu_close.Click
        Me.Close()
    End Sub

    '=============================
    '
    Private Sub tabctl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabctl.SelectedIndexChanged

        Dim nSelTab As Integer = tabctl.SelectedIndex

        ' Index 0 is the text tab. Any other index n shows strFileNameList(n - 1).
        Select Case nSelTab
            Case 0
                ' タブ1: 本文表示
                Me.mnuCt_menu_copy.Enabled = True
                Me.mnuCt_menu_picopen.Enabled = False
                Me.mnuCt_menu_scale.Enabled = False

                pic.Visible = False
                lbl.Visible = False
            Case Else
                ' タブ2以降: 画像表示
                Me.mnuCt_menu_copy.Enabled = False
                Me.mnuCt_menu_picopen.Enabled = True
                Me.mnuCt_menu_scale.Enabled = True

                ' 前回、選択されていたtabpage上にある描画対象を破棄
                pic.Parent = Nothing
                If (Not (pic.Image Is Nothing)) Then pic.Image.Dispose()
                pic.Image = Nothing

                lbl.Parent = Nothing
                ' strPath already ends with a directory separator, so the file name is appended
                ' directly.
                If (Not (File.Exists(strPath & strFileNameList.Item(nSelTab - 1)))) Then
                    ' ファイルが見つからない場合
                    lbl.Location = New Point(0, 0)
                    lbl.Size = tabctl.TabPages(nSelTab).Size
                    lbl.Text = strFileNameList.Item(nSelTab - 1) & " の読み込み時エラー。ファイルが見つかりません。"
                    lbl.Parent = tabctl.TabPages(nSelTab)
                    lbl.Visible = True
                Else
                    'ファイルが見つかった場合
                    Dim bmp As Bitmap = Nothing
                    Try
                        bmp = New Bitmap(strPath & strFileNameList.Item(nSelTab - 1))

                        If ( Me.mnuCt_menu_scale.Checked ) Then
                            ' 縮小表示有効時
                            ' 表示画像の表示サイズを画面領域幅に調整
                            Dim sizescale As Size

                            ' Only images wider than the page are shrunk. Narrower images keep
                            ' their natural size and are never enlarged.
                            If ( tabctl.TabPages.Item(nSelTab).Width < bmp.Width ) Then
                                ' 縮小すべき時
                                If ( (tabctl.TabPages.Item(nSelTab).Height) < (bmp.Height*(tabctl.TabPages(nSelTab).Width/bmp.Width))) Then
                                    '  縦スクロール有
                                    sizescale.Width = tabctl.TabPages.Item(nSelTab).Width - GetSystemMetrics(SM_CXVSCROLL)
                                Else
                                    '  縦スクロール無
                                    sizescale.Width = tabctl.TabPages.Item(nSelTab).Width
                                End If
                                ' The height keeps the aspect ratio by using the same ratio that
                                ' was applied to the width.
                                sizescale.Height = bmp.Height * (sizescale.Width / bmp.Width)
                            Else
                                sizescale = bmp.Size
                            End If

                            Dim bmpscale As Bitmap
                            Dim g As Graphics

                            bmpscale = New Bitmap(sizescale.Width, sizescale.Height)
                            g = Graphics.FromImage(bmpscale)

                            Dim rect As Rectangle
                            Dim rectdst As Rectangle
                            rect = New Rectangle(0, 0, bmp.Width, bmp.Height)
                            rectdst = New Rectangle(0, 0, bmpscale.Width, bmpscale.Height)
                            ' Draws the whole source rectangle into the smaller bitmap, so the
                            ' image is resampled rather than cropped.
                            g.DrawImage(bmp, rectdst, rect, GraphicsUnit.Pixel)

                            pic.Size = bmpscale.Size
                            pic.SizeMode = PictureBoxSizeMode.Normal
                            pic.Image = bmpscale
                            pic.Parent = tabctl.TabPages(nSelTab)
                            pic.Location = New Point(0, 0)
                            pic.Visible = True

                            g.Dispose()
                            ' The full-size bitmap is freed once the scaled copy exists. The
                            ' picture box now owns bmpscale, which is released on the next tab
                            ' rebuild or when the form closes.
                            bmp.Dispose()
                        Else
                            ' 縮小表示無効時
                            pic.Size = bmp.Size
                            pic.SizeMode = PictureBoxSizeMode.Normal
                            ' Unscaled, the picture box holds bmp itself, so bmp is not disposed
                            ' here.
                            pic.Image = bmp
                            pic.Parent = tabctl.TabPages(nSelTab)
                            pic.Location = New Point(0, 0)
                            pic.Visible = True
                        End If

                    Catch ex As Exception
                        ' 読み込みエラー時のフォールバック処理
                        If bmp IsNot Nothing AndAlso pic.Image IsNot bmp Then bmp.Dispose()
                        lbl.Location = New Point(0, 0)
                        lbl.Size = tabctl.TabPages(nSelTab).Size
                        lbl.Text = strFileNameList.Item(nSelTab - 1) & " の読み込み時エラー。画像ピクセルサイズが大きな画像は読み込めません。[メニュー] > [画像ビューアで開く] の外部ツールで開けるかもしれません。"
                        lbl.Parent = tabctl.TabPages(nSelTab)
                        lbl.Visible = True
                    End Try

                End If
        End Select
    End Sub

    '=============================
    '
    Private Sub frmContents_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        bResizeOk = False
        ' Releases the last bitmap held by the shared picture box. Clearing bResizeOk first stops
        ' Resize from rebuilding the view during teardown.
        If (Not (pic.Image Is Nothing)) Then pic.Image.Dispose()
    End Sub

    '=============================
    '
    Private Sub frmContents_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim nSelTab As Integer = tabctl.SelectedIndex

        Select Case e.KeyCode
            Case Keys.Down
                ' The AutoScrollPosition getter returns negative offsets, but the setter expects
                ' positive ones, so the current values are negated. The step is one eighth of the
                ' page height. For example, a 600-high page moves by 75 pixels.
                tabctl.TabPages(nSelTab).AutoScrollPosition = New Point(0 - tabctl.TabPages(nSelTab).AutoScrollPosition.X, 0 - tabctl.TabPages(nSelTab).AutoScrollPosition.Y + (tabctl.TabPages(nSelTab).Height / 8))
            Case Keys.Up
                tabctl.TabPages(nSelTab).AutoScrollPosition = New Point(0 - tabctl.TabPages(nSelTab).AutoScrollPosition.X, 0 - tabctl.TabPages(nSelTab).AutoScrollPosition.Y - (tabctl.TabPages(nSelTab).Height / 8))
        End Select
    End Sub

    '=============================
    '
    Private Sub frmContents_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' strPath  : 内部情報 => 書籍の絶対パス情報
        strPath = Path.GetDirectoryName(aokset.bookitem_filename(nBook)) & Path.DirectorySeparatorChar

        ' 表示設定の読み込み-----------------------
        Me.mnuCt_menu_scale.Checked = aokset.Misc.bPicViewScale
        pic.Visible = False
        lbl.Visible = False

        ' The first tab comes from the form designer. Image tabs are appended after it, so tab n
        ' is titled with strFileNameList(n - 1).
        For n As Integer = 1 To Me.strFileNameList.Count
            'ページ分だけタブページ/書籍挿絵分だけTabPageを追加
            tabctl.TabPages.Add(New TabPage())
            'タブページの名前の設定
            tabctl.TabPages.Item(n).Text = strFileNameList(n - 1)
            ' AutoScroll lets images larger than the page be scrolled with scroll bars, the keys
            ' or dragging.
            tabctl.TabPages.Item(n).AutoScroll = True
        Next

        '本文の表示
        Me.txtText.Text = Me.strContent
        '最初のTabを表示する
        Me.tabctl.SelectedIndex = 0

        ' Tab paging is enabled only when at least one image tab exists.
        If (1 < Me.tabctl.TabPages.Count) Then
            ' 画像があるならばタブ機能を有効にする
            Me.mnuCt_tabpage.Enabled = True
        Else
            Me.mnuCt_tabpage.Enabled = False
        End If

        'ページ送りの機能を使える
        bResizeOk = True
        ' The index was 0 already, so the tab's menu items are set here.
        tabctl_SelectedIndexChanged(Nothing, Nothing)

    End Sub

    '=============================
    '
    Private Sub mnuCt_menu_picopen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCt_menu_picopen.Click

        Dim nSelTab As Integer = tabctl.SelectedIndex
        ' Opens the current tab's image file with its associated program. This menu item is
        ' enabled only on image tabs, so nSelTab - 1 is a valid list index.
        Process.Start(strPath & strFileNameList.Item(nSelTab - 1), "")

    End Sub

    '=============================
    '
    Private Sub mnuCt_menu_scale_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCt_menu_scale.Click

        Me.mnuCt_menu_scale.Checked = Not Me.mnuCt_menu_scale.Checked
        ' The new state is stored back into the settings, and the current tab is redrawn at once
        ' in the new mode.
        aokset.Misc.bPicViewScale = Me.mnuCt_menu_scale.Checked
        tabctl_SelectedIndexChanged(Nothing, Nothing)

    End Sub


    'Resize: コントロールの大きさを変える
    '=============================
    '
    Private Sub frmContents_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If (bResizeOk) Then
            ' The tab control is made to fill the client area, and the current tab is then rebuilt
            ' so that scaling uses the new page width.
            tabctl.Bounds = Me.ClientRectangle
            tabctl_SelectedIndexChanged(Nothing, Nothing)
        End If
    End Sub

    ' 画像のドラッグ移動
    Private _bDragging As Boolean = False
    Private _mouseDownPos As Point
    Private _mouseDownScroll As Point

    '=============================
    '
    Private Sub pic_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        _bDragging = True
        ' MousePosition is in screen coordinates, so movement is measured independently of the
        ' picture's own scrolling.
        _mouseDownPos = MousePosition
        _mouseDownScroll = tabctl.TabPages(tabctl.SelectedIndex).AutoScrollPosition
    End Sub

    '=============================
    '
    Private Sub pic_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pic.MouseMove
        If _bDragging Then
            Dim p As Point
            ' The new offset is the starting offset, negated for the same reason as in the key
            ' handler, plus the cursor's travel. For example, starting 100 pixels down and moving
            ' the cursor up 30 gives Y = 130, so the image follows the cursor.
            p = New Point(-_mouseDownScroll.X + (_mouseDownPos.X - MousePosition.X), _
                          -_mouseDownScroll.Y + (_mouseDownPos.Y - MousePosition.Y))
            tabctl.TabPages(tabctl.SelectedIndex).AutoScrollPosition = p
            ' Repaints immediately, so the image tracks the cursor during the drag.
            Me.Refresh()
        End If
    End Sub

    '=============================
    '
    Private Sub pic_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pic.MouseUp
        If _bDragging Then
            _bDragging = False
        End If
    End Sub

End Class
