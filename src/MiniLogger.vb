' Appends entries to the file named by LogFileName. Each Write opens that file in append mode with
' code page 932, writes one entry and closes it, so no handle stays open between calls. Every
' exception is caught and dropped, so a failed write never reaches the caller.
Imports System.IO
Imports System.Text


Public Class MiniLogger

    '=============================
    ' 内部変数
    '=============================
    Private _logFileName As String = ""

    '=============================
    ' ログファイル名指定プロパティ
    '=============================
    Public Property LogFileName() As String
        Get
            Return _logFileName
        End Get
        Set(ByVal value As String)
            _logFileName = value
        End Set
    End Property

    '=============================
    ' ログ書き込みメソッド
    '=============================
    Public Sub Write(ByVal logtext As String)
        Call logging(logtext)
    End Sub

    '=============================
    ' ログ書込手続き
    '=============================
    Private Sub logging(ByVal logtext As String)
        Try
            ' ファイルに書き込む
            Dim sw As New System.IO.StreamWriter(_logFileName, True, Encoding.GetEncoding(932))
            ' Adding CR and LF after the text ends each entry with a line break, so entries from
            ' consecutive calls never run together on one line.
            sw.Write(logtext & Chr(13) & Chr(10))
            sw.Close()
        Catch e As Exception
            ' 処理なし
        End Try
    End Sub

End Class
