Imports System.IO
Imports System.Text

''' <summary>
''' The reader's engine: reads the book's blocks (one line of the file each, addressed by the byte
''' offset where it starts), lays them out into rows horizontally or vertically, draws a page into
''' bmp and moves the page start forward and back.
''' </summary>
Partial Public Class frmView

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        AddHandler Me.Load, AddressOf frmView_Load
        AddHandler Me.Closed, AddressOf frmView_Closed
        AddHandler Me.KeyDown, AddressOf frmView_KeyDown
        AddHandler Me.KeyPress, AddressOf frmView_KeyPress
        AddHandler Me.MouseDown, AddressOf frmView_MouseDown
        AddHandler Me.MouseMove, AddressOf frmView_MouseMove
        AddHandler Me.MouseUp, AddressOf frmView_MouseUp
        AddHandler Me.Paint, AddressOf frmView_Paint
        AddHandler Me.Resize, AddressOf frmView_Resize
        AddHandler Me.MouseWheel, AddressOf frmView_MouseWheel

        '青空文庫形式のタグ
        tagRubySeparate = "｜"c
        ' These are the Aozora notation marks the engine looks for. PreCheckBlock matches the
        ' indent tags with tagStart in front of them.
        tagRubyStart = "《"c
        tagRubyEnd = "》"c
        tagStart = "［"c
        tagEnd = "］"c
        tagSideMark = "に傍点"
        tagNewPage1 = "＃改ページ"
        tagNewPage2 = "＃改丁"
        tagNewPage3 = "＃改段"
        tagNewPage4 = "＃改見開き"
        tagGaiji = "※"
        tagKagiIn = "「"
        tagKagiOut = "」"
        tagImgStart = "<"c
        tagImgEnd = ">"c
        tagIndentStart = "＃ここから"
        tagIndentStartTerm = "字下げ"
        tagIndentEnd = "＃ここで字下げ終わり"
        tagImg2 = "＃"
        tagImg2Term = "入る"
        tagKakkoIn = "（"
        tagKakkoOut = "）"

        ' Installed family names without duplicates, used for the font submenus that
        ' SetupContextMenu builds.
        strFontList = New List(Of String)
        Using ccInstFont As New System.Drawing.Text.InstalledFontCollection
            For Each ff As FontFamily In ccInstFont.Families
                If Not strFontList.Contains(ff.Name) Then strFontList.Add(ff.Name)
            Next
        End Using
        strThisText = New StringBuilder
        strThisFileList = New List(Of String)
        posPageRowArray = New List(Of Long)
        linePageRowArray = New List(Of Long)
        lineIndentedArray = New List(Of Boolean)
        ' 101 entries, one for each percent from 0 to 100, filled by MakeScratchMap.
        ReDim nScratchAddr(100)
        sfTypo = New StringFormat(StringFormat.GenericTypographic)
        ' Measuring trailing spaces lets a lone space get its own width in GetLetterProperty,
        ' instead of the near-zero width typographic measuring gives it.
        sfTypo.FormatFlags = sfTypo.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces

        ' タップ領域（画面の割合）
        nTapLeftArea = 25
        nTapRightArea = 25
        nTapTopArea = 20
        nTapBottomArea = 20
    End Sub

    Public Sub SetSettingsObject(ByRef obj As aokoneko_settings)
        aokset = obj
    End Sub

    ''' <summary>
    ''' No window message reaches the subclass here, so a wheel notch is handed to it as
    ''' WM_MOUSEWHEEL, with the delta in the high word of wParam.
    ''' </summary>
    Private Sub frmView_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' Delta 120 becomes 120 × 65536 = 7,864,320. Delta -120 masks to 65416, giving &HFF880000,
        ' so the sign survives in the high word.
        WindowProcSubClass(Me.Handle, WM_MOUSEWHEEL, CUInt((e.Delta And &HFFFF) * 65536L), 0)
    End Sub

    '=============================
    ' レイアウトの単位
    '=============================
    ''' <summary>
    ''' One letter on a row. nBrush: 0 text, 1 tag shown as it is, 2 image mark.
    ''' </summary>
    Private Class LetterCell
        ''' <summary>
        ''' strLetter stays Nothing for cells that carry only a page break or an indent change.
        ''' LayoutBlock acts on those cells without placing them.
        ''' </summary>
        Public strLetter As String
        Public nBrush As Integer
        Public strRuby As String
        Public nRubyLetters As Integer
        Public bSideMark As Boolean
        Public strImageFileName As String
        Public bPageBreak As Boolean
        Public nIndentChange As Integer ' 1 start, -1 end
        ''' <summary>
        ''' fPos is set by LayoutBlock: the distance from the row's start after the indent. fAdvance
        ''' comes from LetterAdvance.
        ''' </summary>
        Public fPos As Single
        Public fAdvance As Single
    End Class

    Private Class RowInfo
        Public Letters As New List(Of LetterCell)
        Public bIndented As Boolean
        Public bPageBreak As Boolean
        ''' <summary>
        ''' The row's letters joined together. DrawScreen collects them into strThisText.
        ''' </summary>
        Public strText As String = ""
    End Class

    'キャッシュなど
    Private Const cacheMax As Integer = 16384
    ''' <summary>
    ''' The read window over the file: byCache holds the bytes from cacheAddrLow up to
    ''' cacheAddrHigh, at most cacheMax of them.
    ''' </summary>
    Private byCache(cacheMax) As Byte
    Private nRowsPerPage As Integer
    Private fRowLength As Single
    Private fRowPitch As Single
    Private fEm As Single
    Private fRubyEm As Single
    Private gMeasure As Graphics
    ''' <summary>
    ''' Measurements for each character, kept only while bAcceleration is on. SetScreenSize clears
    ''' them whenever the fonts change.
    ''' </summary>
    Private letterCache As New Dictionary(Of Char, LetterProperty)
    ''' <summary>
    ''' Parallel lists from PreCheckBlock: the start addresses of blocks holding indent tags, in
    ''' file order, and whether each block leaves an indent open.
    ''' </summary>
    Private indentTagPos As New List(Of Long)
    Private indentTagIsStart As New List(Of Boolean)
    Private sfTypo As StringFormat

    '=============================
    ' ファイル読み込み
    '=============================
    Private Function ReadByte(ByVal pos As Long) As Integer
        ' Returns -1 outside the file, which ReadBlock treats as the end of a line.
        If pos < 0 Or dataAddrEnd <= pos Then Return -1
        If pos < cacheAddrLow Or cacheAddrHigh <= pos Then
            Using fs As FileStream = File.OpenRead(aokset.bookitem_filename(nBook))
                ' The window is centred on pos, so reading backwards also hits the cache.
                cacheAddrLow = pos - cacheMax \ 2
                ' Near the start of the file the window is pinned to 0. For example, pos 20000
                ' loads bytes 11808 to 28192, while pos 3000 loads from 0.
                If cacheAddrLow < 0 Then cacheAddrLow = 0
                fs.Seek(cacheAddrLow, SeekOrigin.Begin)
                ' The high end is what Read actually returned, so a short read near the end of the
                ' file leaves the window exact.
                cacheAddrHigh = cacheAddrLow + fs.Read(byCache, 0, cacheMax)
            End Using
        End If
        Return byCache(CInt(pos - cacheAddrLow))
    End Function

    ''' <summary>
    ''' Returns the block at pos without CR and LF, and sets posNext to the next block.
    ''' </summary>
    Private Function ReadBlock(ByVal pos As Long, ByRef posNext As Long) As String
        Dim listWork As New List(Of Byte)
        Dim b As Integer = ReadByte(pos)
        ' Bytes are gathered up to LF or the end of file. CR is dropped anywhere in the line, so
        ' CRLF and LF endings give the same text.
        Do While b <> -1 And b <> 10
            If b <> 13 Then listWork.Add(CByte(b))
            pos += 1
            b = ReadByte(pos)
        Loop
        ' posNext points past the LF. The clamp keeps a last line with no LF from pointing beyond
        ' dataAddrEnd.
        posNext = pos + 1
        If dataAddrEnd < posNext Then posNext = dataAddrEnd
        ' The line is decoded as code page 932 (Shift_JIS). Splitting at byte 10 can't cut a
        ' two-byte letter, since no trail byte of that encoding falls below &H40.
        Return Encoding.GetEncoding(932).GetString(listWork.ToArray)
    End Function

    ''' <summary>
    ''' The start of the block that holds the byte at addr.
    ''' </summary>
    Private Function BlockStartOf(ByVal addr As Long) As Long
        ' Scans back from the byte before addr to the nearest LF. With a LF at 99, addr 150 and
        ' addr 100 both give 100, and addr 0 gives 0.
        Dim p As Long = addr - 1
        Do While 0 <= p AndAlso ReadByte(p) <> 10
            p -= 1
        Loop
        Return p + 1
    End Function

    ''' <summary>
    ''' Sets dataAddrEnd and notes where indent blocks start and end, for IsThisPosInIndentBlock.
    ''' </summary>
    Private Sub PreCheckBlock()
        Dim pos, posNext As Long
        Dim strBlock As String
        ' The whole file is scanned once, block by block. The clamp on posNext in ReadBlock ends
        ' the loop at the last block.
        dataAddrEnd = New FileInfo(aokset.bookitem_filename(nBook)).Length
        indentTagPos.Clear()
        indentTagIsStart.Clear()
        Do While pos < dataAddrEnd
            strBlock = ReadBlock(pos, posNext)
            ' Only the last start tag and the last end tag in a line count.
            Dim iStart As Integer = strBlock.LastIndexOf(tagStart & tagIndentStart)
            Dim iEnd As Integer = strBlock.LastIndexOf(tagStart & tagIndentEnd)
            If 0 <= iStart Or 0 <= iEnd Then
                indentTagPos.Add(pos)
                ' A line counts as a start only when its last start tag comes after its last end
                ' tag and is followed by the term and tagEnd. A line holding only an end tag has
                ' iStart -1 and gives False.
                indentTagIsStart.Add(iEnd < iStart AndAlso 0 < strBlock.IndexOf(tagIndentStartTerm & tagEnd, iStart))
            End If
            pos = posNext
        Loop
    End Sub

    ''' <summary>
    ''' True when pos lies after an indent start and before its end (Aozora style only).
    ''' </summary>
    Private Function IsThisPosInIndentBlock(ByVal pos As Long) As Boolean
        Dim bIn As Boolean = False
        If aokset.Screen.bAozoraStyle = False Then Return False
        For i As Integer = 0 To indentTagPos.Count - 1
            ' Only blocks that start before pos count, so a block's own tag doesn't change the
            ' state it starts in. The last record before pos wins.
            If pos <= indentTagPos(i) Then Exit For
            bIn = indentTagIsStart(i)
        Next
        Return bIn
    End Function

    '=============================
    ' 画面の準備
    '=============================
    Private Sub SetScreenSize(ByVal width As Integer, ByVal height As Integer)
        Dim scr As aokoneko_settings.screen_settings = aokset.Screen
        If width < 1 Then width = 1
        If height < 1 Then height = 1
        If bmp IsNot Nothing Then bmp.Dispose()
        ' bmp is the page image. gMeasure both draws into it and measures letters, so it is
        ' rebuilt along with it.
        bmp = New Bitmap(width, height)
        If gMeasure IsNot Nothing Then gMeasure.Dispose()
        gMeasure = Graphics.FromImage(bmp)

        ' Sizes are in points against 96 DPI, as CreateRotatedFont takes them.
        Dim fScale As Single = gMeasure.DpiY / 96
        If fntBase IsNot Nothing Then fntBase.Dispose()
        If fntRuby IsNot Nothing Then fntRuby.Dispose()
        If fntProg IsNot Nothing Then fntProg.Dispose()
        If fntBaseR IsNot Nothing Then fntBaseR.Dispose()
        If fntRubyR IsNot Nothing Then fntRubyR.Dispose()
        fntBase = New Font(scr.strBaseFont, scr.nBaseFontSize * fScale, CType(scr.nBaseFontStyle, FontStyle), GraphicsUnit.Pixel)
        fntRuby = New Font(scr.strRubyFont, scr.nRubyFontSize * fScale, CType(scr.nRubyFontStyle, FontStyle), GraphicsUnit.Pixel)
        fntProg = New Font(scr.strBaseFont, 10 * fScale, FontStyle.Regular, GraphicsUnit.Pixel)
        ' 縦書きの回転フォント。作れない環境ではビットマップを回転して描く
        Try
            fntBaseR = CreateRotatedFont(gMeasure, scr.strBaseFont, scr.nBaseFontSize, 270, True, scr.nBaseFontStyle = 1)
            fntRubyR = CreateRotatedFont(gMeasure, scr.strRubyFont, CLng(scr.nRubyFontSize), 270, True, scr.nRubyFontStyle = 1)
        Catch ex As Exception
            ' If either rotated font fails, both fields are left Nothing. DrawLetterTate tests
            ' fntBaseR for Nothing.
            fntBaseR = Nothing
            fntRubyR = Nothing
        End Try

        Dim colText, colInfo, colBack As Color
        ' Inverted mode takes all three colours from the Inv fields. Every colour is stored as an
        ' ARGB integer.
        If scr.bInvertColor Then
            colText = Color.FromArgb(scr.nInvTextColor)
            colInfo = Color.FromArgb(scr.nInvInfoTextColor)
            colBack = Color.FromArgb(scr.nInvBackColor)
        Else
            colText = Color.FromArgb(scr.nTextColor)
            colInfo = Color.FromArgb(scr.nInfoTextColor)
            colBack = Color.FromArgb(scr.nBackColor)
        End If
        If penFore IsNot Nothing Then penFore.Dispose()
        If penAttn IsNot Nothing Then penAttn.Dispose()
        If brhFore IsNot Nothing Then brhFore.Dispose()
        If brhGray IsNot Nothing Then brhGray.Dispose()
        If brhAttn IsNot Nothing Then brhAttn.Dispose()
        If brhRemk IsNot Nothing Then brhRemk.Dispose()
        If brhBack IsNot Nothing Then brhBack.Dispose()
        penFore = New Pen(colText)
        penAttn = New Pen(Color.Red)
        brhFore = New SolidBrush(colText)
        brhGray = New SolidBrush(colInfo)
        brhAttn = New SolidBrush(Color.RoyalBlue)
        brhRemk = New SolidBrush(Color.SeaGreen)
        brhBack = New SolidBrush(colBack)

        If letterCacheBmp IsNot Nothing Then letterCacheBmp.Dispose()
        fEm = fntBase.Size
        fRubyEm = fntRuby.Size
        ' Room for one letter up to two ems wide and one em tall, plus 2 pixels. DrawLetterTate
        ' draws into it and turns it.
        letterCacheBmp = New Bitmap(CInt(fEm * 2) + 2, CInt(fEm) + 2)
        ' Cached measurements belong to the old font, so they are dropped.
        letterCache.Clear()

        nProgressMargin = fntProg.Height + 4
        ' The text area is the size less the margin on both sides, and less the progress strip
        ' when that is shown.
        Dim fTextHeight As Single = height - scr.margin * 2
        If scr.bProgress Then fTextHeight -= nProgressMargin
        ' One row's pitch is the letter em, the ruby em and both gaps: for example 24 + 12 + 2 + 6
        ' = 44.
        fRowPitch = fEm + fRubyEm + scr.rubygyo_margin + scr.gyo_margin
        If fRowPitch < 1 Then fRowPitch = 1
        If scr.bTategaki Then
            fRowLength = fTextHeight
            ' gyo_margin is added back because the last column needs no gap after it. Width 480,
            ' margin 10, gyo_margin 6 and pitch 44 give floor(466 / 44) = 10 columns.
            nRowsPerPage = CInt(Math.Floor((width - scr.margin * 2 + scr.gyo_margin) / fRowPitch))
        Else
            fRowLength = width - scr.margin * 2
            nRowsPerPage = CInt(Math.Floor((fTextHeight + scr.gyo_margin) / fRowPitch))
        End If
        If nRowsPerPage < 1 Then nRowsPerPage = 1
        ' Each page keeps at least one row, and each row at least one em of length.
        If fRowLength < fEm Then fRowLength = fEm
    End Sub

    ''' <summary>
    ''' Rebuilds the bitmap, fonts and brushes for the form's size and the settings, then redraws
    ''' the page from the start of its block, since rows of the old layout no longer fit.
    ''' </summary>
    Public Sub ReconstructScreen()
        ' The row index within the start block belongs to the old layout. The page therefore
        ' restarts at that block's first row, in the indent state the block starts with.
        linePageStartBlock = 0
        bPageStartIndented = IsThisPosInIndentBlock(posPageStartBlock)
        SetScreenSize(Me.ClientSize.Width, Me.ClientSize.Height)
        DrawScreen(True, 0)
        Me.Refresh()
        If aokset.Misc.bEmoneScreenFix Then
            Me.Invoke(New ScreenOrientationCheckDelegate(AddressOf ScreenOrientationCheck))
        End If
    End Sub

    '=============================
    ' 文字の属性
    '=============================
    Private Function GetLetterProperty(ByVal c As Char) As LetterProperty
        Dim lp As LetterProperty
        If aokset.Screen.bAcceleration AndAlso letterCache.TryGetValue(c, lp) Then Return lp
        ' Width is measured with the typographic format against a 1000-pixel layout width, so a
        ' single letter never wraps.
        lp.LetterSize = gMeasure.MeasureString(c.ToString, fntBase, 1000, sfTypo)
        ' 縦書きで横に倒す文字（半角文字も）
        lp.IsTateRotate = ("ー－―‐…‥～（）「」『』【】〔〕［］｛｝〈〉《》＜＞＝→←").IndexOf(c) >= 0 Or AscW(c) < &H80
        ' Small kana, which DrawLetterTate nudges a tenth of an em right and up.
        lp.IsSokuyo = ("ぁぃぅぇぉっゃゅょゎァィゥェォッャュョヮヵヶ").IndexOf(c) >= 0
        ' Commas and full stops, which DrawLetterTate moves 0.6 em right and up.
        lp.IsTateShift = ("、。，．").IndexOf(c) >= 0
        If aokset.Screen.bAcceleration Then letterCache(c) = lp
        Return lp
    End Function

    Private Function LetterAdvance(ByVal c As Char) As Single
        Dim lp As LetterProperty = GetLetterProperty(c)
        Dim f As Single = lp.LetterSize.Width
        ' In vertical text an upright letter takes a full em, and a turned one takes its measured
        ' width. Anything under a quarter em is raised to that. With em 24 and moji_margin 2, a
        ' space measuring 4 becomes 6 + 2 = 8.
        If aokset.Screen.bTategaki And Not lp.IsTateRotate Then f = fEm
        If f < fEm / 4 Then f = fEm / 4
        Return f + aokset.Screen.moji_margin
    End Function

    '=============================
    ' レイアウト
    '=============================
    Private Sub AddLetters(ByVal cells As List(Of LetterCell), ByVal str As String, ByVal nBrush As Integer)
        ' One cell per Char, so a character outside the Basic Multilingual Plane becomes two
        ' cells.
        For Each c As Char In str
            Dim cell As New LetterCell
            cell.strLetter = c
            cell.nBrush = nBrush
            cell.fAdvance = LetterAdvance(c)
            cells.Add(cell)
        Next
    End Sub

    ''' <summary>
    ''' Turns one block into letters: with Aozora style the notation is applied, otherwise the text
    ''' is shown as it is.
    ''' </summary>
    Private Function BlockToLetters(ByVal strBlock As String) As List(Of LetterCell)
        Dim cells As New List(Of LetterCell)
        If aokset.Screen.bAozoraStyle = False Then
            AddLetters(cells, strBlock, 0)
            Return cells
        End If

        Dim tagList As New List(Of tagset)
        SentenceAnalyze(strBlock, tagList)
        For Each t As tagset In tagList
            ' nFirst is where this tagset's letters begin, so nTagStart, an index into
            ' strSentence, maps to cells(nFirst + nTagStart).
            Dim nFirst As Integer = cells.Count
            AddLetters(cells, t.strSentence, 0)
            ' The ruby goes on the first base letter only, and nRubyLetters covers the rest of the
            ' sentence. A sentence of 5 letters with nTagStart 2 puts ruby on its third letter,
            ' spanning 3 letters.
            If t.bRuby And t.nTagStart < t.strSentence.Length Then
                cells(nFirst + t.nTagStart).strRuby = t.strTag
                cells(nFirst + t.nTagStart).nRubyLetters = t.strSentence.Length - t.nTagStart
            ElseIf t.bSideMark Then
                ' The marked count is the text between the tag's first tagKagiIn and last
                ' tagKagiOut; for 「ABC」 that is 4 - 0 - 1 = 3. The loop stops at the last cell
                ' that exists.
                Dim nMarked As Integer = t.strTag.LastIndexOf(tagKagiOut) - t.strTag.IndexOf(tagKagiIn) - 1
                For i As Integer = nFirst + t.nTagStart To Math.Min(cells.Count, nFirst + t.nTagStart + nMarked) - 1
                    cells(i).bSideMark = True
                Next
            ElseIf t.bNewLine Or t.bIndentStart Or t.bIndentEnd Then
                ' Page breaks and indent changes become cells with no letter, which LayoutBlock
                ' acts on.
                Dim cell As New LetterCell
                cell.bPageBreak = t.bNewLine
                If t.bIndentStart Then cell.nIndentChange = 1
                If t.bIndentEnd Then cell.nIndentChange = -1
                cells.Add(cell)
            ElseIf t.bImage Then
                Dim nMark As Integer = cells.Count
                ' An image shows as its name between tagStart and tagEnd in brush 2. Only the
                ' first of those cells holds the file name, so RenderPage lists each image once.
                AddLetters(cells, tagStart & t.strImageFileName & tagEnd, 2)
                cells(nMark).strImageFileName = t.strImageFileName
            ElseIf t.bUnKnown And aokset.Screen.bAozoraTagNodisp = False Then
                ' Unknown tags are shown in brush 1 unless bAozoraTagNodisp hides them.
                AddLetters(cells, tagStart & t.strTag & tagEnd, 1)
            End If
        Next
        Return cells
    End Function

    ''' <summary>
    ''' Wraps one block into rows. bIndent is the indent state at the block's start and comes back
    ''' as the state at its end. A block of tags alone that shows nothing gives no row.
    ''' </summary>
    Private Function LayoutBlock(ByVal pos As Long, ByRef bIndent As Boolean, ByRef posNext As Long) As List(Of RowInfo)
        Dim strBlock As String = ReadBlock(pos, posNext)
        Dim cells As List(Of LetterCell) = BlockToLetters(strBlock)
        Dim rows As New List(Of RowInfo)
        Dim row As RowInfo = Nothing
        Dim fPos As Single
        ' Only an empty line counts as visible without letters, so it keeps a blank row while a
        ' line of tags alone yields none.
        Dim bVisible As Boolean = (strBlock.Length = 0)

        For Each cell As LetterCell In cells
            If cell.strLetter Is Nothing Then
                ' 制御だけのセル
                If cell.nIndentChange <> 0 Then bIndent = (cell.nIndentChange = 1)
                If cell.bPageBreak Then
                    ' A break met before any letter still makes a row, so the page ends there. The
                    ' next letter then starts a new row.
                    If row Is Nothing Then
                        row = New RowInfo
                        row.bIndented = bIndent
                        rows.Add(row)
                    End If
                    row.bPageBreak = True
                    row = Nothing
                End If
                Continue For
            End If
            ' Wraps when the indent plus the letter would pass fRowLength, but never leaves a row
            ' empty, so an over-wide letter gets a row of its own. With length 400, indent 48,
            ' fPos 340 and advance 24, 412 > 400 wraps.
            If row IsNot Nothing AndAlso row.Letters.Count > 0 AndAlso RowIndent(row) + fPos + cell.fAdvance > fRowLength Then row = Nothing
            If row Is Nothing Then
                row = New RowInfo
                row.bIndented = bIndent
                rows.Add(row)
                fPos = 0
            End If
            cell.fPos = fPos
            fPos += cell.fAdvance
            row.Letters.Add(cell)
            row.strText &= cell.strLetter
        Next
        If rows.Count = 0 And bVisible Then
            row = New RowInfo
            row.bIndented = bIndent
            rows.Add(row)
        End If
        Return rows
    End Function

    Private Function RowIndent(ByVal row As RowInfo) As Single
        ' An indented row starts two ems in.
        If row.bIndented Then Return fEm * 2
        Return 0
    End Function

    '=============================
    ' ページ送り
    '=============================
    ''' <summary>
    ''' bForward lays out and draws the page from the current start. Otherwise the start moves back
    ''' nRows rows, or one page when nRows is 0, without drawing.
    ''' </summary>
    Private Sub DrawScreen(ByVal bForward As Boolean, ByVal nRows As Integer)
        If bForward = False Then
            MoveBack(nRows)
            Return
        End If
        ' 末尾を過ぎたら最後のページに留まる
        If 0 < dataAddrEnd And dataAddrEnd <= posPageStartBlock Then
            posPageStartBlock = dataAddrEnd
            linePageStartBlock = 0
            MoveBack(0)
        End If
        If posPageStartBlock < 0 Then posPageStartBlock = 0

        Dim pageRows As New List(Of RowInfo)
        Dim pos As Long = posPageStartBlock
        Dim line As Long = linePageStartBlock
        Dim bIndent As Boolean = bPageStartIndented
        Dim posNext As Long
        Dim bDone As Boolean = False

        ' These three lists get one entry per drawn row, kept in step: its block address, its row
        ' within the block, and its indent.
        posPageRowArray.Clear()
        linePageRowArray.Clear()
        lineIndentedArray.Clear()
        strThisText.Length = 0
        strThisFileList.Clear()
        ' Defaults for a page that runs to the end of the file.
        posPageNextBlock = dataAddrEnd
        linePageNextBlock = 0
        bPageEndIndented = False

        Do While Not bDone And pos < dataAddrEnd
            Dim rows As List(Of RowInfo) = LayoutBlock(pos, bIndent, posNext)
            ' Only the first block starts at linePageStartBlock. Later blocks start at row 0,
            ' because line is reset below.
            For k As Integer = CInt(line) To rows.Count - 1
                ' The check runs before a row is added, so the first row that doesn't fit becomes
                ' the next page's start, with its indent state.
                If pageRows.Count = nRowsPerPage Then
                    posPageNextBlock = pos
                    linePageNextBlock = k
                    bPageEndIndented = rows(k).bIndented
                    bDone = True
                    Exit For
                End If
                pageRows.Add(rows(k))
                posPageRowArray.Add(pos)
                linePageRowArray.Add(k)
                lineIndentedArray.Add(rows(k).bIndented)
                strThisText.Append(rows(k).strText)
                ' A line break is appended only after a block's last row, so strThisText keeps the
                ' file's own lines.
                If k = rows.Count - 1 Then strThisText.Append(vbCrLf)
                ' A page-break row ends the page with itself. The next page starts at the row
                ' after it, or at the next block if it was that block's last row.
                If rows(k).bPageBreak Then
                    If k + 1 < rows.Count Then
                        posPageNextBlock = pos
                        linePageNextBlock = k + 1
                        bPageEndIndented = rows(k + 1).bIndented
                    Else
                        posPageNextBlock = posNext
                        bPageEndIndented = bIndent
                    End If
                    bDone = True
                    Exit For
                End If
            Next
            If Not bDone Then
                pos = posNext
                line = 0
                ' Kept current, so a page that runs off the end of the file points to the end.
                posPageNextBlock = pos
                bPageEndIndented = bIndent
            End If
        Loop

        RenderPage(pageRows)
    End Sub

    ''' <summary>
    ''' Moves the page start back by nRows rows (a page when 0), never before address 0. Going back a
    ''' page stops after a page break, so that paging forward reaches the old start again.
    ''' </summary>
    Private Sub MoveBack(ByVal nRows As Integer)
        Dim bPage As Boolean = (nRows = 0)
        Dim pos As Long = posPageStartBlock
        Dim line As Long = linePageStartBlock
        Dim rows As List(Of RowInfo) = Nothing
        Dim posNext As Long
        Dim nTaken As Integer = 0
        If bPage Then nRows = nRowsPerPage
        If dataAddrEnd < pos Then pos = dataAddrEnd : line = 0

        ' Starting mid-block, that block is laid out so the loop can step back within it. The
        ' layout uses the indent state recorded for the block's start.
        If 0 < line Then rows = LayoutBlock(pos, IsThisPosInIndentBlock(pos), posNext)
        Do While nTaken < nRows
            If line = 0 Then
                If pos <= 0 Then Exit Do
                ' At a block's first row, the loop steps to the previous block and lays it out.
                ' Setting line to its row count places the cursor after its last row. A block with
                ' no rows gives 0, so the loop steps again.
                pos = BlockStartOf(pos - 1)
                rows = LayoutBlock(pos, IsThisPosInIndentBlock(pos), posNext)
                line = rows.Count
                Continue Do
            End If
            ' Paging back stops below a row that ends in a page break, unless nothing has been
            ' taken yet. The break just before the old start is therefore crossed, but no earlier
            ' one.
            If bPage And 0 < nTaken And rows(CInt(line) - 1).bPageBreak Then Exit Do
            line -= 1
            nTaken += 1
        Loop
        If rows IsNot Nothing AndAlso line = rows.Count Then
            pos = posNext
            line = 0
        End If
        posPageStartBlock = pos
        linePageStartBlock = line
        If rows IsNot Nothing AndAlso line < rows.Count Then
            ' The row's own indent state is taken from the layout when the row exists. Otherwise
            ' the state is looked up from the file's indent records.
            bPageStartIndented = rows(CInt(line)).bIndented
        Else
            bPageStartIndented = IsThisPosInIndentBlock(pos)
        End If
    End Sub

    '=============================
    ' 描画
    '=============================
    Private Sub RenderPage(ByVal pageRows As List(Of RowInfo))
        Dim scr As aokoneko_settings.screen_settings = aokset.Screen
        Dim g As Graphics = gMeasure
        g.FillRectangle(brhBack, 0, 0, bmp.Width, bmp.Height)
        g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAliasGridFit

        For k As Integer = 0 To pageRows.Count - 1
            Dim row As RowInfo = pageRows(k)
            ' 行の基準位置：横書きは上端、縦書きは右端から
            Dim fRowTop As Single = scr.margin + k * fRowPitch
            ' Vertical columns run right to left, so column k's right edge is k pitches left of
            ' the right margin.
            Dim fColRight As Single = bmp.Width - scr.margin - k * fRowPitch
            Dim fIndent As Single = RowIndent(row)
            If bDebugDraw Then
                If scr.bTategaki Then
                    g.DrawRectangle(penAttn, fColRight - fRowPitch + scr.gyo_margin, scr.margin, fRowPitch - scr.gyo_margin, fRowLength)
                Else
                    g.DrawRectangle(penAttn, scr.margin, fRowTop, fRowLength, fRowPitch - scr.gyo_margin)
                End If
            End If
            For i As Integer = 0 To row.Letters.Count - 1
                Dim cell As LetterCell = row.Letters(i)
                Dim brh As Brush = brhFore
                If cell.nBrush = 1 Then brh = brhAttn
                If cell.nBrush = 2 Then brh = brhRemk
                ' The image names on the page are collected into strThisFileList.
                If cell.strImageFileName IsNot Nothing Then strThisFileList.Add(cell.strImageFileName)
                Dim ptLetter As PointF
                If scr.bTategaki Then
                    ' In vertical text the letter sits left of the ruby band, and the column runs
                    ' down Y from the margin plus the indent and fPos.
                    ptLetter = New PointF(fColRight - fRubyEm - scr.rubygyo_margin - fEm, scr.margin + fIndent + cell.fPos)
                    DrawLetterTate(g, cell.strLetter(0), brh, ptLetter)
                Else
                    ' In horizontal text the letter sits below the ruby band of its row.
                    ptLetter = New PointF(scr.margin + fIndent + cell.fPos, fRowTop + fRubyEm + scr.rubygyo_margin)
                    g.DrawString(cell.strLetter, fntBase, brh, ptLetter, sfTypo)
                End If
                If bDebugDraw Then
                    If scr.bTategaki Then
                        g.DrawRectangle(penFore, ptLetter.X, ptLetter.Y, fEm, cell.fAdvance)
                    Else
                        g.DrawRectangle(penFore, ptLetter.X, ptLetter.Y, cell.fAdvance, fEm)
                    End If
                End If
                If cell.bSideMark Then DrawRubyText(g, scr.strSideMark, k, fIndent + cell.fPos, cell.fAdvance)
                If cell.strRuby IsNot Nothing Then
                    ' ルビは親文字のうちこの行にある範囲に均等に並べる
                    Dim nLast As Integer = Math.Min(row.Letters.Count - 1, i + cell.nRubyLetters - 1)
                    Dim fExtent As Single = row.Letters(nLast).fPos + row.Letters(nLast).fAdvance - cell.fPos
                    DrawRubyText(g, cell.strRuby, k, fIndent + cell.fPos, fExtent)
                End If
            Next
            If row.bPageBreak And scr.bDrawNewPageLine Then
                If scr.bTategaki Then
                    g.DrawLine(penFore, fColRight - fRowPitch, scr.margin, fColRight - fRowPitch, scr.margin + fRowLength)
                Else
                    ' The break line runs one pitch below the row's top, at the start of the next
                    ' row's band.
                    g.DrawLine(penFore, scr.margin, fRowTop + fRowPitch, scr.margin + fRowLength, fRowTop + fRowPitch)
                End If
            End If
        Next

        If scr.bProgress Then DrawProgress(g)
    End Sub

    ''' <summary>
    ''' Draws str evenly over fExtent along row k, in the ruby band beside the letters.
    ''' </summary>
    Private Sub DrawRubyText(ByVal g As Graphics, ByVal str As String, ByVal k As Integer, ByVal fStart As Single, ByVal fExtent As Single)
        Dim scr As aokoneko_settings.screen_settings = aokset.Screen
        If str Is Nothing OrElse str.Length = 0 Then Return
        ' Letters are centred in equal steps. An extent of 48 with 3 letters gives a step of 16
        ' and centres at 8, 24 and 40.
        Dim fStep As Single = fExtent / str.Length
        For i As Integer = 0 To str.Length - 1
            Dim fCenter As Single = fStart + fStep * (i + 0.5F)
            If scr.bTategaki Then
                ' In vertical text the ruby sits in the band between the column's right edge and
                ' its letters.
                g.DrawString(str(i), fntRuby, brhFore, bmp.Width - scr.margin - k * fRowPitch - fRubyEm, scr.margin + fCenter - fRubyEm / 2, sfTypo)
            Else
                g.DrawString(str(i), fntRuby, brhFore, scr.margin + fCenter - fRubyEm / 2, scr.margin + k * fRowPitch, sfTypo)
            End If
        Next
    End Sub

    ''' <summary>
    ''' A letter in a vertical column: letters that lie on their side are turned, small kana and
    ''' 、。 are moved into their place.
    ''' </summary>
    Private Sub DrawLetterTate(ByVal g As Graphics, ByVal c As Char, ByVal brh As Brush, ByVal pt As PointF)
        Dim lp As LetterProperty = GetLetterProperty(c)
        If lp.IsTateRotate Then
            ' The rotated font is used when it exists and bitmap rotation isn't forced. Otherwise
            ' the letter is drawn upright into letterCacheBmp, turned 90° clockwise on a copy, and
            ' centred across the column.
            If fntBaseR IsNot Nothing And aokset.Screen.bDrawStringTateRotateBitmap = False Then
                g.DrawString(c, fntBaseR, brh, pt.X + fEm, pt.Y, sfTypo)
            Else
                Using gl As Graphics = Graphics.FromImage(letterCacheBmp)
                    ' A transparent clear means only the letter lands on the page.
                    gl.Clear(Color.Transparent)
                    gl.TextRenderingHint = g.TextRenderingHint
                    gl.DrawString(c, fntBase, brh, 0, 0, sfTypo)
                End Using
                Using bmpTurn As Bitmap = CType(letterCacheBmp.Clone, Bitmap)
                    bmpTurn.RotateFlip(RotateFlipType.Rotate90FlipNone)
                    g.DrawImage(bmpTurn, pt.X + (fEm - bmpTurn.Width) / 2 + 1, pt.Y)
                End Using
            End If
        ElseIf lp.IsTateShift Then
            g.DrawString(c, fntBase, brh, pt.X + fEm * 0.6F, pt.Y - fEm * 0.6F, sfTypo)
        ElseIf lp.IsSokuyo Then
            g.DrawString(c, fntBase, brh, pt.X + fEm * 0.1F, pt.Y - fEm * 0.1F, sfTypo)
        Else
            g.DrawString(c, fntBase, brh, pt.X, pt.Y, sfTypo)
        End If
    End Sub

    ''' <summary>
    ''' The strip at the bottom: how far into the file the page is, filled from the right, with the
    ''' book's name and the time when they are asked for.
    ''' </summary>
    Private Sub DrawProgress(ByVal g As Graphics)
        Dim scr As aokoneko_settings.screen_settings = aokset.Screen
        Dim fTop As Single = bmp.Height - scr.margin - nProgressMargin
        Dim fWidth As Single = bmp.Width - scr.margin * 2
        Dim fRate As Single = 0
        ' The share of the file before the page start. A start at 50,000 of 200,000 bytes gives
        ' 25%.
        If 0 < dataAddrEnd Then fRate = CSng(posPageStartBlock / dataAddrEnd)
        Dim strInfo As String = (fRate * 100).ToString("##0") & "%"
        If scr.bShowBookName Then strInfo = aokset(nBook) & "  " & strInfo
        If scr.bShowDateTime Then strInfo = strInfo & "  " & Now.ToString("HH:mm")
        g.DrawLine(penFore, scr.margin, fTop + 1, scr.margin + fWidth, fTop + 1)
        ' The bar fills leftwards from the right edge: a width of 460 at 25% fills the rightmost
        ' 115 pixels.
        g.FillRectangle(brhGray, scr.margin + fWidth * (1 - fRate), fTop, fWidth * fRate, 3)
        g.DrawString(strInfo, fntProg, brhGray, scr.margin, fTop + 4)
    End Sub

    '=============================
    ' スクラッチ
    '=============================
    ''' <summary>
    ''' nScratchAddr(n) is the block that holds the byte at n percent of the file.
    ''' </summary>
    Private Sub MakeScratchMap()
        For i As Integer = 0 To 100
            ' Takes the byte at i percent, rounded down, then moves back to its block start. In a
            ' 200,000-byte file, 37% looks at byte 74,000.
            nScratchAddr(i) = BlockStartOf(CLng(Math.Floor(dataAddrEnd * i / 100)))
        Next
    End Sub

    ''' <summary>
    ''' The plain text (tags left out) from the scratch position, for the preview box.
    ''' </summary>
    Private Function ScratchRead() As String
        Dim sb As New StringBuilder
        Dim pos As Long = nScratchAddr(CInt(nScratchPos))
        Dim posNext As Long
        ' Stops at the end of the file or once 200 characters are gathered. Each block is taken
        ' whole, so the text can run past 200.
        Do While pos < dataAddrEnd And sb.Length < 200
            Dim strBlock As String = ReadBlock(pos, posNext)
            If aokset.Screen.bAozoraStyle Then
                Dim tagList As New List(Of tagset)
                SentenceAnalyze(strBlock, tagList)
                For Each t As tagset In tagList
                    ' Only the sentence text of each tagset is kept, so tags and ruby are left
                    ' out.
                    sb.Append(t.strSentence)
                Next
            Else
                sb.Append(strBlock)
            End If
            sb.Append(vbCrLf)
            pos = posNext
        Loop
        Return sb.ToString
    End Function

    '=============================
    ' メニュー
    '=============================
    ''' <summary>
    ''' Shows mnuCx at the tapped point, set up as frmMenu sets up its copy.
    ''' </summary>
    Private Sub ShowContextMenu(ByVal x As Integer, ByVal y As Integer)
        SetupContextMenu()
        mnuCx.Show(Me, New Point(x, y))
    End Sub

    Private Sub SetupContextMenu()
        Dim scr As aokoneko_settings.screen_settings = aokset.Screen
        ' A jump entry is enabled only when that bookmark slot holds a value other than -1.
        mnuCx_page_jump1.Enabled = (aokset.bookitem_bookmarklist(nBook, 0) <> -1)
        mnuCx_page_jump2.Enabled = (aokset.bookitem_bookmarklist(nBook, 1) <> -1)
        mnuCx_page_jump3.Enabled = (aokset.bookitem_bookmarklist(nBook, 2) <> -1)
        FillMenu(mnuCx_font_base, strFontList, scr.strBaseFont, AddressOf mnuCx_font_base_Click)
        ' Items read like "12p". The current one is checked only when its text matches exactly, so
        ' a size off the steps leaves none checked.
        FillMenu(mnuCx_font_basesize, StepItems(6, 30, 1, "p"), scr.nBaseFontSize & "p", AddressOf mnuCx_font_basesize_Click)
        FillMenu(mnuCx_font_moji, StepItems(-8, 8, 1, "pixel"), scr.moji_margin & "pixel", AddressOf mnuCx_font_moji_Click)
        FillMenu(mnuCx_font_gyo, StepItems(0, 30, 2, "pixel"), scr.gyo_margin & "pixel", AddressOf mnuCx_font_gyo_Click)
        FillMenu(mnuCx_font_ruby, strFontList, scr.strRubyFont, AddressOf mnuCx_font_ruby_Click)
        FillMenu(mnuCx_font_rubysize, StepItems(4, 16, 1, "p"), scr.nRubyFontSize & "p", AddressOf mnuCx_font_rubysize_Click)
        FillMenu(mnuCx_font_rubygyo, StepItems(-4, 10, 2, "pixel"), scr.rubygyo_margin & "pixel", AddressOf mnuCx_font_rubygyo_Click)
        FillMenu(mnuCx_font_margin, StepItems(5, 15, 1, "pixel"), scr.margin & "pixel", AddressOf mnuCx_font_margin_Click)
        mnuCx_font_basebold.Checked = (scr.nBaseFontStyle = 1)
        mnuCx_font_rubybold.Checked = (scr.nRubyFontStyle = 1)
        mnuCx_disp_progress.Checked = scr.bProgress
        mnuCx_disp_showbookname.Enabled = scr.bProgress
        mnuCx_disp_showbookname.Checked = scr.bShowBookName
        mnuCx_disp_aozora.Checked = scr.bAozoraStyle
        mnuCx_disp_etctag.Checked = scr.bAozoraTagNodisp
        mnuCx_disp_invertcolor.Checked = scr.bInvertColor
        mnuCx_disp_debugframe.Checked = bDebugDraw
        mnuCx_fullscreen.Checked = (Me.WindowState = FormWindowState.Maximized)
    End Sub

    ''' <summary>
    ''' Rebuilds a submenu from the texts, checks the current one and joins each item to handler,
    ''' which parses the item's text.
    ''' </summary>
    Private Sub FillMenu(ByVal parent As MenuItem, ByVal texts As List(Of String), ByVal strCurrent As String, ByVal handler As EventHandler)
        ' Old items are cleared first, so each opening rebuilds the submenu from the current
        ' settings.
        parent.MenuItems.Clear()
        For Each strText As String In texts
            Dim item As New MenuItem
            item.Text = strText
            item.Checked = (strText = strCurrent)
            AddHandler item.Click, handler
            parent.MenuItems.Add(item)
        Next
    End Sub

    Private Function StepItems(ByVal nFrom As Integer, ByVal nTo As Integer, ByVal nStep As Integer, ByVal strUnit As String) As List(Of String)
        Dim texts As New List(Of String)
        ' Both ends are included when they fall on a step. (0, 30, 2, "pixel") gives 0pixel to
        ' 30pixel, 16 items.
        For i As Integer = nFrom To nTo Step nStep
            texts.Add(i.ToString & strUnit)
        Next
        Return texts
    End Function

End Class
