' C1FlexGrid: a small working stand-in for the ComponentOne grid control of that name, written
' from the program's own calls, because no package registry here serves it. It keeps a table of
' cells (value, user data, style, check state), draws them itself, selects the cell under a mouse
' press before the MouseDown handlers run, and scrolls rows when ScrollBars includes Vertical.
' Drag and drop are the plain Control's.

Namespace C1.Win.C1FlexGrid.Util.BaseControls
    Public Enum BorderStyleEnum
        None
        FixedSingle
        Fixed3D
        Light3D
        XpThemes
    End Enum
End Namespace

Namespace C1.Win.C1FlexGrid

    Public Enum VisualStyle
        Custom
        System
    End Enum

    Public Enum CheckEnum
        None
        Checked
        Unchecked
    End Enum

    <Flags>
    Public Enum ClearFlags
        Content = 1
        Style = 2
        UserData = 4
        All = 7
    End Enum

    Public Enum DropModeEnum
        None
        Manual
        Automatic
    End Enum

    Public Enum SelectionModeEnum
        [Default]
        Cell
        CellRange
        Row
        RowRange
        Column
        ColumnRange
        ListBox
    End Enum

    Public Class HitTestInfo
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer

        Public Sub New(row As Integer, column As Integer)
            Me.Row = row
            Me.Column = column
        End Sub
    End Class

    Public Class CellStyle
        Public ReadOnly Property Name As String
        ' Nothing / Color.Empty mean "use the grid's own Font, BackColor or ForeColor".
        Public Property Font As Font
        Public Property BackColor As Color = Color.Empty
        Public Property ForeColor As Color = Color.Empty

        Friend Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class CellStyleCollection
        Private ReadOnly _styles As New Dictionary(Of String, CellStyle)

        ' Adding a name that exists replaces the stored style with a fresh one; cells that were
        ' given the old style keep it until they are given another.
        Public Function Add(name As String) As CellStyle
            Dim st As New CellStyle(name)
            _styles(name) = st
            Return st
        End Function

        Public Sub Remove(name As Object)
            If name IsNot Nothing Then _styles.Remove(name.ToString())
        End Sub
    End Class

    Public Class RowCollection
        Private ReadOnly _grid As C1FlexGrid
        Private _defaultSize As Integer = 17
        ''' <summary>
        ''' Fixed is only stored. Every row is drawn, hit-tested and selected alike, whereas
        ''' C1FlexGrid treats its fixed rows (one by default) as headers that neither scroll nor
        ''' take the selection.
        ''' </summary>
        Public Property Fixed As Integer

        Friend Sub New(grid As C1FlexGrid)
            _grid = grid
        End Sub

        Public Property Count As Integer
            Get
                Return _grid.RowCount
            End Get
            Set(value As Integer)
                _grid.SetRowCount(value)
            End Set
        End Property

        ' Row height in pixels.
        Public Property DefaultSize As Integer
            Get
                Return _defaultSize
            End Get
            Set(value As Integer)
                _defaultSize = Math.Max(1, value)
                _grid.UpdateScroll()
            End Set
        End Property

        Public Sub Add(Optional count As Integer = 1)
            _grid.SetRowCount(_grid.RowCount + count)
        End Sub
    End Class

    ''' <summary>
    ''' Columns here have no Fixed count at all, so every column is an ordinary cell column, whereas
    ''' C1FlexGrid starts with one fixed header column.
    ''' </summary>
    Public Class ColumnCollection
        Private ReadOnly _grid As C1FlexGrid

        Friend Sub New(grid As C1FlexGrid)
            _grid = grid
        End Sub

        Public Property Count As Integer
            Get
                Return _grid.ColWidths.Count
            End Get
            Set(value As Integer)
                _grid.SetColCount(value)
            End Set
        End Property
    End Class

    Public Class C1FlexGrid
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        Private Class Cell
            Public Value As Object
            Public UserData As Object
            Public Style As CellStyle
            Public Check As CheckEnum
        End Class

        Private Const DefaultColWidth As Integer = 75
        Private ReadOnly _cells As New List(Of Cell())
        Friend ReadOnly ColWidths As New List(Of Integer)
        Private ReadOnly _colIsCheck As New List(Of Boolean)
        Private _row As Integer = -1, _col As Integer = -1, _rowSel As Integer = -1, _colSel As Integer = -1
        Private _topRow As Integer
        Private _columnInfo As String = ""
        Private _scrollBars As System.Windows.Forms.ScrollBars = System.Windows.Forms.ScrollBars.None
        Private _dropMode As DropModeEnum
        Private ReadOnly _vbar As New VScrollBar()

        Public ReadOnly Property Rows As RowCollection
        Public ReadOnly Property Cols As ColumnCollection
        Public ReadOnly Property Styles As CellStyleCollection
        ''' <summary>
        ''' StyleInfo is kept as text and never parsed in this stub, so it sets no styles, unlike
        ''' C1FlexGrid, which reads its style definitions from it.
        ''' </summary>
        Public Property StyleInfo As String = ""
        ''' <summary>
        ''' AllowEditing is only stored. This stub opens no cell editor, and a click never toggles a
        ''' check box, whereas C1FlexGrid edits cells and toggles check boxes while this is True.
        ''' </summary>
        Public Property AllowEditing As Boolean = True
        ''' <summary>
        ''' BorderStyle draws no border here, unlike C1FlexGrid, which draws the chosen border
        ''' around the grid.
        ''' </summary>
        Public Property BorderStyle As Util.BaseControls.BorderStyleEnum = Util.BaseControls.BorderStyleEnum.None
        ''' <summary>
        ''' SelectionMode is ignored, and a mouse press always selects the single cell under it,
        ''' whereas C1FlexGrid shapes the selection to the mode, such as whole rows in Row mode.
        ''' </summary>
        Public Property SelectionMode As SelectionModeEnum = SelectionModeEnum.Default
        Public Property VisualStyle As VisualStyle = VisualStyle.System

        Public Sub New()
            Rows = New RowCollection(Me)
            Cols = New ColumnCollection(Me)
            Styles = New CellStyleCollection()
            DoubleBuffered = True
            ResizeRedraw = True
            SetStyle(ControlStyles.Selectable, True)
            BackColor = SystemColors.Window
            ForeColor = SystemColors.WindowText
            _vbar.Dock = DockStyle.Right
            _vbar.Visible = False
            AddHandler _vbar.ValueChanged, Sub()
                                               _topRow = _vbar.Value
                                               Invalidate()
                                           End Sub
            Controls.Add(_vbar)
        End Sub

        ' ---- rows, columns and column info ----

        Friend ReadOnly Property RowCount As Integer
            Get
                Return _cells.Count
            End Get
        End Property

        Friend Sub SetRowCount(n As Integer)
            n = Math.Max(0, n)
            If n < _cells.Count Then _cells.RemoveRange(n, _cells.Count - n)
            While _cells.Count < n
                _cells.Add(New Cell(ColWidths.Count - 1) {})
            End While
            If _row >= n OrElse _rowSel >= n Then _row = -1 : _col = -1 : _rowSel = -1 : _colSel = -1
            UpdateScroll()
        End Sub

        Friend Sub SetColCount(n As Integer)
            n = Math.Max(0, n)
            While ColWidths.Count > n
                ColWidths.RemoveAt(ColWidths.Count - 1)
                _colIsCheck.RemoveAt(_colIsCheck.Count - 1)
            End While
            While ColWidths.Count < n
                ColWidths.Add(DefaultColWidth)
                _colIsCheck.Add(False)
            End While
            For i As Integer = 0 To _cells.Count - 1
                Dim cells As Cell() = _cells(i)
                ReDim Preserve cells(n - 1)
                _cells(i) = cells
            Next
            If _col >= n OrElse _colSel >= n Then _row = -1 : _col = -1 : _rowSel = -1 : _colSel = -1
            Invalidate()
        End Sub

        ' Format: "count,...,Columns:" then one "index{Key:Value;...}" per column, tab separated.
        ' Width and DataType (System.Boolean makes a check-box column) are read.
        Public Property ColumnInfo As String
            Get
                Return _columnInfo
            End Get
            Set(value As String)
                _columnInfo = value
                If String.IsNullOrEmpty(value) Then Return
                Dim at As Integer = value.IndexOf("Columns:", StringComparison.Ordinal)
                Dim head As String = If(at < 0, value, value.Substring(0, at))
                SetColCount(CInt(head.Split(","c)(0)))
                For c As Integer = 0 To ColWidths.Count - 1
                    ColWidths(c) = DefaultColWidth
                    _colIsCheck(c) = False
                Next
                If at < 0 Then Return
                For Each part As String In value.Substring(at + 8).Split(ControlChars.Tab)
                    Dim brace As Integer = part.IndexOf("{"c)
                    If brace < 0 Then Continue For
                    Dim c As Integer = CInt(part.Substring(0, brace))
                    If c < 0 OrElse c >= ColWidths.Count Then Continue For
                    For Each kv As String In part.Substring(brace + 1).TrimEnd("}"c).Split(";"c)
                        Dim colon As Integer = kv.IndexOf(":"c)
                        If colon < 0 Then Continue For
                        Dim key As String = kv.Substring(0, colon).Trim(), val As String = kv.Substring(colon + 1).Trim()
                        If key = "Width" Then ColWidths(c) = CInt(val)
                        If key = "DataType" Then _colIsCheck(c) = (val = "System.Boolean")
                    Next
                Next
                Invalidate()
            End Set
        End Property

        ' ---- cells ----

        Private Function CellAt(row As Integer, col As Integer, create As Boolean) As Cell
            If row < 0 OrElse row >= _cells.Count Then Throw New ArgumentOutOfRangeException("row", row, "No such row.")
            If col < 0 OrElse col >= ColWidths.Count Then Throw New ArgumentOutOfRangeException("col", col, "No such column.")
            If _cells(row)(col) Is Nothing AndAlso create Then _cells(row)(col) = New Cell()
            Return _cells(row)(col)
        End Function

        Default Public Property Item(row As Integer, col As Integer) As Object
            Get
                Dim c As Cell = CellAt(row, col, False)
                Return If(c Is Nothing, Nothing, c.Value)
            End Get
            Set(value As Object)
                CellAt(row, col, True).Value = value
                Invalidate()
            End Set
        End Property

        Public Function GetUserData(row As Integer, col As Integer) As Object
            Dim c As Cell = CellAt(row, col, False)
            Return If(c Is Nothing, Nothing, c.UserData)
        End Function

        Public Sub SetUserData(row As Integer, col As Integer, data As Object)
            CellAt(row, col, True).UserData = data
        End Sub

        Public Function GetCellStyle(row As Integer, col As Integer) As CellStyle
            Dim c As Cell = CellAt(row, col, False)
            Return If(c Is Nothing, Nothing, c.Style)
        End Function

        Public Sub SetCellStyle(row As Integer, col As Integer, style As CellStyle)
            CellAt(row, col, True).Style = style
            Invalidate()
        End Sub

        ' In a Boolean column an unset cell reads Unchecked; elsewhere it reads None.
        Public Function GetCellCheck(row As Integer, col As Integer) As CheckEnum
            ' In a Boolean column only the stored check state counts here. A cell value of True or
            ' False neither checks the box nor is drawn, whereas C1FlexGrid shows and reports a
            ' Boolean column's check boxes from the cell values.
            Dim c As Cell = CellAt(row, col, False)
            Dim state As CheckEnum = If(c Is Nothing, CheckEnum.None, c.Check)
            If state = CheckEnum.None AndAlso _colIsCheck(col) Then Return CheckEnum.Unchecked
            Return state
        End Function

        Public Sub SetCellCheck(row As Integer, col As Integer, check As CheckEnum)
            CellAt(row, col, True).Check = check
            Invalidate()
        End Sub

        Public Sub Clear(flags As ClearFlags, row As Integer, col As Integer)
            Clear(flags, row, col, row, col)
        End Sub

        ' Rows r1 to r2 and columns c1 to c2; an empty range (r2 < r1) clears nothing.
        Public Sub Clear(flags As ClearFlags, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            For r As Integer = r1 To r2
                For c As Integer = c1 To c2
                    Dim cell As Cell = CellAt(r, c, False)
                    If cell Is Nothing Then Continue For
                    If (flags And ClearFlags.Content) <> 0 Then cell.Value = Nothing : cell.Check = CheckEnum.None
                    If (flags And ClearFlags.Style) <> 0 Then cell.Style = Nothing
                    If (flags And ClearFlags.UserData) <> 0 Then cell.UserData = Nothing
                Next
            Next
            Invalidate()
        End Sub

        ' First row from rowStart on (then from the top when wrap is set) whose cell text equals
        ' the text, or starts with it when fullMatch is False; -1 when none does.
        Public Function FindRow(text As String, rowStart As Integer, col As Integer, caseSensitive As Boolean, fullMatch As Boolean, wrap As Boolean) As Integer
            Dim cmp As StringComparison = If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
            If text Is Nothing Then text = ""
            rowStart = Math.Max(0, rowStart)
            Dim n As Integer = _cells.Count
            For i As Integer = 0 To If(wrap, n, n - rowStart) - 1
                Dim r As Integer = (rowStart + i) Mod n
                Dim v As Object = Me(r, col)
                Dim s As String = If(v Is Nothing, "", v.ToString())
                If If(fullMatch, String.Equals(s, text, cmp), s.StartsWith(text, cmp)) Then Return r
            Next
            Return -1
        End Function

        ' ---- selection and mouse ----

        Public ReadOnly Property Row As Integer
            Get
                ' Row and Col can only be read here, and the cursor cell moves only through Select
                ' or a mouse press, whereas in C1FlexGrid both can be set directly to move it.
                Return _row
            End Get
        End Property

        Public ReadOnly Property Col As Integer
            Get
                Return _col
            End Get
        End Property

        Public ReadOnly Property RowSel As Integer
            Get
                Return _rowSel
            End Get
        End Property

        Public ReadOnly Property ColSel As Integer
            Get
                Return _colSel
            End Get
        End Property

        Public Overloads Sub [Select](row As Integer, col As Integer)
            [Select](row, col, row, col)
        End Sub

        ''' <summary>
        ''' Selection changes raise no SelChange or other selection events in this stub, unlike
        ''' C1FlexGrid.
        ''' </summary>
        Public Overloads Sub [Select](row As Integer, col As Integer, rowSel As Integer, colSel As Integer)
            _row = row : _col = col : _rowSel = rowSel : _colSel = colSel
            Invalidate()
        End Sub

        Private Function InSelection(r As Integer, c As Integer) As Boolean
            If _row < 0 OrElse _col < 0 Then Return False
            Return r >= Math.Min(_row, _rowSel) AndAlso r <= Math.Max(_row, _rowSel) AndAlso
                   c >= Math.Min(_col, _colSel) AndAlso c <= Math.Max(_col, _colSel)
        End Function

        Private ReadOnly Property CellsWidth As Integer
            Get
                Return ClientSize.Width - If(_vbar.Visible, _vbar.Width, 0)
            End Get
        End Property

        Public Function HitTest(pt As Point) As HitTestInfo
            Dim r As Integer = -1, c As Integer = -1
            If pt.X >= 0 AndAlso pt.X < CellsWidth AndAlso pt.Y >= 0 AndAlso pt.Y < ClientSize.Height Then
                Dim i As Integer = _topRow + pt.Y \ Rows.DefaultSize
                If i < _cells.Count Then r = i
                Dim x As Integer = 0
                For i = 0 To ColWidths.Count - 1
                    If pt.X >= x AndAlso pt.X < x + ColWidths(i) Then c = i : Exit For
                    x += ColWidths(i)
                Next
            End If
            If r < 0 OrElse c < 0 Then Return New HitTestInfo(-1, -1)
            Return New HitTestInfo(r, c)
        End Function

        Public ReadOnly Property MouseRow As Integer
            Get
                Return HitTest(PointToClient(Cursor.Position)).Row
            End Get
        End Property

        Public ReadOnly Property MouseCol As Integer
            Get
                Return HitTest(PointToClient(Cursor.Position)).Column
            End Get
        End Property

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Focus()
            Dim hit As HitTestInfo = HitTest(e.Location)
            If hit.Row >= 0 Then [Select](hit.Row, hit.Column)
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            If Not _vbar.Visible Then Return
            Dim top As Integer = _vbar.Value - Math.Sign(e.Delta) * 3
            _vbar.Value = Math.Max(0, Math.Min(top, _vbar.Maximum - _vbar.LargeChange + 1))
        End Sub

        ' ---- scrolling and other settings ----

        Public Property ScrollBars As System.Windows.Forms.ScrollBars
            Get
                Return _scrollBars
            End Get
            Set(value As System.Windows.Forms.ScrollBars)
                _scrollBars = value
                UpdateScroll()
            End Set
        End Property

        ''' <summary>
        ''' Horizontal in ScrollBars is ignored, so columns wider than the control are clipped
        ''' rather than scrolled into view as in C1FlexGrid.
        ''' </summary>
        Friend Sub UpdateScroll()
            If Rows Is Nothing Then Return ' still inside the base constructor
            Dim visibleRows As Integer = Math.Max(1, ClientSize.Height \ Rows.DefaultSize)
            Dim need As Boolean = (_scrollBars And System.Windows.Forms.ScrollBars.Vertical) <> 0 AndAlso _cells.Count > visibleRows
            If need Then
                _vbar.Maximum = _cells.Count - 1
                _vbar.LargeChange = visibleRows
                If _vbar.Value > _cells.Count - visibleRows Then _vbar.Value = _cells.Count - visibleRows
            Else
                _vbar.Value = 0
            End If
            _vbar.Visible = need
            _topRow = _vbar.Value
            Invalidate()
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            UpdateScroll()
        End Sub

        Public Property DropMode As DropModeEnum
            Get
                Return _dropMode
            End Get
            Set(value As DropModeEnum)
                _dropMode = value
                AllowDrop = value <> DropModeEnum.None
            End Set
        End Property

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            UpdateScroll()
        End Sub

        ' ---- drawing ----

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            Dim h As Integer = Rows.DefaultSize
            Dim flags As TextFormatFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis Or
                                           TextFormatFlags.NoPrefix Or TextFormatFlags.SingleLine
            g.SetClip(New Rectangle(0, 0, CellsWidth, ClientSize.Height))
            Using linePen As New Pen(Color.FromArgb(220, 220, 220)), hiBrush As New SolidBrush(Color.FromArgb(90, SystemColors.Highlight))
                Dim y As Integer = 0
                For r As Integer = _topRow To _cells.Count - 1
                    If y >= ClientSize.Height Then Exit For
                    Dim x As Integer = 0
                    For c As Integer = 0 To ColWidths.Count - 1
                        Dim rect As New Rectangle(x, y, ColWidths(c), h)
                        x += ColWidths(c)
                        If Not rect.IntersectsWith(e.ClipRectangle) Then Continue For
                        Dim cell As Cell = _cells(r)(c)
                        Dim st As CellStyle = If(cell Is Nothing, Nothing, cell.Style)
                        Dim back As Color = If(st Is Nothing OrElse st.BackColor.IsEmpty, BackColor, st.BackColor)
                        Dim fore As Color = If(st Is Nothing OrElse st.ForeColor.IsEmpty, ForeColor, st.ForeColor)
                        Dim fnt As Font = If(st Is Nothing OrElse st.Font Is Nothing, Font, st.Font)
                        Using b As New SolidBrush(back)
                            g.FillRectangle(b, rect)
                        End Using
                        Dim textRect As Rectangle = Rectangle.Inflate(rect, -2, 0)
                        Dim check As CheckEnum = GetCellCheck(r, c)
                        If check <> CheckEnum.None Then
                            Dim sz As Integer = Math.Min(13, h - 2)
                            Dim bx As Integer = If(_colIsCheck(c), rect.X + (rect.Width - sz) \ 2, rect.X + 2)
                            Dim box As New Rectangle(bx, rect.Y + (h - sz) \ 2, sz, sz)
                            ControlPaint.DrawCheckBox(g, box, If(check = CheckEnum.Checked, ButtonState.Checked, ButtonState.Normal) Or ButtonState.Flat)
                            textRect = Rectangle.FromLTRB(box.Right + 2, rect.Top, rect.Right - 2, rect.Bottom)
                        End If
                        If cell IsNot Nothing AndAlso cell.Value IsNot Nothing AndAlso Not _colIsCheck(c) Then
                            TextRenderer.DrawText(g, cell.Value.ToString(), fnt, textRect, fore, flags)
                        End If
                        If InSelection(r, c) Then g.FillRectangle(hiBrush, rect)
                        g.DrawLine(linePen, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1)
                        g.DrawLine(linePen, rect.Left, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1)
                    Next
                    y += h
                Next
            End Using
        End Sub
    End Class

End Namespace
