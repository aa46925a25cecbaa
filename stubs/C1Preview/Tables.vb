' A plain stand-in for the print/preview library's table, table of contents and index, written for
' this project; it is not that library's code.
Namespace C1.C1Preview

    ''' <summary>A grid of text cells with thin grey rules; rows never split across pages.</summary>
    Public Class RenderTable
        Inherits RenderObject

        ''' <summary>
        ''' Every cell is inset by this fixed 2pt on each side, and no Style.Padding of the table or
        ''' its cells is read, whereas the library pads cells from their style.
        ''' </summary>
        Friend Const CellPadding As Single = 2.0F
        Private ReadOnly m_Cells As TableCellCollection
        Private ReadOnly m_Rows As TableRowCollection
        Private ReadOnly m_Cols As TableColCollection
        Friend RowCount As Integer
        Friend ColCount As Integer

        Public Sub New()
            m_Cells = New TableCellCollection(Me)
            m_Rows = New TableRowCollection(Me)
            m_Cols = New TableColCollection(Me)
        End Sub

        Public ReadOnly Property Cells As TableCellCollection
            Get
                Return m_Cells
            End Get
        End Property

        Public ReadOnly Property Rows As TableRowCollection
            Get
                Return m_Rows
            End Get
        End Property

        Public ReadOnly Property Cols As TableColCollection
            Get
                Return m_Cols
            End Get
        End Property

        ''' <summary>Column widths in points: set widths as given, the rest share what is left.</summary>
        Friend Function ColumnWidths(ByVal total As Single, ByVal defaultUnit As UnitTypeEnum) As Single()
            Dim n As Integer = Math.Max(1, ColCount)
            Dim w(n - 1) As Single
            Dim fixedSum As Single = 0
            Dim unset As Integer = 0
            For c As Integer = 0 To n - 1
                Dim s As String = m_Cols.WidthOf(c)
                If String.IsNullOrEmpty(s) OrElse s.Trim() = "" OrElse s.Trim().ToLowerInvariant() = "auto" Then
                    w(c) = -1
                    unset += 1
                Else
                    w(c) = Units.ToPoints(s, defaultUnit)
                    fixedSum += w(c)
                End If
            Next
            Dim rest As Single = Math.Max(0, total - fixedSum)
            For c As Integer = 0 To n - 1
                If w(c) < 0 Then w(c) = rest / unset
            Next
            Dim sum As Single = 0
            For Each x As Single In w
                sum += x
            Next
            If sum > total AndAlso sum > 0 Then
                For c As Integer = 0 To n - 1
                    w(c) = w(c) * total / sum
                Next
            End If
            Return w
        End Function

        Friend Overrides Sub LayoutOwn(ByVal ctx As LayoutContext, ByVal indentLeft As Single, ByVal indentRight As Single)
            If RowCount = 0 OrElse ColCount = 0 Then Return
            Dim widths() As Single = ColumnWidths(ctx.Width(indentLeft, indentRight), ctx.Doc.DefaultUnit)
            ' Grey 0.5pt rules are drawn around every cell whatever the style says, unlike the
            ' library's RenderTable, which draws grid lines only when its Style.GridLines are set.
            Dim grid As Color = Color.Gray
            For r As Integer = 0 To RowCount - 1
                Dim cellLines(ColCount - 1) As List(Of WrappedLine)
                Dim rowH As Single = 0
                For c As Integer = 0 To ColCount - 1
                    Dim cell As TableCell = m_Cells.Peek(r, c)
                    Dim st As Style = If(cell Is Nothing, Style, cell.Style)
                    Dim runs As New List(Of TextPiece)
                    runs.Add(New TextPiece(If(cell Is Nothing, "", cell.Text), st))
                    cellLines(c) = ctx.Engine.Wrap(runs, widths(c) - 2 * CellPadding, st, st.LineSpacing)
                    Dim h As Single = 0
                    For Each l As WrappedLine In cellLines(c)
                        h += l.Height
                    Next
                    rowH = Math.Max(rowH, h)
                Next
                rowH += 2 * CellPadding
                ctx.EnsureRoom(rowH)
                Dim x0 As Single = ctx.ColLeft + indentLeft
                Dim y0 As Single = ctx.Y
                Dim x As Single = x0
                For c As Integer = 0 To ColCount - 1
                    Dim cell As TableCell = m_Cells.Peek(r, c)
                    If cell IsNot Nothing AndAlso cell.Style.BackColor.A > 0 Then
                        ctx.AddItem(New RectItem(New RectangleF(x, y0, widths(c), rowH), cell.Style.BackColor))
                    End If
                    Dim y As Single = y0 + CellPadding
                    For Each l As WrappedLine In cellLines(c)
                        ctx.AddItem(New TextLineItem(l, x + CellPadding, y))
                        y += l.Height
                    Next
                    x += widths(c)
                Next
                ctx.AddItem(New LineItem(x0, y0, x, y0, grid, 0.5F))
                ctx.AddItem(New LineItem(x0, y0 + rowH, x, y0 + rowH, grid, 0.5F))
                Dim xv As Single = x0
                ctx.AddItem(New LineItem(xv, y0, xv, y0 + rowH, grid, 0.5F))
                For c As Integer = 0 To ColCount - 1
                    xv += widths(c)
                    ctx.AddItem(New LineItem(xv, y0, xv, y0 + rowH, grid, 0.5F))
                Next
                ctx.Y += rowH
            Next
        End Sub
    End Class

    Public Class TableCell
        Private ReadOnly m_Style As New Style()
        Public Property Text As String = ""
        Public ReadOnly Property Style As Style
            Get
                Return m_Style
            End Get
        End Property
        Friend Sub New(ByVal table As RenderTable)
            m_Style.Parent = table.Style
        End Sub
    End Class

    Public Class TableCellCollection
        Private ReadOnly m_Table As RenderTable
        Private ReadOnly m_Rows As New List(Of List(Of TableCell))

        Friend Sub New(ByVal table As RenderTable)
            m_Table = table
        End Sub

        ''' <summary>The cell at (row, col), made on first use; the table grows to hold it.</summary>
        Default Public ReadOnly Property Item(ByVal row As Integer, ByVal col As Integer) As TableCell
            Get
                While m_Rows.Count <= row
                    m_Rows.Add(New List(Of TableCell))
                End While
                Dim cells As List(Of TableCell) = m_Rows(row)
                While cells.Count <= col
                    cells.Add(Nothing)
                End While
                If cells(col) Is Nothing Then cells(col) = New TableCell(m_Table)
                m_Table.RowCount = Math.Max(m_Table.RowCount, row + 1)
                m_Table.ColCount = Math.Max(m_Table.ColCount, col + 1)
                Return cells(col)
            End Get
        End Property

        Friend Function Peek(ByVal row As Integer, ByVal col As Integer) As TableCell
            If row >= m_Rows.Count OrElse col >= m_Rows(row).Count Then Return Nothing
            Return m_Rows(row)(col)
        End Function
    End Class

    Public Class TableRowCollection
        Private ReadOnly m_Table As RenderTable
        Friend Sub New(ByVal table As RenderTable)
            m_Table = table
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return m_Table.RowCount
            End Get
        End Property
    End Class

    Public Class TableCol
        ''' <summary>A unit string ("2in"); empty means an equal share of the width left.</summary>
        Public Property Width As String = ""
    End Class

    Public Class TableColCollection
        Private ReadOnly m_Table As RenderTable
        Private ReadOnly m_Cols As New List(Of TableCol)

        Friend Sub New(ByVal table As RenderTable)
            m_Table = table
        End Sub

        Default Public ReadOnly Property Item(ByVal col As Integer) As TableCol
            Get
                While m_Cols.Count <= col
                    m_Cols.Add(New TableCol())
                End While
                m_Table.ColCount = Math.Max(m_Table.ColCount, col + 1)
                Return m_Cols(col)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return m_Table.ColCount
            End Get
        End Property

        Friend Function WidthOf(ByVal col As Integer) As String
            If col < m_Cols.Count Then Return m_Cols(col).Width
            Return ""
        End Function
    End Class

    Friend Module Leaders
        ''' <summary>
        ''' Finishes the last line of an entry: fill characters after its text and the page numbers
        ''' flush with the right edge (width).
        ''' </summary>
        Friend Sub AddNumbers(ByVal engine As TextEngine, ByVal line As WrappedLine, ByVal width As Single, ByVal fill As Char, ByVal numbers As String, ByVal st As Style)
            If String.IsNullOrEmpty(numbers) Then Return
            Dim numW As Single = engine.Measure(numbers, st)
            Dim numX As Single = width - numW
            If fill <> ChrW(0) Then
                Dim dotW As Single = engine.Measure(fill.ToString(), st)
                Dim startX As Single = line.Width + 4
                Dim endX As Single = numX - 4
                If dotW > 0 AndAlso endX > startX Then
                    Dim n As Integer = CInt(Math.Floor((endX - startX) / dotW))
                    If n > 0 Then
                        Dim d As New TextPiece(New String(fill, n), st)
                        d.Width = n * dotW
                        d.X = endX - d.Width
                        line.Pieces.Add(d)
                    End If
                End If
            End If
            Dim p As New TextPiece(numbers, st)
            p.X = numX
            p.Width = numW
            line.Pieces.Add(p)
            line.Height = Math.Max(line.Height, engine.LineHeight(st))
            line.Ascent = Math.Max(line.Ascent, engine.Ascent(st))
        End Sub

        Friend Sub Shift(ByVal lines As List(Of WrappedLine), ByVal dx As Single)
            For Each l As WrappedLine In lines
                For Each p As TextPiece In l.Pieces
                    p.X += dx
                Next
                l.Width += dx
            Next
        End Sub
    End Module

    ''' <summary>A table of contents: each item indented by level, dot leaders, the target's page.</summary>
    Public Class RenderToc
        Inherits RenderObject

        Friend ReadOnly Items As New List(Of TocItem)

        ''' <summary>Indent per level, a unit string.</summary>
        Public Property LevelSpacing As String = "0.25in"

        Public Sub AddItem(ByVal text As String, ByVal target As RenderObject, ByVal level As Integer)
            Items.Add(New TocItem With {.Text = text, .Target = target, .Level = level})
        End Sub

        Friend Overrides Sub LayoutOwn(ByVal ctx As LayoutContext, ByVal indentLeft As Single, ByVal indentRight As Single)
            Dim width As Single = ctx.Width(indentLeft, indentRight)
            Dim spacing As Single = ctx.ToPoints(LevelSpacing)
            For Each it As TocItem In Items
                Dim num As String = ctx.PageRef(it.Target)
                Dim numW As Single = ctx.Engine.Measure(num, Style)
                Dim ind As Single = Math.Min(Math.Max(0, it.Level) * spacing, width / 2)
                Dim runs As New List(Of TextPiece)
                runs.Add(New TextPiece(it.Text, Style))
                Dim lines As List(Of WrappedLine) = ctx.Engine.Wrap(runs, width - ind - numW - 18, Style, Style.LineSpacing)
                Shift(lines, ind)
                AddNumbers(ctx.Engine, lines(lines.Count - 1), width, "."c, num, Style)
                ctx.PlaceLines(lines, indentLeft)
            Next
        End Sub
    End Class

    Friend Class TocItem
        Friend Text As String
        Friend Target As RenderObject
        Friend Level As Integer
    End Class

    ''' <summary>
    ''' An index: entries in the order given, a heading for each new first letter, each entry with
    ''' the pages of its occurrences.
    ''' </summary>
    Public Class RenderIndex
        Inherits RenderObject

        Private ReadOnly m_HeadingStyle As New Style()
        Private ReadOnly m_EntryStyles As IndexEntryStyleCollection
        Private ReadOnly m_Entries As New IndexEntryCollection()

        Public Sub New()
            m_HeadingStyle.Parent = Style
            m_HeadingStyle.FontBold = True
            m_EntryStyles = New IndexEntryStyleCollection(Style)
        End Sub

        Public ReadOnly Property HeadingStyle As Style
            Get
                Return m_HeadingStyle
            End Get
        End Property

        ''' <summary>Entry styles by level; only level 0 is used (entries have no sub-entries here).</summary>
        Public ReadOnly Property EntryStyles As IndexEntryStyleCollection
            Get
                Return m_EntryStyles
            End Get
        End Property

        ''' <summary>Kept for callers; entries have no sub-entries here, so it changes nothing.</summary>
        Public Property RunIn As Boolean
        Public Property PageNumbersAtRight As Boolean
        Public Property FillChar As Char = "."c

        Public ReadOnly Property Entries As IndexEntryCollection
            Get
                Return m_Entries
            End Get
        End Property

        ''' <summary>"1, 3, 7": the distinct pages of the entry's occurrences, ascending.</summary>
        Friend Function NumbersOf(ByVal e As IndexEntry, ByVal pageOf As Func(Of RenderObject, Integer)) As String
            Dim pages As New SortedSet(Of Integer)
            For Each o As IndexEntryOccurrence In e.Occurrences.List
                If o.Target IsNot Nothing AndAlso o.Target.Target IsNot Nothing Then
                    Dim n As Integer = pageOf(o.Target.Target)
                    If n > 0 Then pages.Add(n)
                End If
            Next
            Dim parts As New List(Of String)
            For Each n As Integer In pages
                parts.Add(n.ToString())
            Next
            Return String.Join(", ", parts)
        End Function

        Friend Shared Function LetterOf(ByVal text As String) As String
            If String.IsNullOrEmpty(text) Then Return ""
            Return Char.ToUpperInvariant(text(0)).ToString()
        End Function

        Friend Overrides Sub LayoutOwn(ByVal ctx As LayoutContext, ByVal indentLeft As Single, ByVal indentRight As Single)
            Dim width As Single = ctx.Width(indentLeft, indentRight)
            Dim es As Style = m_EntryStyles(0)
            Dim lastLetter As String = Nothing
            ctx.UsesPageRefs = True
            For Each e As IndexEntry In m_Entries.List
                Dim letter As String = LetterOf(e.Text)
                If letter <> lastLetter Then
                    lastLetter = letter
                    Dim hruns As New List(Of TextPiece)
                    hruns.Add(New TextPiece(letter, m_HeadingStyle))
                    Dim hlines As List(Of WrappedLine) = ctx.Engine.Wrap(hruns, width, m_HeadingStyle, m_HeadingStyle.LineSpacing)
                    Dim padTop As Single = ctx.ToPoints(m_HeadingStyle.Padding.Top)
                    Dim padBottom As Single = ctx.ToPoints(m_HeadingStyle.Padding.Bottom)
                    ' A heading stays with its first entry.
                    ctx.EnsureRoom(padTop + hlines(0).Height + padBottom + ctx.Engine.LineHeight(es))
                    If ctx.Y > ctx.ColTop + 0.01F Then ctx.Skip(padTop)
                    ctx.PlaceLines(hlines, indentLeft)
                    ctx.Skip(padBottom)
                End If
                Dim nums As String = NumbersOf(e, AddressOf ctx.PageNumber)
                Dim runs As New List(Of TextPiece)
                Dim lines As List(Of WrappedLine)
                If PageNumbersAtRight Then
                    Dim numW As Single = ctx.Engine.Measure(nums, es)
                    runs.Add(New TextPiece(e.Text, es))
                    lines = ctx.Engine.Wrap(runs, width - numW - 12, es, es.LineSpacing)
                    AddNumbers(ctx.Engine, lines(lines.Count - 1), width, FillChar, nums, es)
                Else
                    runs.Add(New TextPiece(If(nums = "", e.Text, e.Text & ", " & nums), es))
                    lines = ctx.Engine.Wrap(runs, width, es, es.LineSpacing)
                End If
                ctx.PlaceLines(lines, indentLeft)
            Next
        End Sub
    End Class

    Public Class IndexEntryStyleCollection
        Private ReadOnly m_Parent As Style
        Private ReadOnly m_List As New List(Of Style)
        Friend Sub New(ByVal parent As Style)
            m_Parent = parent
        End Sub
        Default Public ReadOnly Property Item(ByVal level As Integer) As Style
            Get
                While m_List.Count <= level
                    Dim s As New Style()
                    s.Parent = m_Parent
                    m_List.Add(s)
                End While
                Return m_List(level)
            End Get
        End Property
    End Class

    Public Class IndexEntry
        Private ReadOnly m_Occurrences As New IndexEntryOccurrenceCollection()
        Public Property Text As String
        Public Sub New(ByVal text As String)
            Me.Text = text
        End Sub
        Public ReadOnly Property Occurrences As IndexEntryOccurrenceCollection
            Get
                Return m_Occurrences
            End Get
        End Property
    End Class

    Public Class IndexEntryCollection
        Friend ReadOnly List As New List(Of IndexEntry)
        Public Sub Add(ByVal entry As IndexEntry)
            List.Add(entry)
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As IndexEntry
            Get
                Return List(index)
            End Get
        End Property
    End Class

    Public Class IndexEntryOccurrence
        Friend ReadOnly Target As C1LinkTargetDocumentLocation
        Public Sub New(ByVal target As C1LinkTargetDocumentLocation)
            Me.Target = target
        End Sub
    End Class

    Public Class IndexEntryOccurrenceCollection
        Friend ReadOnly List As New List(Of IndexEntryOccurrence)
        Public Sub Add(ByVal occurrence As IndexEntryOccurrence)
            List.Add(occurrence)
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property
    End Class

End Namespace
