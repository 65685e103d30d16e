<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMenu
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer
    Private mainMenu1 As System.Windows.Forms.MainMenu

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mainMenu1 = New System.Windows.Forms.MainMenu()
        Me.mnu_root = New System.Windows.Forms.MenuItem()
        Me.mnuCx_page = New System.Windows.Forms.MenuItem()
        Me.mnuCx_page_start = New System.Windows.Forms.MenuItem()
        Me.mnuCx_page_end = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_page_jump1 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_page_jump2 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_page_jump3 = New System.Windows.Forms.MenuItem()
        Me.MenuItem11 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_page_mark1 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_page_mark2 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_page_mark3 = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_fullscreen = New System.Windows.Forms.MenuItem()
        Me.mnuCx_font = New System.Windows.Forms.MenuItem()
        Me.mnuCx_font_base = New System.Windows.Forms.MenuItem()
        Me.mnuCx_font_basesize = New System.Windows.Forms.MenuItem()
        Me.mnuCx_font_basebold = New System.Windows.Forms.MenuItem()
        Me.mnuCx_font_moji = New System.Windows.Forms.MenuItem()
        Me.mnuCx_font_gyo = New System.Windows.Forms.MenuItem()
        Me.MenuItem21 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_font_ruby = New System.Windows.Forms.MenuItem()
        Me.mnuCx_font_rubysize = New System.Windows.Forms.MenuItem()
        Me.mnuCx_font_rubybold = New System.Windows.Forms.MenuItem()
        Me.mnuCx_font_rubygyo = New System.Windows.Forms.MenuItem()
        Me.MenuItem26 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_font_margin = New System.Windows.Forms.MenuItem()
        Me.mnuCx_disp = New System.Windows.Forms.MenuItem()
        Me.mnuCx_tateyoko = New System.Windows.Forms.MenuItem()
        Me.MenuItem29 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_disp_progress = New System.Windows.Forms.MenuItem()
        Me.mnuCx_disp_showbookname = New System.Windows.Forms.MenuItem()
        Me.MenuItem32 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_disp_aozora = New System.Windows.Forms.MenuItem()
        Me.mnuCx_disp_etctag = New System.Windows.Forms.MenuItem()
        Me.mnuCx_disp_invertcolor = New System.Windows.Forms.MenuItem()
        Me.MenuItem36 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_disp_debugframe = New System.Windows.Forms.MenuItem()
        Me.MenuItem8 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_cancel = New System.Windows.Forms.MenuItem()
        Me.MenuItem10 = New System.Windows.Forms.MenuItem()
        Me.mnuCx_close = New System.Windows.Forms.MenuItem()
        Me.mnuCx_saveclose = New System.Windows.Forms.MenuItem()
        Me.mnu_cancel = New System.Windows.Forms.MenuItem()
        Me.Timer1 = New System.Windows.Forms.Timer()
        Me.SuspendLayout()
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.Add(Me.mnu_root)
        Me.mainMenu1.MenuItems.Add(Me.mnu_cancel)
        '
        'mnu_root
        '
        Me.mnu_root.MenuItems.Add(Me.mnuCx_page)
        Me.mnu_root.MenuItems.Add(Me.MenuItem3)
        Me.mnu_root.MenuItems.Add(Me.mnuCx_fullscreen)
        Me.mnu_root.MenuItems.Add(Me.mnuCx_font)
        Me.mnu_root.MenuItems.Add(Me.mnuCx_disp)
        Me.mnu_root.MenuItems.Add(Me.MenuItem8)
        Me.mnu_root.MenuItems.Add(Me.mnuCx_cancel)
        Me.mnu_root.MenuItems.Add(Me.MenuItem10)
        Me.mnu_root.MenuItems.Add(Me.mnuCx_close)
        Me.mnu_root.MenuItems.Add(Me.mnuCx_saveclose)
        Me.mnu_root.Text = "メニュー"
        '
        'mnuCx_page
        '
        Me.mnuCx_page.MenuItems.Add(Me.mnuCx_page_start)
        Me.mnuCx_page.MenuItems.Add(Me.mnuCx_page_end)
        Me.mnuCx_page.MenuItems.Add(Me.MenuItem5)
        Me.mnuCx_page.MenuItems.Add(Me.mnuCx_page_jump1)
        Me.mnuCx_page.MenuItems.Add(Me.mnuCx_page_jump2)
        Me.mnuCx_page.MenuItems.Add(Me.mnuCx_page_jump3)
        Me.mnuCx_page.MenuItems.Add(Me.MenuItem11)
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
        'MenuItem11
        '
        Me.MenuItem11.Text = "-"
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
        'MenuItem3
        '
        Me.MenuItem3.Text = "-"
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
        Me.mnuCx_font.MenuItems.Add(Me.MenuItem21)
        Me.mnuCx_font.MenuItems.Add(Me.mnuCx_font_ruby)
        Me.mnuCx_font.MenuItems.Add(Me.mnuCx_font_rubysize)
        Me.mnuCx_font.MenuItems.Add(Me.mnuCx_font_rubybold)
        Me.mnuCx_font.MenuItems.Add(Me.mnuCx_font_rubygyo)
        Me.mnuCx_font.MenuItems.Add(Me.MenuItem26)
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
        'MenuItem21
        '
        Me.MenuItem21.Text = "-"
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
        'MenuItem26
        '
        Me.MenuItem26.Text = "-"
        '
        'mnuCx_font_margin
        '
        Me.mnuCx_font_margin.Text = "画面枠マージン"
        '
        'mnuCx_disp
        '
        Me.mnuCx_disp.MenuItems.Add(Me.mnuCx_tateyoko)
        Me.mnuCx_disp.MenuItems.Add(Me.MenuItem29)
        Me.mnuCx_disp.MenuItems.Add(Me.mnuCx_disp_progress)
        Me.mnuCx_disp.MenuItems.Add(Me.mnuCx_disp_showbookname)
        Me.mnuCx_disp.MenuItems.Add(Me.MenuItem32)
        Me.mnuCx_disp.MenuItems.Add(Me.mnuCx_disp_aozora)
        Me.mnuCx_disp.MenuItems.Add(Me.mnuCx_disp_etctag)
        Me.mnuCx_disp.MenuItems.Add(Me.mnuCx_disp_invertcolor)
        Me.mnuCx_disp.MenuItems.Add(Me.MenuItem36)
        Me.mnuCx_disp.MenuItems.Add(Me.mnuCx_disp_debugframe)
        Me.mnuCx_disp.Text = "表示内容の調整"
        '
        'mnuCx_tateyoko
        '
        Me.mnuCx_tateyoko.Text = "縦書き・横書き切り替え"
        '
        'MenuItem29
        '
        Me.MenuItem29.Text = "-"
        '
        'mnuCx_disp_progress
        '
        Me.mnuCx_disp_progress.Text = "現在位置バーの表示"
        '
        'mnuCx_disp_showbookname
        '
        Me.mnuCx_disp_showbookname.Text = "本の名前を表示"
        '
        'MenuItem32
        '
        Me.MenuItem32.Text = "-"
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
        'MenuItem36
        '
        Me.MenuItem36.Text = "-"
        '
        'mnuCx_disp_debugframe
        '
        Me.mnuCx_disp_debugframe.Text = "debug_frame"
        '
        'MenuItem8
        '
        Me.MenuItem8.Text = "-"
        '
        'mnuCx_cancel
        '
        Me.mnuCx_cancel.Text = "キャンセル"
        '
        'MenuItem10
        '
        Me.MenuItem10.Text = "-"
        '
        'mnuCx_close
        '
        Me.mnuCx_close.Text = "閉じる"
        '
        'mnuCx_saveclose
        '
        Me.mnuCx_saveclose.Text = "自動しおりをはさんで閉じる"
        '
        'mnu_cancel
        '
        Me.mnu_cancel.Text = "キャンセル"
        '
        'frmMenu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Menu = Me.mainMenu1
        Me.Name = "frmMenu"
        Me.Text = "青空子猫 - メニュー"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents mnu_root As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_page As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_fullscreen As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_font As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_disp As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_cancel As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_close As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_saveclose As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_cancel As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_page_start As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_page_end As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_page_jump1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_page_jump2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_page_jump3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_page_mark1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_page_mark2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_page_mark3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_font_base As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_font_basesize As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_font_basebold As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_font_moji As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_font_gyo As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem21 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_font_ruby As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_font_rubysize As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_font_rubybold As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_font_rubygyo As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem26 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_font_margin As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_tateyoko As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem29 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_disp_progress As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_disp_showbookname As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem32 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_disp_aozora As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_disp_etctag As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_disp_invertcolor As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem36 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCx_disp_debugframe As System.Windows.Forms.MenuItem
    Friend WithEvents Timer1 As System.Windows.Forms.Timer

End Class
