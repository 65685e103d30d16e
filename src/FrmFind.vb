' Searches a Shift-JIS text file, picked from the settings object by nBook, for a keyword line by
' line and lists up to 100 matching lines with their byte offsets. FindString walks forward from
' posBookMark, or from zero, calling FsReadLineForward for each line. FsReadLineForward reads
' bytes through a cached window of the file that is refilled whenever the position leaves it.
' SetSettingsObject and nBook must be set before a search, and posReturn stays -1 unless the jump
' menu is used on a selected entry.
Imports System.IO
Imports System.Text
Imports System.Collections.Generic

Public Class frmFind

    ' 結果
    Public nBook As Long
    Public posBookMark As Long
    Public posReturn As Long

    'キャッシュなど
    Private cacheMax As Long = 16384  ' キャッシュサイズ
    ''' <summary>
    ''' With zero, a refill window starts exactly at the requested position instead of being centred
    ''' around it.
    ''' </summary>
    Private cacheCenter As Long = 0
    ''' <summary>
    ''' The window covers file bytes cacheAddrLow up to, but not including, cacheAddrHigh, and each
    ''' refill stores at most cacheMax bytes from index 0.
    ''' </summary>
    Private byCache(cacheMax + 1) As Byte       ' キャッシュ本体
    Private cacheAddrLow As Long        ' キャッシュが蓄積している先頭アドレス
    Private cacheAddrHigh As Long       ' キャッシュが蓄積している最終アドレス
    Private dataAddrEnd As Long         ' データファイルの終端アドレス

    '設定
    Dim aokset As aokoneko_settings

    Private Sub FormInit()
        txtFind.Text = ""
        lbFind.Items.Clear()
        posReturn = -1
        txtFind.Focus()
    End Sub

    Public Sub SetSettingsObject(ByRef obj As aokoneko_settings)
        aokset = obj
    End Sub

    Private Sub FindString()

        Dim listWork As New List(Of Byte)
        Dim nFind As Integer
        Dim positionLineHead As Long
        Dim position As Long
        Dim c As System.Text.Encoding
        Dim encoding_name As String = "Shift-JIS"
        Dim line_read As String
        Dim strFind As String
        Dim str As StringBuilder

        c = System.Text.Encoding.GetEncoding(encoding_name)

        positionLineHead = posBookMark
        position = posBookMark

        strFind = txtFind.Text
        str = New StringBuilder

        ' Ticking the start box searches from the beginning of the file instead of from the
        ' bookmark offset.
        If chkStart.Checked = True Then
            positionLineHead = 0
            position = 0
        End If

        listWork.Capacity = 2048

        lbFind.Items.Clear()

        Cursor.Current = Cursors.WaitCursor

        Do
            listWork.Clear()
            ' Keeps the byte offset where the line begins, because the read call moves
            ' positionLineHead past the line terminator.
            position = positionLineHead
            FsReadLineForward(positionLineHead, listWork)
            line_read = c.GetString(listWork.ToArray, 0, listWork.Count)
            ' The loop stops once a line would begin at or past the file end, which
            ' FsReadLineForward records in dataAddrEnd.
            If line_read Is Nothing Or dataAddrEnd <= position Then
                Exit Do
            Else
                Sentence_clean(line_read)
                nFind = line_read.IndexOf(strFind)
                If 0 <= nFind Then
                    str.Length = 0
                    ' For example, a 2-character keyword at index 20 of a 50-character line shows
                    ' the first 8 characters, "...", then 10 characters from index 20, then "...",
                    ' because 28 characters remain after the match.
                    If 8 < nFind Then
                        str.Append(line_read, 0, 8)
                        str.Append("...")
                        If 8 < (line_read.Length - nFind - strFind.Length) Then
                            str.Append(line_read, nFind, strFind.Length + 8)
                            str.Append("...")
                        Else
                            str.Append(line_read, nFind, line_read.Length - nFind)
                        End If
                    Else
                        ' When the match sits near the start, the text up to 16 characters past
                        ' the keyword is shown.
                        If 16 < (line_read.Length - nFind - strFind.Length) Then
                            str.Append(line_read, 0, nFind + strFind.Length + 16)
                            str.Append("...")
                        Else
                            str.Append(line_read)
                        End If
                    End If
                    ' The "[offset]" prefix is parsed back into a number by the jump handler.
                    lbFind.Items.Add("[" & position.ToString & "]" & str.ToString)
                    If 100 <= lbFind.Items.Count Then
                        MessageBox.Show("100件以上の候補が存在します。この機能では100件までを表示します")
                        Exit Do
                    End If
                    ' Repaints every fifth hit so the list shows progress while the form is
                    ' disabled.
                    If lbFind.Items.Count Mod 5 = 0 Then
                        lbFind.Refresh()
                    End If
                End If
            End If
        Loop
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Works ByRef, so the caller's string is replaced with one that has no line-break or tab
    ''' characters.
    ''' </summary>
    Private Sub Sentence_clean(ByRef strSentence As String)
        strSentence = strSentence.Replace(vbCrLf, Nothing)
        strSentence = strSentence.Replace(vbCr, Nothing)
        strSentence = strSentence.Replace(vbLf, Nothing)
        strSentence = strSentence.Replace(vbNewLine, Nothing)
        strSentence = strSentence.Replace(vbTab, Nothing)
    End Sub


    ''' <summary>
    ''' Copies one line's bytes, without CR or LF, into byList and moves posAddr past the
    ''' terminator, which can be CR, LF or CRLF.
    ''' </summary>
    Private Function FsReadLineForward(ByRef posAddr As Long, ByRef byList As List(Of Byte))
        Dim pos As Long = posAddr
        Dim flgCR As Boolean = False

        Do
            If pos < cacheAddrLow Or cacheAddrHigh <= pos Then
                '対象がキャッシュ内に無い場合、Readする
                Using fs As FileStream = File.OpenRead(aokset.bookitem_filename(nBook))
                    dataAddrEnd = fs.Length
                    cacheAddrLow = pos - cacheCenter
                    If cacheAddrLow < 0 Then cacheAddrLow = 0
                    ' A start at or past the file end leaves pos unchanged, so the caller sees no
                    ' progress.
                    If fs.Length <= cacheAddrLow Then Exit Do
                    fs.Seek(cacheAddrLow, SeekOrigin.Begin)
                    ' The high bound uses the byte count actually read, so a short read near the
                    ' file end still gives a correct window.
                    cacheAddrHigh = cacheAddrLow + fs.Read(byCache, 0, CInt(cacheMax))
                End Using
                If dataAddrEnd <= pos Then Exit Do
            End If

            ' After a CR, a following LF is consumed as part of a CRLF pair, and any other byte is
            ' left for the next line. For example, "AB" CR LF "C" read from offset 0 yields "AB"
            ' with posAddr set to 4.
            If flgCR Then
                If byCache(pos - cacheAddrLow) <> &HA Then
                    Exit Do
                Else
                    pos += 1
                    Exit Do
                End If
            Else
                If byCache(pos - cacheAddrLow) = &HD Then
                    flgCR = True
                ElseIf byCache(pos - cacheAddrLow) = &HA Then
                    pos += 1
                    Exit Do
                Else
                    byList.Add(byCache(pos - cacheAddrLow))
                End If
            End If
            pos += 1
        Loop
        posAddr = pos
        Return byList.Count
    End Function

    Private Sub frmFind_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FormInit()
    End Sub

    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        ' A keyword needs at least 2 characters before a search runs.
        If txtFind.TextLength < 2 Then
            MessageBox.Show("検索には少なくとも2文字以上のキーワードを指定してください")
            Return
        End If
        ' The form is disabled so no input can arrive while the search loop runs.
        Me.Enabled = False
        FindString()
        Me.Enabled = True
        If 0 < lbFind.Items.Count Then
            lbFind.Focus()
        Else
            MessageBox.Show("見つかりませんでした")
        End If
    End Sub

    Private Sub mnuFind_clear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFind_clear.Click
        txtFind.Text = ""
        lbFind.Items.Clear()
    End Sub

    Private Sub mnuFind_jump_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFind_jump.Click
        Dim str As String

        If lbFind.Items.Count = 0 Then
            MessageBox.Show("検索結果が存在しません")
            Return
        End If

        If 0 <= lbFind.SelectedIndex Then
            str = CStr(lbFind.SelectedItem)
            ' "[1234]text" has "]" at index 5, so Substring(1, 4) gives "1234".
            str = str.Substring(1, str.IndexOf("]") - 1)
            posReturn = CLng(str)
            Me.Close()
        Else
            MessageBox.Show("項目が選択されていません")
            Return
        End If

    End Sub

End Class
