<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCatalog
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

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mnuSk = New System.Windows.Forms.MainMenu
        Me.mnuSk_open = New System.Windows.Forms.MenuItem
        Me.mnuSk_open_resume = New System.Windows.Forms.MenuItem
        Me.mnuSk_open_start = New System.Windows.Forms.MenuItem
        Me.mnuSk_open_bookmark1 = New System.Windows.Forms.MenuItem
        Me.mnuSk_open_bookmark2 = New System.Windows.Forms.MenuItem
        Me.mnuSk_open_bookmark3 = New System.Windows.Forms.MenuItem
        Me.mnuSk_menu = New System.Windows.Forms.MenuItem
        Me.mnuSk_menu_addbook = New System.Windows.Forms.MenuItem
        Me.mnuSk_menu_removebook = New System.Windows.Forms.MenuItem
        Me.mnuSk_menu_replacebook = New System.Windows.Forms.MenuItem
        Me.mnuSk_menu_rename = New System.Windows.Forms.MenuItem
        Me.mnuSk_sort = New System.Windows.Forms.MenuItem
        Me.mnuSk_sort_up = New System.Windows.Forms.MenuItem
        Me.mnuSk_sort_down = New System.Windows.Forms.MenuItem
        Me.mnuSk_sort_top = New System.Windows.Forms.MenuItem
        Me.mnuSk_sort_bottom = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuSk_sort_name = New System.Windows.Forms.MenuItem
        Me.mnuSk_sort_fullpath = New System.Windows.Forms.MenuItem
        Me.mnuSk_sort_lastread = New System.Windows.Forms.MenuItem
        Me.mnuSk_sort_lastupdate = New System.Windows.Forms.MenuItem
        Me.mnuSk_sort_lastupdateinvert = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.mnuSk_font = New System.Windows.Forms.MenuItem
        Me.mnuSk_font_name1 = New System.Windows.Forms.MenuItem
        Me.mnuSk_font_size1 = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.mnuSk_font_name2 = New System.Windows.Forms.MenuItem
        Me.mnuSk_font_size2 = New System.Windows.Forms.MenuItem
        Me.mnuSk_setting = New System.Windows.Forms.MenuItem
        Me.mnuSk_profile = New System.Windows.Forms.MenuItem
        Me.mnuSk_profile1 = New System.Windows.Forms.MenuItem
        Me.mnuSk_profile2 = New System.Windows.Forms.MenuItem
        Me.mnuSk_profile3 = New System.Windows.Forms.MenuItem
        Me.mnuSk_profile4 = New System.Windows.Forms.MenuItem
        Me.mnuSk_profile5 = New System.Windows.Forms.MenuItem
        Me.mnuSk_profile6 = New System.Windows.Forms.MenuItem
        Me.mnuSk_profile7 = New System.Windows.Forms.MenuItem
        Me.mnuSk_profile8 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuSk_profile_detail = New System.Windows.Forms.MenuItem
        Me.MenuItem10 = New System.Windows.Forms.MenuItem
        Me.mnuSk_profile_listclear = New System.Windows.Forms.MenuItem
        Me.mnuSk_ver = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.mnuSk_menu_exit = New System.Windows.Forms.MenuItem
        Me.pnlProfName = New System.Windows.Forms.Panel
        Me.lblProfName = New System.Windows.Forms.Label
        Me.mnuSk_open_execscript = New System.Windows.Forms.MenuItem
        Me.pnlProfName.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuSk
        '
        Me.mnuSk.MenuItems.Add(Me.mnuSk_open)
        Me.mnuSk.MenuItems.Add(Me.mnuSk_menu)
        '
        'mnuSk_open
        '
        Me.mnuSk_open.MenuItems.Add(Me.mnuSk_open_resume)
        Me.mnuSk_open.MenuItems.Add(Me.mnuSk_open_start)
        Me.mnuSk_open.MenuItems.Add(Me.mnuSk_open_execscript)
        Me.mnuSk_open.MenuItems.Add(Me.mnuSk_open_bookmark1)
        Me.mnuSk_open.MenuItems.Add(Me.mnuSk_open_bookmark2)
        Me.mnuSk_open.MenuItems.Add(Me.mnuSk_open_bookmark3)
        Me.mnuSk_open.Text = "本を開く"
        '
        'mnuSk_open_resume
        '
        Me.mnuSk_open_resume.Text = "前回の続きから"
        '
        'mnuSk_open_start
        '
        Me.mnuSk_open_start.Text = "最初から"
        '
        'mnuSk_open_bookmark1
        '
        Me.mnuSk_open_bookmark1.Text = "しおり1を開く"
        '
        'mnuSk_open_bookmark2
        '
        Me.mnuSk_open_bookmark2.Text = "しおり2を開く"
        '
        'mnuSk_open_bookmark3
        '
        Me.mnuSk_open_bookmark3.Text = "しおり3を開く"
        '
        'mnuSk_menu
        '
        Me.mnuSk_menu.MenuItems.Add(Me.mnuSk_menu_addbook)
        Me.mnuSk_menu.MenuItems.Add(Me.mnuSk_menu_removebook)
        Me.mnuSk_menu.MenuItems.Add(Me.mnuSk_menu_replacebook)
        Me.mnuSk_menu.MenuItems.Add(Me.mnuSk_menu_rename)
        Me.mnuSk_menu.MenuItems.Add(Me.mnuSk_sort)
        Me.mnuSk_menu.MenuItems.Add(Me.MenuItem4)
        Me.mnuSk_menu.MenuItems.Add(Me.mnuSk_font)
        Me.mnuSk_menu.MenuItems.Add(Me.mnuSk_setting)
        Me.mnuSk_menu.MenuItems.Add(Me.mnuSk_profile)
        Me.mnuSk_menu.MenuItems.Add(Me.mnuSk_ver)
        Me.mnuSk_menu.MenuItems.Add(Me.MenuItem3)
        Me.mnuSk_menu.MenuItems.Add(Me.mnuSk_menu_exit)
        Me.mnuSk_menu.Text = "メニュー"
        '
        'mnuSk_menu_addbook
        '
        Me.mnuSk_menu_addbook.Text = "リストへ本を追加..."
        '
        'mnuSk_menu_removebook
        '
        Me.mnuSk_menu_removebook.Text = "リストから削除"
        '
        'mnuSk_menu_replacebook
        '
        Me.mnuSk_menu_replacebook.Text = "リストの本を置き換え..."
        '
        'mnuSk_menu_rename
        '
        Me.mnuSk_menu_rename.Text = "本の名前を変更..."
        '
        'mnuSk_sort
        '
        Me.mnuSk_sort.MenuItems.Add(Me.mnuSk_sort_up)
        Me.mnuSk_sort.MenuItems.Add(Me.mnuSk_sort_down)
        Me.mnuSk_sort.MenuItems.Add(Me.mnuSk_sort_top)
        Me.mnuSk_sort.MenuItems.Add(Me.mnuSk_sort_bottom)
        Me.mnuSk_sort.MenuItems.Add(Me.MenuItem1)
        Me.mnuSk_sort.MenuItems.Add(Me.mnuSk_sort_name)
        Me.mnuSk_sort.MenuItems.Add(Me.mnuSk_sort_fullpath)
        Me.mnuSk_sort.MenuItems.Add(Me.mnuSk_sort_lastread)
        Me.mnuSk_sort.MenuItems.Add(Me.mnuSk_sort_lastupdate)
        Me.mnuSk_sort.MenuItems.Add(Me.mnuSk_sort_lastupdateinvert)
        Me.mnuSk_sort.Text = "並べ替え"
        '
        'mnuSk_sort_up
        '
        Me.mnuSk_sort_up.Text = "ひとつ上へ"
        '
        'mnuSk_sort_down
        '
        Me.mnuSk_sort_down.Text = "ひとつ下へ"
        '
        'mnuSk_sort_top
        '
        Me.mnuSk_sort_top.Text = "先頭へ"
        '
        'mnuSk_sort_bottom
        '
        Me.mnuSk_sort_bottom.Text = "末尾へ"
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "-"
        '
        'mnuSk_sort_name
        '
        Me.mnuSk_sort_name.Text = "本の名前順"
        '
        'mnuSk_sort_fullpath
        '
        Me.mnuSk_sort_fullpath.Text = "ファイルのフルパス名順"
        '
        'mnuSk_sort_lastread
        '
        Me.mnuSk_sort_lastread.Text = "最後に読んだ順"
        '
        'mnuSk_sort_lastupdate
        '
        Me.mnuSk_sort_lastupdate.Text = "最終更新日時順(昇順)"
        '
        'mnuSk_sort_lastupdateinvert
        '
        Me.mnuSk_sort_lastupdateinvert.Text = "最終更新日時順(降順)"
        '
        'MenuItem4
        '
        Me.MenuItem4.Text = "-"
        '
        'mnuSk_font
        '
        Me.mnuSk_font.MenuItems.Add(Me.mnuSk_font_name1)
        Me.mnuSk_font.MenuItems.Add(Me.mnuSk_font_size1)
        Me.mnuSk_font.MenuItems.Add(Me.MenuItem8)
        Me.mnuSk_font.MenuItems.Add(Me.mnuSk_font_name2)
        Me.mnuSk_font.MenuItems.Add(Me.mnuSk_font_size2)
        Me.mnuSk_font.Text = "フォント関連の調整"
        '
        'mnuSk_font_name1
        '
        Me.mnuSk_font_name1.Text = "本棚 主フォント"
        '
        'mnuSk_font_size1
        '
        Me.mnuSk_font_size1.Text = "本棚 主フォントサイズ"
        '
        'MenuItem8
        '
        Me.MenuItem8.Text = "-"
        '
        'mnuSk_font_name2
        '
        Me.mnuSk_font_name2.Text = "本棚 副フォント"
        '
        'mnuSk_font_size2
        '
        Me.mnuSk_font_size2.Text = "本棚 副フォントサイズ"
        '
        'mnuSk_setting
        '
        Me.mnuSk_setting.Text = "そのほかの設定..."
        '
        'mnuSk_profile
        '
        Me.mnuSk_profile.MenuItems.Add(Me.mnuSk_profile1)
        Me.mnuSk_profile.MenuItems.Add(Me.mnuSk_profile2)
        Me.mnuSk_profile.MenuItems.Add(Me.mnuSk_profile3)
        Me.mnuSk_profile.MenuItems.Add(Me.mnuSk_profile4)
        Me.mnuSk_profile.MenuItems.Add(Me.mnuSk_profile5)
        Me.mnuSk_profile.MenuItems.Add(Me.mnuSk_profile6)
        Me.mnuSk_profile.MenuItems.Add(Me.mnuSk_profile7)
        Me.mnuSk_profile.MenuItems.Add(Me.mnuSk_profile8)
        Me.mnuSk_profile.MenuItems.Add(Me.MenuItem2)
        Me.mnuSk_profile.MenuItems.Add(Me.mnuSk_profile_detail)
        Me.mnuSk_profile.MenuItems.Add(Me.MenuItem10)
        Me.mnuSk_profile.MenuItems.Add(Me.mnuSk_profile_listclear)
        Me.mnuSk_profile.Text = "プロファイル切り替え"
        '
        'mnuSk_profile1
        '
        Me.mnuSk_profile1.Text = "set1"
        '
        'mnuSk_profile2
        '
        Me.mnuSk_profile2.Text = "set2"
        '
        'mnuSk_profile3
        '
        Me.mnuSk_profile3.Text = "set3"
        '
        'mnuSk_profile4
        '
        Me.mnuSk_profile4.Text = "set4"
        '
        'mnuSk_profile5
        '
        Me.mnuSk_profile5.Text = "set5"
        '
        'mnuSk_profile6
        '
        Me.mnuSk_profile6.Text = "set6"
        '
        'mnuSk_profile7
        '
        Me.mnuSk_profile7.Text = "set7"
        '
        'mnuSk_profile8
        '
        Me.mnuSk_profile8.Text = "set8"
        '
        'MenuItem2
        '
        Me.MenuItem2.Text = "-"
        '
        'mnuSk_profile_detail
        '
        Me.mnuSk_profile_detail.Text = "選択プロファイルの詳細..."
        '
        'MenuItem10
        '
        Me.MenuItem10.Text = "-"
        '
        'mnuSk_profile_listclear
        '
        Me.mnuSk_profile_listclear.Text = "選択プロファイル内のリストをクリア"
        '
        'mnuSk_ver
        '
        Me.mnuSk_ver.Text = "バージョン情報..."
        '
        'MenuItem3
        '
        Me.MenuItem3.Text = "-"
        '
        'mnuSk_menu_exit
        '
        Me.mnuSk_menu_exit.Text = "終了"
        '
        'pnlProfName
        '
        Me.pnlProfName.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.pnlProfName.Controls.Add(Me.lblProfName)
        Me.pnlProfName.Location = New System.Drawing.Point(9, 80)
        Me.pnlProfName.Name = "pnlProfName"
        Me.pnlProfName.Size = New System.Drawing.Size(206, 34)
        '
        'lblProfName
        '
        Me.lblProfName.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblProfName.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.lblProfName.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblProfName.Location = New System.Drawing.Point(3, 8)
        Me.lblProfName.Name = "lblProfName"
        Me.lblProfName.Size = New System.Drawing.Size(200, 21)
        Me.lblProfName.Text = "本棚1"
        Me.lblProfName.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'mnuSk_open_execscript
        '
        Me.mnuSk_open_execscript.Text = "スクリプトを実行する"
        '
        'frmCatalog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.pnlProfName)
        Me.KeyPreview = True
        Me.Menu = Me.mnuSk
        Me.Name = "frmCatalog"
        Me.Text = "青空子猫-本棚"
        Me.pnlProfName.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private mnuSk As System.Windows.Forms.MainMenu
    Friend WithEvents mnuSk_open As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_menu As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_menu_addbook As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_menu_removebook As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_menu_exit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_open_resume As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_open_start As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_open_bookmark1 As System.Windows.Forms.MenuItem
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents mnuSk_open_bookmark2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_open_bookmark3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_font As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_sort As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_sort_name As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_sort_fullpath As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_sort_lastread As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_font_name1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_font_size1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_font_size2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_font_name2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_sort_up As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_sort_down As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_sort_top As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_sort_bottom As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_ver As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_menu_rename As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_setting As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_profile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_profile1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_profile2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_profile3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_profile4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_profile_listclear As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_sort_lastupdate As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_menu_replacebook As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_sort_lastupdateinvert As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_profile5 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_profile6 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_profile7 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_profile8 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSk_profile_detail As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents pnlProfName As System.Windows.Forms.Panel
    Friend WithEvents lblProfName As System.Windows.Forms.Label
    Friend WithEvents mnuSk_open_execscript As System.Windows.Forms.MenuItem

End Class
