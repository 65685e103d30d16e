''' <summary>
''' The same settings as frmSetting without tabs, on one scrolling page, for the platform where
''' the tabbed form can't be shown.
''' </summary>
Public Class frmSettingNoTab

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        bNoTab = True
    End Sub

End Class
