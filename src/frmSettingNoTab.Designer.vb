<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettingNoTab
    Inherits frmSetting

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'frmSettingNoTab
        '
        Me.Name = "frmSettingNoTab"
        Me.ResumeLayout(False)

    End Sub
End Class
