<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProf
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
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuSave = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuReset = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.mnuCancel = New System.Windows.Forms.MenuItem
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.cboProfCopy = New System.Windows.Forms.ComboBox
        Me.Label29 = New System.Windows.Forms.Label
        Me.chkProfAccess = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtProfNo = New System.Windows.Forms.TextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.txtProfName = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.Add(Me.mnuSave)
        Me.mainMenu1.MenuItems.Add(Me.MenuItem2)
        '
        'mnuSave
        '
        Me.mnuSave.Text = "設定保存"
        '
        'MenuItem2
        '
        Me.MenuItem2.MenuItems.Add(Me.mnuReset)
        Me.MenuItem2.MenuItems.Add(Me.MenuItem4)
        Me.MenuItem2.MenuItems.Add(Me.mnuCancel)
        Me.MenuItem2.Text = "メニュー"
        '
        'mnuReset
        '
        Me.mnuReset.Text = "このプロファイルを初期状態に戻す"
        '
        'MenuItem4
        '
        Me.MenuItem4.Text = "-"
        '
        'mnuCancel
        '
        Me.mnuCancel.Text = "キャンセル"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.cboProfCopy)
        Me.Panel1.Controls.Add(Me.Label29)
        Me.Panel1.Controls.Add(Me.chkProfAccess)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.txtProfNo)
        Me.Panel1.Controls.Add(Me.Label17)
        Me.Panel1.Controls.Add(Me.txtProfName)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(217, 262)
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(15, 195)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(188, 43)
        Me.Label2.Text = "　他のプロファイルの本棚・本文画面設定を、このプロファイルにコピーして適用できます。"
        '
        'cboProfCopy
        '
        Me.cboProfCopy.Items.Add("Draft")
        Me.cboProfCopy.Items.Add("ClearType")
        Me.cboProfCopy.Items.Add("AntiAliased")
        Me.cboProfCopy.Location = New System.Drawing.Point(60, 172)
        Me.cboProfCopy.Name = "cboProfCopy"
        Me.cboProfCopy.Size = New System.Drawing.Size(154, 22)
        Me.cboProfCopy.TabIndex = 3
        '
        'Label29
        '
        Me.Label29.Location = New System.Drawing.Point(15, 96)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(200, 49)
        Me.Label29.Text = "　チェックを入れるとこのプロファイルが左右カーソルキーで切り替える対象になります。"
        '
        'chkProfAccess
        '
        Me.chkProfAccess.Location = New System.Drawing.Point(7, 79)
        Me.chkProfAccess.Name = "chkProfAccess"
        Me.chkProfAccess.Size = New System.Drawing.Size(197, 18)
        Me.chkProfAccess.TabIndex = 2
        Me.chkProfAccess.Text = "本棚画面左右キーで切り替え"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(7, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(47, 20)
        Me.Label1.Text = "No："
        '
        'txtProfNo
        '
        Me.txtProfNo.Enabled = False
        Me.txtProfNo.Location = New System.Drawing.Point(60, 25)
        Me.txtProfNo.Name = "txtProfNo"
        Me.txtProfNo.ReadOnly = True
        Me.txtProfNo.Size = New System.Drawing.Size(33, 21)
        Me.txtProfNo.TabIndex = 0
        Me.txtProfNo.Text = "txtProfNo"
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(7, 50)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(47, 20)
        Me.Label17.Text = "名前："
        '
        'txtProfName
        '
        Me.txtProfName.Location = New System.Drawing.Point(60, 49)
        Me.txtProfName.MaxLength = 100
        Me.txtProfName.Name = "txtProfName"
        Me.txtProfName.Size = New System.Drawing.Size(154, 21)
        Me.txtProfName.TabIndex = 1
        Me.txtProfName.Text = "txtProfName"
        '
        'Label6
        '
        Me.Label6.ForeColor = System.Drawing.Color.Navy
        Me.Label6.Location = New System.Drawing.Point(3, 4)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(165, 18)
        Me.Label6.Text = "現在のプロファイルの詳細"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 154)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(200, 15)
        Me.Label3.Text = "プロファイルのコピー："
        '
        'frmProf
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.Panel1)
        Me.Menu = Me.mainMenu1
        Me.Name = "frmProf"
        Me.Text = "青空子猫-プロファイル"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtProfName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtProfNo As System.Windows.Forms.TextBox
    Friend WithEvents chkProfAccess As System.Windows.Forms.CheckBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents mnuSave As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboProfCopy As System.Windows.Forms.ComboBox
    Friend WithEvents mnuReset As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancel As System.Windows.Forms.MenuItem
    Friend WithEvents Label3 As System.Windows.Forms.Label

End Class
