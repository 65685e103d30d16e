''' <summary>
''' About dialog that fills its version and runtime labels on load, and closes when the OK menu item
''' is clicked.
''' </summary>
Public Class frmAbout

    Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The minor version is padded to two digits, so 1 and 5 show as "1.05".
        lblTitle.Text = "青空子猫(aozora koneko) ver" + appver_major.ToString + "." + appver_minor.ToString("00")
        lblOs.Text = "OS:" + System.Environment.OSVersion.Version.ToString() + " .NET:" + System.Environment.Version.ToString()
    End Sub

    Private Sub mnu_ok_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_ok.Click
        Me.Close()
    End Sub
End Class
