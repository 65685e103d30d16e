' Entry point that loads the profile and settings, applies command-line switches and an optional
' book path, then opens the catalog form modally. /prof1 to /prof8 choose the active profile, any
' argument not starting with "/" is taken as a book file, and any other switch shows an error box.
' A given book file is matched case-insensitively against the stored book entries, or appended as
' a new entry, and becomes the last-read index. The module also declares Windows CE device-context
' calls with their pixel-density constants.
Imports System.IO

Module aokoneko

    ' 1.54 2006/10/10 フォント百分率修正
    ' 1.53 2006/06/01 ジャンプ等PIEで選択されたブックが自動起動しない問題修正（同一プロファイル）
    ' 1.52 2006/05/05 バグ修正 （ブック追加［新規作成］でファイル名(ーラベル名)が全角空白になるケース
    ' 1.51 2006/03/05 ジャンプでDICでドメインが選択状態で登録した時でもPIEで選択できないケースあり
    ' 1.50 2006/02/19 PIEにテキストビュー起動の不具合あり
    ' 1.49 2006/02/07 プロファイル登録での不具合修正
    ' 1.47 CSVデータ終端に空行がある場合は無視するように修正。
    '      辞書の順序入れ替えに対応
    ' 1.46 パラメータ　最後の一行で終了していない場合のフォロー処理を追加（デバッグ中）
    ' 1.45 いろいろ処理追加（辞書移動とか検索処理高速化
    ' 1.44 画面回転対応
    ' 1.43 テキスト画面でのキーオペ対応
    ' 1.38 本棚に表示年を追加
    ' 1.37 CSVのEnterをシフトエンターに変更（CASIO：INの対処
    ' 1.35 フォントのスケールに対応していない機種で正常に表示されない問題に対処
    Public appver_major As Integer = 1
    Public appver_minor As Integer = 54

    Sub main(ByVal args As String())
        Dim settings As New aokoneko_settings
        Dim profile As New profile_settings
        Dim frmCat As New frmCatalog
        Dim bookfile As String = ""
        Dim arg As Long
        Dim ix As Integer
        Dim selbook As Integer

        profile.Init()
        profile.Load()
        settings.Init()

        'アプリケーションパラメータをチェック
        '＊プロファイル
        For arg = 0 To args.Length - 1
            Select Case args(arg).ToLower
                Case "/prof1"
                    profile.prof.nActiveProfile = 1
                Case "/prof2"
                    profile.prof.nActiveProfile = 2
                Case "/prof3"
                    profile.prof.nActiveProfile = 3
                Case "/prof4"
                    profile.prof.nActiveProfile = 4
                Case "/prof5"
                    profile.prof.nActiveProfile = 5
                Case "/prof6"
                    profile.prof.nActiveProfile = 6
                Case "/prof7"
                    profile.prof.nActiveProfile = 7
                Case "/prof8"
                    profile.prof.nActiveProfile = 8
                Case Else
                    ' Each non-switch argument overwrites the previous one, so only the last one
                    ' is kept as the book file.
                    If Not args(arg).StartsWith("/") Then
                        bookfile = args(arg)
                    Else
                        MessageBox.Show(args(arg) & vbCrLf & "解析できないスイッチです。", _
                            "コマンド指定エラー", MessageBoxButtons.OK, MessageBoxIcon.Error, _
                            MessageBoxDefaultButton.Button1)
                    End If
            End Select
        Next arg

        ' Settings are loaded after the argument loop so that the last /profN switch decides the
        ' profile; with no switch, the value left by profile.Load is used.
        If 1 <= profile.prof.nActiveProfile Then
            settings.Load(profile.prof.nActiveProfile)
        End If

        If 0 < bookfile.Length Then
            If File.Exists(bookfile) = True Then
                ' -1 means no match, so a stored "\book.txt" matches an argument "\Book.TXT".
                selbook = -1
                For ix = 0 To settings.GetBookitemCount - 1
                    If settings.bookitem_filename(ix).ToLower = bookfile.ToLower Then
                        selbook = ix
                        Exit For
                    End If
                Next
                If 0 <= selbook Then
                    settings.lastReadIndex = selbook
                Else
                    ' For example, "\My Documents\novel.txt" gets the label "novel"; being
                    ' appended, its index is count minus one.
                    settings.AddBookitem(Path.GetFileNameWithoutExtension(bookfile), _
                        bookfile, 0, "1900/01/01")
                    settings.lastReadIndex = settings.GetBookitemCount - 1
                End If
            Else
                MessageBox.Show(bookfile & vbCrLf & "コマンドラインで指定したファイルが存在しません。", _
                    "読み込みエラー", MessageBoxButtons.OK, MessageBoxIcon.Error, _
                    MessageBoxDefaultButton.Button1)
            End If
        End If

        frmCat.SetSettingsObject(settings)
        frmCat.SetProfileObject(profile)
        ' ShowDialog blocks until the catalog closes, so main ends and the program exits only
        ' after that.
        frmCat.ShowDialog()
    End Sub

    Public Declare Function GetDC Lib "Coredll.dll" Alias "GetDC" _
    (ByVal hwnd As Integer) As Integer
    Public Declare Sub ReleaseDC Lib "Coredll.dll" Alias "ReleaseDC" _
        (ByVal hwnd As Integer, ByVal hDC As Integer)
    Public Declare Function GetDeviceCaps Lib "Coredll" _
        (ByVal hdc As Integer, ByVal nIndex As Integer) As Integer

    ''' <summary>
    ''' Index values for GetDeviceCaps that return logical pixels per inch, horizontally and
    ''' vertically.
    ''' </summary>
    Public Const LOGPIXELSX As Integer = 88
    Public Const LOGPIXELSY As Integer = 90
End Module
