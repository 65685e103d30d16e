' A dialog for renaming one book entry held in a shared settings object. The caller must pass that
' object through SetSettingsObject and set nBook before the form loads, because FormInit reads
' both on Load. The first two lines of the book's file, read as Shift_JIS, are offered as name
' suggestions. OK writes the name back only when it is 1 to 99 characters long.
Imports System.IO
Public Class frmRename
    Dim aokset As aokoneko_settings
    Public nBook As Long

    Private Sub FormInit()
        txtName.Text = aokset(nBook)
        txtPath.Text = aokset.bookitem_filename(nBook)
        txt1st.Text = ""
        txt2nd.Text = ""
        ' If the file is missing, both suggestion boxes stay empty, so the combined suggestions
        ' give just a single space.
        If File.Exists(aokset.bookitem_filename(nBook)) = True Then
            Dim sr As New StreamReader(aokset.bookitem_filename(nBook), System.Text.Encoding.GetEncoding("Shift_JIS"))
            Dim line As String = sr.ReadLine
            If line IsNot Nothing Then txt1st.Text = line.Trim
            line = sr.ReadLine
            If line IsNot Nothing Then txt2nd.Text = line.Trim
            sr.Close()
        End If
        ' Suggestions are capped at 100 characters, but OK accepts fewer than 100, so a full
        ' 100-character line copied into the name is refused until it is shortened.
        If txt1st.Text.Length > 100 Then txt1st.Text = txt1st.Text.Substring(0, 100)
        If txt2nd.Text.Length > 100 Then txt2nd.Text = txt2nd.Text.Substring(0, 100)
        txtName.Focus()
    End Sub

    Public Sub SetSettingsObject(ByRef obj As aokoneko_settings)
        aokset = obj
    End Sub

    Private Sub frmRename_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Call FormInit()
    End Sub

    Private Sub mnuRen_ok_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRen_ok.Click
        ' An empty or overlong name leaves the dialog open, with no message and no change.
        If txtName.Text.Length > 0 And txtName.Text.Length < 100 Then
            aokset(nBook) = txtName.Text
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Clicking the menu header itself also closes the form without saving.
    ''' </summary>
    Private Sub mnuRen_cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRen_cancel.Click, mnuRen_menu.Click
        Me.Close()
    End Sub

    Private Sub mnuRen_get1st_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRen_get1st.Click
        txtName.Text = txt1st.Text
    End Sub

    Private Sub mnuRen_get1st_2nd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRen_get1st_2nd.Click
        txtName.Text = txt1st.Text & " " & txt2nd.Text
    End Sub

    Private Sub mnuRen_get2nd_1st_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRen_get2nd_1st.Click
        txtName.Text = txt2nd.Text & " " & txt1st.Text
    End Sub

    Private Sub mnuRen_getFileName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRen_getFileName.Click
        ' For a file named book.txt, this gives book.
        txtName.Text = Path.GetFileNameWithoutExtension(aokset.bookitem_filename(nBook))
    End Sub
End Class
