<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmText
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer
    Private mnuText As System.Windows.Forms.MainMenu

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mnuText = New System.Windows.Forms.MainMenu
        Me.mnuText_close = New System.Windows.Forms.MenuItem
        Me.txtText = New System.Windows.Forms.TextBox
        Me.mnuText_copy = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
        '
        'mnuText
        '
        Me.mnuText.MenuItems.Add(Me.mnuText_close)
        Me.mnuText.MenuItems.Add(Me.mnuText_copy)
        '
        'mnuText_close
        '
        Me.mnuText_close.Text = "閉じる"
        '
        'txtText
        '
        Me.txtText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtText.Location = New System.Drawing.Point(0, 0)
        Me.txtText.Multiline = True
        Me.txtText.Name = "txtText"
        Me.txtText.ReadOnly = True
        Me.txtText.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtText.Size = New System.Drawing.Size(240, 268)
        Me.txtText.TabIndex = 0
        Me.txtText.Text = "TextBox1"
        '
        'mnuText_copy
        '
        Me.mnuText_copy.Text = "コピー"
        '
        'frmText
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.txtText)
        Me.Menu = Me.mnuText
        Me.Name = "frmText"
        Me.Text = "青空子猫-表示中テキスト"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents mnuText_close As System.Windows.Forms.MenuItem
    Friend WithEvents txtText As System.Windows.Forms.TextBox
    Friend WithEvents mnuText_copy As System.Windows.Forms.MenuItem
End Class
