''' <summary>
''' Tests the reader's paging, bookmarks, scratch map and tag handling on generated Aozora-style
''' books. It also holds the sample book and the WithReader helper used by the other test classes. A
''' test builds settings with one book; WithReader opens it from the shelf and runs a callback on
''' the shown reader, which the tests drive through the private DoAction with numeric action codes.
''' Pages are compared as "pos/line" strings built from posPageStartBlock and linePageStartBlock,
''' where "0/0" is the start of the book.
''' </summary>
Public Class ReaderTests

    ''' <summary>
    ''' A book several pages long with ruby, a side-dot tag, an indent block, a page break, an
    ''' image and an unknown tag.
    ''' </summary>
    Friend Shared Function SampleBook() As String
        Dim sb As New System.Text.StringBuilder
        sb.Append("吾輩｜猫《ねこ》である。名前はまだ無い。［＃「無い」に傍点］" & vbCrLf)
        For i As Integer = 1 To 60
            sb.Append(i & "行目、どこで生れたかとんと見当がつかぬ。何でも薄暗いじめじめした所でニャーニャー泣いていた事だけは記憶している。" & vbCrLf)
            If i = 20 Then sb.Append("［＃ここから２字下げ］" & vbCrLf & "字下げの中の行です。" & vbCrLf & "［＃ここで字下げ終わり］" & vbCrLf)
            If i = 30 Then sb.Append("［＃改ページ］" & vbCrLf)
            If i = 40 Then sb.Append("挿絵［＃挿絵（fig1.png）入る］と［＃未知の注記］" & vbCrLf)
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Opens the first book from the start through the bookshelf's menu and runs act on the
    ''' reader while it is shown; the reader is closed with save-and-close afterwards.
    ''' </summary>
    Friend Shared Sub WithReader(ByVal aokset As aokoneko_settings, ByVal act As Action(Of frmView), Optional ByVal bResume As Boolean = False)
        ' Save-and-close runs in Finally, even if act throws, so the reader is always closed and
        ' the shelf can close afterwards.
        Dim cat As frmCatalog = OpenCatalog(aokset)
        WhenShown("frmView", Sub(f)
                                 Try
                                     act(CType(f, frmView))
                                 Finally
                                     CType(f, frmView).mnuCx_saveclose.PerformClick()
                                 End Try
                             End Sub)
        ' Resume opens at the saved auto bookmark, as AutoBookmarkIsSavedAndResumed checks;
        ' otherwise the book opens from its start.
        If bResume Then cat.mnuSk_open_resume.PerformClick() Else cat.mnuSk_open_start.PerformClick()
        cat.Close()
    End Sub

    Private Shared Function Start(ByVal v As frmView) As String
        ' For example "0/0" on the first page.
        Return GetField(v, "posPageStartBlock").ToString & "/" & GetField(v, "linePageStartBlock").ToString
    End Function

    Private Shared Sub Act(ByVal v As frmView, ByVal code As Integer)
        ' As the tests use them: 3 is next page, 4 previous page, 22 first page and 23 last page.
        CallPrivate(v, "DoAction", code, 0, 0)
    End Sub

    Private Shared Function Settings(ByVal text As String) As aokoneko_settings
        NewHome()
        Dim s As aokoneko_settings = NewSettings()
        s.AddBookitem("neko", WriteBook("neko.txt", text), 0, CDate("1900/01/01"))
        Return s
    End Function

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Sub PagesTurnForwardAndBackToTheSameStart(ByVal bTategaki As Boolean)
        Dim s As aokoneko_settings = Settings(SampleBook())
        ' Runs once with bTategaki False and once with it True, so both layouts must page the same
        ' way.
        s.Screen.bTategaki = bTategaki
        Dim starts As New List(Of String)
        WithReader(s, Sub(v)
                          starts.Add(Start(v))
                          ' Two pages forward and then two back must retrace exactly the same
                          ' starts.
                          Act(v, 3)
                          starts.Add(Start(v))
                          Act(v, 3)
                          starts.Add(Start(v))
                          Act(v, 4)
                          starts.Add(Start(v))
                          Act(v, 4)
                          starts.Add(Start(v))
                      End Sub)
        Assert.Equal("0/0", starts(0))
        Assert.NotEqual(starts(0), starts(1))
        Assert.NotEqual(starts(1), starts(2))
        Assert.Equal(starts(1), starts(3))
        Assert.Equal(starts(0), starts(4))
    End Sub

    <Fact>
    Sub RowsMoveByThatManyRows()
        Dim s As aokoneko_settings = Settings(SampleBook())
        Dim seen As New List(Of String)
        WithReader(s, Sub(v)
                          ' Per-row start lists for the current page: line numbers, plus the
                          ' matching byte positions in the next list.
                          Dim rows As List(Of Long) = CType(GetField(v, "linePageRowArray"), List(Of Long))
                          Dim rowPos As List(Of Long) = CType(GetField(v, "posPageRowArray"), List(Of Long))
                          ' Row 3's start is captured before moving; after action 35 it must be
                          ' the page start. Action 37 then leaves 0/0, and 36 returns to it.
                          Dim third As String = rowPos(3) & "/" & rows(3)
                          Act(v, 35)
                          seen.Add(third)
                          seen.Add(Start(v))
                          Act(v, 37)
                          seen.Add(Start(v))
                          Act(v, 36)
                          seen.Add(Start(v))
                      End Sub)
        Assert.Equal(seen(0), seen(1))
        Assert.NotEqual("0/0", seen(2))
        Assert.Equal("0/0", seen(3))
    End Sub

    <Fact>
    Sub StartEndAndPastTheEnd()
        Dim s As aokoneko_settings = Settings(SampleBook())
        Dim seen As New List(Of String)
        WithReader(s, Sub(v)
                          ' From the last page, next page stays put, and the next-block position
                          ' equals the data end address.
                          Act(v, 23)
                          seen.Add(Start(v))
                          Act(v, 3)
                          seen.Add(Start(v))
                          seen.Add(GetField(v, "posPageNextBlock").ToString & "/" & GetField(v, "dataAddrEnd").ToString)
                          ' 22 goes back to the first page.
                          Act(v, 22)
                          seen.Add(Start(v))
                      End Sub)
        Assert.NotEqual("0/0", seen(0))
        Assert.Equal(seen(0), seen(1))
        Dim ends As String() = seen(2).Split("/"c)
        Assert.Equal(ends(1), ends(0))
        Assert.Equal("0/0", seen(3))
    End Sub

    <Fact>
    Sub PageBreakEndsThePageAndIndentBlockIsKnown()
        Dim s As aokoneko_settings = Settings(SampleBook())
        Dim text As String = Nothing
        Dim nextStart As Long
        Dim bIndent As Boolean
        WithReader(s, Sub(v)
                          ' Both offsets are Shift-JIS byte counts of the text before each marker,
                          ' in the same units as the reader's positions.
                          Dim breakAt As Long = System.Text.Encoding.GetEncoding(932).GetByteCount(SampleBook().Substring(0, SampleBook().IndexOf("［＃改ページ］")))
                          Dim posLine As Long = System.Text.Encoding.GetEncoding(932).GetByteCount(SampleBook().Substring(0, SampleBook().IndexOf("字下げの中の行")))
                          bIndent = CBool(CallPrivate(v, "IsThisPosInIndentBlock", posLine))
                          ' Paging on from the start, some page ends right at the break.
                          For i As Integer = 1 To 30
                              Act(v, 3)
                              If CLng(GetField(v, "posPageNextBlock")) > breakAt Then Exit For
                          Next
                          text = GetField(v, "strThisText").ToString
                          nextStart = CLng(GetField(v, "posPageNextBlock"))
                      End Sub)
        Assert.True(bIndent)
        Assert.DoesNotContain("31行目", text)
        Assert.Equal(System.Text.Encoding.GetEncoding(932).GetByteCount(SampleBook().Substring(0, SampleBook().IndexOf("31行目"))), nextStart)
    End Sub

    <Fact>
    Sub AutoBookmarkIsSavedAndResumed()
        Dim s As aokoneko_settings = Settings(SampleBook())
        Dim first As String = Nothing
        Dim resumed As String = Nothing
        WithReader(s, Sub(v)
                          Act(v, 3)
                          Act(v, 3)
                          ' Two pages in; save-and-close stores this position as the auto
                          ' bookmark.
                          first = GetField(v, "posPageStartBlock").ToString
                      End Sub)
        Assert.Equal(first, s.bookitem_bookmarkauto(0).ToString)
        ' Passing True opens with resume, which must land on the stored position.
        WithReader(s, Sub(v) resumed = GetField(v, "posPageStartBlock").ToString, True)
        Assert.Equal(first, resumed)
    End Sub

    <Fact>
    Sub ScratchMapRisesAndReadsTheTextThere()
        Dim s As aokoneko_settings = Settings(SampleBook())
        Dim map As Long() = Nothing
        Dim preview As String = Nothing
        WithReader(s, Sub(v)
                          ' Indexes 0 to 100 of the map are checked: the map starts at byte 0 and
                          ' never decreases.
                          map = CType(GetField(v, "nScratchAddr"), Long())
                          ' 50.0F passes the value as a Single.
                          SetField(v, "nScratchPos", 50.0F)
                          preview = CStr(CallPrivate(v, "ScratchRead"))
                      End Sub)
        For i As Integer = 1 To 100
            Assert.True(map(i - 1) <= map(i))
        Next
        Assert.Equal(0L, map(0))
        ' The preview holds plain body text, with annotation tags removed.
        Assert.Contains("行目、どこで生れたか", preview)
        Assert.DoesNotContain("［＃", preview)
    End Sub

    <Fact>
    Sub ImageTagListsItsFileAndUnknownTagsAreShownOrHidden()
        Dim s As aokoneko_settings = Settings("挿絵［＃挿絵（fig1.png）入る］と［＃未知の注記］" & vbCrLf)
        Dim files As New List(Of String)
        Dim texts As New List(Of String)
        WithReader(s, Sub(v)
                          files.AddRange(CType(GetField(v, "strThisFileList"), List(Of String)))
                          texts.Add(GetField(v, "strThisText").ToString)
                          ' Toggling the other-tags item lays the page out again with the unknown
                          ' tag's text hidden.
                          v.mnuCx_disp_etctag.PerformClick()
                          texts.Add(GetField(v, "strThisText").ToString)
                      End Sub)
        Assert.Equal(New String() {"fig1.png"}, files.ToArray)
        Assert.Contains("未知の注記", texts(0))
        Assert.DoesNotContain("未知の注記", texts(1))
    End Sub

    <Fact>
    Sub RelayoutStartsThePageAtItsParagraph()
        ' One paragraph of 4002 characters, longer than a page, so the second page starts in the
        ' middle of it.
        Dim s As aokoneko_settings = Settings("冒頭" & New String("猫"c, 4000) & vbCrLf)
        Dim seen As New List(Of String)
        WithReader(s, Sub(v)
                          Act(v, 3)
                          seen.Add(Start(v))
                          ' Action 7 lays the page out again from the start of the paragraph that
                          ' holds it, so the text begins at the book's first characters.
                          Act(v, 7)
                          seen.Add(GetField(v, "strThisText").ToString)
                      End Sub)
        Assert.NotEqual("0/0", seen(0))
        Assert.StartsWith("冒頭", seen(1))
    End Sub

    ''' <summary>
    ''' Opened with resume, since opening from the start refuses an empty file.
    ''' </summary>
    <Theory>
    <InlineData("")>
    <InlineData("一行だけ")>
    Sub ShortBooksOpenAndPage(ByVal text As String)
        Dim s As aokoneko_settings = Settings(text)
        Dim seen As New List(Of String)
        WithReader(s, Sub(v)
                          ' On an empty or one-line book, next, previous and last page all leave
                          ' the start at 0/0.
                          Act(v, 3)
                          Act(v, 4)
                          Act(v, 23)
                          seen.Add(Start(v))
                      End Sub, True)
        Assert.Equal("0/0", seen(0))
    End Sub

End Class
