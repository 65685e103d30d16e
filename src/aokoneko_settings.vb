''' <summary>
''' Holds the reader's persisted settings and bookshelf in one booksettings object, which is written
''' to and read from an XML file per profile number in a folder under the user's Personal directory.
''' Load deserializes that file, or calls Init for defaults when the file is missing or cannot be
''' read; both paths end in InitNewVersion, which fills in fields added after the stored version and
''' then stamps the current version. The shelf is edited through index-based properties and helpers
''' that add, remove, swap, move and sort entries with bookitemcompare. Screen, Misc, Booklists and
''' TapItemLists return the objects held here, so callers change the shared state directly and Save
''' writes those changes.
''' </summary>
Public Class aokoneko_settings

    '設定
    '・コンフィグデータ
    '・本棚データ

    Public Enum bookitemcomparisonmode
        ''' <summary>
        ''' The five orderings understood by bookitemcompare; the same enum type is stored in
        ''' booksettings.nAutoSort.
        ''' </summary>
        byName
        byFullPath
        byLastRead
        byLastUpdate
        byLastUpdateInvert
    End Enum
    ''' <summary>
    ''' Comparer handed to List.Sort by the Sort* methods; each of those creates a new instance and
    ''' sets comparisonmode before sorting.
    ''' </summary>
    Public Class bookitemcompare
        Implements IComparer(Of bookitem)
        ''' <summary>
        ''' Selects the branch taken in Compare; with no value set, entries are ordered by name.
        ''' </summary>
        Public comparisonmode As bookitemcomparisonmode = bookitemcomparisonmode.byName

        ''' <summary>
        ''' Returns 1, 0 or -1 by the selected mode, using Visual Basic string and date operators,
        ''' so string order follows the project's Option Compare setting; every mode except byName
        ''' falls back to the book name when its primary key ties, and an unknown mode reaches the
        ''' final Return 0.
        ''' </summary>
        Public Function Compare(ByVal x As bookitem, ByVal y As bookitem) As Integer Implements System.Collections.Generic.IComparer(Of bookitem).Compare

            Dim bi1 As bookitem = x
            Dim bi2 As bookitem = y

            Select Case comparisonmode

                Case bookitemcomparisonmode.byName
                    ' byName is ascending by display name only, so two entries with the same name
                    ' compare equal even when their files differ.
                    If bi1.strBookName > bi2.strBookName Then
                        Return 1
                    ElseIf bi1.strBookName = bi2.strBookName Then
                        Return 0
                    ElseIf bi1.strBookName < bi2.strBookName Then
                        Return -1
                    End If
                Case bookitemcomparisonmode.byFullPath
                    ' byFullPath is ascending by file path, and entries sharing a path are then
                    ' ordered by name.
                    If bi1.strBookFileName > bi2.strBookFileName Then
                        Return 1
                    ElseIf bi1.strBookFileName = bi2.strBookFileName Then
                        If bi1.strBookName > bi2.strBookName Then
                            Return 1
                        ElseIf bi1.strBookName = bi2.strBookName Then
                            Return 0
                        ElseIf bi1.strBookName < bi2.strBookName Then
                            Return -1
                        End If
                    ElseIf bi1.strBookFileName < bi2.strBookFileName Then
                        Return -1
                    End If
                Case bookitemcomparisonmode.byLastRead
                    ' The CDate literal acts as a never-read marker: an entry carrying it compares
                    ' greater than one that has been read, so unread books go to the end whatever
                    ' the other date is.
                    If bi1.dtLastRead = CDate("1900/01/01") And bi2.dtLastRead <> CDate("1900/01/01") Then
                        Return 1
                    ElseIf bi1.dtLastRead <> CDate("1900/01/01") And bi2.dtLastRead = CDate("1900/01/01") Then
                        Return -1
                    ElseIf bi1.dtLastRead < bi2.dtLastRead Then
                        Return 1
                    ElseIf bi1.dtLastRead = bi2.dtLastRead Then
                        If bi1.strBookName > bi2.strBookName Then
                            Return 1
                        ElseIf bi1.strBookName = bi2.strBookName Then
                            Return 0
                        ElseIf bi1.strBookName < bi2.strBookName Then
                            Return -1
                        End If
                    ElseIf bi1.dtLastRead > bi2.dtLastRead Then
                        Return -1
                    End If
                Case bookitemcomparisonmode.byLastUpdate
                    ' byLastUpdate is ascending by file time, oldest first; the times must already
                    ' be filled in, which SortLastUpdate does before sorting.
                    If bi1.dtLastUpdate > bi2.dtLastUpdate Then
                        Return 1
                    ElseIf bi1.dtLastUpdate = bi2.dtLastUpdate Then
                        If bi1.strBookName > bi2.strBookName Then
                            Return 1
                        ElseIf bi1.strBookName = bi2.strBookName Then
                            Return 0
                        ElseIf bi1.strBookName < bi2.strBookName Then
                            Return -1
                        End If
                    ElseIf bi1.dtLastUpdate < bi2.dtLastUpdate Then
                        Return -1
                    End If
                Case bookitemcomparisonmode.byLastUpdateInvert
                    ' The reverse of byLastUpdate: newest file first, with ties still broken by
                    ' ascending name.
                    If bi1.dtLastUpdate < bi2.dtLastUpdate Then
                        Return 1
                    ElseIf bi1.dtLastUpdate = bi2.dtLastUpdate Then
                        If bi1.strBookName > bi2.strBookName Then
                            Return 1
                        ElseIf bi1.strBookName = bi2.strBookName Then
                            Return 0
                        ElseIf bi1.strBookName < bi2.strBookName Then
                            Return -1
                        End If
                    ElseIf bi1.dtLastUpdate > bi2.dtLastUpdate Then
                        Return -1
                    End If
            End Select

            ' Reached only when comparisonmode holds a value outside the enum, because each string
            ' and date branch above covers greater, equal and less.
            Return 0
        End Function
    End Class


    ''' <summary>
    ''' Display settings that are serialized as part of booksettings; the fields are public so
    ''' XmlSerializer reads and writes each one.
    ''' </summary>
    Public Class screen_settings
        '--------------------------
        ' コンフィグ用オブジェクト
        '--------------------------
        Public strListFont1 As String
        ''' <summary>
        ''' List font sizes are scaled and clamped once by the version 153 block of InitNewVersion.
        ''' </summary>
        Public nListFontSize1 As Integer
        '・ファイル両面サイズ
        Public strListFont2 As String
        Public nListFontSize2 As Integer
        '・文字列表示
        Public bListShowFileSize As Boolean
        Public bListShowAutoPos As Boolean
        Public bListCompact As Boolean
        Public bListFullpath As Boolean
        '--------------------------
        ' メインオブジェクト(Mainform)の設定とリンクする設定項目
        '--------------------------
        '・余白
        Public margin As Long
        Public moji_margin As Long
        Public gyo_margin As Long
        Public rubygyo_margin As Long
        '・現在位置表示
        Public bProgress As Boolean
        Public bTategaki As Boolean
        '・本文具体的フォント情報
        Public strBaseFont As String '設定値のみの場合　実際は　mainform._baseFont(Fonttype.Base)を参照のこと
        Public nBaseFontSize As Integer '設定値のみの場合　実際は　mainform._baseFont(Fonttype.Base)を参照のこと
        Public nBaseFontStyle As Integer '設定値のみの場合　実際は　mainform._baseFont(Fonttype.Base)を参照のこと
        Public strRubyFont As String '設定値のみの場合　実際は　mainform._baseFont(Fonttype.Ruby)を参照のこと
        Public nRubyFontSize As Single '設定値のみの場合　実際は　mainform._baseFont(Fonttype.Ruby)を参照のこと
        Public nRubyFontStyle As Integer '設定値のみの場合　実際は　mainform._baseFont(Fonttype.Ruby)を参照のこと
        '・青空文庫形式対応等
        Public bAozoraStyle As Boolean
        Public bAozoraTagNodisp As Boolean
        '・色の反転表示
        Public bInvertColor As Boolean
        '・文章上のサイドマーク
        Public strSideMark As String
        Public bShowDateTime As Boolean
        Public bShowBookName As Boolean
        '・色関係
        Public nTextColor As Integer
        Public nInfoTextColor As Integer
        Public nBackColor As Integer
        Public nInvTextColor As Integer
        Public nInvInfoTextColor As Integer
        Public nInvBackColor As Integer
        ''' <summary>
        ''' Text rendering quality for the body and for the list, both defaulting to ClearType in
        ''' InitNewVersion.
        ''' </summary>
        Public nLogFontQuality As Microsoft.WindowsCE.Forms.LogFontQuality
        Public nListLogFontQuality As Microsoft.WindowsCE.Forms.LogFontQuality
        '・アセレーション
        Public bAcceleration As Boolean
        '・改ぺージ線
        Public bDrawNewPageLine As Boolean
        '・縦書き時のいくつかの記号を転置位置に
        Public bDrawStringTateRotateBitmap As Boolean = True
    End Class

    ''' <summary>
    ''' Behaviour settings serialized with booksettings; ver records the settings version that
    ''' InitNewVersion compares against.
    ''' </summary>
    Public Class misc_settings
        '--------------------------
        ' メインオブジェクト(Mainform)の設定とリンクする設定項目
        '--------------------------
        Public ver As Integer
        '・画面タップ時の機能
        Public nTapLeft As Integer
        ''' <summary>
        ''' Tap actions are stored as integers; Init sets all five to 0.
        ''' </summary>
        Public nTapTop As Integer
        Public nTapRight As Integer
        Public nTapBottom As Integer
        Public nTapCenter As Integer
        '・キー機能
        Public nKeyLeft As Integer
        ''' <summary>
        ''' Key assignments; InitNewVersion sets 3, 4, 4, 3 for the arrows and 0 for the rest when
        ''' the stored version is below 91.
        ''' </summary>
        Public nKeyUp As Integer
        Public nKeyRight As Integer
        Public nKeyDown As Integer
        Public nKeyS1 As Integer
        Public nKeyAction As Integer
        Public nKeyS2 As Integer
        '・スクロール・ボタン
        Public nScrollPrev As Integer
        Public nScrollNext As Integer
        '・キーリピート
        Public bNoKeyRepeat As Boolean
        'アクショホルダ
        Public bTapAndView As Boolean
        '画像
        Public bPicViewScale As Boolean

        'ファイル削除ON/OFF
        Public bFileDelete As Boolean
        Public bMyOFDUse As Boolean
        Public bMyOFD_icon16 As Boolean
        ''' <summary>
        ''' Column widths for the custom file dialog, defaulting to 220, 140 and 200.
        ''' </summary>
        Public nMyOFD_Col0Width As Integer
        Public nMyOFD_Col1Width As Integer
        Public nMyOFD_Col2Width As Integer
        Public bEmoneScreenFix As Boolean
        Public bAutoScriptLogRegist As Boolean
        Public bShowScriptDialogAtStart As Boolean
        Public bShowScriptDialogAtEnd As Boolean
    End Class
    ''' <summary>
    ''' One shelf entry; the public fields are what XmlSerializer stores for each book.
    ''' </summary>
    Public Class bookitem
        Public strBookName As String
        Public strBookFileName As String
        ''' <summary>
        ''' Position of the automatic bookmark.
        ''' </summary>
        Public posBookMarkAuto As Long
        ''' <summary>
        ''' Manual bookmark slots; AddBookitem creates three, each set to -1, while entries read
        ''' from a file keep whatever count the file holds.
        ''' </summary>
        Public posBookMarkList As New List(Of Long)
        ''' <summary>
        ''' Compared against the never-read marker in byLastRead sorting.
        ''' </summary>
        Public dtLastRead As DateTime
        ''' <summary>
        ''' Only refreshed from the file system by SortLastUpdate and SortLastUpdateInvert;
        ''' otherwise it keeps the value last stored.
        ''' </summary>
        Public dtLastUpdate As DateTime
        Public bPageStartIndented As Boolean
        Public nPageStartIndentLevel As Integer
    End Class
    ''' <summary>
    ''' Root object that Load and Save serialize; everything persisted hangs off this one instance.
    ''' </summary>
    Public Class booksettings
        Public booklist As New List(Of bookitem)
        Public scrsettings As New screen_settings
        Public miscsettings As New misc_settings

        Public strLastOpenPath As String
        ''' <summary>
        ''' Stored and returned unchanged by lastReadIndex; nothing here checks it against the list
        ''' size.
        ''' </summary>
        Public nLastReadIndex As Integer
        ''' <summary>
        ''' Stored and returned by autoSort; no sorting is triggered from this class when it
        ''' changes.
        ''' </summary>
        Public nAutoSort As bookitemcomparisonmode
    End Class

    ''' <summary>
    ''' Ends with a backslash so Load and Save can append a file name by plain concatenation.
    ''' </summary>
    Dim strSettingFilePath As String

    ''' <summary>
    ''' Labels for selectable actions; filled only in Init, which Load calls only when the settings
    ''' file is missing or unreadable.
    ''' </summary>
    Private strTapItems As New List(Of String)
    ''' <summary>
    ''' Builds the settings folder path once; the folder itself is created only by Save.
    ''' </summary>
    Public Sub New()
        strSettingFilePath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal) + "\aozorakoneko\"
    End Sub
    ''' <summary>
    ''' Resets the shelf and sets base defaults, then lets InitNewVersion fill everything that
    ''' depends on version; it does not replace the book object, so fields not set here or there
    ''' keep their current values.
    ''' </summary>
    Public Sub Init()
        ' Only the list is cleared; the screen and misc objects are reused and overwritten field
        ' by field.
        book.booklist.Clear()
        book.strLastOpenPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)

        '・タップ機能
        strTapItems.Clear()
        ' Labels are appended in a fixed order and TapItemLists returns this list as is, so any
        ' code that maps a position to a label depends on this order.
        strTapItems.Add("メニューを開く")
        strTapItems.Add("閉じる")
        strTapItems.Add("自動しおりで閉じる")
        strTapItems.Add("次のページ")
        strTapItems.Add("前のページ")
        strTapItems.Add("次の本文font")
        strTapItems.Add("前の本文font")
        strTapItems.Add("本文fontsize+1")
        strTapItems.Add("本文fontsize-1")
        strTapItems.Add("本文文字間+1")
        strTapItems.Add("本文文字間-1")
        strTapItems.Add("本文行間+2")
        strTapItems.Add("本文行間-2")
        strTapItems.Add("縦書横書切替")
        strTapItems.Add("全画面表示切替")
        strTapItems.Add("現在位置バー切替")
        strTapItems.Add("青空文庫形式切替")
        strTapItems.Add("処理対象外タグ切替")
        strTapItems.Add("debug_frame切替")
        strTapItems.Add("検索...")
        strTapItems.Add("表示中テキストと画像...")
        strTapItems.Add("memoryinfo...")
        strTapItems.Add("先頭へ移動")
        strTapItems.Add("末尾へ移動")
        strTapItems.Add("しおり1へ移動")
        strTapItems.Add("しおり1はさむ")
        strTapItems.Add("しおり2へ移動")
        strTapItems.Add("しおり2はさむ")
        strTapItems.Add("しおり3へ移動")
        strTapItems.Add("しおり3はさむ")
        strTapItems.Add("本の名前を表示")
        strTapItems.Add("色の反転")

        strTapItems.Add("**何もしない")
        strTapItems.Add("1行進む")
        strTapItems.Add("2行進む")
        strTapItems.Add("3行進む")
        strTapItems.Add("1行戻る")
        strTapItems.Add("2行戻る")
        strTapItems.Add("3行戻る")

        '--------------------------
        ' メインオブジェクト(Mainform)の設定とリンクする設定項目
        '--------------------------
        '・余白
        book.scrsettings.margin = 10
        ' Color, side mark, rendering quality and similar defaults are not set here; they come
        ' from InitNewVersion, which runs at the end of this method.
        book.scrsettings.moji_margin = 0
        book.scrsettings.gyo_margin = 18
        book.scrsettings.rubygyo_margin = 0
        '・現在位置表示
        book.scrsettings.bProgress = True
        book.scrsettings.bTategaki = False
        '・フォント情報
        book.scrsettings.strListFont1 = "ＭＳ ゴシック"
        book.scrsettings.nListFontSize1 = 13
        book.scrsettings.strListFont2 = "ＭＳ ゴシック"
        book.scrsettings.nListFontSize2 = 10
        ' Body font defaults: size 14 with style 0 (regular, per the comment).
        book.scrsettings.strBaseFont = "ＭＳ ゴシック"
        book.scrsettings.nBaseFontSize = 14
        book.scrsettings.nBaseFontStyle = 0 'FontStyle.Regular
        ' The ruby font starts with the same face as the body font, at size 7.
        book.scrsettings.strRubyFont = book.scrsettings.strBaseFont
        book.scrsettings.nRubyFontSize = 7
        book.scrsettings.nRubyFontStyle = 0 'FontStyle.Regular
        '・青空文庫形式対応等
        book.scrsettings.bAozoraStyle = True
        book.scrsettings.bAozoraTagNodisp = False

        '・画面タップ時の機能
        book.miscsettings.nTapLeft = 0
        ' All tap areas start at 0.
        book.miscsettings.nTapTop = 0
        book.miscsettings.nTapRight = 0
        book.miscsettings.nTapBottom = 0
        book.miscsettings.nTapCenter = 0

        ' On a newly constructed booksettings ver is 0, so every block in InitNewVersion runs and
        ' supplies the remaining defaults.
        InitNewVersion()
    End Sub

    ''' <summary>
    ''' Upgrades settings in steps: each block runs only when the stored ver is below its threshold,
    ''' so a file saved by an older build gets defaults just for fields added since then, while
    ''' values already saved are kept; for example, a stored ver of 97 skips the first five blocks
    ''' and runs the one for 100 onward. Blocks with no statements have no effect, and a new setting
    ''' needs a new block with a threshold above the last one.
    ''' </summary>
    Public Sub InitNewVersion()
        If book.miscsettings.ver < 91 Then
            '91 // xxxリリース時のversion
            book.miscsettings.nKeyLeft = 3
            book.miscsettings.nKeyUp = 4
            book.miscsettings.nKeyRight = 4
            book.miscsettings.nKeyDown = 3
            book.miscsettings.nKeyS1 = 0
            book.miscsettings.nKeyAction = 0
            book.miscsettings.nKeyS2 = 0
        End If
        If book.miscsettings.ver < 92 Then '92 // 1.45.0.0リリース時のversion
            book.scrsettings.bListShowFileSize = False
            book.scrsettings.bListShowAutoPos = False
        End If
        If book.miscsettings.ver < 95 Then '95 // 1.48.0.5リリース時のversion
            book.miscsettings.nScrollPrev = 0 'スクロールなし
            book.miscsettings.nScrollNext = 0
        End If
        If book.miscsettings.ver < 96 Then '96 // 1.48.0.7リリース時のversion
            book.scrsettings.strSideMark = "・"
            book.miscsettings.bNoKeyRepeat = False
            book.miscsettings.bTapAndView = False
        End If
        If book.miscsettings.ver < 97 Then '97 // 1.49.0.2リリース時のversion
            book.scrsettings.bInvertColor = False
            book.scrsettings.bShowDateTime = False
            book.scrsettings.bShowBookName = False
        End If
        If book.miscsettings.ver < 100 Then '100 // 1.52.0.0リリース時のversion
            book.miscsettings.bPicViewScale = False
            book.scrsettings.bListCompact = False
            book.miscsettings.bFileDelete = False
            book.miscsettings.bMyOFDUse = True
            book.miscsettings.bMyOFD_icon16 = False
            'START:HVGA対策のため
            Dim hdc As Integer = GetDC(0)
            Dim Logical As Integer = GetDeviceCaps(hdc, LOGPIXELSX)
            If Logical <= 96 Then
                book.miscsettings.bMyOFD_icon16 = True
            End If
            ' The device context obtained above has to be released here, or each upgrade run would
            ' leave one held.
            ReleaseDC(0, hdc)
            'END:HVGA対策のため
            book.miscsettings.nMyOFD_Col0Width = 220
            book.miscsettings.nMyOFD_Col1Width = 140
            book.miscsettings.nMyOFD_Col2Width = 200
        End If
        If book.miscsettings.ver < 101 Then '101 // 1.53.0.6
            book.miscsettings.bEmoneScreenFix = False
        End If
        If book.miscsettings.ver < 103 Then '103 // 1.54.0.3
            ' Black text on white, with grey info text, and the inverted set swaps black and
            ' white; ToArgb keeps alpha, so opaque black is stored as -16777216.
            book.scrsettings.nTextColor = Color.FromArgb(0, 0, 0).ToArgb
            book.scrsettings.nInfoTextColor = Color.FromArgb(160, 160, 160).ToArgb
            book.scrsettings.nBackColor = Color.FromArgb(255, 255, 255).ToArgb
            book.scrsettings.nInvTextColor = Color.FromArgb(255, 255, 255).ToArgb
            book.scrsettings.nInvInfoTextColor = Color.FromArgb(160, 160, 160).ToArgb
            book.scrsettings.nInvBackColor = Color.FromArgb(0, 0, 0).ToArgb
        End If
        If book.miscsettings.ver < 110 Then '110 // 1.55.0.0
            book.scrsettings.bListFullpath = True
        End If
        If book.miscsettings.ver < 111 Then '111 // 1.56.0.0
            '未使用
        End If
        If book.miscsettings.ver < 112 Then '112 // 1.56.0.1
            '未使用
        End If
        If book.miscsettings.ver < 114 Then '114 // 1.56.0.3
            '未使用
        End If
        If book.miscsettings.ver < 120 Then '120 // 1.53.0.9
            book.scrsettings.nLogFontQuality = Microsoft.WindowsCE.Forms.LogFontQuality.ClearType
        End If
        If book.miscsettings.ver < 121 Then '121 // 1.53.0.10
            '未使用
        End If
        If book.miscsettings.ver < 122 Then '122 // 1.53.0.11
            '未使用
        End If
        '--- 上位公開済み
        If book.miscsettings.ver < 123 Then '123 // 1.57.0.0
            '未使用
        End If
        If book.miscsettings.ver < 124 Then '124 // 1.57.0.1
            '未使用
        End If
        If book.miscsettings.ver < 125 Then '125 // 1.57.0.2
            book.scrsettings.bAcceleration = True
        End If
        If book.miscsettings.ver < 126 Then '126 // 1.57.0.3
            '未使用
        End If
        If book.miscsettings.ver < 127 Then '127 // 1.57.0.4
            book.scrsettings.bDrawNewPageLine = True
        End If
        If book.miscsettings.ver < 128 Then '128 // 1.57.0.5
            '未使用
        End If
        If book.miscsettings.ver < 130 Then '130 // 1.57.0.7
            '未使用
        End If
        If book.miscsettings.ver < 150 Then '150 // 1.58.0.0
            book.miscsettings.bAutoScriptLogRegist = True
            book.miscsettings.bShowScriptDialogAtStart = True
            book.miscsettings.bShowScriptDialogAtEnd = True
        End If
        If book.miscsettings.ver < 151 Then '151 // 1.58.0.1
            '未使用
        End If
        If book.miscsettings.ver < 152 Then '152 // 1.58.0.2
            '未使用
        End If
        If book.miscsettings.ver < 153 Then '153 // 1.58.0.3
            book.scrsettings.nListLogFontQuality = Microsoft.WindowsCE.Forms.LogFontQuality.ClearType
            ' Scales the saved list font sizes once: with the Init defaults, 13 × 1.3 = 16.9
            ' floors to 16 and 10 × 10/6 ≈ 16.67 floors to 16, both inside the clamp ranges of
            ' 6–30 and 4–20 that follow.
            book.scrsettings.nListFontSize1 = CInt(Math.Floor(CSng(book.scrsettings.nListFontSize1) * 1.3))
            book.scrsettings.nListFontSize2 = CInt(Math.Floor(CSng(book.scrsettings.nListFontSize2) * (10 / 6)))

            If book.scrsettings.nListFontSize1 > 30 Then book.scrsettings.nListFontSize1 = 30
            If book.scrsettings.nListFontSize1 < 6 Then book.scrsettings.nListFontSize1 = 6
            If book.scrsettings.nListFontSize2 > 20 Then book.scrsettings.nListFontSize2 = 20
            If book.scrsettings.nListFontSize2 < 4 Then book.scrsettings.nListFontSize2 = 4
        End If
        If book.miscsettings.ver < 154 Then '154 // 1.58.0.4
            book.scrsettings.bDrawStringTateRotateBitmap = False
        End If
        ' Stamps the running build's version so the blocks above are skipped on later loads; for
        ' example, a major of 1 and a minor of 58 store 158.
        book.miscsettings.ver = appver_major * 100 + appver_minor

    End Sub
    ''' <summary>
    ''' The one settings root; Load replaces it with the deserialized object, so any reference a
    ''' caller got earlier from Screen, Misc or Booklists points at the old object after a
    ''' successful Load.
    ''' </summary>
    Dim book As New booksettings

    ''' <summary>
    ''' Appends a new entry at the end with three manual bookmark slots set to -1; the update time,
    ''' indent flag and indent level keep their type defaults.
    ''' </summary>
    Public Sub AddBookitem(ByVal name As String, ByVal filename As String, ByVal bookmark As Long, ByVal lastread As DateTime)
        Dim bi As New bookitem
        bi.strBookName = name
        bi.strBookFileName = filename
        bi.posBookMarkAuto = bookmark
        bi.posBookMarkList.Clear()
        bi.posBookMarkList.Add(-1)
        bi.posBookMarkList.Add(-1)
        bi.posBookMarkList.Add(-1)
        bi.dtLastRead = lastread
        book.booklist.Add(bi)
    End Sub
    ''' <summary>
    ''' Indexes at or above Count are ignored; other values are passed to List.RemoveAt.
    ''' </summary>
    Public Sub RemoveBookitem(ByVal item As Long)
        If item < book.booklist.Count Then
            book.booklist.RemoveAt(item)
        End If
    End Sub
    ''' <summary>
    ''' List.Sort is not stable, so entries that compare equal may change their relative order.
    ''' </summary>
    Public Sub SortBookName()
        Dim ic As New bookitemcompare
        ic.comparisonmode = bookitemcomparisonmode.byName
        book.booklist.Sort(ic)
    End Sub
    Public Sub SortFullPath()
        Dim ic As New bookitemcompare
        ic.comparisonmode = bookitemcomparisonmode.byFullPath
        book.booklist.Sort(ic)
    End Sub
    ''' <summary>
    ''' Most recently read first, with never-read entries after all read ones.
    ''' </summary>
    Public Sub SortLastRead()
        Dim ic As New bookitemcompare
        ic.comparisonmode = bookitemcomparisonmode.byLastRead
        book.booklist.Sort(ic)
    End Sub
    ''' <summary>
    ''' Refreshes each entry's file time before sorting, oldest first; if reading the file
    ''' information throws, DateTime.MinValue is stored so that entry sorts to the front.
    ''' </summary>
    Public Sub SortLastUpdate()
        Dim ic As New bookitemcompare
        ic.comparisonmode = bookitemcomparisonmode.byLastUpdate
        For Each bi As bookitem In book.booklist
            Try
                Dim fi As IO.FileInfo = New IO.FileInfo(bi.strBookFileName)
                bi.dtLastUpdate = fi.LastWriteTime.ToLocalTime
            Catch ex As Exception
                bi.dtLastUpdate = DateTime.MinValue
            End Try
        Next
        book.booklist.Sort(ic)
    End Sub
    ''' <summary>
    ''' Same refresh as SortLastUpdate but newest first, so entries given DateTime.MinValue end up
    ''' last.
    ''' </summary>
    Public Sub SortLastUpdateInvert()
        Dim ic As New bookitemcompare
        ic.comparisonmode = bookitemcomparisonmode.byLastUpdateInvert
        For Each bi As bookitem In book.booklist
            Try
                Dim fi As IO.FileInfo = New IO.FileInfo(bi.strBookFileName)
                bi.dtLastUpdate = fi.LastWriteTime.ToLocalTime
            Catch ex As Exception
                bi.dtLastUpdate = DateTime.MinValue
            End Try
        Next
        book.booklist.Sort(ic)
    End Sub
    ''' <summary>
    ''' Does nothing unless both indexes are within the list and differ.
    ''' </summary>
    Public Sub SwapBookitem(ByVal swapitem1 As Long, ByVal swapitem2 As Long)
        If (0 <= swapitem1) And (swapitem1 < book.booklist.Count) And _
                (0 <= swapitem2) And (swapitem2 < book.booklist.Count) And _
                (swapitem1 <> swapitem2) Then
            Dim orgitem As bookitem = book.booklist(swapitem1)
            book.booklist(swapitem1) = book.booklist(swapitem2)
            book.booklist(swapitem2) = orgitem
        End If
    End Sub
    ''' <summary>
    ''' Moves an entry by inserting a copy of the reference and then deleting the original; when
    ''' moving forward the original index is unchanged by the insert, and when moving backward it
    ''' shifts up by one. For A,B,C,D, moving 3 to 1 gives A,D,B,C,D, then removing index 4 gives
    ''' A,D,B,C; moving 0 to 2 gives A,B,A,C,D, then removing 0 gives B,A,C,D, so a forward move
    ''' lands just before the entry that was at movetoitem.
    ''' </summary>
    Public Sub MoveBookItem(ByVal orgitem As Long, ByVal movetoitem As Long)
        If (0 <= orgitem) And (orgitem < book.booklist.Count) And _
            (orgitem <> movetoitem) Then
            If (0 <= movetoitem) And (movetoitem < book.booklist.Count) Then
                book.booklist.Insert(movetoitem, book.booklist(orgitem))
                If orgitem < movetoitem Then
                    book.booklist.RemoveAt(orgitem)
                Else
                    book.booklist.RemoveAt(orgitem + 1)
                End If
            ElseIf movetoitem = book.booklist.Count Then
                book.booklist.Add(book.booklist(orgitem))
                book.booklist.RemoveAt(orgitem)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Compares paths after lowercasing both sides, so it matches regardless of letter case but
    ''' only on the exact same spelling of the path.
    ''' </summary>
    Public Function IsFileAdded(ByVal fullpathname As String) As Boolean
        fullpathname = fullpathname.ToLower
        For i As Integer = 0 To Booklists.Count - 1
            If Booklists.Item(i).strBookFileName.ToLower = fullpathname Then
                Return True
            End If
        Next
        Return False

    End Function
    Public Function GetBookitemCount() As Long
        Return book.booklist.Count
    End Function

    ''' <summary>
    ''' Default property: indexing the settings object by position returns or sets a book name; an
    ''' index outside the list throws from the List indexer, as do the other per-item properties.
    ''' </summary>
    Default Public Property bookitem_name(ByVal item As Long) As String
        Get
            Return book.booklist(item).strBookName
        End Get
        Set(ByVal Value As String)
            book.booklist(item).strBookName = Value
        End Set
    End Property
    Public Property bookitem_filename(ByVal item As Long) As String
        Get
            Return book.booklist(item).strBookFileName
        End Get
        Set(ByVal Value As String)
            book.booklist(item).strBookFileName = Value
        End Set
    End Property
    Public Property bookitem_bookmarkauto(ByVal item As Long) As Long
        Get
            Return book.booklist(item).posBookMarkAuto
        End Get
        Set(ByVal Value As Long)
            book.booklist(item).posBookMarkAuto = Value
        End Set
    End Property
    Public ReadOnly Property bookitem_bookmarklistcount(ByVal item As Long) As Long
        Get
            Return book.booklist(item).posBookMarkList.Count
        End Get
    End Property
    ''' <summary>
    ''' Reads or writes one manual bookmark slot; listitem must be below bookitem_bookmarklistcount
    ''' for that entry.
    ''' </summary>
    Public Property bookitem_bookmarklist(ByVal item As Long, ByVal listitem As Long) As Long
        Get
            Return book.booklist(item).posBookMarkList.Item(listitem)
        End Get
        Set(ByVal Value As Long)
            book.booklist(item).posBookMarkList.Item(listitem) = Value
        End Set
    End Property
    Public Property bookitem_lastread(ByVal item As Long) As DateTime
        Get
            Return book.booklist(item).dtLastRead
        End Get
        Set(ByVal Value As DateTime)
            book.booklist(item).dtLastRead = Value
        End Set
    End Property
    Public Property bookitem_pageStartIndented(ByVal item As Long) As Boolean
        Get
            Return book.booklist(item).bPageStartIndented
        End Get
        Set(ByVal Value As Boolean)
            book.booklist(item).bPageStartIndented = Value
        End Set
    End Property
    Public Property bookitem_pageStartIndentLevel(ByVal item As Long) As Integer
        Get
            Return book.booklist(item).nPageStartIndentLevel
        End Get
        Set(ByVal Value As Integer)
            book.booklist(item).nPageStartIndentLevel = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the Personal folder when the stored path is empty or Nothing, since Visual Basic
    ''' compares Nothing equal to an empty string.
    ''' </summary>
    Public Property lastopendlgpath() As String
        Get
            If book.strLastOpenPath = "" Then
                Return System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
            End If
            Return book.strLastOpenPath
        End Get
        Set(ByVal Value As String)
            book.strLastOpenPath = Value
        End Set
    End Property
    Public Property lastReadIndex() As Integer
        Get
            Return book.nLastReadIndex
        End Get
        Set(ByVal Value As Integer)
            book.nLastReadIndex = Value
        End Set
    End Property
    Public Property autoSort() As bookitemcomparisonmode
        Get
            Return book.nAutoSort
        End Get
        Set(ByVal Value As bookitemcomparisonmode)
            book.nAutoSort = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the live screen object; changes made through it are written by the next Save.
    ''' </summary>
    Public Function Screen() As screen_settings
        Return book.scrsettings
    End Function
    Public Function Misc() As misc_settings
        Return book.miscsettings
    End Function
    ''' <summary>
    ''' Declared on the outer class rather than on booksettings, so it is not part of the XML file.
    ''' </summary>
    Public IsSmartPhoneMode As Boolean = False

    ''' <summary>
    ''' Returns the live list; adding or removing through it bypasses the checks in the helpers
    ''' above.
    ''' </summary>
    Public Function Booklists() As List(Of bookitem)
        Return book.booklist
    End Function
    Public Function TapItemLists() As List(Of String)
        Return strTapItems
    End Function

    ''' <summary>
    ''' Profiles 2 to 8 use their own numbered files; every other number, including 0 and 1, uses
    ''' the default file, matching the mapping in Save.
    ''' </summary>
    Public Sub Load(ByVal loadProfNo As Integer)
        Dim strSettingFileName As String
        Select Case loadProfNo
            Case 2
                strSettingFileName = "aokbooks_2.xml"
            Case 3
                strSettingFileName = "aokbooks_3.xml"
            Case 4
                strSettingFileName = "aokbooks_4.xml"
            Case 5
                strSettingFileName = "aokbooks_5.xml"
            Case 6
                strSettingFileName = "aokbooks_6.xml"
            Case 7
                strSettingFileName = "aokbooks_7.xml"
            Case 8
                strSettingFileName = "aokbooks_8.xml"
            Case Else
                strSettingFileName = "aokbooks.xml"
        End Select
        ' A missing file is treated as first use: defaults are set and no upgrade step follows
        ' beyond the one Init already runs.
        If Not IO.File.Exists(strSettingFilePath + strSettingFileName) Then
            '無ければまだきめられていない
            Init()
            Return
        End If
        Dim sr As Xml.Serialization.XmlSerializer = New Xml.Serialization.XmlSerializer(GetType(booksettings))
        Dim fs As IO.FileStream = New IO.FileStream(strSettingFilePath + strSettingFileName, IO.FileMode.Open)
        Try
            ' book is replaced only when deserialization succeeds; on failure the previous object
            ' stays and Init resets it.
            book = CType(sr.Deserialize(fs), booksettings)
        Catch ex As Exception
            ' The stream is closed before Init and the message box so the file is not left open on
            ' the error path.
            fs.Close()
            MessageBox.Show("設定ファイルが壊れています。初期化して起動します。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Init()
            Return
        End Try
        fs.Close()
        ' Brings a file saved by an older build up to the current version, filling only the fields
        ' it lacks.
        InitNewVersion()
    End Sub

    Public Sub Save(ByVal saveProfNo As Integer)
        Dim strSettingFileName As String
        Select Case saveProfNo
            Case 2
                strSettingFileName = "aokbooks_2.xml"
            Case 3
                strSettingFileName = "aokbooks_3.xml"
            Case 4
                strSettingFileName = "aokbooks_4.xml"
            Case 5
                strSettingFileName = "aokbooks_5.xml"
            Case 6
                strSettingFileName = "aokbooks_6.xml"
            Case 7
                strSettingFileName = "aokbooks_7.xml"
            Case 8
                strSettingFileName = "aokbooks_8.xml"
            Case Else
                strSettingFileName = "aokbooks.xml"
        End Select
        ' Creates the settings folder on the first save, since nothing else does.
        If Not IO.Directory.Exists(strSettingFilePath) Then
            IO.Directory.CreateDirectory(strSettingFilePath)
        End If
        Dim sr As Xml.Serialization.XmlSerializer = New Xml.Serialization.XmlSerializer(GetType(booksettings))
        ' FileMode.Create replaces any existing file with the same name, so the previous contents
        ' are lost as soon as the stream opens.
        Dim fs As IO.FileStream = New IO.FileStream(strSettingFilePath + strSettingFileName, IO.FileMode.Create)
        sr.Serialize(fs, book)
        fs.Close()
    End Sub

End Class
