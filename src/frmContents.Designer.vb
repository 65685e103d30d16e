<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmContents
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
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mnuCt = New System.Windows.Forms.MainMenu
        Me.mnuCt_tabpage = New System.Windows.Forms.MenuItem
        Me.mnuCt_menu = New System.Windows.Forms.MenuItem
        Me.mnuCt_menu_copy = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuCt_menu_picopen = New System.Windows.Forms.MenuItem
        Me.mnuCt_menu_scale = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuCt_menu_close = New System.Windows.Forms.MenuItem
        Me.tabctl = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.lbl = New System.Windows.Forms.Label
        Me.pic = New System.Windows.Forms.PictureBox
        Me.txtText = New System.Windows.Forms.TextBox
        Me.tabctl.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuCt
        '
        Me.mnuCt.MenuItems.Add(Me.mnuCt_tabpage)
        Me.mnuCt.MenuItems.Add(Me.mnuCt_menu)
        '
        'mnuCt_tabpage
        '
        Me.mnuCt_tabpage.Text = "タブページ送り"
        '
        'mnuCt_menu
        '
        Me.mnuCt_menu.MenuItems.Add(Me.mnuCt_menu_copy)
        Me.mnuCt_menu.MenuItems.Add(Me.MenuItem1)
        Me.mnuCt_menu.MenuItems.Add(Me.mnuCt_menu_picopen)
        Me.mnuCt_menu.MenuItems.Add(Me.mnuCt_menu_scale)
        Me.mnuCt_menu.MenuItems.Add(Me.MenuItem2)
        Me.mnuCt_menu.MenuItems.Add(Me.mnuCt_menu_close)
        Me.mnuCt_menu.Text = "メニュー"
        '
        'mnuCt_menu_copy
        '
        Me.mnuCt_menu_copy.Text = "テキストのコピー"
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "-"
        '
        'mnuCt_menu_picopen
        '
        Me.mnuCt_menu_picopen.Text = "画像ビューアで開く"
        '
        'mnuCt_menu_scale
        '
        Me.mnuCt_menu_scale.Text = "画面幅に合わせて縮小"
        '
        'MenuItem2
        '
        Me.MenuItem2.Text = "-"
        '
        'mnuCt_menu_close
        '
        Me.mnuCt_menu_close.Text = "閉じる"
        '
        'tabctl
        '
        Me.tabctl.Controls.Add(Me.TabPage1)
        Me.tabctl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabctl.Location = New System.Drawing.Point(0, 0)
        Me.tabctl.Name = "tabctl"
        Me.tabctl.SelectedIndex = 0
        Me.tabctl.Size = New System.Drawing.Size(240, 268)
        Me.tabctl.TabIndex = 0
        Me.tabctl.TabStop = False
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.lbl)
        Me.TabPage1.Controls.Add(Me.pic)
        Me.TabPage1.Controls.Add(Me.txtText)
        Me.TabPage1.Location = New System.Drawing.Point(0, 0)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(240, 245)
        Me.TabPage1.Text = "本文"
        '
        'lbl
        '
        Me.lbl.Location = New System.Drawing.Point(102, 147)
        Me.lbl.Name = "lbl"
        Me.lbl.Size = New System.Drawing.Size(100, 20)
        Me.lbl.Text = "Label1"
        '
        'pic
        '
        Me.pic.Location = New System.Drawing.Point(38, 78)
        Me.pic.Name = "pic"
        Me.pic.Size = New System.Drawing.Size(100, 50)
        '
        'txtText
        '
        Me.txtText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtText.Location = New System.Drawing.Point(0, 0)
        Me.txtText.Multiline = True
        Me.txtText.Name = "txtText"
        Me.txtText.ReadOnly = True
        Me.txtText.Size = New System.Drawing.Size(240, 245)
        Me.txtText.TabIndex = 0
        Me.txtText.Text = "TextBox1"
        '
        'frmContents
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.tabctl)
        Me.KeyPreview = True
        Me.Menu = Me.mnuCt
        Me.MinimizeBox = False
        Me.Name = "frmContents"
        Me.Text = "青空子猫-表示中テキスト・画像"
        Me.tabctl.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private mnuCt As System.Windows.Forms.MainMenu
    Friend WITHEVENTS tabctl As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents txtText As System.Windows.Forms.TextBox
    Friend WithEvents mnuCt_tabpage As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCt_menu As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCt_menu_copy As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCt_menu_close As System.Windows.Forms.MenuItem
    Friend WithEvents lbl As System.Windows.Forms.Label
    Friend WithEvents pic As System.Windows.Forms.PictureBox
    Friend WithEvents mnuCt_menu_picopen As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCt_menu_scale As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
End Class
