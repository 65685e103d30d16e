''' <summary>
''' Shows a pop-up menu form that mirrors the viewer form's context menu and reports which command
''' the user picked. The caller fills the public fields first (settings object, book index, font
''' list, debug flag and the viewer form). Load starts a one-tick timer. The tick wires a shared
''' click router to every designer menu item, then ShowMenu builds the font submenus and check marks
''' from the current settings. Each click either writes a font setting straight into aokset or maps
''' the item to its twin on frmView_obj, then closes the form so the caller can read
''' SelectedMenuItem and SelectedMenuGroup.
''' </summary>
Public Class frmMenu
    Public aokset As aokoneko_settings
    Public nBook As Long
    Public strFontList As List(Of String)
    Public bDebugDraw As Boolean
    Public frmView_obj As frmView = Nothing

    ''' <summary>結果返し</summary>
    Public SelectedMenuItem As MenuItem = Nothing
    ''' <summary>
    ''' Font-value clicks set only this group field and leave SelectedMenuItem as Nothing. The
    ''' caller can therefore tell "font setting already changed" apart from a command it still has
    ''' to run.
    ''' </summary>
    Public SelectedMenuGroup As MenuItem = Nothing


    ''' <summary>
    ''' Rebuilds every dynamic submenu from scratch on each call, because of the Clear calls. Items
    ''' are checked by comparing each value with the current setting. If a setting holds a value the
    ''' list does not offer, such as an odd line margin like 5 against the 0,2,…,30 list, no item in
    ''' that submenu is checked.
    ''' </summary>
    Private Sub ShowMenu()
        '■ページしおりメニュー

        '指定しおり以降の表示
        mnuCx_page_jump1.Enabled = False
        mnuCx_page_jump2.Enabled = False
        mnuCx_page_jump3.Enabled = False

        ' A bookmark slot of -1 is treated as empty, so a jump item is enabled only when slots 0,
        ' 1 or 2 of this book hold a position.
        If aokset.bookitem_bookmarklist(nBook, 0) <> -1 Then
            mnuCx_page_jump1.Enabled = True
        End If
        If aokset.bookitem_bookmarklist(nBook, 1) <> -1 Then
            mnuCx_page_jump2.Enabled = True
        End If
        If aokset.bookitem_bookmarklist(nBook, 2) <> -1 Then
            mnuCx_page_jump3.Enabled = True
        End If

        '■フォントメニュー
        'フォント名選択
        mnuCx_font_base.MenuItems.Clear()

        ' These items are created after Timer1_Tick has run the wiring pass, so they get only
        ' their own handler and never reach mnuCx_Click.
        For Each strFontName As String In strFontList
            Dim item As New MenuItem
            item.Text = strFontName
            ' CompareTo is culture-sensitive; only a result of 0 marks the font currently in use.
            If strFontName.CompareTo(aokset.Screen.strBaseFont) = 0 Then
                item.Checked = True
            End If
            AddHandler item.Click, AddressOf mnuCx_font_basefont_Click
            mnuCx_font_base.MenuItems.Add(item)
        Next


        'フォントサイズ
        mnuCx_font_basesize.MenuItems.Clear()

        ' Gives 25 items, "6p" through "30p". The "p" suffix is stripped again in
        ' mnuCx_font_basesize_Click, so the text format and the parser must stay in step.
        For i = 6 To 30
            Dim item As New MenuItem
            item.Text = i.ToString & "p"
            If aokset.Screen.nBaseFontSize = i Then
                item.Checked = True
            End If
            AddHandler item.Click, AddressOf mnuCx_font_basesize_Click
            mnuCx_font_basesize.MenuItems.Add(item)
        Next

        'マージン（文字間隔）
        mnuCx_font_moji.MenuItems.Clear()

        ' Gives 17 items from "-8pixel" to "8pixel"; negative spacing is allowed here.
        For i = -8 To 8
            Dim item As New MenuItem

            item.Text = i.ToString & "pixel"
            If aokset.Screen.moji_margin = i Then
                item.Checked = True
            End If
            AddHandler item.Click, AddressOf mnuCx_font_basemoji_Click
            mnuCx_font_moji.MenuItems.Add(item)
        Next

        'マージン（行間隔）
        mnuCx_font_gyo.MenuItems.Clear()

        ' Step 2 gives 16 even values, 0 to 30.
        For i = 0 To 30 Step 2
            Dim item As New MenuItem

            item.Text = i.ToString & "pixel"
            If aokset.Screen.gyo_margin = i Then
                item.Checked = True
            End If
            AddHandler item.Click, AddressOf mnuCx_font_basegyo_Click
            mnuCx_font_gyo.MenuItems.Add(item)
        Next

        'ルビフォント名
        mnuCx_font_ruby.MenuItems.Clear()

        For Each strFontName As String In strFontList
            Dim item As New MenuItem
            item.Text = strFontName
            If strFontName.CompareTo(aokset.Screen.strRubyFont) = 0 Then
                item.Checked = True
            End If
            AddHandler item.Click, AddressOf mnuCx_font_rubyfont_Click
            mnuCx_font_ruby.MenuItems.Add(item)
        Next


        'ルビフォントサイズ
        mnuCx_font_rubysize.MenuItems.Clear()

        ' Gives 13 ruby sizes, "4p" to "16p".
        For i = 4 To 16
            Dim item As New MenuItem
            item.Text = i.ToString & "p"
            If aokset.Screen.nRubyFontSize = i Then
                item.Checked = True
            End If
            AddHandler item.Click, AddressOf mnuCx_font_rubysize_Click
            mnuCx_font_rubysize.MenuItems.Add(item)
        Next

        'マージン（ルビ行間隔）
        mnuCx_font_rubygyo.MenuItems.Clear()

        ' Gives -4, -2, 0, … 10, which is 8 items.
        For i = -4 To 10 Step 2
            Dim item As New MenuItem

            item.Text = i.ToString & "pixel"
            If aokset.Screen.rubygyo_margin = i Then
                item.Checked = True
            End If
            AddHandler item.Click, AddressOf mnuCx_font_rubygyo_Click
            mnuCx_font_rubygyo.MenuItems.Add(item)
        Next

        'マージン（枠）
        mnuCx_font_margin.MenuItems.Clear()

        ' Gives 11 frame margins, 5 to 15 pixels.
        For i = 5 To 15
            Dim item As New MenuItem

            item.Text = i.ToString & "pixel"
            If aokset.Screen.margin = i Then
                item.Checked = True
            End If
            AddHandler item.Click, AddressOf mnuCx_font_margin_Click
            mnuCx_font_margin.MenuItems.Add(item)
        Next

        'ボールド体
        mnuCx_font_basebold.Checked = False
        ' A style value of 1 is shown as bold; any other value leaves the item unchecked.
        If aokset.Screen.nBaseFontStyle = 1 Then
            mnuCx_font_basebold.Checked = True
        End If
        mnuCx_font_rubybold.Checked = False
        If aokset.Screen.nRubyFontStyle = 1 Then
            mnuCx_font_rubybold.Checked = True
        End If

        '■表示内容メニュー
        '現在位置バーの表示
        mnuCx_disp_progress.Checked = aokset.Screen.bProgress

        '本の名前を表示
        mnuCx_disp_showbookname.Enabled = mnuCx_disp_progress.Checked
        mnuCx_disp_showbookname.Checked = aokset.Screen.bShowBookName

        '青空文庫形式で表示
        mnuCx_disp_aozora.Checked = aokset.Screen.bAozoraStyle
        '処理対象外タグは隠す
        mnuCx_disp_etctag.Checked = aokset.Screen.bAozoraTagNodisp

        '色の反転
        mnuCx_disp_invertcolor.Checked = aokset.Screen.bInvertColor

        'デバッグ枠付き表示
        mnuCx_disp_debugframe.Checked = Me.bDebugDraw
    End Sub

    ''' <summary>
    ''' Each font handler below follows the same steps: read the clicked item's text, write it into
    ''' the shared settings object, point SelectedMenuGroup at the viewer's font menu, and close.
    ''' </summary>
    Private Sub mnuCx_font_basefont_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'TAB5 > ベース・フォント
        Dim item As MenuItem
        item = CType(sender, MenuItem)
        Me.aokset.Screen.strBaseFont = item.Text
        SelectedMenuGroup = frmView_obj.mnuCx_font
        Me.Close()
    End Sub
    Private Sub mnuCx_font_basesize_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'TAB5 > ベース・サイズ
        Dim item As MenuItem
        item = CType(sender, MenuItem)
        ' The text is turned back into a number: "12p" becomes "12" after Replace, and CInt gives
        ' 12.
        Me.aokset.Screen.nBaseFontSize = CInt(item.Text.Replace("p", ""))
        SelectedMenuGroup = frmView_obj.mnuCx_font
        Me.Close()
    End Sub
    Private Sub mnuCx_font_basegyo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'TAB5 > ベース・行間
        Dim item As MenuItem
        item = CType(sender, MenuItem)
        ' "-4pixel" becomes "-4" after Replace, and CLng gives -4. The same parsing is used by the
        ' other pixel handlers.
        Me.aokset.Screen.gyo_margin = CLng(item.Text.Replace("pixel", ""))
        SelectedMenuGroup = frmView_obj.mnuCx_font
        Me.Close()
    End Sub
    Private Sub mnuCx_font_basemoji_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'TAB5 > ベース・文字間隔
        Dim item As MenuItem
        item = CType(sender, MenuItem)
        Me.aokset.Screen.moji_margin = CLng(item.Text.Replace("pixel", ""))
        SelectedMenuGroup = frmView_obj.mnuCx_font
        Me.Close()
    End Sub

    Private Sub mnuCx_font_rubyfont_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'TAB5 > ルビ・フォント
        Dim item As MenuItem

        item = CType(sender, MenuItem)

        Me.aokset.Screen.strRubyFont = item.Text
        SelectedMenuGroup = frmView_obj.mnuCx_font
        Me.Close()
    End Sub

    Private Sub mnuCx_font_rubysize_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'TAB5 > ルビ・サイズ
        Dim item As MenuItem

        item = CType(sender, MenuItem)
        ' CSng parses the size text, for example "10p" becomes 10.
        Me.aokset.Screen.nRubyFontSize = CSng(item.Text.Replace("p", ""))
        SelectedMenuGroup = frmView_obj.mnuCx_font
        Me.Close()
    End Sub

    Private Sub mnuCx_font_rubygyo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'TAB5 > ルビ・行間
        Dim item As MenuItem

        item = CType(sender, MenuItem)
        Me.aokset.Screen.rubygyo_margin = CLng(item.Text.Replace("pixel", ""))
        SelectedMenuGroup = frmView_obj.mnuCx_font
        Me.Close()
    End Sub

    Private Sub mnuCx_font_margin_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'TAB5 > マージン
        Dim item As MenuItem

        item = CType(sender, MenuItem)
        Me.aokset.Screen.margin = CLng(item.Text.Replace("pixel", ""))
        SelectedMenuGroup = frmView_obj.mnuCx_font
        Me.Close()
    End Sub
    ''' <summary>
    ''' Routes every designer-defined item by comparing its caption with each known item's Text, in
    ''' order. The first match wins, so two items with the same caption would always resolve to the
    ''' earlier branch. A caption with no match leaves both result fields untouched, and the form
    ''' still closes.
    ''' </summary>
    Private Sub mnuCx_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim item As MenuItem
        Dim str1 As String
        '全てのメニュー操作はmnuCx_clickへルーティング

        item = CType(sender, MenuItem)
        str1 = item.Text
        If str1 = mnuCx_fullscreen.Text Then
            SelectedMenuGroup = frmView_obj.mnuCx_fullscreen
            SelectedMenuItem = frmView_obj.mnuCx_fullscreen
        ElseIf str1 = mnuCx_close.Text Then
            SelectedMenuGroup = frmView_obj.mnuCx_close
            SelectedMenuItem = frmView_obj.mnuCx_close
        ElseIf str1 = mnuCx_saveclose.Text Then
            SelectedMenuGroup = frmView_obj.mnuCx_saveclose
            SelectedMenuItem = frmView_obj.mnuCx_saveclose

        ElseIf str1 = mnuCx_page_start.Text Then
            SelectedMenuGroup = frmView_obj.mnuCx_page
            SelectedMenuItem = frmView_obj.mnuCx_page_start

        ElseIf str1 = mnuCx_page_end.Text Then
            SelectedMenuGroup = frmView_obj.mnuCx_page
            SelectedMenuItem = frmView_obj.mnuCx_page_end
        ElseIf str1 = mnuCx_page_jump1.Text Then
            SelectedMenuGroup = frmView_obj.mnuCx_page
            SelectedMenuItem = frmView_obj.mnuCx_page_jump1
        ElseIf str1 = mnuCx_page_jump2.Text Then
            SelectedMenuGroup = frmView_obj.mnuCx_page
            SelectedMenuItem = frmView_obj.mnuCx_page_jump2
        ElseIf str1 = mnuCx_page_jump3.Text Then
            SelectedMenuGroup = frmView_obj.mnuCx_page
            SelectedMenuItem = frmView_obj.mnuCx_page_jump3
        ElseIf str1 = mnuCx_page_mark1.Text Then
            SelectedMenuGroup = frmView_obj.mnuCx_page
            SelectedMenuItem = frmView_obj.mnuCx_page_mark1
        ElseIf str1 = mnuCx_page_mark2.Text Then
            SelectedMenuGroup = frmView_obj.mnuCx_page
            SelectedMenuItem = frmView_obj.mnuCx_page_mark2
        ElseIf str1 = mnuCx_page_mark3.Text Then
            SelectedMenuGroup = frmView_obj.mnuCx_page
            SelectedMenuItem = frmView_obj.mnuCx_page_mark3

        ElseIf str1 = mnuCx_font_basebold.Text Then
            ' Toggles the style: 0 becomes 1, and any other value, 1 included, becomes 0. The
            ' setting changes here, before the caller sees the result.
            If aokset.Screen.nBaseFontStyle = 0 Then
                aokset.Screen.nBaseFontStyle = 1
            Else
                aokset.Screen.nBaseFontStyle = 0
            End If
            SelectedMenuGroup = frmView_obj.mnuCx_font
            SelectedMenuItem = frmView_obj.mnuCx_font_basebold
        ElseIf str1 = mnuCx_font_rubybold.Text Then
            If aokset.Screen.nRubyFontStyle = 0 Then
                aokset.Screen.nRubyFontStyle = 1
            Else
                aokset.Screen.nRubyFontStyle = 0
            End If
            SelectedMenuGroup = frmView_obj.mnuCx_font
            SelectedMenuItem = frmView_obj.mnuCx_font_rubybold

        ElseIf str1 = mnuCx_tateyoko.Text Then
            SelectedMenuGroup = frmView_obj.mnuCx_tateyoko
            SelectedMenuItem = frmView_obj.mnuCx_tateyoko

        ElseIf str1 = mnuCx_disp_progress.Text Then
            SelectedMenuGroup = frmView_obj.mnuCx_disp
            SelectedMenuItem = frmView_obj.mnuCx_disp_progress
        ElseIf str1 = mnuCx_disp_showbookname.Text Then
            SelectedMenuGroup = frmView_obj.mnuCx_disp
            SelectedMenuItem = frmView_obj.mnuCx_disp_showbookname
        ElseIf str1 = mnuCx_disp_aozora.Text Then
            SelectedMenuGroup = frmView_obj.mnuCx_disp
            SelectedMenuItem = frmView_obj.mnuCx_disp_aozora
        ElseIf str1 = mnuCx_disp_etctag.Text Then
            SelectedMenuGroup = frmView_obj.mnuCx_disp
            SelectedMenuItem = frmView_obj.mnuCx_disp_etctag
        ElseIf str1 = mnuCx_disp_invertcolor.Text Then
            SelectedMenuGroup = frmView_obj.mnuCx_disp
            SelectedMenuItem = frmView_obj.mnuCx_disp_invertcolor
        ElseIf str1 = mnuCx_disp_debugframe.Text Then
            SelectedMenuGroup = frmView_obj.mnuCx_disp
            SelectedMenuItem = frmView_obj.mnuCx_disp_debugframe


        End If

        '強制終了
        Me.Close()
        Return
    End Sub

    ''' <summary>
    ''' Cancel closes without setting either result field, so both stay Nothing unless an earlier
    ''' click set them.
    ''' </summary>
    Private Sub mnu_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_cancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Fires before the caller's setup is read, so the real work is moved to Timer1_Tick.
    ''' </summary>
    Private Sub frmMenu_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The timer with the shortest interval defers wiring and ShowMenu until after Load
        ' returns, so callers can set the public fields before showing the form.
        Timer1.Interval = 1
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Turning the timer off first makes the wiring and ShowMenu run only once. A second pass would
    ''' attach mnuCx_Click again, and each click would then run the router twice.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        'メニューアイテムに動的にclickイベントをつける
        Timer1.Enabled = False

        ' Only the top level is walked here; SetMenuHandler goes down into the deeper levels.
        For Each oneMenu As MenuItem In mainMenu1.MenuItems
            AddHandler oneMenu.Click, AddressOf mnuCx_Click
            If 0 < oneMenu.MenuItems.Count Then
                SetMenuHandler(oneMenu)
            End If
        Next

        ' Must run after the wiring loop. This keeps the generated font items out of the router.
        ShowMenu()
    End Sub

    ''' <summary>
    ''' Walks the item tree depth-first and attaches the router to every item, including items that
    ''' only open a submenu.
    ''' </summary>
    Private Sub SetMenuHandler(ByRef parentMenuItem As MenuItem)
        For Each oneMenu As MenuItem In parentMenuItem.MenuItems
            AddHandler oneMenu.Click, AddressOf mnuCx_Click
            If 0 < oneMenu.MenuItems.Count Then
                SetMenuHandler(oneMenu)
            End If
        Next
    End Sub


    Private Sub mnuCx_nextPic_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub
End Class
