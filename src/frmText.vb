''' <summary>
''' Form with menu commands to close it or to copy text from its text box to the clipboard.
''' </summary>
Public Class frmText

    Private Sub mnuText_close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuText_close.Click
        Me.Close()
    End Sub

    Private Sub mnuText_copy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuText_copy.Click
        ' Copies only the selection when one exists; with nothing selected, the whole text is
        ' copied instead.
        If 0 < txtText.SelectionLength Then
            Clipboard.SetDataObject(txtText.SelectedText)
        Else
            Clipboard.SetDataObject(txtText.Text)
        End If
    End Sub
End Class
