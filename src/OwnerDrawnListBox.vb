''' <summary>
''' The bookshelf list. Each row is drawn here: the book name in font 1, then the script mark and
''' last-read text, then the path, in font 2. A tap on the selected row raises ItemTapped, and a
''' drag from the selected row to another gap between rows raises ItemReordered.
''' </summary>
Public Class OwnerDrawnListBox
    Inherits Control

    Public Class bookItem
        Public strBookName As String
        Public strBookFileName As String
        Public strScript As String
        Public strLastRead As String
    End Class

    ''' <summary>
    ''' Neither event carries data: handlers read SelectedIndex and, for ItemReordered,
    ''' DragMarkerIndex, which OnMouseUp resets to -1 only after raising the event.
    ''' </summary>
    Public Event ItemTapped As EventHandler
    Public Event ItemReordered As EventHandler

    '=============================
    ' 内部変数
    '=============================
    Private _items As New List(Of bookItem)
    ''' <summary>
    ''' -1 means no row. The value may point past the last row, as the SelectedIndex setter allows.
    ''' </summary>
    Private _selectedIndex As Integer = -1
    ''' <summary>
    ''' The first row drawn. SetTopIndex keeps it between 0 and Items.Count minus the visible rows,
    ''' but the scroll bar's Scroll handler writes it directly.
    ''' </summary>
    Private _topIndex As Integer = 0
    ''' <summary>
    ''' The nonzero start value keeps the integer divisions in VisibleRows and RowAt valid until
    ''' ReCalcItem sets the real height.
    ''' </summary>
    Private _rowHeight As Integer = 1
    Private _font1 As Font
    Private _font2 As Font
    Private _strFont1Name As String = "Tahoma"
    Private _nFont1Size As Single = 9
    Private _strFont2Name As String = "Tahoma"
    Private _nFont2Size As Single = 8
    Private _textHint As Drawing.Text.TextRenderingHint = Drawing.Text.TextRenderingHint.SystemDefault
    Private _bShowFullPath As Boolean = True
    ''' <summary>
    ''' Docked right and shown only while the rows outnumber those that fit. While it is visible,
    ''' OnPaint narrows the rows by its width.
    ''' </summary>
    Private WithEvents _vsb As New VScrollBar

    ' ドラッグ
    Private _bPressedOnSelected As Boolean
    ''' <summary>
    ''' A drag can only begin from a press on the row that was already selected. _nPressY is the
    ''' press point that the move threshold is measured from.
    ''' </summary>
    Private _bDragging As Boolean
    Private _nPressY As Integer
    Private _nDragMarkerIndex As Integer = -1

    Public Sub New()
        ' With UserPaint and double buffering, OnPaint draws everything. Selectable lets the
        ' control take focus, so keys reach OnKeyDown.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.Selectable, True)
        _vsb.Dock = DockStyle.Right
        _vsb.Visible = False
        Controls.Add(_vsb)
        ' MakeFonts also runs ReCalcItem, so the row height and scroll range are valid once
        ' construction ends.
        MakeFonts()
    End Sub

    Public ReadOnly Property Items() As List(Of bookItem)
        Get
            ' The list itself is returned. A caller that adds, removes or reorders rows must call
            ' ReCalcItem so the scroll range follows.
            Return _items
        End Get
    End Property

    ''' <summary>
    ''' -1 for none. Setting it selects the row and redraws. An index past the rows is kept, for
    ''' a book the shelf holds before the rows are rebuilt.
    ''' </summary>
    Public Property SelectedIndex() As Integer
        Get
            Return _selectedIndex
        End Get
        Set(ByVal value As Integer)
            ' Anything below -1 becomes -1. There is no upper clamp.
            If value < -1 Then value = -1
            _selectedIndex = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The gap the drag marker stands at: 0 is before the first row, Items.Count after the last.
    ''' </summary>
    Public ReadOnly Property DragMarkerIndex() As Integer
        Get
            Return _nDragMarkerIndex
        End Get
    End Property

    Public Property IsShowFullPath() As Boolean
        Get
            Return _bShowFullPath
        End Get
        Set(ByVal value As Boolean)
            _bShowFullPath = value
            ' Only the path line changes, so the row height stays the same and a redraw is enough.
            Invalidate()
        End Set
    End Property

    Public Sub SetFont1Name(ByVal name As String)
        _strFont1Name = name
        MakeFonts()
    End Sub
    Public Sub SetFont1Size(ByVal size As Single)
        _nFont1Size = size
        MakeFonts()
    End Sub
    Public Sub SetFont2Name(ByVal name As String)
        _strFont2Name = name
        MakeFonts()
    End Sub
    Public Sub SetFont2Size(ByVal size As Single)
        _nFont2Size = size
        MakeFonts()
    End Sub

    Public Sub SetLogFontQuality(ByVal quality As Microsoft.WindowsCE.Forms.LogFontQuality)
        ' Maps the font quality to a GDI+ text hint, which OnPaint applies. A value not listed
        ' falls back to SystemDefault.
        Select Case quality
            Case Microsoft.WindowsCE.Forms.LogFontQuality.ClearType
                _textHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
            Case Microsoft.WindowsCE.Forms.LogFontQuality.AntiAliased
                _textHint = Drawing.Text.TextRenderingHint.AntiAliasGridFit
            Case Microsoft.WindowsCE.Forms.LogFontQuality.NonAntiAliased
                _textHint = Drawing.Text.TextRenderingHint.SingleBitPerPixelGridFit
            Case Microsoft.WindowsCE.Forms.LogFontQuality.Draft
                _textHint = Drawing.Text.TextRenderingHint.SingleBitPerPixel
            Case Else
                _textHint = Drawing.Text.TextRenderingHint.SystemDefault
        End Select
        Invalidate()
    End Sub

    Private Sub MakeFonts()
        ' The old fonts are disposed before they are replaced. Each setter rebuilds both fonts, so
        ' changing one setting recreates both.
        If _font1 IsNot Nothing Then _font1.Dispose()
        If _font2 IsNot Nothing Then _font2.Dispose()
        _font1 = New Font(_strFont1Name, _nFont1Size, FontStyle.Regular)
        _font2 = New Font(_strFont2Name, _nFont2Size, FontStyle.Regular)
        ReCalcItem()
    End Sub

    ''' <summary>
    ''' Recomputes the row height from the fonts and the scroll range from the rows.
    ''' </summary>
    Public Sub ReCalcItem()
        ' Three text lines (the name in font 1, then two lines in font 2) plus 4 pixels. For
        ' example, heights 14 and 13 give 14 + 26 + 4 = 44.
        _rowHeight = _font1.Height + _font2.Height * 2 + 4
        Dim nVisible As Integer = VisibleRows()
        ' Maximum is the last index and LargeChange is the number of rows that fit, so the thumb
        ' stops at Items.Count - nVisible. For example, 20 rows with 6 visible let the value reach
        ' 14.
        If nVisible < _items.Count Then
            _vsb.Minimum = 0
            _vsb.Maximum = _items.Count - 1
            _vsb.LargeChange = nVisible
            _vsb.SmallChange = 1
            _vsb.Visible = True
        Else
            _vsb.Visible = False
        End If
        ' Re-clamps the top row, since a taller row or a shorter control can leave it past the
        ' last full page.
        SetTopIndex(_topIndex)
        Invalidate()
    End Sub

    Private Function VisibleRows() As Integer
        ' Integer division counts only whole rows. The result is at least 1, so paging and
        ' clamping still move when the control is shorter than a row.
        Dim n As Integer = ClientSize.Height \ _rowHeight
        If n < 1 Then n = 1
        Return n
    End Function

    Private Sub SetTopIndex(ByVal index As Integer)
        ' Clamps to the last start that still fills the view, then to 0. With 20 rows and 6
        ' visible, 18 becomes 14. When the rows fewer than fit, the first bound is negative and
        ' the second test yields 0.
        If _items.Count - VisibleRows() < index Then index = _items.Count - VisibleRows()
        If index < 0 Then index = 0
        _topIndex = index
        ' The value is set only while the bar is visible, since ReCalcItem sets its range only
        ' then.
        If _vsb.Visible Then _vsb.Value = index
        Invalidate()
    End Sub

    ''' <summary>
    ''' Scrolls so that the row is shown. An index out of range does nothing.
    ''' </summary>
    Public Sub EnsureVisible(ByVal index As Integer)
        If index < 0 Or _items.Count <= index Then Return
        ' A row above the view becomes the top row. A row below it becomes the bottom row: index
        ' 10 with 6 visible rows gives top 5.
        If index < _topIndex Then
            SetTopIndex(index)
        ElseIf _topIndex + VisibleRows() <= index Then
            SetTopIndex(index - VisibleRows() + 1)
        End If
    End Sub

    ''' <summary>
    ''' The path line of a row: the full path, or only the file name.
    ''' </summary>
    Friend Function PathText(ByVal item As bookItem) As String
        If _bShowFullPath Then Return item.strBookFileName
        Return IO.Path.GetFileName(item.strBookFileName)
    End Function

    Private Sub _vsb_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) Handles _vsb.Scroll
        ' The bar's new value is taken as the top row directly. The range set in ReCalcItem keeps
        ' it within the rows.
        _topIndex = e.NewValue
        Invalidate()
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ' A new height changes how many rows fit, and with it the scroll range and the top-row
        ' clamp.
        ReCalcItem()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Dim nWidth As Integer = ClientSize.Width
        If _vsb.Visible Then nWidth -= _vsb.Width
        g.TextRenderingHint = _textHint
        g.Clear(BackColor)

        ' The loop runs one past the last whole row, so a partly visible row at the bottom is
        ' drawn too. Math.Min stops it at the last item.
        For i As Integer = _topIndex To Math.Min(_items.Count - 1, _topIndex + VisibleRows())
            Dim item As bookItem = _items(i)
            Dim y As Integer = (i - _topIndex) * _rowHeight
            Dim colText As Color = ForeColor
            If i = _selectedIndex Then
                g.FillRectangle(SystemBrushes.Highlight, 0, y, nWidth, _rowHeight)
                colText = SystemColors.HighlightText
            End If
            Using brText As New SolidBrush(colText)
                g.DrawString(item.strBookName, _font1, brText, 2, y + 1)
                ' The second line sits one font-1 height below the name, and the path line sits
                ' one font-2 height lower again.
                g.DrawString(item.strScript & item.strLastRead, _font2, brText, 6, y + 1 + _font1.Height)
                g.DrawString(PathText(item), _font2, brText, 6, y + 1 + _font1.Height + _font2.Height)
            End Using
            ' The separator takes the last pixel line of each row.
            g.DrawLine(SystemPens.ControlDark, 0, y + _rowHeight - 1, nWidth, y + _rowHeight - 1)
        Next

        ' Gap n is the top edge of row n, so gap Items.Count lies under the last row. The marker
        ' is a 3-pixel red line across it.
        If _bDragging And 0 <= _nDragMarkerIndex Then
            Dim y As Integer = (_nDragMarkerIndex - _topIndex) * _rowHeight
            Using penMarker As New Pen(Color.Red, 3)
                g.DrawLine(penMarker, 0, y, nWidth, y)
            End Using
        End If
    End Sub

    '=============================
    ' キー操作
    '=============================
    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        Select Case keyData
            ' Claiming these keys as input makes them reach OnKeyDown as keys rather than being
            ' handled as dialog navigation.
            Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End
                Return True
        End Select
        Return MyBase.IsInputKey(keyData)
    End Function

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        ' Starts from the current selection. From -1, Down gives 0 and Up gives -2, which the
        ' clamps below turn into 0.
        Dim n As Integer = _selectedIndex
        Select Case e.KeyCode
            Case Keys.Up : n -= 1
            Case Keys.Down : n += 1
            Case Keys.PageUp : n -= VisibleRows()
            Case Keys.PageDown : n += VisibleRows()
            Case Keys.Home : n = 0
            Case Keys.End : n = _items.Count - 1
            Case Else
                MyBase.OnKeyDown(e)
                Return
        End Select
        ' Clamps to the last row, then to 0. On an empty list n ends at -1 or below, and the
        ' SelectedIndex setter turns any negative into -1, which EnsureVisible ignores.
        If _items.Count <= n Then n = _items.Count - 1
        If n < 0 And 0 < _items.Count Then n = 0
        SelectedIndex = n
        EnsureVisible(n)
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        ' A positive delta moves the top row back 3 rows and a negative one moves it forward 3,
        ' whatever the delta's size. SetTopIndex clamps the result.
        SetTopIndex(_topIndex - Math.Sign(e.Delta) * 3)
        MyBase.OnMouseWheel(e)
    End Sub

    '=============================
    ' タップとドラッグ
    '=============================
    Private Function RowAt(ByVal y As Integer) As Integer
        ' Returns the row under y in control coordinates, or -1 above the control or below the
        ' last row.
        Dim n As Integer = _topIndex + y \ _rowHeight
        If y < 0 Or _items.Count <= n Then Return -1
        Return n
    End Function

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' Takes focus so that later keys reach OnKeyDown.
        Focus()
        Dim n As Integer = RowAt(e.Y)
        _bDragging = False
        ' Recorded before the selection changes. A press on an unselected row only selects it, so
        ' a tap or drag needs a second press on that row.
        _bPressedOnSelected = (0 <= n And n = _selectedIndex)
        _nPressY = e.Y
        If 0 <= n And n <> _selectedIndex Then SelectedIndex = n
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        If Not _bPressedOnSelected Then Return
        ' A drag begins once the pointer moves more than half a row from the press; with a row
        ' height of 44, that is more than 22 pixels. Smaller moves still end as a tap.
        If Not _bDragging And _rowHeight \ 2 < Math.Abs(e.Y - _nPressY) Then _bDragging = True
        If _bDragging Then
            ' The marker goes to the gap nearest the pointer.
            Dim n As Integer = _topIndex + CInt(Math.Round(e.Y / _rowHeight))
            ' Gaps run from 0 to Items.Count. With top 3, row height 44 and y 70, Math.Round(1.59)
            ' gives 2, so the marker goes to gap 5, above row 5.
            If n < 0 Then n = 0
            If _items.Count < n Then n = _items.Count
            _nDragMarkerIndex = n
            Invalidate()
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        ' A drag takes precedence: a drag that ends on an unchanged gap raises neither event.
        If _bDragging Then
            ' The gaps just before and after the selected row leave it where it is.
            If _nDragMarkerIndex <> _selectedIndex And _nDragMarkerIndex <> _selectedIndex + 1 Then
                RaiseEvent ItemReordered(Me, EventArgs.Empty)
            End If
        ElseIf _bPressedOnSelected Then
            RaiseEvent ItemTapped(Me, EventArgs.Empty)
        End If
        ' State is cleared after the events are raised, so handlers still see the marker index.
        _bDragging = False
        _bPressedOnSelected = False
        _nDragMarkerIndex = -1
        Invalidate()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' Both fonts belong to the control and were made by MakeFonts.
            If _font1 IsNot Nothing Then _font1.Dispose()
            If _font2 IsNot Nothing Then _font2.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
