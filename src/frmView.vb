' Implements the reading screen of a text viewer: it renders the current page into an offscreen
' bitmap and paints it, and turns taps, keys, a drag along the bottom strip and menu picks into
' page moves, setting changes and dialogs. Keys and taps are mapped to integer action codes
' through the settings object and funnel into DoAction. DoAction either moves the page start
' fields (posPageStartBlock, linePageStartBlock, bPageStartIndented) and redraws with DrawScreen,
' or changes screen settings and calls ReconstructScreen. Load must run first: it resets the cache
' range, positions at the saved bookmark, draws, builds the scratch map and creates the timers
' before enabling resize handling. On close the drawing resources are released and, unless the
' plain close item was chosen, the start position, read time and indent state are written back for
' the book.
Imports System.Text
Imports Microsoft.WindowsCE.Forms

Partial Public Class frmView
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Toggled by the frame display item and handed to the menu form; it is kept on the form, not
    ''' in the settings object.
    ''' </summary>
    Private bDebugDraw As Boolean

    ''' <summary>
    ''' Index into the settings object's per-book arrays (bookmark slots, auto bookmark, last read
    ''' time, start indent state).
    ''' </summary>
    Public nBook As Long
    ''' <summary>
    ''' Start position set by the caller; Load copies it into posPageStartBlock before the first
    ''' draw.
    ''' </summary>
    Public posBookMark As Long
    ''' <summary>
    ''' Set only by the plain close item, so the Closed handler skips writing the auto bookmark;
    ''' save-and-close leaves it False.
    ''' </summary>
    Private bNoSaveClose As Boolean
    ''' <summary>
    ''' Gates the Resize handler: it becomes True only at the end of Load and False at the start of
    ''' Closed, so no rebuild runs before the timers exist or while resources are being disposed.
    ''' </summary>
    Private bResizeOk As Boolean
    ''' <summary>
    ''' One-shot timer that runs a tap action after a short pause, using the code and tap point
    ''' stored in the two fields below.
    ''' </summary>
    Dim _delayCommandTimer As Timer
    Dim _delayCommand As Integer
    Dim _delayCommandPoint As Point

    Private aokset As aokoneko_settings

    Private bmp As Bitmap
    Private strFontList As List(Of String)
    ''' <summary>
    ''' Scratch is the drag along the bottom strip: bScratch is True from a MouseDown in that strip
    ''' until MouseUp, nScratchPos is the percent 0..100 under the finger, and nScratchAddr maps
    ''' each whole percent to a text position, so it must cover indices 0 through 100.
    ''' </summary>
    Private bScratch As Boolean
    Private nScratchPos As Single
    Private nScratchAddr() As Long
    ''' <summary>
    ''' Both are set to -1 in Load before PreCheckBlock runs.
    ''' </summary>
    Private cacheAddrLow As Long
    Private cacheAddrHigh As Long
    Private dataAddrEnd As Long
    Private letterCacheBmp As Bitmap
    ''' <summary>
    ''' The page is anchored by a block position, a line within it and an indent flag; the Next pair
    ''' holds the same for the following page, and next-page moves copy it together with
    ''' bPageEndIndented into the start fields.
    ''' </summary>
    Private posPageStartBlock As Long
    Private linePageStartBlock As Long
    Private posPageNextBlock As Long
    Private linePageNextBlock As Long
    ''' <summary>
    ''' Row start positions, lines and indent flags of the current page, read with one shared index
    ''' by the 1-3 row forward moves, so the three lists must stay the same length.
    ''' </summary>
    Private posPageRowArray, linePageRowArray As List(Of Long)
    Private lineIndentedArray As List(Of Boolean)
    Private strThisText As StringBuilder
    Private strThisFileList As List(Of String)

    Public bPageStartIndented As Boolean 'if StartBlk=0, indent=False
    Private bPageEndIndented As Boolean

    ''' <summary>
    ''' Converted to pixel edges on every MouseDown, so the zone sizes follow the bitmap size at the
    ''' moment of the tap.
    ''' </summary>
    Private nTapLeftArea, nTapTopArea, nTapRightArea, nTapBottomArea As Integer ' in percent
    Private nProgressMargin As Integer ' bottom margin in pixels for progress bar and scratch bar

    Private penFore As Pen
    Private penAttn As Pen
    Private brhFore As Brush
    Private brhGray As Brush
    Private brhAttn As Brush
    Private brhRemk As Brush
    Private brhBack As Brush
    Private fntBase As Font
    Private fntBaseR As Font
    Private fntRuby As Font
    Private fntRubyR As Font
    Private fntProg As Font

    Private sizeScreen As Size
    ''' <summary>
    ''' False until the first Paint, which uses it to call AdjustAttachedOffscreenMenu only once.
    ''' </summary>
    Private fPainted As Boolean

    Private _wheeltimer As Timer

    ''' <summary>
    ''' Modal menu used in smart phone mode: it receives the font list, settings, book index, frame
    ''' flag and this form, and after closing reports the chosen group and item; the group is
    ''' matched by reference against this form's own menu items and the item is forwarded to the
    ''' matching click handler.
    ''' </summary>
    Private Sub ShowSmartPhoneMenu()

        Dim f As New frmMenu
        With f
            .strFontList = Me.strFontList
            .aokset = Me.aokset
            .nBook = Me.nBook
            .bDebugDraw = Me.bDebugDraw
            .frmView_obj = Me

            .ShowDialog()
            ' Select Case True runs the first Case whose Is comparison holds; cancel and unmatched
            ' groups do nothing, and the font group only rebuilds the screen without forwarding an
            ' item.
            Select Case True
                Case .SelectedMenuGroup Is Me.mnuCx_cancel
                Case .SelectedMenuGroup Is Me.mnuCx_font
                    Me.ReconstructScreen()
                Case .SelectedMenuGroup Is Me.mnuCx_fullscreen
                    Me.mnuCx_Click(.SelectedMenuItem, Nothing)
                Case .SelectedMenuGroup Is Me.mnuCx_close
                    Me.mnuCx_Click(.SelectedMenuItem, Nothing)
                Case .SelectedMenuGroup Is Me.mnuCx_saveclose
                    Me.mnuCx_Click(.SelectedMenuItem, Nothing)
                Case .SelectedMenuGroup Is Me.mnuCx_tateyoko
                    Me.mnuCx_tateyoko_Click(.SelectedMenuItem, Nothing)
                Case .SelectedMenuGroup Is Me.mnuCx_page
                    Me.mnuCx_page_Click(.SelectedMenuItem, Nothing)
                Case .SelectedMenuGroup Is Me.mnuCx_disp
                    Me.mnuCx_disp_Click(.SelectedMenuItem, Nothing)
            End Select
        End With
        ' Disposed only after its selection has been read.
        f.Dispose()

    End Sub

    ''' <summary>
    ''' Fires once: disabling the timer first stops repeats, and the echo panel is hidden and the
    ''' form refreshed before the action, so a dialog or close started by the action does not leave
    ''' the highlight on screen.
    ''' </summary>
    Private Sub _delayCommandTimer_Tick(sender As Object, e As EventArgs)

        ' Stop the timer
        Me._delayCommandTimer.Enabled = False

        ' Hide the tap echo panel
        pnlEcho.Visible = False

        ' Refresh the form (this hides the panel)
        Me.Refresh()

        ' Run the delayed action
        DoAction(Me._delayCommand, Me._delayCommandPoint.X, Me._delayCommandPoint.Y)

    End Sub

    ''' <summary>
    ''' Central dispatcher for action codes from keys, taps and the delay timer; x and y are used
    ''' only by code 0 to place the context menu, and keys pass 0, 0. Page moves set the start
    ''' fields, call DrawScreen(True, 0) and Refresh; setting changes call ReconstructScreen. Codes
    ''' not listed do nothing.
    ''' </summary>
    Private Sub DoAction(nActionCode As Integer, x As Integer, y As Integer)

        Select Case nActionCode

            Case 0 'call menu
                If aokset.IsSmartPhoneMode = False Then
                    Try
                        ' If the context menu throws, smart phone mode is stored in the settings,
                        ' and the following If then shows the smart phone menu at once and on
                        ' every later call.
                        ShowContextMenu(x, y)
                    Catch ex As Exception
                        ' Context menu is not available: switch to smart phone mode
                        aokset.IsSmartPhoneMode = True
                    End Try
                End If
                If aokset.IsSmartPhoneMode = True Then
                    ShowSmartPhoneMenu()
                End If

            Case 1 'close
                mnuCx_Click(mnuCx_close, Nothing)

            Case 2 'save and close
                mnuCx_Click(Me.mnuCx_saveclose, Nothing)

            Case 3 'next page
                ' The next-page values left by the last forward draw become the new start, so this
                ' depends on a previous DrawScreen(True, ...) having filled them.
                posPageStartBlock = posPageNextBlock
                linePageStartBlock = linePageNextBlock
                bPageStartIndented = bPageEndIndented
                DrawScreen(True, 0)
                Me.Refresh()

            Case 4 'previous page
                ' The False pass runs before the forward redraw, the same pairing used by the
                ' end-of-book and row-back moves.
                DrawScreen(False, 0)
                DrawScreen(True, 0)
                Me.Refresh()

            Case 5 'change font
                ' Cycles forward through the font list. IndexOf gives -1 for a font not in the
                ' list, so the cycle restarts at index 0; with 3 fonts and the current one at
                ' index 2, x1 becomes 3 and wraps to 0. The list must not be empty.
                Dim x1 As Integer = strFontList.IndexOf(aokset.Screen().strBaseFont) + 1
                If strFontList.Count <= x1 Then
                    x1 = 0
                End If
                aokset.Screen().strBaseFont = strFontList.Item(x1)
                ReconstructScreen()

            Case 6 'change font reverse
                ' From index 0, or from -1 for a font not in the list (giving -2), the choice
                ' wraps to the last entry.
                Dim x1 As Integer = strFontList.IndexOf(aokset.Screen().strBaseFont) - 1
                If x1 < 0 Then
                    x1 = strFontList.Count - 1
                End If
                aokset.Screen().strBaseFont = strFontList.Item(x1)
                ReconstructScreen()

            Case 7 'change font size
                ' Size wraps within 6..30: 30 steps to 31 and becomes 6.
                aokset.Screen().nBaseFontSize += 1
                If 30 < aokset.Screen().nBaseFontSize Then
                    aokset.Screen().nBaseFontSize = 6
                End If
                ReconstructScreen()

            Case 8 'change font size reverse
                aokset.Screen().nBaseFontSize += -1
                ' Going down from 6 gives 5, which wraps to 30.
                If aokset.Screen().nBaseFontSize < 6 Then  '6px hard setting
                    aokset.Screen().nBaseFontSize = 30 '30px hard setting
                End If
                ReconstructScreen()

            Case 9 'change Moji row margin 
                ' Spacing wraps within -8..8 in steps of 1; 8 steps to 9 and becomes -8.
                aokset.Screen().moji_margin += 1 'half ruby width px
                If 8 < aokset.Screen().moji_margin Then
                    aokset.Screen().moji_margin = -8
                End If
                ReconstructScreen()

            Case 10 'change Moji row margin
                aokset.Screen().moji_margin += -1
                If aokset.Screen().moji_margin < -8 Then
                    aokset.Screen().moji_margin = 8
                End If
                ReconstructScreen()

            Case 11 '+2pt line row
                ' Steps by 2 within 0..30; 30 becomes 32 and wraps to 0, and an odd value such as
                ' 29 reaches 31 and also wraps to 0.
                aokset.Screen().gyo_margin += 2
                If 30 < aokset.Screen().gyo_margin Then
                    aokset.Screen().gyo_margin = 0
                End If
                ReconstructScreen()

            Case 12 '-2pt line row
                aokset.Screen().gyo_margin += -2
                ' From 0, or from 1 if an odd value was set through the menu, the result goes
                ' negative and wraps to 30.
                If aokset.Screen().gyo_margin < 0 Then
                    aokset.Screen().gyo_margin = 30
                End If
                ReconstructScreen()

            Case 13 '縦横
                mnuCx_tateyoko_Click(Nothing, Nothing)

            Case 14 '全画面
                mnuCx_Click(Me.mnuCx_fullscreen, Nothing)

            Case 15 'プログレスバー
                mnuCx_disp_Click(Me.mnuCx_disp_progress, Nothing)

            Case 16 '青空文庫形式
                mnuCx_disp_Click(Me.mnuCx_disp_aozora, Nothing)

            Case 17 'その他のタグ
                mnuCx_disp_Click(Me.mnuCx_disp_etctag, Nothing)

            Case 18 '枠
                mnuCx_disp_Click(Me.mnuCx_disp_debugframe, Nothing)

            Case 19 'find
                mnuCx_find_Click(Nothing, Nothing)

            Case 20 'text
                mnuCx_text_Click(Nothing, Nothing)

            Case 21 'memory
                mnuCx_mem_Click(Nothing, Nothing)

            Case 22 'page start
                mnuCx_page_Click(Me.mnuCx_page_start, Nothing)

            Case 23 'page end
                mnuCx_page_Click(Me.mnuCx_page_end, Nothing)

            Case 24
                ' A slot holding -1 is treated as unset and the jump is skipped; the mark codes
                ' 25, 27 and 29 store without such a check.
                If aokset.bookitem_bookmarklist(nBook, 0) <> -1 Then mnuCx_page_Click(Me.mnuCx_page_jump1, Nothing)

            Case 25
                mnuCx_page_Click(Me.mnuCx_page_mark1, Nothing)

            Case 26
                If aokset.bookitem_bookmarklist(nBook, 1) <> -1 Then mnuCx_page_Click(Me.mnuCx_page_jump2, Nothing)

            Case 27
                mnuCx_page_Click(Me.mnuCx_page_mark2, Nothing)

            Case 28
                If aokset.bookitem_bookmarklist(nBook, 2) <> -1 Then mnuCx_page_Click(Me.mnuCx_page_jump3, Nothing)

            Case 29
                mnuCx_page_Click(Me.mnuCx_page_mark3, Nothing)

            Case 30
                mnuCx_disp_Click(Me.mnuCx_disp_showbookname, Nothing)

            Case 31
                mnuCx_disp_Click(Me.mnuCx_disp_invertcolor, Nothing)

            ' As a tap code this still passes through the delay timer, so only the echo flash is
            ' shown.
            Case 32 'nothing

            Case 33, 34, 35 '1-3 rows forward
                Dim gyoMove As Integer = 0
                Select Case nActionCode
                    Case 33
                        gyoMove = 1
                    Case 34
                        gyoMove = 2
                    Case 35
                        gyoMove = 3
                End Select
                ' The row at index gyoMove becomes the new start; when the page has no row at that
                ' index the move falls back to the full next page.
                If gyoMove < posPageRowArray.Count Then
                    posPageStartBlock = posPageRowArray.Item(gyoMove)
                    linePageStartBlock = linePageRowArray.Item(gyoMove)
                    bPageStartIndented = lineIndentedArray.Item(gyoMove)
                Else
                    posPageStartBlock = posPageNextBlock
                    linePageStartBlock = linePageNextBlock
                    bPageStartIndented = bPageEndIndented
                End If
                DrawScreen(True, 0)
                Me.Refresh()

            Case 36, 37, 38 '1-3 rows back
                Dim gyoMove As Integer = 0
                Select Case nActionCode
                    Case 36
                        gyoMove = 1
                    Case 37
                        gyoMove = 2
                    Case 38
                        gyoMove = 3
                End Select
                ' The row count goes to the backward pass, then the page is drawn forward from the
                ' resulting start.
                DrawScreen(False, gyoMove)
                DrawScreen(True, 0)
                Me.Refresh()

        End Select

    End Sub

    ''' <summary>
    ''' Runs when the form closes: disposes the bitmaps, fonts, pens and brushes used for drawing,
    ''' then writes the reading state back for this book unless bNoSaveClose is set.
    ''' </summary>
    Private Sub frmView_Closed(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Cleared first so a Resize raised during teardown does not rebuild the screen with
        ' resources being disposed.
        bResizeOk = False
        If bmp IsNot Nothing Then
            bmp.Dispose()
        End If
        If letterCacheBmp IsNot Nothing Then
            letterCacheBmp.Dispose()
        End If
        strFontList.Clear()
        If fntBase IsNot Nothing Then fntBase.Dispose()
        If fntBaseR IsNot Nothing Then fntBaseR.Dispose()
        If fntRuby IsNot Nothing Then fntRuby.Dispose()
        If fntRubyR IsNot Nothing Then fntRubyR.Dispose()
        If fntProg IsNot Nothing Then fntProg.Dispose()
        If penAttn IsNot Nothing Then penAttn.Dispose()
        If penFore IsNot Nothing Then penFore.Dispose()
        If brhFore IsNot Nothing Then brhFore.Dispose()
        If brhGray IsNot Nothing Then brhGray.Dispose()
        If brhAttn IsNot Nothing Then brhAttn.Dispose()
        If brhRemk IsNot Nothing Then brhRemk.Dispose()
        If brhBack IsNot Nothing Then brhBack.Dispose()


        If bNoSaveClose = False Then
            ' Only the start block and indent flag are saved, not linePageStartBlock; Load
            ' repositions from posBookMark with the line left at its default 0.
            aokset.bookitem_bookmarkauto(nBook) = posPageStartBlock
            aokset.bookitem_lastread(nBook) = Now
            aokset.bookitem_pageStartIndented(nBook) = bPageStartIndented
        End If

    End Sub

    ''' <summary>
    ''' Arrow and F1/F2 keys map to action codes taken from the settings, so their meaning is
    ''' configurable; PageUp and PageDown are fixed to codes 4 and 3.
    ''' </summary>
    Private Sub frmView_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)

        Select Case e.KeyValue
            Case Keys.Left
                DoAction(aokset.Misc.nKeyLeft, 0, 0)
            Case Keys.Up
                DoAction(aokset.Misc.nKeyUp, 0, 0)
            Case Keys.Right
                DoAction(aokset.Misc.nKeyRight, 0, 0)
            Case Keys.Down
                DoAction(aokset.Misc.nKeyDown, 0, 0)

            Case Keys.F1
                DoAction(aokset.Misc.nKeyS1, 0, 0)
            Case Keys.F2
                DoAction(aokset.Misc.nKeyS2, 0, 0)

            Case Keys.PageUp
                DoAction(4, 0, 0)
            Case Keys.PageDown
                DoAction(3, 0, 0)

        End Select

    End Sub


    Private Sub frmView_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)

        Select Case e.KeyChar
            ' Enter is matched in KeyPress as a character rather than in KeyDown, and runs the
            ' configurable action code.
            Case ChrW(Keys.Enter)
                DoAction(aokset.Misc.nKeyAction, 0, 0)

        End Select

    End Sub

    Private Sub frmView_Load(ByVal sender As Object, ByVal e As System.EventArgs)

        cacheAddrLow = -1
        cacheAddrHigh = -1
        PreCheckBlock()

        ' The saved position must be in place before the first DrawScreen; linePageStartBlock
        ' keeps its default 0.
        posPageStartBlock = posBookMark

        ' The screen size comes from the client area before drawing, and MakeScratchMap runs only
        ' after the first draw.
        SetScreenSize(Me.ClientSize.Width, Me.ClientSize.Height)
        DrawScreen(True, 0)
        Me.Refresh()

        Cursor.Current = Cursors.Default
        MakeScratchMap()

        ' SetSubclass gets the form handle after the first draw; the wheel timer is created
        ' disabled and only its Tick handler is wired here.
        SetSubclass(Me.Handle)
        Me._wheeltimer = New Timer
        Me._wheeltimer.Enabled = False
        AddHandler Me._wheeltimer.Tick, AddressOf Me._wheeltimer_Tick

        Me._delayCommandTimer = New Timer
        Me._delayCommandTimer.Enabled = False
        AddHandler Me._delayCommandTimer.Tick, AddressOf Me._delayCommandTimer_Tick

        ' Set last, so Resize events raised while loading do not call ReconstructScreen.
        bResizeOk = True

    End Sub

    ''' <summary>
    ''' With the progress bar shown, a press in the bottom band (margin plus nProgressMargin high)
    ''' starts a scratch drag and returns. Otherwise the press is mapped to one of five zones, the
    ''' zone is highlighted with pnlEcho, and its configured action code runs either now or after a
    ''' short delay.
    ''' </summary>
    Private Sub frmView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If aokset.Screen().bProgress _
        AndAlso ((bmp.Height - (aokset.Screen().margin + nProgressMargin)) < e.Y And e.Y <= bmp.Height) Then
            'scratch
            bScratch = True
            txtScratch.Text = ""
            lblScratch.Text = ""
            ' The scratch panel is centred horizontally and placed a fixed distance above the
            ' bottom of the bitmap.
            pnlScratch.Left = CInt((bmp.Width - pnlScratch.Width) / 2)
            pnlScratch.Top = bmp.Height - pnlScratch.Height - 58
            pnlScratch.Visible = True
            pnlScratch.Refresh()
            Return

        End If
        'tap
        Dim targetTapCode As Integer
        Dim tapx1, tapx2, tapy1, tapy2 As Integer
        Dim progressY As Integer = 0
        If aokset.Screen().bProgress Then progressY = nProgressMargin

        '端からの割合をピクセル値に換算
        tapx1 = CInt(bmp.Width * nTapLeftArea / 100)
        ' Example: width 480 with left and right areas of 20 gives tapx1 = 96 and tapx2 = 384;
        ' height 640 with a 20-pixel progress strip and top and bottom areas of 25 gives tapy1 =
        ' 155 and tapy2 = 465.
        tapx2 = CInt(bmp.Width - (bmp.Width * nTapRightArea / 100))
        tapy1 = CInt((bmp.Height - progressY) * nTapTopArea / 100)
        tapy2 = CInt((bmp.Height - progressY) - ((bmp.Height - progressY) * nTapBottomArea / 100))

        'タップ範囲の判定
        targetTapCode = 0
        ' Left and right zones span the full height above the progress strip; top, bottom and
        ' centre are limited to the columns between them.
        If 0 <= e.X And e.X < tapx1 And 0 <= e.Y And e.Y < (bmp.Height - progressY) Then
            targetTapCode = aokset.Misc().nTapLeft
            pnlEcho.Bounds = New Rectangle(0, 0, tapx1, bmp.Height - progressY)
            pnlEcho.Visible = True
            pnlEcho.Refresh()
        End If
        If tapx2 <= e.X And e.X < bmp.Width And 0 <= e.Y And e.Y < (bmp.Height - progressY) Then
            targetTapCode = aokset.Misc().nTapRight
            pnlEcho.Bounds = New Rectangle(tapx2, 0, bmp.Width - tapx2, bmp.Height - progressY)
            pnlEcho.Visible = True
            pnlEcho.Refresh()
        End If
        If tapx1 <= e.X And e.X < tapx2 And 0 <= e.Y And e.Y < tapy1 Then
            targetTapCode = aokset.Misc().nTapTop
            pnlEcho.Bounds = New Rectangle(tapx1, 0, tapx2 - tapx1, tapy1)
            pnlEcho.Visible = True
            pnlEcho.Refresh()
        End If
        If tapx1 <= e.X And e.X < tapx2 And tapy2 <= e.Y And e.Y < (bmp.Height - progressY) Then
            targetTapCode = aokset.Misc().nTapBottom
            pnlEcho.Bounds = New Rectangle(tapx1, tapy2, tapx2 - tapx1, (bmp.Height - progressY) - tapy2)
            pnlEcho.Visible = True
            pnlEcho.Refresh()
        End If
        If tapx1 <= e.X And e.X < tapx2 And tapy1 <= e.Y And e.Y < tapy2 Then
            targetTapCode = aokset.Misc().nTapCenter
            pnlEcho.Bounds = New Rectangle(tapx1, tapy1, tapx2 - tapx1, tapy2 - tapy1)
            pnlEcho.Visible = True
            pnlEcho.Refresh()
        End If

        Select Case targetTapCode
            ' These codes open menus or dialogs, close the form or do nothing; they wait 140 ms so
            ' the echo panel is seen first, and the tap point is kept for placing the context
            ' menu.
            Case 0, 1, 2, 19, 20, 21, 32
                ' Configure the settings for the timer and start the delay
                Me._delayCommand = targetTapCode
                Me._delayCommandPoint.X = e.X
                Me._delayCommandPoint.Y = e.Y
                Me._delayCommandTimer.Interval = 140
                Me._delayCommandTimer.Enabled = True
            Case Else
                ' Run the action now and hide the echo panel
                DoAction(targetTapCode, e.X, e.Y)
                ' Other actions redraw at once, so the echo is removed straight after by
                ' invalidating only its rectangle and painting it synchronously with Update.
                pnlEcho.Visible = False
                Me.Invalidate(pnlEcho.Bounds)
                Me.Update()

        End Select

    End Sub

    Private Sub frmView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If bScratch = True Then
            ' The percent runs from 100 at the left margin to 0 at the right margin. Example:
            ' width 480, margin 10: X = 10 gives 100, X = 240 gives 50, X = 470 gives 0; positions
            ' beyond the margins are clamped.
            nScratchPos = CSng(100 - ((e.X - aokset.Screen().margin) * 100) / (bmp.Width - (aokset.Screen().margin * 2)))
            If nScratchPos < 0 Then nScratchPos = 0
            If 100 < nScratchPos Then nScratchPos = 100
            txtScratch.Text = ScratchRead()
            lblScratch.Text = nScratchPos.ToString("##0") & "%"
            lblScratch.Refresh()
        End If

    End Sub

    Private Sub frmView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' After a drag, release asks for confirmation; on yes CInt rounds the percent to the
        ' nearest whole index (49.6 gives 50) to pick the address, the line resets to 0 and the
        ' indent state is recomputed for that position. The panel closes either way.
        If bScratch And 0 <= nScratchPos And nScratchPos <= 100 Then

            If MessageBox.Show("この位置にジャンプしますか?", "移動", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then

                posPageStartBlock = nScratchAddr(CInt(nScratchPos))
                linePageStartBlock = 0
                bPageStartIndented = IsThisPosInIndentBlock(posPageStartBlock)
                DrawScreen(True, 0)
                Me.Refresh()

            End If
            pnlScratch.Visible = False
            bScratch = False

        End If

    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Prevent the background form being painted, avoids the small rectangle
    End Sub

    Private Sub frmView_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)

        ' AdjustAttachedOffscreenMenu runs only on the first paint.
        If fPainted = False Then
            AdjustAttachedOffscreenMenu()
            fPainted = True
        End If

        ' The page image is drawn at the origin; with OnPaintBackground empty, nothing else paints
        ' the client area.
        If bmp IsNot Nothing Then
            e.Graphics.DrawImage(bmp, 0, 0)
        End If

    End Sub

    Private Sub frmView_Resize(ByVal sender As Object, ByVal e As System.EventArgs)

        ' sizeScreen starts at zero, so the first Resize after Load always rebuilds; it is
        ' compared with the outer form size, not the client size, and updated after the rebuild.
        If bResizeOk And (sizeScreen.Width <> Me.Width Or sizeScreen.Height <> Me.Height) Then
            ReconstructScreen()
            sizeScreen.Width = Me.Width
            sizeScreen.Height = Me.Height

        End If

    End Sub

    ''' <summary>
    ''' Acts only in landscape: the border style is set to Sizable and then FixedSingle before
    ''' SHFullScreen is called with the form handle; portrait leaves the form unchanged.
    ''' </summary>
    Public Sub ScreenOrientationCheck()

        '画面の向き判定
        If Me.Width > Me.Height Then
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
            SHFullScreen(Me.Handle, 2 Or 8)
        End If

    End Sub

    'ページへメニュー処理 - menu item

    Private Sub mnuCx_page_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCx_page_start.Click, mnuCx_page_end.Click, mnuCx_page_jump1.Click, mnuCx_page_jump2.Click, mnuCx_page_jump3.Click, mnuCx_page_mark1.Click, mnuCx_page_mark2.Click, mnuCx_page_mark3.Click

        If sender Is Me.mnuCx_page_start Then 'start
            posPageStartBlock = 0
            linePageStartBlock = 0
            bPageStartIndented = False
            DrawScreen(True, 0)
            Me.Refresh()
        End If
        If sender Is Me.mnuCx_page_end Then 'end
            ' End anchors at dataAddrEnd and runs the backward pass before the forward draw, like
            ' the previous-page action.
            posPageStartBlock = dataAddrEnd
            linePageStartBlock = 0
            bPageStartIndented = False
            DrawScreen(False, 0)
            DrawScreen(True, 0)
            Me.Refresh()
        End If
        If sender Is Me.mnuCx_page_jump1 Then 'jump1
            posPageStartBlock = aokset.bookitem_bookmarklist(nBook, 0)
            linePageStartBlock = 0
            ' Jumps use only the stored block position, so the line resets to 0 and the indent is
            ' recomputed from the position rather than restored.
            bPageStartIndented = IsThisPosInIndentBlock(posPageStartBlock)
            DrawScreen(True, 0)
            Me.Refresh()
        End If
        If sender Is Me.mnuCx_page_jump2 Then 'jump2
            posPageStartBlock = aokset.bookitem_bookmarklist(nBook, 1)
            linePageStartBlock = 0
            bPageStartIndented = IsThisPosInIndentBlock(posPageStartBlock)
            DrawScreen(True, 0)
            Me.Refresh()
        End If
        If sender Is Me.mnuCx_page_jump3 Then 'jump3
            posPageStartBlock = aokset.bookitem_bookmarklist(nBook, 2)
            linePageStartBlock = 0
            bPageStartIndented = IsThisPosInIndentBlock(posPageStartBlock)
            DrawScreen(True, 0)
            Me.Refresh()
        End If

        ' Marks store only the current start block and do not redraw; codes 24, 26 and 28 read
        ' these slots.
        If sender Is Me.mnuCx_page_mark1 Then
            aokset.bookitem_bookmarklist(nBook, 0) = posPageStartBlock
        End If
        If sender Is Me.mnuCx_page_mark2 Then
            aokset.bookitem_bookmarklist(nBook, 1) = posPageStartBlock
        End If
        If sender Is Me.mnuCx_page_mark3 Then
            aokset.bookitem_bookmarklist(nBook, 2) = posPageStartBlock
        End If

    End Sub

    ''フォントへメニュー処理

    Private Sub mnuCx_font_base_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCx_font_base.Click

        Dim item As MenuItem = DirectCast(sender, MenuItem)
        aokset.Screen().strBaseFont = item.Text
        ReconstructScreen()

    End Sub

    Private Sub mnuCx_font_basesize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCx_font_basesize.Click

        Dim item As MenuItem = DirectCast(sender, MenuItem)
        ' The size is parsed from the item text after removing "p", e.g. "12p" gives 12; text that
        ' is not a number after removal makes CInt raise.
        aokset.Screen().nBaseFontSize = CInt(item.Text.Replace("p", ""))
        ReconstructScreen()

    End Sub

    Private Sub mnuCx_font_moji_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim item As MenuItem = DirectCast(sender, MenuItem)
        ' The value comes from the item text with "pixel" removed, e.g. "4pixel" gives 4.
        aokset.Screen().moji_margin = CLng(item.Text.Replace("pixel", ""))
        ReconstructScreen()

    End Sub

    Private Sub mnuCx_font_gyo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCx_font_gyo.Click

        Dim item As MenuItem = DirectCast(sender, MenuItem)
        aokset.Screen().gyo_margin = CLng(item.Text.Replace("pixel", ""))
        ReconstructScreen()

    End Sub

    Private Sub mnuCx_font_ruby_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCx_font_ruby.Click

        Dim item As MenuItem = DirectCast(sender, MenuItem)
        aokset.Screen().strRubyFont = item.Text
        ReconstructScreen()

    End Sub

    Private Sub mnuCx_font_rubysize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCx_font_rubysize.Click

        Dim item As MenuItem = DirectCast(sender, MenuItem)
        aokset.Screen().nRubyFontSize = CSng(item.Text.Replace("p", ""))
        ReconstructScreen()

    End Sub

    Private Sub mnuCx_font_rubygyo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCx_font_rubygyo.Click

        Dim item As MenuItem = DirectCast(sender, MenuItem)
        aokset.Screen().rubygyo_margin = CLng(item.Text.Replace("pixel", ""))
        ReconstructScreen()

    End Sub

    Private Sub mnuCx_mem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ShowMemory()

    End Sub

    Private Sub mnuCx_tateyoko_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCx_tateyoko.Click

        aokset.Screen().bTategaki = Not aokset.Screen().bTategaki
        ReconstructScreen()

    End Sub

    '文字へメニュー処理

    Private Sub mnuCx_font_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCx_font.Click, mnuCx_font_basebold.Click, mnuCx_font_rubybold.Click

        If sender Is Me.mnuCx_font_basebold Then
            ' Any style value other than 0 is treated as bold and toggles back to 0.
            If aokset.Screen().nBaseFontStyle = 0 Then 'normal
                aokset.Screen().nBaseFontStyle = 1 'bold
            Else
                aokset.Screen().nBaseFontStyle = 0
            End If
        End If
        If sender Is Me.mnuCx_font_rubybold Then
            If aokset.Screen().nRubyFontStyle = 0 Then 'normal
                aokset.Screen().nRubyFontStyle = 1 'bold
            Else
                aokset.Screen().nRubyFontStyle = 0
            End If
        End If
        ReconstructScreen()

    End Sub

    Private Sub mnuCx_disp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCx_disp.Click, mnuCx_disp_progress.Click, mnuCx_disp_aozora.Click, mnuCx_disp_etctag.Click, mnuCx_disp_invertcolor.Click, mnuCx_disp_showbookname.Click, mnuCx_disp_debugframe.Click

        If sender Is Me.mnuCx_disp_progress Then
            aokset.Screen().bProgress = Not aokset.Screen().bProgress
        End If
        If sender Is Me.mnuCx_disp_aozora Then
            aokset.Screen().bAozoraStyle = Not aokset.Screen().bAozoraStyle
            ' After bAozoraStyle flips, the start indent flag is recomputed for the current
            ' position and the end flag cleared before the rebuild.
            bPageStartIndented = IsThisPosInIndentBlock(posPageStartBlock)
            bPageEndIndented = False
        End If
        If sender Is Me.mnuCx_disp_etctag Then
            aokset.Screen().bAozoraTagNodisp = Not aokset.Screen().bAozoraTagNodisp
        End If
        If sender Is Me.mnuCx_disp_invertcolor Then
            aokset.Screen().bInvertColor = Not aokset.Screen().bInvertColor
        End If
        If sender Is Me.mnuCx_disp_showbookname Then
            aokset.Screen().bShowBookName = Not aokset.Screen().bShowBookName
        End If
        If sender Is Me.mnuCx_disp_debugframe Then
            ' Only this flag lives on the form; the other toggles are stored in the settings
            ' object's screen section.
            bDebugDraw = Not bDebugDraw
        End If
        ' Every item in this group, including the group item itself, ends in a full rebuild.
        ReconstructScreen()

    End Sub

    Private Sub mnuCx_find_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCx_find.Click

        If aokset.IsSmartPhoneMode Then
            MessageBox.Show("このプラットフォームでは動作しません")
            Return
        End If

        Dim frmFind As New frmFind
        frmFind.SetSettingsObject(aokset)
        frmFind.nBook = nBook
        frmFind.posBookMark = posPageStartBlock

        frmFind.ShowDialog()
        ' A posReturn of 0 or more is taken as a found position; the line resets to 0 and the
        ' screen is rebuilt rather than just redrawn.
        If frmFind.posReturn >= 0 Then
            posPageStartBlock = frmFind.posReturn
            linePageStartBlock = 0
            ReconstructScreen()
        End If
        frmFind.Dispose()

    End Sub

    Private Sub mnuCx_text_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCx_text.Click

        If aokset.IsSmartPhoneMode Then
            MessageBox.Show("このプラットフォームでは動作しません")
            Return
        End If

        Dim frm As frmContents = New frmContents()
        frm.SetSettingsObject(aokset)
        frm.nBook = nBook
        frm.strContent = strThisText.ToString
        ' The dialog gets the whole current text, and its file list is cleared before the current
        ' file names are copied in.
        frm.strFileNameList.Clear()
        If (strThisFileList.Count > 0) Then
            frm.strFileNameList.AddRange(strThisFileList)
        End If
        frm.ShowDialog()
        frm.Dispose()

    End Sub

    'マージン
    Private Sub mnuCx_font_margin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim item As MenuItem = DirectCast(sender, MenuItem)
        aokset.Screen().margin = CLng(item.Text.Replace("pixel", ""))
        ReconstructScreen()

    End Sub

    'close and full screen
    Private Sub mnuCx_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCx_fullscreen.Click, mnuCx_saveclose.Click, mnuCx_close.Click

        If sender Is Me.mnuCx_close Then
            ' Must be set before Close, because Close raises the Closed handler that reads it.
            bNoSaveClose = True
            Me.Close()
        End If
        If sender Is Me.mnuCx_saveclose Then
            Me.Close()
        End If
        If sender Is Me.mnuCx_fullscreen Then
            ' Any state other than Normal goes back to Normal; the check mark follows the state
            ' and the screen is rebuilt for the new size.
            If Me.WindowState = FormWindowState.Normal Then
                Me.WindowState = FormWindowState.Maximized
                Me.mnuCx_fullscreen.Checked = True
            Else
                Me.WindowState = FormWindowState.Normal
                Me.mnuCx_fullscreen.Checked = False
            End If
            ReconstructScreen()
        End If

    End Sub


    ''' <summary>
    ''' Builds a GDI font through a LogFont so text can be drawn at an angle. Height scales by DpiY
    ''' over 96, e.g. size 12 on a 192 dpi surface gives 24; escapement and orientation are in
    ''' tenths of a degree, so 90 becomes 900. Bold maps to Heavy weight, otherwise DoNotCare, and
    ''' quality comes from the screen settings. The caller owns and must dispose the returned Font.
    ''' </summary>
    Public Function CreateRotatedFont(ByRef g As Graphics, ByVal fontname As String, ByVal fontsize As Long, ByVal angleInDegrees As Integer, ByVal bClearType As Boolean, ByVal bBold As Boolean) As Font

        Dim nBaseDpi As Integer
        Dim LF As New LogFont

        nBaseDpi = 96 'なぜか96
        LF.Height = CInt(Fix(fontsize * (g.DpiY / nBaseDpi)))

        LF.Escapement = angleInDegrees * 10
        LF.Orientation = LF.Escapement
        LF.Width = 0 'charactor aspect base
        If bBold = True Then
            LF.Weight = LogFontWeight.Heavy
        Else
            LF.Weight = LogFontWeight.DoNotCare
        End If
        LF.Italic = 0
        LF.Underline = 0
        LF.StrikeOut = 0

        LF.CharSet = LogFontCharSet.Default
        LF.OutPrecision = LogFontPrecision.Default
        LF.ClipPrecision = LogFontClipPrecision.Default

        LF.Quality = Me.aokset.Screen().nLogFontQuality

        LF.PitchAndFamily = LogFontPitchAndFamily.Default
        LF.FaceName = fontname

        Return Font.FromLogFont(LF)

    End Function

    ''' <summary>
    ''' Reads the text metrics of the font currently selected into hDC and returns its ascent in
    ''' that device's units.
    ''' </summary>
    Public Function GetCurrentFontAscent(ByRef hDC As IntPtr) As Integer

        Dim nResult As Integer
        Dim tm As New TEXTMETRIC
        nResult = GetTextMetrics(hDC, tm)

        Return tm.tmAscent

    End Function

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses on mnuCx_font_Click and mnuCx_disp_Click can bind
    ''' to these items' Click events.
    ''' </summary>
    Friend WithEvents mnuCx_disp_aozora As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_font_basebold As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_font_rubybold As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_disp_debugframe As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_disp_etctag As System.Windows.Forms.MenuItem
    Friend WithEvents pnlScratch As System.Windows.Forms.Panel
    Friend WithEvents txtScratch As System.Windows.Forms.TextBox
    Friend WithEvents lblScratch As System.Windows.Forms.Label
    Friend WithEvents pnlEcho As System.Windows.Forms.Panel
    Friend WithEvents mnuCx_disp_invertcolor As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_disp_showbookname As System.Windows.Forms.MenuItem

End Class
