<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFind
    Inherits System.Windows.Forms.Form

    'Form は Dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer
    Private mnuFind As System.Windows.Forms.MainMenu

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mnuFind = New System.Windows.Forms.MainMenu
        Me.mnuFind_jump = New System.Windows.Forms.MenuItem
        Me.mnuFind_clear = New System.Windows.Forms.MenuItem
        Me.txtFind = New System.Windows.Forms.TextBox
        Me.lbFind = New System.Windows.Forms.ListBox
        Me.btnFind = New System.Windows.Forms.Button
        Me.chkStart = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'mnuFind
        '
        Me.mnuFind.MenuItems.Add(Me.mnuFind_jump)
        Me.mnuFind.MenuItems.Add(Me.mnuFind_clear)
        '
        'mnuFind_jump
        '
        Me.mnuFind_jump.Text = "検索位置へ"
        '
        'mnuFind_clear
        '
        Me.mnuFind_clear.Text = "クリア"
        '
        'txtFind
        '
        Me.txtFind.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFind.Location = New System.Drawing.Point(3, 8)
        Me.txtFind.Name = "txtFind"
        Me.txtFind.Size = New System.Drawing.Size(211, 41)
        Me.txtFind.TabIndex = 1
        Me.txtFind.Text = "TextBox1"
        '
        'lbFind
        '
        Me.lbFind.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbFind.Location = New System.Drawing.Point(3, 55)
        Me.lbFind.Name = "lbFind"
        Me.lbFind.Size = New System.Drawing.Size(474, 321)
        Me.lbFind.TabIndex = 4
        '
        'btnFind
        '
        Me.btnFind.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFind.Location = New System.Drawing.Point(377, 8)
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Size = New System.Drawing.Size(100, 41)
        Me.btnFind.TabIndex = 3
        Me.btnFind.Text = "検索"
        '
        'chkStart
        '
        Me.chkStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkStart.Location = New System.Drawing.Point(220, 8)
        Me.chkStart.Name = "chkStart"
        Me.chkStart.Size = New System.Drawing.Size(151, 40)
        Me.chkStart.TabIndex = 2
        Me.chkStart.Text = "最初から"
        '
        'frmFind
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(192.0!, 192.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(480, 536)
        Me.Controls.Add(Me.chkStart)
        Me.Controls.Add(Me.btnFind)
        Me.Controls.Add(Me.lbFind)
        Me.Controls.Add(Me.txtFind)
        Me.Location = New System.Drawing.Point(0, 52)
        Me.Menu = Me.mnuFind
        Me.Name = "frmFind"
        Me.Text = "青空子猫-検索"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtFind As System.Windows.Forms.TextBox
    Friend WithEvents lbFind As System.Windows.Forms.ListBox
    Friend WithEvents btnFind As System.Windows.Forms.Button
    Friend WithEvents mnuFind_jump As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFind_clear As System.Windows.Forms.MenuItem
    Friend WithEvents chkStart As System.Windows.Forms.CheckBox
End Class
