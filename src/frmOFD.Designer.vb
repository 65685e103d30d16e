<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOFD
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
    Private mnuOfd As System.Windows.Forms.MainMenu

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOFD))
        Me.mnuOfd = New System.Windows.Forms.MainMenu
        Me.mnuOfd_up = New System.Windows.Forms.MenuItem
        Me.mnuOfd_ok = New System.Windows.Forms.MenuItem
        Me.lblPath = New System.Windows.Forms.Label
        Me.lvFile = New System.Windows.Forms.ListView
        Me.colFileName = New System.Windows.Forms.ColumnHeader
        Me.colSize = New System.Windows.Forms.ColumnHeader
        Me.colDatetime = New System.Windows.Forms.ColumnHeader
        Me.imgFile16 = New System.Windows.Forms.ImageList
        Me.imgFile32 = New System.Windows.Forms.ImageList
        Me.SuspendLayout()
        '
        'mnuOfd
        '
        Me.mnuOfd.MenuItems.Add(Me.mnuOfd_up)
        Me.mnuOfd.MenuItems.Add(Me.mnuOfd_ok)
        '
        'mnuOfd_up
        '
        Me.mnuOfd_up.Text = "上へ"
        '
        'mnuOfd_ok
        '
        Me.mnuOfd_ok.Text = "決定"
        '
        'lblPath
        '
        Me.lblPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPath.Location = New System.Drawing.Point(3, 4)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.Size = New System.Drawing.Size(234, 17)
        Me.lblPath.Text = "Label3"
        '
        'lvFile
        '
        Me.lvFile.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvFile.CheckBoxes = True
        Me.lvFile.Columns.Add(Me.colFileName)
        Me.lvFile.Columns.Add(Me.colSize)
        Me.lvFile.Columns.Add(Me.colDatetime)
        Me.lvFile.Location = New System.Drawing.Point(3, 22)
        Me.lvFile.Name = "lvFile"
        Me.lvFile.Size = New System.Drawing.Size(234, 243)
        Me.lvFile.TabIndex = 7
        Me.lvFile.View = System.Windows.Forms.View.Details
        '
        'colFileName
        '
        Me.colFileName.Text = "名前"
        Me.colFileName.Width = 140
        '
        'colSize
        '
        Me.colSize.Text = "サイズ"
        Me.colSize.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.colSize.Width = 60
        '
        'colDatetime
        '
        Me.colDatetime.Text = "更新日時"
        Me.colDatetime.Width = 200
        '
        'imgFile16
        '
        Me.imgFile16.Images.Clear()
        Me.imgFile16.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.imgFile16.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        '
        'imgFile32
        '
        Me.imgFile32.ImageSize = New System.Drawing.Size(32, 32)
        Me.imgFile32.Images.Clear()
        Me.imgFile32.Images.Add(CType(resources.GetObject("resource2"), System.Drawing.Image))
        Me.imgFile32.Images.Add(CType(resources.GetObject("resource3"), System.Drawing.Image))
        '
        'frmOFD
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.lvFile)
        Me.Controls.Add(Me.lblPath)
        Me.Menu = Me.mnuOfd
        Me.Name = "frmOFD"
        Me.Text = "frmOFD"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents mnuOfd_up As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOfd_ok As System.Windows.Forms.MenuItem
    Friend WithEvents lblPath As System.Windows.Forms.Label
    Friend WithEvents lvFile As System.Windows.Forms.ListView
    Friend WithEvents colFileName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colSize As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDatetime As System.Windows.Forms.ColumnHeader
    Friend WithEvents imgFile16 As System.Windows.Forms.ImageList
    Friend WithEvents imgFile32 As System.Windows.Forms.ImageList
End Class
