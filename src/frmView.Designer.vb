Partial Class frmView
    Inherits System.Windows.Forms.Form

    'Windows フォーム デザイナで必要です。
    Friend WithEvents mnuCx As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuCx_page As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_fullscreen As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_font As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_disp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_tateyoko As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_saveclose As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_close As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_page_start As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_page_end As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_page_jump1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_page_jump2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_page_jump3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem18 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_page_mark1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_page_mark2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_page_mark3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_font_base As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem22 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_cancel As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_font_ruby As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_disp_progress As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_font_basesize As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_font_rubysize As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_font_gyo As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_font_rubygyo As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_find As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_text As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_font_moji As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_font_margin As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem

    '注意: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mnuCx = New System.Windows.Forms.ContextMenu()
        Me.mnuCx_page = New System.Windows.Forms.MenuItem()
        Me.mnuCx_page_start = New System.Windows.Forms.MenuItem()
        Me.mnuCx_page_end = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_page_jump1 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_page_jump2 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_page_jump3 = New System.Windows.Forms.MenuItem()
        Me.MenuItem18 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_page_mark1 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_page_mark2 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_page_mark3 = New System.Windows.Forms.MenuItem()
        Me.MenuItem8 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_fullscreen = New System.Windows.Forms.MenuItem()
        Me.mnuCx_font = New System.Windows.Forms.MenuItem()
        Me.mnuCx_font_base = New System.Windows.Forms.MenuItem()
        Me.mnuCx_font_basesize = New System.Windows.Forms.MenuItem()
        Me.mnuCx_font_basebold = New System.Windows.Forms.MenuItem()
        Me.mnuCx_font_moji = New System.Windows.Forms.MenuItem()
        Me.mnuCx_font_gyo = New System.Windows.Forms.MenuItem()
        Me.MenuItem6 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_font_ruby = New System.Windows.Forms.MenuItem()
        Me.mnuCx_font_rubysize = New System.Windows.Forms.MenuItem()
        Me.mnuCx_font_rubybold = New System.Windows.Forms.MenuItem()
        Me.mnuCx_font_rubygyo = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_font_margin = New System.Windows.Forms.MenuItem()
        Me.mnuCx_disp = New System.Windows.Forms.MenuItem()
        Me.mnuCx_tateyoko = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_disp_progress = New System.Windows.Forms.MenuItem()
        Me.mnuCx_disp_showbookname = New System.Windows.Forms.MenuItem()
        Me.MenuItem7 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_disp_aozora = New System.Windows.Forms.MenuItem()
        Me.mnuCx_disp_etctag = New System.Windows.Forms.MenuItem()
        Me.mnuCx_disp_invertcolor = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_disp_debugframe = New System.Windows.Forms.MenuItem()
        Me.mnuCx_find = New System.Windows.Forms.MenuItem()
        Me.mnuCx_text = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_cancel = New System.Windows.Forms.MenuItem()
        Me.MenuItem22 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_close = New System.Windows.Forms.MenuItem()
        Me.mnuCx_saveclose = New System.Windows.Forms.MenuItem()
        Me.pnlScratch = New System.Windows.Forms.Panel()
        Me.lblScratch = New System.Windows.Forms.Label()
        Me.txtScratch = New System.Windows.Forms.TextBox()
        Me.pnlEcho = New System.Windows.Forms.Panel()
        Me.pnlScratch.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuCx
        '
        Me.mnuCx.MenuItems.Add(Me.mnuCx_page)
        Me.mnuCx.MenuItems.Add(Me.MenuItem8)
        Me.mnuCx.MenuItems.Add(Me.mnuCx_fullscreen)
        Me.mnuCx.MenuItems.Add(Me.mnuCx_font)
        Me.mnuCx.MenuItems.Add(Me.mnuCx_disp)
        Me.mnuCx.MenuItems.Add(Me.mnuCx_find)
        Me.mnuCx.MenuItems.Add(Me.mnuCx_text)
        Me.mnuCx.MenuItems.Add(Me.MenuItem2)
        Me.mnuCx.MenuItems.Add(Me.mnuCx_cancel)
        Me.mnuCx.MenuItems.Add(Me.MenuItem22)
        Me.mnuCx.MenuItems.Add(Me.mnuCx_close)
        Me.mnuCx.MenuItems.Add(Me.mnuCx_saveclose)
        '
        'mnuCx_page
        '
        Me.mnuCx_page.MenuItems.Add(Me.mnuCx_page_start)
        Me.mnuCx_page.MenuItems.Add(Me.mnuCx_page_end)
        Me.mnuCx_page.MenuItems.Add(Me.MenuItem5)
        Me.mnuCx_page.MenuItems.Add(Me.mnuCx_page_jump1)
        Me.mnuCx_page.MenuItems.Add(Me.mnuCx_page_jump2)
        Me.mnuCx_page.MenuItems.Add(Me.mnuCx_page_jump3)
        Me.mnuCx_page.MenuItems.Add(Me.MenuItem18)
        Me.mnuCx_page.MenuItems.Add(Me.mnuCx_page_mark1)
        Me.mnuCx_page.MenuItems.Add(Me.mnuCx_page_mark2)
        Me.mnuCx_page.MenuItems.Add(Me.mnuCx_page_mark3)
        Me.mnuCx_page.Text = "ページ・しおり"
        '
        'mnuCx_page_start
        '
        Me.mnuCx_page_start.Text = "先頭へ移動"
        '
        'mnuCx_page_end
        '
        Me.mnuCx_page_end.Text = "末尾へ移動"
        '
        'MenuItem5
        '
        Me.MenuItem5.Text = "-"
        '
        'mnuCx_page_jump1
        '
        Me.mnuCx_page_jump1.Text = "しおり1へ移動"
        '
        'mnuCx_page_jump2
        '
        Me.mnuCx_page_jump2.Text = "しおり2へ移動"
        '
        'mnuCx_page_jump3
        '
        Me.mnuCx_page_jump3.Text = "しおり3へ移動"
        '
        'MenuItem18
        '
        Me.MenuItem18.Text = "-"
        '
        'mnuCx_page_mark1
        '
        Me.mnuCx_page_mark1.Text = "ここにしおり1をはさむ"
        '
        'mnuCx_page_mark2
        '
        Me.mnuCx_page_mark2.Text = "ここにしおり2をはさむ"
        '
        'mnuCx_page_mark3
        '
        Me.mnuCx_page_mark3.Text = "ここにしおり3をはさむ"
        '
        'MenuItem8
        '
        Me.MenuItem8.Text = "-"
        '
        'mnuCx_fullscreen
        '
        Me.mnuCx_fullscreen.Text = "全画面表示"
        '
        'mnuCx_font
        '
        Me.mnuCx_font.MenuItems.Add(Me.mnuCx_font_base)
        Me.mnuCx_font.MenuItems.Add(Me.mnuCx_font_basesize)
        Me.mnuCx_font.MenuItems.Add(Me.mnuCx_font_basebold)
        Me.mnuCx_font.MenuItems.Add(Me.mnuCx_font_moji)
        Me.mnuCx_font.MenuItems.Add(Me.mnuCx_font_gyo)
        Me.mnuCx_font.MenuItems.Add(Me.MenuItem6)
        Me.mnuCx_font.MenuItems.Add(Me.mnuCx_font_ruby)
        Me.mnuCx_font.MenuItems.Add(Me.mnuCx_font_rubysize)
        Me.mnuCx_font.MenuItems.Add(Me.mnuCx_font_rubybold)
        Me.mnuCx_font.MenuItems.Add(Me.mnuCx_font_rubygyo)
        Me.mnuCx_font.MenuItems.Add(Me.MenuItem4)
        Me.mnuCx_font.MenuItems.Add(Me.mnuCx_font_margin)
        Me.mnuCx_font.Text = "フォント関連の調整"
        '
        'mnuCx_font_base
        '
        Me.mnuCx_font_base.Text = "本文フォント"
        '
        'mnuCx_font_basesize
        '
        Me.mnuCx_font_basesize.Text = "本文フォントサイズ"
        '
        'mnuCx_font_basebold
        '
        Me.mnuCx_font_basebold.Text = "本文ボールド体"
        '
        'mnuCx_font_moji
        '
        Me.mnuCx_font_moji.Text = "本文文字間"
        '
        'mnuCx_font_gyo
        '
        Me.mnuCx_font_gyo.Text = "本文行間"
        '
        'MenuItem6
        '
        Me.MenuItem6.Text = "-"
        '
        'mnuCx_font_ruby
        '
        Me.mnuCx_font_ruby.Text = "ルビフォント"
        '
        'mnuCx_font_rubysize
        '
        Me.mnuCx_font_rubysize.Text = "ルビフォントサイズ"
        '
        'mnuCx_font_rubybold
        '
        Me.mnuCx_font_rubybold.Text = "ルビボールド体"
        '
        'mnuCx_font_rubygyo
        '
        Me.mnuCx_font_rubygyo.Text = "ルビ行間"
        '
        'MenuItem4
        '
        Me.MenuItem4.Text = "-"
        '
        'mnuCx_font_margin
        '
        Me.mnuCx_font_margin.Text = "画面枠マージン"
        '
        'mnuCx_disp
        '
        Me.mnuCx_disp.MenuItems.Add(Me.mnuCx_tateyoko)
        Me.mnuCx_disp.MenuItems.Add(Me.MenuItem3)
        Me.mnuCx_disp.MenuItems.Add(Me.mnuCx_disp_progress)
        Me.mnuCx_disp.MenuItems.Add(Me.mnuCx_disp_showbookname)
        Me.mnuCx_disp.MenuItems.Add(Me.MenuItem7)
        Me.mnuCx_disp.MenuItems.Add(Me.mnuCx_disp_aozora)
        Me.mnuCx_disp.MenuItems.Add(Me.mnuCx_disp_etctag)
        Me.mnuCx_disp.MenuItems.Add(Me.mnuCx_disp_invertcolor)
        Me.mnuCx_disp.MenuItems.Add(Me.MenuItem1)
        Me.mnuCx_disp.MenuItems.Add(Me.mnuCx_disp_debugframe)
        Me.mnuCx_disp.Text = "表示内容の調整"
        '
        'mnuCx_tateyoko
        '
        Me.mnuCx_tateyoko.Text = "縦書き・横書き切り替え"
        '
        'MenuItem3
        '
        Me.MenuItem3.Text = "-"
        '
        'mnuCx_disp_progress
        '
        Me.mnuCx_disp_progress.Text = "現在位置バーの表示"
        '
        'mnuCx_disp_showbookname
        '
        Me.mnuCx_disp_showbookname.Text = "本の名前を表示"
        '
        'MenuItem7
        '
        Me.MenuItem7.Text = "-"
        '
        'mnuCx_disp_aozora
        '
        Me.mnuCx_disp_aozora.Text = "青空文庫形式で表示"
        '
        'mnuCx_disp_etctag
        '
        Me.mnuCx_disp_etctag.Text = "処理対象外タグは隠す"
        '
        'mnuCx_disp_invertcolor
        '
        Me.mnuCx_disp_invertcolor.Text = "色の反転"
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "-"
        '
        'mnuCx_disp_debugframe
        '
        Me.mnuCx_disp_debugframe.Text = "debug_frame"
        '
        'mnuCx_find
        '
        Me.mnuCx_find.Text = "検索..."
        '
        'mnuCx_text
        '
        Me.mnuCx_text.Text = "表示中テキストと画像..."
        '
        'MenuItem2
        '
        Me.MenuItem2.Text = "-"
        '
        'mnuCx_cancel
        '
        Me.mnuCx_cancel.Text = "キャンセル"
        '
        'MenuItem22
        '
        Me.MenuItem22.Text = "-"
        '
        'mnuCx_close
        '
        Me.mnuCx_close.Text = "閉じる"
        '
        'mnuCx_saveclose
        '
        Me.mnuCx_saveclose.Text = "自動しおりをはさんで閉じる"
        '
        'pnlScratch
        '
        Me.pnlScratch.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.pnlScratch.Controls.Add(Me.lblScratch)
        Me.pnlScratch.Controls.Add(Me.txtScratch)
        Me.pnlScratch.Location = New System.Drawing.Point(23, 338)
        Me.pnlScratch.Name = "pnlScratch"
        Me.pnlScratch.Size = New System.Drawing.Size(434, 192)
        Me.pnlScratch.Visible = False
        '
        'lblScratch
        '
        Me.lblScratch.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblScratch.Location = New System.Drawing.Point(199, 164)
        Me.lblScratch.Name = "lblScratch"
        Me.lblScratch.Size = New System.Drawing.Size(67, 26)
        Me.lblScratch.Text = "50%"
        '
        'txtScratch
        '
        Me.txtScratch.Location = New System.Drawing.Point(3, 3)
        Me.txtScratch.Multiline = True
        Me.txtScratch.Name = "txtScratch"
        Me.txtScratch.Size = New System.Drawing.Size(428, 158)
        Me.txtScratch.TabIndex = 0
        Me.txtScratch.TabStop = False
        Me.txtScratch.Text = "スクラッチ中のプレビューテキストを表示するeditbox。制御コード無視のベタテキスト。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'pnlEcho
        '
        Me.pnlEcho.BackColor = System.Drawing.SystemColors.ScrollBar
        Me.pnlEcho.Location = New System.Drawing.Point(36, 161)
        Me.pnlEcho.Name = "pnlEcho"
        Me.pnlEcho.Size = New System.Drawing.Size(125, 37)
        Me.pnlEcho.Visible = False
        '
        'frmView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(192.0!, 192.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(480, 588)
        Me.Controls.Add(Me.pnlEcho)
        Me.Controls.Add(Me.pnlScratch)
        Me.Location = New System.Drawing.Point(0, 52)
        Me.Name = "frmView"
        Me.Text = "青空子猫"
        Me.pnlScratch.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
