<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRename
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtName = New System.Windows.Forms.TextBox
        Me.mnuRen = New System.Windows.Forms.MainMenu
        Me.mnuRen_ok = New System.Windows.Forms.MenuItem
        Me.mnuRen_menu = New System.Windows.Forms.MenuItem
        Me.mnuRen_get1st = New System.Windows.Forms.MenuItem
        Me.mnuRen_get1st_2nd = New System.Windows.Forms.MenuItem
        Me.mnuRen_get2nd_1st = New System.Windows.Forms.MenuItem
        Me.mnuRen_getFileName = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.mnuRen_cancel = New System.Windows.Forms.MenuItem
        Me.txtPath = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txt1st = New System.Windows.Forms.TextBox
        Me.txt2nd = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(11, 34)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(203, 21)
        Me.txtName.TabIndex = 1
        Me.txtName.Text = "txtName"
        '
        'mnuRen
        '
        Me.mnuRen.MenuItems.Add(Me.mnuRen_ok)
        Me.mnuRen.MenuItems.Add(Me.mnuRen_menu)
        '
        'mnuRen_ok
        '
        Me.mnuRen_ok.Text = "変更する"
        '
        'mnuRen_menu
        '
        Me.mnuRen_menu.MenuItems.Add(Me.mnuRen_get1st)
        Me.mnuRen_menu.MenuItems.Add(Me.mnuRen_get1st_2nd)
        Me.mnuRen_menu.MenuItems.Add(Me.mnuRen_get2nd_1st)
        Me.mnuRen_menu.MenuItems.Add(Me.mnuRen_getFileName)
        Me.mnuRen_menu.MenuItems.Add(Me.MenuItem4)
        Me.mnuRen_menu.MenuItems.Add(Me.mnuRen_cancel)
        Me.mnuRen_menu.Text = "メニュー"
        '
        'mnuRen_get1st
        '
        Me.mnuRen_get1st.Text = "ファイル内1行目を設定する"
        '
        'mnuRen_get1st_2nd
        '
        Me.mnuRen_get1st_2nd.Text = "ファイル内1行目+2行目を設定する"
        '
        'mnuRen_get2nd_1st
        '
        Me.mnuRen_get2nd_1st.Text = "ファイル内2行目+1行目を設定する"
        '
        'mnuRen_getFileName
        '
        Me.mnuRen_getFileName.Text = "ファイル名を設定する"
        '
        'MenuItem4
        '
        Me.MenuItem4.Text = "-"
        '
        'mnuRen_cancel
        '
        Me.mnuRen_cancel.Text = "キャンセル"
        '
        'txtPath
        '
        Me.txtPath.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtPath.Location = New System.Drawing.Point(11, 75)
        Me.txtPath.Multiline = True
        Me.txtPath.Name = "txtPath"
        Me.txtPath.ReadOnly = True
        Me.txtPath.Size = New System.Drawing.Size(203, 77)
        Me.txtPath.TabIndex = 2
        Me.txtPath.Text = "txtPath"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(4, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(185, 20)
        Me.Label1.Text = "この本の名前を変更できます："
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(3, 58)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(185, 17)
        Me.Label2.Text = "場所："
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(3, 156)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(185, 20)
        Me.Label3.Text = "ファイル内の1行目："
        '
        'txt1st
        '
        Me.txt1st.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt1st.Location = New System.Drawing.Point(11, 173)
        Me.txt1st.Multiline = True
        Me.txt1st.Name = "txt1st"
        Me.txt1st.ReadOnly = True
        Me.txt1st.Size = New System.Drawing.Size(203, 36)
        Me.txt1st.TabIndex = 5
        Me.txt1st.Text = "TextBox1"
        '
        'txt2nd
        '
        Me.txt2nd.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt2nd.Location = New System.Drawing.Point(11, 229)
        Me.txt2nd.Multiline = True
        Me.txt2nd.Name = "txt2nd"
        Me.txt2nd.ReadOnly = True
        Me.txt2nd.Size = New System.Drawing.Size(203, 36)
        Me.txt2nd.TabIndex = 7
        Me.txt2nd.Text = "TextBox2"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(3, 212)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(185, 20)
        Me.Label4.Text = "ファイル内の2行目："
        '
        'frmRename
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.txt2nd)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txt1st)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtPath)
        Me.Controls.Add(Me.txtName)
        Me.Menu = Me.mnuRen
        Me.Name = "frmRename"
        Me.Text = "青空子猫-名前の変更"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents mnuRen As System.Windows.Forms.MainMenu
    Friend WithEvents mnuRen_ok As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRen_menu As System.Windows.Forms.MenuItem
    Friend WithEvents txtPath As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents mnuRen_get1st As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRen_get1st_2nd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRen_get2nd_1st As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRen_cancel As System.Windows.Forms.MenuItem
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txt1st As System.Windows.Forms.TextBox
    Friend WithEvents txt2nd As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents mnuRen_getFileName As System.Windows.Forms.MenuItem
End Class
