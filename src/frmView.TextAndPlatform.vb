' Splits a line of marked-up text into segments for the viewer, classifies Japanese characters by
' their Shift_JIS codes to find where ruby base text begins, guesses a text file's encoding from
' its first bytes, and wraps native Windows CE calls for memory status, window subclassing and
' moving an offscreen menu window. SentenceAnalyze is the main text path: it rewrites its input,
' cuts it into tagset entries, then reads each entry's tag to set flags, calling
' CheckUnicodeCharType, which relies on BytePairToLong and the IsSJIS range tests. CheckCode reads
' the start of a file and hands the bytes to GetCode. SetSubclass must run before UnSetSubclass,
' since both use m_wndprocReal, and WindowProcSubClass forwards every message to that saved
' procedure while routing wheel messages to DoAction, either at once or through _wheeltimer and
' _bWheelNext.
Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.WindowsCE.Forms

Partial Public Class frmView
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' One segment of a parsed line: strSentence holds the plain text before a markup opener and
    ''' strTag the text between that opener and its closer (Nothing when the line ends in plain
    ''' text). The flags record what the tag turned out to be, nTagStart is the index in strSentence
    ''' where the ruby base or side-marked text begins, and nSentence is the final length of
    ''' strSentence after any separator removal or padding.
    ''' </summary>
    Private Class tagset
        Public strSentence As String
        Public nSentence As Integer
        Public bRuby As Boolean
        Public bSideMark As Boolean
        Public bImage As Boolean
        Public bIndentStart As Boolean
        Public bIndentEnd As Boolean
        Public nIndentLevel As Integer
        Public bRightIndent As Boolean
        Public strTag As String
        Public nTagStart As Integer
        Public bNewLine As Boolean
        Public strImageFileName As String
        Public bUnKnown As Boolean
        Public nPrintedLetters As Integer
    End Class
    Private Structure LetterProperty
        Public LetterSize As SizeF
        Public IsTateRotate As Boolean
        Public IsSokuyo As Boolean
        Public IsTateShift As Boolean
    End Structure
    ''' <summary>
    ''' Sequential layout for the record GlobalMemoryStatus fills by reference; field order and
    ''' 32-bit widths set the marshaled offsets, so fields must not be reordered or resized.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, charset:=System.Runtime.InteropServices.CharSet.Ansi)>
    Public Structure MEMORYSTATUS
        Dim dwLength As Integer
        Dim dwMemoryLoad As Integer
        Public dwTotalPhys As Integer
        Public dwAvailPhys As Integer
        Public dwTotalPageFile As Integer
        Public dwAvailPageFile As Integer
        Public dwTotalVirtual As Integer
        Public dwAvailVirtual As Integer
    End Structure
    <StructLayout(LayoutKind.Sequential)> Public Structure RECT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
    End Structure
    <StructLayout(LayoutKind.Sequential)> Public Structure POINTAPI
        Public x As Integer
        Public y As Integer
    End Structure
    ''' <summary>
    ''' Mirrors the native message record; the Int32 fields and the nested point fix the marshaled
    ''' layout.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Public Structure MSG
        Dim HWnd As Int32
        Dim Msg As Int32
        Dim WParam As Int32
        Dim LParam As Int32
        Dim Time As Int32
        Dim Pt As POINTAPI
    End Structure
    Public Enum PeekMsgOption As Integer
        PM_NOREMOVE = 0
        PM_REMOVE = 1
    End Enum
    Public Delegate Sub ScreenOrientationCheckDelegate()
    <StructLayout(LayoutKind.Sequential, Charset:=System.Runtime.InteropServices.CharSet.Ansi)>
    Public Structure apiSIZE
        Public cx As Integer
        Public cy As Integer
    End Structure
    <StructLayout(LayoutKind.Sequential, charset:=System.Runtime.InteropServices.CharSet.Ansi)>
    Public Structure TEXTMETRIC
        Public tmHeight As Int32
        Public tmAscent As Int32
        Public tmDescent As Int32
        Public tmInternalLeading As Int32
        Public tmExternalLeading As Int32
        Public tmAveCharWidth As Int32
        Public tmMaxCharWidth As Int32
        Public tmWeight As Int32
        Public tmOverhang As Int32
        Public tmDigitizedAspectX As Int32
        Public tmDigitizedAspectY As Int32

        Public tmFirstChar As Byte
        Public tmLastChar As Byte
        Public tmDefaultChar As Byte
        Public tmBreakChar As Byte
        Public tmItalic As Byte
        Public tmUnderlined As Byte
        Public tmStruckOut As Byte
        Public tmPitchAndFamily As Byte
        Public tmCharSet As Byte
    End Structure
    ''' <summary>
    ''' Signature EnumWindows calls once per top-level window; EnumerateWindows matches it.
    ''' </summary>
    Public Delegate Function EnumerateWindowsCallback(ByVal hWnd As IntPtr, ByVal lParam As Integer) As Integer

    ''' <summary>
    ''' P/Invoke declarations into the Windows CE core library and the shell library; arguments
    ''' declared ByRef are passed as pointers the native side fills in.
    ''' </summary>
    Public Declare Function GetSystemMemoryDivision Lib "coredll.dll" (ByRef lpdwStorePages As UInteger, ByRef lpdwRamPages As UInteger, ByRef lpdwPageSize As UInteger) As Integer
    Public Declare Sub GlobalMemoryStatus Lib "coredll.dll" (ByRef lpBuffer As MEMORYSTATUS)
    Public Declare Function SetWindowLong Lib "coredll.dll" (ByVal hWnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As IntPtr) As IntPtr
    Public Declare Function CallWindowProc Lib "coredll.dll" (ByVal lpPrevWndFunc As IntPtr, ByVal hWnd As IntPtr, ByVal Msg As UInt32, ByVal wParam As UInt32, ByVal lParam As UInt32) As Integer
    Public Declare Function EnumWindows Lib "coredll.dll" (ByVal lpEnumFunc As EnumerateWindowsCallback, ByVal lParam As IntPtr) As Integer
    Public Declare Function LocalAlloc Lib "coredll.dll" (ByVal uFlags As Integer, ByVal uBytes As Integer) As IntPtr
    Public Declare Function LocalFree Lib "coredll.dll" (ByVal hMem As IntPtr) As IntPtr
    Public Declare Function GetClassName Lib "coredll.dll" (ByVal hWnd As IntPtr, ByVal lpClassName As IntPtr, ByVal nMaxCount As Integer) As Integer
    Public Declare Function GetWindow Lib "coredll.dll" (ByVal hWnd As IntPtr, ByVal uCmd As Integer) As Integer
    Public Declare Function SetWindowPos Lib "coredll.dll" (ByVal hWnd As IntPtr, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As Integer) As Integer
    Public Declare Function GetTextMetrics Lib "coredll.dll" (ByVal hDC As IntPtr, ByRef lptm As TEXTMETRIC) As Integer
    Public Declare Function SHFullScreen Lib "aygshell.dll" (ByVal hWnd As IntPtr, ByVal dwState As Integer) As Integer

    ''' <summary>
    ''' Markup delimiters used by SentenceAnalyze. The Char openers and closers are located with
    ''' IndexOf and IndexOfAny to cut the text, while the String ones are matched against a tag body
    ''' to decide what kind of tag it is.
    ''' </summary>
    Private tagRubySeparate As Char
    Private tagRubyStart As Char
    Private tagRubyEnd As Char
    Private tagStart As Char
    Private tagEnd As Char
    Private tagSideMark As String
    Private tagNewPage1 As String
    Private tagNewPage2 As String
    Private tagNewPage3 As String
    Private tagNewPage4 As String
    Private tagGaiji As String
    Private tagKagiIn As String
    Private tagKagiOut As String
    Private tagImgStart As Char
    Private tagImgEnd As Char
    Private tagIndentStart As String
    Private tagIndentStartTerm As String
    Private tagIndentEnd As String
    Private tagImg2 As String
    Private tagImg2Term As String
    Private tagKakkoIn As String
    Private tagKakkoOut As String

    ''' <summary>
    ''' Rewrites strIn in place (it is ByRef) and refills tagList in three passes: reordering ruby
    ''' blocks that follow gaiji tags, splitting the text into segments at each opener, and
    ''' interpreting each segment's tag to set its flags. The list always holds at least one entry,
    ''' so the result is True; empty input yields one entry with an empty strSentence.
    ''' </summary>
    Private Function SentenceAnalyze(ByRef strIn As String, ByRef tagList As List(Of tagset)) As Boolean
        Dim i As Long = 0
        Dim j As Integer = 0
        Dim k As Integer
        Dim strTmp As String
        Dim typeThis As UnicodeCharType
        Dim typeNext As UnicodeCharType
        Dim tagItem As tagset
        Dim strCheck As Char()

        ' The three characters that start a segment; which closer is searched for next depends on
        ' which of them was found.
        strCheck = (tagRubyStart & tagStart & tagImgStart).ToCharArray
        tagList.Clear()
        tagList.Add(New tagset)

        k = 0
        Do While True
            ' For each gaiji tag whose closing tagEnd is immediately followed by a ruby block,
            ' that ruby block is moved ahead of the tag body, right after the first character of
            ' the match. Example: match at 10, tagEnd at 20, ruby start at 21 and ruby end at 25
            ' give the text through 10, then 21 to 25, then 11 to 20, then everything from 26.
            j = strIn.IndexOf(tagGaiji, k)
            ' IndexOf returns -1 once no match remains, which ends the loop.
            If (k <= j) = False Then Exit Do
            Dim iEnd As Integer = j + 1
            Dim jTagStart As Integer = strIn.IndexOf(tagEnd, iEnd)
            Dim jRubyStart As Integer = strIn.IndexOf(tagRubyStart, iEnd)
            Dim jRubyEnd As Integer = strIn.IndexOf(tagRubyEnd, iEnd)
            If (iEnd <= jTagStart) And ((jTagStart + 1) = jRubyStart) And (jRubyStart <= jRubyEnd) Then
                strIn = strIn.Substring(0, iEnd) & strIn.Substring(jRubyStart, jRubyEnd - jRubyStart + 1) & strIn.Substring(iEnd, jTagStart - iEnd + 1) & strIn.Substring(jRubyEnd + 1)
            End If
            k = j + 1
        Loop
        j = 0
        Do While True
            ' Each pass fills the current entry: text before the next opener becomes strSentence
            ' and the body up to the matching closer becomes strTag, a body with no closer taking
            ' the rest of the string. When no opener is left, the remainder becomes strSentence of
            ' the current entry, which then has no tag.
            k = strIn.IndexOfAny(strCheck, j)
            If (j <= k) Then
                tagList(i).strSentence = strIn.Substring(j, k - j)
                j = k + 1
                If strIn(k) = tagRubyStart Then
                    k = strIn.IndexOf(tagRubyEnd, j)
                    If (j <= k) Then
                        tagList(i).strTag = strIn.Substring(j, k - j)
                        ' Only ruby bodies get a flag here; other tags are told apart later from
                        ' their body text.
                        tagList(i).bRuby = True
                        j = k + 1
                    Else
                        tagList(i).strTag = strIn.Substring(j, strIn.Length - j)
                        j = strIn.Length
                    End If
                ElseIf strIn(k) = tagStart Then
                    k = strIn.IndexOf(tagEnd, j)
                    If (j <= k) Then
                        tagList(i).strTag = strIn.Substring(j, k - j)
                        j = k + 1
                    Else
                        tagList(i).strTag = strIn.Substring(j, strIn.Length - j)
                        j = strIn.Length
                    End If
                ElseIf strIn(k) = tagImgStart Then
                    k = strIn.IndexOf(tagImgEnd, j)
                    If (j <= k) Then
                        tagList(i).strTag = strIn.Substring(j, k - j)
                        j = k + 1
                    Else
                        tagList(i).strTag = strIn.Substring(j, strIn.Length - j)
                        j = strIn.Length
                    End If
                End If

                ' Stopping when the closer was the last character means no empty trailing entry is
                ' added; otherwise a fresh entry is appended for the text that follows.
                If strIn.Length <= j Then Exit Do

            Else
                tagList(i).strSentence = strIn.Substring(j, strIn.Length - j)
                Exit Do
            End If

            tagList.Add(New tagset)
            i += 1

        Loop


        typeThis = UnicodeCharType.char_unknown
        typeNext = UnicodeCharType.char_unknown
        For Each tagItem In tagList

            ' Ruby with empty base text, as when the ruby opener comes right after the previous
            ' segment, becomes plain text showing the ruby string itself.
            If tagItem.bRuby Then
                If tagItem.strSentence.Length = 0 Then
                    tagItem.strSentence = tagItem.strTag
                    tagItem.bRuby = False
                Else
                    ' With a separator, the base runs from just after it to the end. k counts the
                    ' characters from the separator through the end, and after removal the base
                    ' starts at length - k + 1. Example: a 5-character sentence with the separator
                    ' at index 2 gives k = 3, and the 4-character result gives nTagStart = 2.
                    ' Replace drops every separator, while this arithmetic counts only the first.
                    k = tagItem.strSentence.IndexOf(tagRubySeparate, 0)
                    If (0 <= k) Then
                        k = tagItem.strSentence.Length - k
                        tagItem.strSentence = tagItem.strSentence.Replace(tagRubySeparate, "")
                        tagItem.nTagStart = tagItem.strSentence.Length - k + 1
                    Else
                        typeNext = UnicodeCharType.char_unknown
                        ' Without a separator, the scan runs back from the end while characters
                        ' keep one type, and the base starts after the first change. An unknown
                        ' character resets typeNext, so it never ends a run and joins the runs on
                        ' either side. With no change, nTagStart stays 0 and the whole sentence is
                        ' the base.
                        For j = tagItem.strSentence.Length - 1 To 0 Step -1

                            '文字の属性取得
                            typeThis = CheckUnicodeCharType(tagItem.strSentence(j))

                            ' A long-vowel mark becomes unknown only when the character to its
                            ' right is kana or unknown, so it stays inside a kana run instead of
                            ' ending it.
                            If (tagItem.strSentence(j) = "ー") And ((typeNext = UnicodeCharType.char_hira) Or (typeNext = UnicodeCharType.char_kata) Or (typeNext = UnicodeCharType.char_unknown)) Then
                                '「ー」は前の文字と同じに扱う（ひらがな・カタカナ・不明の場合のみ）
                                typeThis = UnicodeCharType.char_unknown
                            End If
                            If tagItem.strSentence(j) = "・" Then
                                '「・」は不明文字に扱う
                                typeThis = UnicodeCharType.char_unknown
                            End If
                            If (tagItem.strSentence(j) = "※") Then
                                '旧字体の漢字マーク
                                typeThis = UnicodeCharType.char_kanji
                            End If

                            ' typeNext is the type of the character to the right of j, since the
                            ' scan runs backwards.
                            If ((typeNext <> typeThis) And (typeNext <> UnicodeCharType.char_unknown) And (typeThis <> UnicodeCharType.char_unknown)) Then
                                ' j + 1 is the first character of the run that reaches the end,
                                ' which becomes the ruby base. Example: hiragana, hiragana, kanji,
                                ' kanji scans index 3 and 2 as kanji, meets hiragana at 1, and
                                ' sets nTagStart = 2.
                                tagItem.nTagStart = j + 1
                                Exit For
                            End If

                            typeNext = typeThis
                        Next
                    End If

                    ' When the ruby text is at least twice as long as the base, full-width spaces
                    ' are appended so the base is half the ruby length; the padding lies after
                    ' nTagStart and so counts as base. Example: a 1-character base with 4 ruby
                    ' characters gets (4 - 2) \ 2 = 1 space, and a 2-character base with 4 ruby
                    ' characters gets none.
                    If (tagItem.strSentence.Length - tagItem.nTagStart) * 2 <= tagItem.strTag.Length Then
                        tagItem.strSentence = tagItem.strSentence & "".PadRight((tagItem.strTag.Length - (tagItem.strSentence.Length - tagItem.nTagStart) * 2) \ 2, "　")
                    End If
                End If
            ElseIf (tagItem.strTag IsNot Nothing) Then
                ' Non-ruby tags are identified from their body text; entries without a tag skip
                ' this branch and keep nTagStart at 0.
                strTmp = tagItem.strTag

                ' A side-mark tag quotes the marked text between the first tagKagiIn and the last
                ' tagKagiOut, the +1 skipping one character of the opener. The last occurrence of
                ' that text in strSentence gives nTagStart; if it is absent, nTagStart is -1 and
                ' bSideMark stays False.
                If strTmp.EndsWith(tagSideMark) And (0 <= strTmp.IndexOf(tagKagiIn)) And (0 < strTmp.IndexOf(tagKagiOut)) Then
                    strTmp = strTmp.Substring(strTmp.IndexOf(tagKagiIn) + 1)
                    strTmp = strTmp.Substring(0, strTmp.LastIndexOf(tagKagiOut))
                    tagItem.nTagStart = tagItem.strSentence.LastIndexOf(strTmp)
                    If (0 <= tagItem.nTagStart) Then tagItem.bSideMark = True

                ElseIf (strTmp = tagNewPage1) Or (strTmp = tagNewPage2) Or (strTmp = tagNewPage3) Or (strTmp = tagNewPage4) Then
                    tagItem.bNewLine = True
                ElseIf (strTmp.StartsWith(tagIndentStart) And strTmp.EndsWith(tagIndentStartTerm)) Then
                    ' Replace strips every occurrence of both markers, leaving the inner value; a
                    ' remaining "○" means not a bullet list, and anything else starts an indent at
                    ' level 2.
                    strTmp = strTmp.Replace(tagIndentStart, "").Replace(tagIndentStartTerm, "")
                    If (strTmp = "○") Then
                        '箇条書きでない
                        tagItem.bIndentStart = False
                    Else
                        tagItem.bIndentStart = True
                        tagItem.nIndentLevel = 2
                    End If
                ElseIf (strTmp = tagIndentEnd) Then
                    tagItem.bIndentEnd = True
                ElseIf strTmp.ToLower.StartsWith("img ") Then
                    ' HTML-style image: takes the text after " src", trims spaces, '=' and quotes
                    ' from its start, cuts at the first remaining quote and turns slashes into
                    ' backslashes. Example: img src="pic/a.png" alt="x" becomes ="pic/a.png"
                    ' alt="x", then pic/a.png" alt="x", then pic\a.png. The 0 < tests leave the
                    ' text whole when no quote follows.
                    strTmp = strTmp.Substring(strTmp.ToLower.IndexOf(" src") + 4)
                    strTmp = strTmp.TrimStart(" =""'".ToCharArray)

                    If (0 < strTmp.IndexOf("""")) Then strTmp = strTmp.Substring(0, strTmp.IndexOf(""""))
                    If (0 < strTmp.IndexOf("'")) Then strTmp = strTmp.Substring(0, strTmp.IndexOf("'"))
                    strTmp = strTmp.Replace("/", "\")
                    tagItem.strImageFileName = strTmp
                    tagItem.bImage = True
                ElseIf (strTmp.StartsWith(tagImg2) And strTmp.EndsWith(tagImg2Term)) Then
                    ' The second image form carries the file name between the first tagKakkoIn and
                    ' the last tagKakkoOut, then gets the same quote trimming and slash conversion
                    ' as the HTML form.
                    strTmp = strTmp.Substring(strTmp.IndexOf(tagKakkoIn) + 1)
                    strTmp = strTmp.Substring(0, strTmp.LastIndexOf(tagKakkoOut))
                    strTmp = strTmp.TrimStart(" ""'".ToCharArray)

                    If (0 < strTmp.IndexOf("""")) Then strTmp = strTmp.Substring(0, strTmp.IndexOf(""""))
                    If (0 < strTmp.IndexOf("'")) Then strTmp = strTmp.Substring(0, strTmp.IndexOf("'"))
                    strTmp = strTmp.Replace("/", "\")
                    tagItem.strImageFileName = strTmp
                    tagItem.bImage = True
                Else
                    ' Any other tag stays in the list, only marked unknown.
                    tagItem.bUnKnown = True
                End If
            End If

            ' Taken after any separator removal and padding above.
            tagItem.nSentence = tagItem.strSentence.Length
        Next
        SentenceAnalyze = (tagList.Count <> 0)
    End Function
    Private Enum UnicodeCharType
        char_unknown = 1
        char_symbol
        char_space
        char_numeric
        char_alpha
        char_hira
        char_kata
        char_kanji
        char_other
    End Enum
    ''' <summary>
    ''' Classifies one character by its Shift_JIS (code page 932) bytes. The tests run in order and
    ''' the first match wins; a two-byte code that matches none counts as kanji when its lead byte
    ''' is 0x81–0x9F or 0xE0–0xEF and its trail byte 0x40–0xFC. Example: bytes 0x82, 0xA0 combine to
    ''' 0x82A0, inside the hiragana range 0x829F–0x82F1.
    ''' </summary>
    Private Function CheckUnicodeCharType(strChk As Char) As UnicodeCharType
        Dim byteCheck As Byte()
        Dim nChk As Long
        byteCheck = System.Text.Encoding.GetEncoding(932).GetBytes(strChk)
        nChk = BytePairToLong(byteCheck)

        Select Case True
            Case IsSJISSymbol(nChk)
                Return UnicodeCharType.char_symbol
            Case IsSJISSpace(nChk)
                Return UnicodeCharType.char_space
            Case IsSJISNumeric(nChk)
                Return UnicodeCharType.char_numeric
            Case IsSJISAlpha(nChk)
                Return UnicodeCharType.char_alpha
            Case IsSJISHira(nChk)
                Return UnicodeCharType.char_hira
            Case IsSJISKata(nChk)
                Return UnicodeCharType.char_kata
            Case Else
                If byteCheck.Length = 2 Then
                    If (&H81 <= byteCheck(0) And byteCheck(0) <= &H9F) And (&H40 <= byteCheck(1) And byteCheck(1) <= &HFC) Then
                        Return UnicodeCharType.char_kanji
                    End If
                    If (&HE0 <= byteCheck(0) And byteCheck(0) <= &HEF) And (&H40 <= byteCheck(1) And byteCheck(1) <= &HFC) Then
                        Return UnicodeCharType.char_kanji
                    End If
                End If

                Return UnicodeCharType.char_unknown
        End Select

    End Function
    ''' <summary>
    ''' Combines the encoded bytes into one number: a single byte as is, a pair as lead * 256 +
    ''' trail (0x83, 0x40 gives 0x8340). Any other length gives 0, which no range test matches, so
    ''' the character ends as unknown.
    ''' </summary>
    Private Function BytePairToLong(ByRef byteCheck() As Byte) As Long
        Select Case byteCheck.Length
            Case 1
                BytePairToLong = byteCheck(0)
            Case 2
                BytePairToLong = byteCheck(0) * 256 + byteCheck(1)
            Case Else
                BytePairToLong = 0
        End Select
    End Function
    ''' <summary>
    ''' 0x8158 is rejected first although it lies inside 0x8140–0x81FC, so CheckUnicodeCharType
    ''' reaches the lead-byte test and classes it as kanji. The single-byte ranges are the ASCII
    ''' punctuation blocks around digits and letters; the two-byte ranges sit in the 0x81, 0x84,
    ''' 0x87, 0xEE and 0xFA lead-byte areas.
    ''' </summary>
    Private Function IsSJISSymbol(nCheck As Long) As Boolean
        Select Case nCheck
            Case &H8158
                Return False
        End Select

        If (&H21 <= nCheck) And (nCheck <= &H2F) Then Return True
        If (&H3A <= nCheck) And (nCheck <= &H40) Then Return True
        If (&H5B <= nCheck) And (nCheck <= &H60) Then Return True
        If (&H7B <= nCheck) And (nCheck <= &H7E) Then Return True
        If (&H8140 <= nCheck) And (nCheck <= &H81FC) Then Return True
        If (&H849F <= nCheck) And (nCheck <= &H84BE) Then Return True
        If (&H8740 <= nCheck) And (nCheck <= &H879C) Then Return True
        If (&HEEEF <= nCheck) And (nCheck <= &HEEFC) Then Return True
        If (&HFA40 <= nCheck) And (nCheck <= &HFA5B) Then Return True

        Return False
    End Function
    ''' <summary>
    ''' ASCII space 0x20 reaches this test because the symbol ranges begin at 0x21.
    ''' </summary>
    Private Function IsSJISSpace(nCheck As Long) As Boolean
        If &H20 = nCheck Then Return True
        If &H8140 = nCheck Then Return True

        Return False
    End Function
    ''' <summary>
    ''' Single-byte ASCII digits and the two-byte digit range under lead byte 0x82.
    ''' </summary>
    Private Function IsSJISNumeric(nCheck As Long) As Boolean
        If (&H30 <= nCheck) And (nCheck <= &H39) Then Return True
        If (&H824F <= nCheck) And (nCheck <= &H8258) Then Return True
        Return False
    End Function
    Private Function IsSJISAlpha(nCheck As Long) As Boolean
        If (&H41 <= nCheck) And (nCheck <= &H5A) Then Return True
        If (&H61 <= nCheck) And (nCheck <= &H7A) Then Return True
        If &H8260 <= nCheck And nCheck <= &H8281 Then Return True
        If &H8281 <= nCheck And nCheck <= &H829A Then Return True

        Return False
    End Function
    Private Function IsSJISHira(nCheck As Long) As Boolean
        Return (&H829F <= nCheck) And (nCheck <= &H82F1)
    End Function
    Private Function IsSJISKata(nCheck As Long) As Boolean
        Return (&H8340 <= nCheck) And (nCheck <= &H8396)
    End Function
    ''' <summary>
    ''' Opens the file read-only, reads at most its first 2049 bytes and returns GetCode's guess,
    ''' which may be Nothing. fileSize is the last index, not a count, because a VB array bound is
    ''' inclusive; an empty file gives a bound of -1 and an empty array, for which GetCode returns
    ''' Nothing.
    ''' </summary>
    Function CheckCode(ByVal strFileName As String) As System.Text.Encoding

        ' ファイルを開く
        Dim fs As New System.IO.FileStream( _
            strFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)

        ' 読み込むサイズを決定する
        Dim fileSize As Long = fs.Length - 1
        Const cMaxReadSize As Long = 1024 * 2
        If cMaxReadSize < fileSize Then fileSize = cMaxReadSize

        ' ファイルを読み込む
        Dim readBytes(CInt(fileSize)) As Byte
        fs.Read(readBytes, 0, readBytes.Length)
        fs.Close()

        ' ファイルの文字コードを判断する
        Return GetCode(readBytes)
    End Function
    '文字コードを判定する
    Public Shared Function GetCode(ByVal byts As Byte()) As System.Text.Encoding
        'byts:　文字コードを調べるデータ

        'バイト型配列の長さ
        Dim byts_len As Integer = byts.Length

        '調べる長さ
        Dim reallen As Integer = byts_len

        ' Tests run in order and the first that decides wins: binary-looking bytes, then escape
        ' sequences, then a vote among Shift_JIS, EUC and UTF-8 byte counts.
        Dim bt1 As Byte, bt2 As Byte

        'ASCIIコード(16進数) - 「NUL」 (ヌル・キャラクタ)及び「DEL」ではない制御文字(V-TAB等)が含まれているか？
        Dim xi As Integer = 0
        Dim xi_chk As Integer = 0
        ' Counts bytes 0–6, 0x7F and 0xFF in xi; a zero byte that is neither first nor last and
        ' follows a byte up to 0x7F also counts in xi_chk, the shape of ASCII text stored as
        ' UTF-16 little-endian. Example: 41 00 42 00 gives xi = 2 and xi_chk = 1, the final zero
        ' being skipped.
        For i As Integer = 0 To reallen - 1
            'ASCIIコード(16進数) - 「NUL」 (ヌル・キャラクタ)及び「DEL」ではない制御文字(V-TAB等)

            '0x7F <= 127 <DEL>(以上)
            '0x07 <= 7 <BEL>(以上)
            '0x03 <= 3 <ETX>(以上)
            '0x02 <= 2 <STX>(以上)
            '0x01 <= 1 <SOH>(以上)
            If 0 <= byts(i) And byts(i) <= 6 OrElse byts(i) = &H7F OrElse byts(i) = &HFF Then
                xi += 1
                'ASCIIコード(16進数) - 「NUL」 (ヌル・キャラクタ)で奇数バイト目を調べる
                If (reallen - 1 > i) AndAlso (byts(i) = 0) AndAlso (0 < i) AndAlso (byts(i - 1) <= &H7F) Then
                    xi_chk += 1
                End If
            End If
        Next

        ' Any such byte ends detection: UTF-16 when an ASCII-range byte is followed by a zero,
        ' otherwise Nothing.
        If xi > 0 Then
            If xi_chk > 0 Then
                Return System.Text.Encoding.Unicode
            End If
            'ASCII
            Return Nothing
        End If

        'Shift_JIS - 0x8140～0x9FFC || 0xE040～0xEAA4
        '-------------------------------------------------------------------------------
        'EUC        - 0xA1A0～0xFEFE

        For i As Integer = 0 To reallen - 2
            bt1 = byts(i)
            bt2 = byts(i + 1)
            ' An escape byte followed by 0x80 or more returns ASCII. The later tests look for
            ' ISO-2022-JP escape sequences, each first checking that enough bytes remain before
            ' reading ahead, and all return code page 50220.
            If bt1 = &H1B AndAlso bt2 >= &H80 Then
                Return System.Text.Encoding.ASCII
            End If
            'ISO-2022-JP - 0x1B(24)42 (ESC $ @)
            If (reallen - 2 > i) AndAlso bt1 = &H1B AndAlso bt2 = &H24 AndAlso byts(i + 2) = &H40 Then
                Return System.Text.Encoding.GetEncoding(50220)
            End If
            'ISO-2022-JP - 0x1B(24)42 (ESC $ B)
            If (reallen - 2 > i) AndAlso bt1 = &H1B AndAlso bt2 = &H24 AndAlso byts(i + 2) = &H42 Then
                Return System.Text.Encoding.GetEncoding(50220)
            End If
            'ISO-2022-JP - 0x1B(24)(28)44 (ESC & @ ESC $ B)
            If (reallen - 5 > i) AndAlso bt1 = &H1B AndAlso bt2 = &H26 AndAlso byts(i + 2) = &H40 AndAlso byts(i + 3) = &H1B AndAlso byts(i + 4) = &H24 AndAlso byts(i + 5) = &H42 Then
                Return System.Text.Encoding.GetEncoding(50220)
            End If
            'ISO-2022-JP - 0x1B(24)(28)44 (ESC $ ( D)
            If (reallen - 3 > i) AndAlso bt1 = &H1B AndAlso bt2 = &H24 AndAlso byts(i + 2) = &H28 AndAlso byts(i + 3) = &H44 Then
                Return System.Text.Encoding.GetEncoding(50220)
            End If
            '半角英数の場合 - ISO-2022-JP - 0x1B(28)42 (ESC ( B)
            '半角英数の場合 - ISO-2022-JP - 0x1B(28)4A (ESC ( J)
            If (reallen - 2 > i) AndAlso bt1 = &H1B AndAlso bt2 = &H28 Then
                If (byts(i + 2) = &H42) OrElse (byts(i + 2) = &H4A) Then
                    Return System.Text.Encoding.GetEncoding(50220)
                End If
            End If
            '半角カナの場合 - ISO-2022-JP - 0x1B(28)49 (ESC ( I)
            If (reallen - 2 > i) AndAlso bt1 = &H1B AndAlso bt2 = &H28 AndAlso byts(i + 2) = &H49 Then
                Return System.Text.Encoding.GetEncoding(50220)
            End If


        Next

        'SJIS
        Dim xn As Integer = 0
        ' A Shift_JIS lead byte (0x81–0x9F or 0xE0–0xFC) followed by a valid trail byte adds 2,
        ' and i += 1 skips the trail so it is not read as a lead. Example: 82 A0 82 A2 gives xn =
        ' 4.
        For i As Integer = 0 To reallen - 2
            bt1 = byts(i)
            bt2 = byts(i + 1)

            '0x8140～0x9FFC
            If (&H81 <= bt1 AndAlso bt1 <= &H9F) OrElse (&HE0 <= bt1 AndAlso bt1 <= &HFC) Then
                If (&H40 <= bt2 AndAlso bt2 <= &H7E) OrElse (&H80 <= bt2 AndAlso bt2 <= &HFC) Then ' 日本語なら0x824F～0x8258, 0x8281～0x829AF
                    xn += 2
                    i += 1
                End If
            End If
        Next

        ' EUC count; the same skip-ahead keeps each byte in at most one counted sequence.
        Dim xe As Integer = 0
        For i As Integer = 0 To reallen - 2
            bt1 = byts(i)
            bt2 = byts(i + 1)

            'EUC
            '0xA1A0～0xFEFE
            If ((&HA1 <= bt1 AndAlso bt1 <= &HFE) AndAlso (&HA1 <= bt2 AndAlso bt2 <= &HFE)) OrElse
                (bt1 = &H8E AndAlso bt2 >= &HA1 AndAlso bt2 <= &HDF) Then
                ' Two-byte EUC pairs and 0x8E-led half-width kana add 2. Three-byte 0x8F sequences
                ' add 3 and advance i the same way.
                xe += 2
                i = i + 1
            ElseIf ((reallen - 2 > i) AndAlso bt1 = &H8F AndAlso (&HA1 <= bt2 AndAlso bt2 <= &HFE) AndAlso (&HA1 <= byts(i + 2) AndAlso byts(i + 2) <= &HFE)) Then
                xe += 3
                i = i + 2
            End If

        Next

        Dim xu As Integer = 0

        ' A 0xC0–0xDF lead with one continuation byte (0x80–0xBF) adds 2, and a 0xE0–0xEF lead
        ' with two adds 3, skipping the bytes consumed. Example: E3 81 82 gives xu = 3, while the
        ' Shift_JIS loop counts E3 81 as one pair for xn = 2 and EUC counts nothing, so UTF-8
        ' wins.
        For i As Integer = 0 To reallen - 2
            bt1 = byts(i)
            bt2 = byts(i + 1)
            'UTF-8
            If (&HC0 <= bt1 AndAlso bt1 <= &HDF) AndAlso (&H80 <= bt2 AndAlso bt2 <= &HBF) Then
                xu += 2
                i = i + 1
            ElseIf ((reallen - 2 > i) AndAlso (&HE0 <= bt1 AndAlso bt1 <= &HEF) AndAlso (&H80 <= bt2 AndAlso bt2 <= &HBF) AndAlso (&H80 <= byts(i + 2) AndAlso byts(i + 2) <= &HBF)) Then
                xu += 3
                i = i + 2
            End If
        Next

        ' A winner must beat both other counts strictly; a tie for the top, or all counts zero,
        ' falls through to Nothing.
        If xe > xn AndAlso xe > xu Then
            'EUC
            Return System.Text.Encoding.GetEncoding(51932)
        End If

        If xn > xe AndAlso xn > xu Then
            'SJIS
            Return System.Text.Encoding.GetEncoding(932)
        End If

        If xu > xe AndAlso xu > xn Then
            'UTF8
            Return System.Text.Encoding.UTF8
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Shows a message box listing the memory load and the physical, page-file and virtual totals
    ''' and free amounts from GlobalMemoryStatus.
    ''' </summary>
    Public Shared Sub ShowMemory()
        Dim ms As MEMORYSTATUS
        Dim iPage As UInteger
        Dim iPageSize As UInteger
        Dim iRamPage As UInteger
        Dim iResult As Integer

        iResult = GetSystemMemoryDivision(iRamPage, iPage, iPageSize)

        ms = New MEMORYSTATUS()
        GlobalMemoryStatus(ms)
        Dim sb As New System.Text.StringBuilder
        sb.Append("Memory Load: " + ms.dwMemoryLoad.ToString() + vbCrLf)
        sb.Append("Total Physical: " + ms.dwTotalPhys.ToString() + vbCrLf)
        sb.Append("Avail Physical: " + ms.dwAvailPhys.ToString() + vbCrLf)
        sb.Append("Total Page File: " + ms.dwTotalPageFile.ToString() + vbCrLf)
        sb.Append("Avail Page File: " + ms.dwAvailPageFile.ToString() + vbCrLf)
        sb.Append("Total Virtual: " + ms.dwTotalVirtual.ToString() + vbCrLf)
        sb.Append("Avail Virtual: " + ms.dwAvailVirtual.ToString() + vbCrLf)
        MsgBox(sb.ToString)
    End Sub

    ' Place this in code (i.e., not in the designer) in the beginning of your class...
    Public m_hwnd As IntPtr
    ''' <summary>
    ''' Previous window procedure returned by SetWindowLong in SetSubclass; every message is
    ''' forwarded to it, and UnSetSubclass and the WM_DESTROY case put it back on the window.
    ''' </summary>
    Public m_wndprocReal As IntPtr
    Public Delegate Function WindowProcCallback(ByVal hwnd As IntPtr, ByVal msg As UInt32, ByVal wParam As UInt32, ByVal lParam As UInt32) As Integer
    ''' <summary>
    ''' Holding the delegate in a field keeps it reachable, so the garbage collector cannot collect
    ''' it while native code still calls through the function pointer made from it.
    ''' </summary>
    Public m_delegate As WindowProcCallback
    Public WM_DESTROY = &H2
    Public WM_MOUSEWHEEL = &H20A
    Public GWL_WNDPROC = -4

    ''' <summary>
    ''' Swaps the window procedure of hwnd for WindowProcSubClass and saves the old one; it must run
    ''' before UnSetSubclass or any forwarding, since both rely on m_wndprocReal.
    ''' </summary>
    Function SetSubclass(ByVal hwnd As IntPtr)
        ' Argument: handle to the new window

        ' Assign the window handle to a member variable.
        m_hwnd = hwnd

        ' Create a new delegate.
        m_delegate = New WindowProcCallback(AddressOf WindowProcSubClass)

        ' Set the subclass.
        m_wndprocReal = SetWindowLong(m_hwnd, GWL_WNDPROC, _
                           Marshal.GetFunctionPointerForDelegate(m_delegate))

        Return True

    End Function

    Function UnSetSubclass(ByVal hwnd As IntPtr)
        ' Puts back the saved procedure; only meaningful once SetSubclass has stored it.
        SetWindowLong(hwnd, GWL_WNDPROC, m_wndprocReal)
        Return True
    End Function

    Function WindowProcSubClass( _
      ByVal hwnd As IntPtr, _
      ByVal wmmsg As UInt32, _
      ByVal wParam As UInt32, _
      ByVal lParam As UInt32) _
    As Int32

        ' When tasked by the CLR, release the WindowProc and change
        ' its pointer on the window handle to prevent referencing/
        ' destroying problems. Also, free memory.

        Dim wmph As Integer
        ' Messages are inspected first, then every one is forwarded to the saved procedure, so
        ' default handling still runs, WM_DESTROY included after the original is restored.
        Select Case wmmsg
            Case WM_DESTROY
                ' Release the external WindowProc from the window.
                SetWindowLong(hwnd, GWL_WNDPROC, m_wndprocReal)
            Case WM_MOUSEWHEEL
                ' The high word of wParam is the signed wheel delta; masking and dividing by 65536
                ' gives it as 0 to 0xFFFF, so 0x8000 and above is a negative delta. Example: -120
                ' arrives as 0xFF88 and selects the next-scroll action, while +120 arrives as
                ' 0x0078 and selects the previous one.
                wmph = (wParam And &HFFFF0000) / 65536
                If wmph >= &H8000 And wmph <= &HFFFF Then
                    ' With bNoKeyRepeat the action is not run here; the direction is stored and
                    ' the 30 ms timer runs it in _wheeltimer_Tick, using whichever direction was
                    ' stored last.
                    If aokset.Misc.bNoKeyRepeat = True Then
                        _wheeltimer.Interval = 30
                        _wheeltimer.Enabled = True
                        _bWheelNext = True
                    Else
                        DoAction(aokset.Misc.nScrollNext, 0, 0)
                    End If
                Else
                    If aokset.Misc.bNoKeyRepeat = True Then
                        _wheeltimer.Interval = 30
                        _wheeltimer.Enabled = True
                        _bWheelNext = False
                    Else
                        DoAction(aokset.Misc.nScrollPrev, 0, 0)
                    End If
                End If
        End Select

        ' Let .NET do the usual WindowProc stuff for this window.
        WindowProcSubClass = _
          CallWindowProc(m_wndprocReal, hwnd, wmmsg, wParam, lParam)

    End Function

    Private _bWheelNext As Boolean
    ''' <summary>
    ''' Disables the timer before acting so one enabling yields one action, then scrolls in the
    ''' direction stored by WindowProcSubClass.
    ''' </summary>
    Private Sub _wheeltimer_Tick(sender As Object, e As EventArgs)
        'キー押しっぱなしにおける連続入力の抑制用。
        _wheeltimer.Enabled = False
        If _bWheelNext Then
            DoAction(aokset.Misc.nScrollNext, 0, 0)
        Else
            DoAction(aokset.Misc.nScrollPrev, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Enumerates the top-level windows, passing this form's handle as lParam so EnumerateWindows
    ''' can compare each window against it.
    ''' </summary>
    Private Sub AdjustAttachedOffscreenMenu()
        EnumWindows( _
          New EnumerateWindowsCallback(AddressOf EnumerateWindows), _
          Me.Handle)
    End Sub
    ' Function matches the EnumerateWindowsCallback signature, 
    ' ready to be used as the callback parameter when 
    ' necessary. 
    Overloads Public Shared Function EnumerateWindows( _
        ByVal hWnd As IntPtr, _
        ByVal lParam As Integer) As Integer

        ' Buffer for the class name, freed in Finally for every window, the early return included.
        Dim bufClassName As IntPtr = LocalAlloc(64, 256)
        Dim sTmp As String = ""

        Try

            If 0 <> GetClassName(hWnd, bufClassName, 255) Then

                sTmp = Marshal.PtrToStringUni(bufClassName)

                ' Matches only a window of class menu_worker whose GetWindow result with command 4
                ' equals the form handle passed in lParam.
                If sTmp = "menu_worker" AndAlso GetWindow(hWnd, 4) = lParam Then

                    ' We're looking for an offscreen entity that's created
                    ' when we call CommandBar.Create and that has the Form 
                    ' that we're currently hosting as its parent.
                    ' Only adjust one window... Return 0 to continue
                    ' enumeration, non-zero to stop. 

                    SetWindowPos(hWnd, 0, -10000, -10000, 0, 0, 5)
                    ' EnumWindows keeps going while the callback returns nonzero, so returning 0
                    ' here stops the enumeration once the first match has been moved to -10000,
                    ' -10000.
                    Return 0

                End If

            End If

        Catch ex As Exception

        Finally

            LocalFree(bufClassName)

        End Try

        ' Nonzero means go on to the next window; exceptions are swallowed above, so a failure on
        ' one window does not end the enumeration.
        Return -1

    End Function
End Class
