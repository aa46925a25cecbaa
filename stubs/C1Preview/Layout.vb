' A plain stand-in for the print/preview library's layout engine, written for this project; it is
' not that library's code. Everything is laid out in points (1/72 inch) with System.Drawing text
' measurement on a bitmap Graphics. Fonts are made in GraphicsUnit.Pixel with the size in points and
' drawn under a world transform that maps points to device pixels: Mono's libgdiplus places text
' wrongly when PageUnit is Point, while this way lays out and draws alike on Mono and .NET.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Namespace C1.C1Preview

    ''' <summary>A piece of styled text (input to wrapping, and one drawn piece of a line).</summary>
    Friend Class TextPiece
        Friend Text As String
        Friend Style As Style
        Friend X As Single
        Friend Width As Single
        Friend Sub New(ByVal text As String, ByVal style As Style)
            Me.Text = text
            Me.Style = style
        End Sub
    End Class

    ''' <summary>One wrapped line: pieces with X relative to the line's left edge.</summary>
    Friend Class WrappedLine
        Friend ReadOnly Pieces As New List(Of TextPiece)
        Friend Height As Single
        Friend Ascent As Single
        Friend Width As Single
    End Class

    ''' <summary>Fonts, font metrics and measured widths, shared by layout and drawing.</summary>
    Friend Class TextEngine
        Private ReadOnly m_Bitmap As Bitmap
        Friend ReadOnly G As Graphics
        Private ReadOnly m_Fonts As New Dictionary(Of String, Font)
        Private ReadOnly m_Metrics As New Dictionary(Of String, SizeF)
        Private ReadOnly m_Widths As New Dictionary(Of String, Single)
        Friend Shared ReadOnly Format As StringFormat = MakeFormat()

        Private Shared Function MakeFormat() As StringFormat
            Dim f As StringFormat = CType(StringFormat.GenericTypographic.Clone(), StringFormat)
            f.FormatFlags = f.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
            f.Trimming = StringTrimming.None
            Return f
        End Function

        Friend Sub New()
            m_Bitmap = New Bitmap(1, 1)
            G = Graphics.FromImage(m_Bitmap)
            G.PageUnit = GraphicsUnit.Pixel
            G.TextRenderingHint = TextRenderingHint.AntiAlias
        End Sub

        ''' <summary>
        ''' Text is measured with fonts this many times larger: libgdiplus measures in whole pixels,
        ''' which at the sizes drawn would be several percent off.
        ''' </summary>
        Private Const MeasureScale As Single = 10.0F
        Private ReadOnly m_MeasureFonts As New Dictionary(Of String, Font)

        Friend Function GetFont(ByVal s As Style) As Font
            Return GetFont(s, 1.0F, m_Fonts)
        End Function

        Private Function GetFont(ByVal s As Style, ByVal scale As Single, ByVal cache As Dictionary(Of String, Font)) As Font
            Dim key As String = s.FontKey()
            Dim f As Font = Nothing
            If Not cache.TryGetValue(key, f) Then
                Dim size As Single = s.FontSize
                If size <= 0 Then size = 10
                size *= scale
                Try
                    f = New Font(s.FontName, size, s.FontStyleOf(), GraphicsUnit.Pixel)
                Catch ex As ArgumentException
                    f = New Font(FontFamily.GenericSansSerif, size, s.FontStyleOf(), GraphicsUnit.Pixel)
                End Try
                cache(key) = f
            End If
            Return f
        End Function

        ''' <summary>Width = ascent, Height = line height, in points.</summary>
        Private Function Metrics(ByVal s As Style) As SizeF
            Dim key As String = s.FontKey()
            Dim m As SizeF
            If Not m_Metrics.TryGetValue(key, m) Then
                Dim f As Font = GetFont(s)
                Dim fam As FontFamily = f.FontFamily
                Dim em As Single = fam.GetEmHeight(f.Style)
                Dim size As Single = f.Size
                If em <= 0 Then
                    m = New SizeF(size * 0.9F, size * 1.15F)
                Else
                    m = New SizeF(size * fam.GetCellAscent(f.Style) / em, size * fam.GetLineSpacing(f.Style) / em)
                End If
                m_Metrics(key) = m
            End If
            Return m
        End Function

        Friend Function Ascent(ByVal s As Style) As Single
            Return Metrics(s).Width
        End Function

        Friend Function LineHeight(ByVal s As Style) As Single
            Return Metrics(s).Height
        End Function

        Friend Function Measure(ByVal text As String, ByVal s As Style) As Single
            If String.IsNullOrEmpty(text) Then Return 0
            Dim key As String = s.FontKey() & ChrW(0) & text
            Dim w As Single
            If Not m_Widths.TryGetValue(key, w) Then
                w = G.MeasureString(text, GetFont(s, MeasureScale, m_MeasureFonts), New PointF(0, 0), Format).Width / MeasureScale
                m_Widths(key) = w
            End If
            Return w
        End Function

        ''' <summary>
        ''' Wraps runs of styled text to a width. Tabs go to the next multiple of four columns, CR/LF
        ''' break lines, spaces at a wrap are dropped, a word wider than the width is cut. There is
        ''' always at least one line (an empty one has the default style's height).
        ''' </summary>
        Friend Function Wrap(ByVal runs As List(Of TextPiece), ByVal width As Single, ByVal defaultStyle As Style, ByVal spacingPercent As Single) As List(Of WrappedLine)
            If width < 10 Then width = 10
            Dim lines As New List(Of WrappedLine)
            Dim cur As New WrappedLine()
            Dim x As Single = 0
            Dim column As Integer = 0

            For Each run As TextPiece In runs
                Dim st As Style = If(run.Style, defaultStyle)
                For Each tok As String In Tokenize(ExpandTabs(If(run.Text, ""), column))
                    If tok = vbLf Then
                        FinishLine(cur, x, defaultStyle, spacingPercent, lines)
                        cur = New WrappedLine() : x = 0
                        Continue For
                    End If
                    Dim w As Single = Measure(tok, st)
                    If x + w <= width + 0.01F Then
                        AddPiece(cur, tok, st, x, w)
                        x += w
                        Continue For
                    End If
                    If tok.Trim() = "" Then
                        ' Spaces at a wrap point are dropped.
                        If cur.Pieces.Count > 0 Then
                            FinishLine(cur, x, defaultStyle, spacingPercent, lines)
                            cur = New WrappedLine() : x = 0
                        End If
                        Continue For
                    End If
                    If cur.Pieces.Count > 0 Then
                        FinishLine(cur, x, defaultStyle, spacingPercent, lines)
                        cur = New WrappedLine() : x = 0
                    End If
                    ' A word wider than the whole width is cut where it fills the line.
                    While w > width AndAlso tok.Length > 1
                        Dim lo As Integer = 1, hi As Integer = tok.Length - 1
                        While lo < hi
                            Dim mid As Integer = (lo + hi + 1) \ 2
                            If Measure(tok.Substring(0, mid), st) <= width Then lo = mid Else hi = mid - 1
                        End While
                        Dim part As String = tok.Substring(0, lo)
                        Dim pw As Single = Measure(part, st)
                        AddPiece(cur, part, st, 0, pw)
                        FinishLine(cur, pw, defaultStyle, spacingPercent, lines)
                        cur = New WrappedLine()
                        tok = tok.Substring(lo)
                        w = Measure(tok, st)
                    End While
                    AddPiece(cur, tok, st, 0, w)
                    x = w
                Next
            Next
            FinishLine(cur, x, defaultStyle, spacingPercent, lines)
            Return lines
        End Function

        Private Shared Sub AddPiece(ByVal line As WrappedLine, ByVal text As String, ByVal st As Style, ByVal x As Single, ByVal w As Single)
            If line.Pieces.Count > 0 Then
                Dim last As TextPiece = line.Pieces(line.Pieces.Count - 1)
                If last.Style Is st Then
                    last.Text &= text
                    last.Width += w
                    Return
                End If
            End If
            Dim p As New TextPiece(text, st)
            p.X = x
            p.Width = w
            line.Pieces.Add(p)
        End Sub

        Private Sub FinishLine(ByVal line As WrappedLine, ByVal x As Single, ByVal defaultStyle As Style, ByVal spacingPercent As Single, ByVal lines As List(Of WrappedLine))
            Dim h As Single = 0, a As Single = 0
            If line.Pieces.Count = 0 Then
                h = LineHeight(defaultStyle)
                a = Ascent(defaultStyle)
            Else
                For Each p As TextPiece In line.Pieces
                    h = Math.Max(h, LineHeight(p.Style))
                    a = Math.Max(a, Ascent(p.Style))
                Next
            End If
            If spacingPercent <= 0 Then spacingPercent = 100
            line.Height = h * spacingPercent / 100.0F
            line.Ascent = a
            line.Width = x
            lines.Add(line)
        End Sub

        Private Shared Function ExpandTabs(ByVal text As String, ByRef column As Integer) As String
            Dim sb As New Text.StringBuilder(text.Length)
            For Each ch As Char In text
                Select Case ch
                    Case ControlChars.Tab
                        Dim n As Integer = 4 - (column Mod 4)
                        sb.Append(" "c, n)
                        column += n
                    Case ControlChars.Cr
                        ' CR LF and lone CR both become one LF.
                    Case ControlChars.Lf
                        sb.Append(ch)
                        column = 0
                    Case Else
                        sb.Append(ch)
                        column += 1
                End Select
            Next
            Return sb.ToString()
        End Function

        Private Shared Function Tokenize(ByVal text As String) As List(Of String)
            Dim toks As New List(Of String)
            Dim i As Integer = 0
            While i < text.Length
                Dim ch As Char = text(i)
                If ch = ControlChars.Lf Then
                    toks.Add(vbLf)
                    i += 1
                    Continue While
                End If
                Dim white As Boolean = (ch = " "c)
                Dim j As Integer = i + 1
                While j < text.Length AndAlso text(j) <> ControlChars.Lf AndAlso (text(j) = " "c) = white
                    j += 1
                End While
                toks.Add(text.Substring(i, j - i))
                i = j
            End While
            Return toks
        End Function

    End Class

    ''' <summary>Header and footer of the pages a canvas's content lands on.</summary>
    Friend Class HeaderFooter
        Friend Header As String
        Friend Footer As String
        Friend Style As Style
    End Class

    ''' <summary>Things drawn on a page, in points.</summary>
    Friend MustInherit Class PageItem
        Friend MustOverride Sub Draw(ByVal g As Graphics, ByVal engine As TextEngine)
        Friend Overridable ReadOnly Property TextLine As String
            Get
                Return Nothing
            End Get
        End Property
    End Class

    Friend Class TextLineItem
        Inherits PageItem
        Friend Left As Single
        Friend Top As Single
        Friend Height As Single
        Friend Ascent As Single
        Friend ReadOnly Pieces As New List(Of TextPiece)

        Friend Sub New(ByVal line As WrappedLine, ByVal left As Single, ByVal top As Single)
            Me.Left = left
            Me.Top = top
            Height = line.Height
            Ascent = line.Ascent
            Pieces.AddRange(line.Pieces)
        End Sub

        Friend Overrides ReadOnly Property TextLine As String
            Get
                Dim sb As New Text.StringBuilder()
                For Each p As TextPiece In Pieces
                    sb.Append(p.Text)
                Next
                Return sb.ToString()
            End Get
        End Property

        Friend Overrides Sub Draw(ByVal g As Graphics, ByVal engine As TextEngine)
            For Each p As TextPiece In Pieces
                Dim back As Color = p.Style.BackColor
                If back.A > 0 Then
                    Using b As New SolidBrush(back)
                        g.FillRectangle(b, Left + p.X, Top, p.Width, Height)
                    End Using
                End If
                Using b As New SolidBrush(p.Style.TextColor)
                    g.DrawString(p.Text, engine.GetFont(p.Style), b, Left + p.X, Top + Ascent - engine.Ascent(p.Style), TextEngine.Format)
                End Using
            Next
        End Sub
    End Class

    Friend Class LineItem
        Inherits PageItem
        Friend X1, Y1, X2, Y2, Thickness As Single
        Friend Color As Color
        Friend Sub New(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal color As Color, ByVal thickness As Single)
            Me.X1 = x1 : Me.Y1 = y1 : Me.X2 = x2 : Me.Y2 = y2
            Me.Color = color
            Me.Thickness = thickness
        End Sub
        Friend Overrides Sub Draw(ByVal g As Graphics, ByVal engine As TextEngine)
            Using p As New Pen(Color, Math.Max(Thickness, 0.1F))
                g.DrawLine(p, X1, Y1, X2, Y2)
            End Using
        End Sub
    End Class

    Friend Class RectItem
        Inherits PageItem
        Friend Rect As RectangleF
        Friend Color As Color
        Friend Sub New(ByVal rect As RectangleF, ByVal color As Color)
            Me.Rect = rect
            Me.Color = color
        End Sub
        Friend Overrides Sub Draw(ByVal g As Graphics, ByVal engine As TextEngine)
            Using b As New SolidBrush(Color)
                g.FillRectangle(b, Rect)
            End Using
        End Sub
    End Class

    Friend Class ImageItem
        Inherits PageItem
        Friend Rect As RectangleF
        Friend Image As Image
        Friend Sub New(ByVal rect As RectangleF, ByVal image As Image)
            Me.Rect = rect
            Me.Image = image
        End Sub
        Friend Overrides Sub Draw(ByVal g As Graphics, ByVal engine As TextEngine)
            g.DrawImage(Image, Rect)
        End Sub
    End Class

    ''' <summary>
    ''' The state of one layout pass: the pages made so far, the current page, column and Y, the
    ''' header/footer and orientation in force, and the page each render object landed on.
    ''' </summary>
    Friend Class LayoutContext
        Friend Const ColumnGap As Single = 18.0F

        Friend ReadOnly Doc As C1PrintDocument
        Friend ReadOnly Engine As TextEngine
        Friend ReadOnly Pages As New List(Of Page)
        Friend Page As Page
        Friend Y As Single
        Friend ColCount As Integer = 1
        Friend ColIndex As Integer
        Friend ColTop As Single
        Friend ColMaxY As Single
        Friend HF As HeaderFooter
        Friend Landscape As Boolean
        Friend ReadOnly Pending As New List(Of RenderObject)
        Friend ReadOnly Map As New Dictionary(Of RenderObject, Integer)
        Friend ReadOnly PrevMap As Dictionary(Of RenderObject, Integer)
        Friend UsesPageRefs As Boolean

        Friend Sub New(ByVal doc As C1PrintDocument, ByVal prevMap As Dictionary(Of RenderObject, Integer))
            Me.Doc = doc
            Engine = doc.Engine
            Me.PrevMap = prevMap
            Landscape = doc.PageLayout.PageSettings.Landscape
        End Sub

        Friend Function ToPoints(ByVal unitString As String) As Single
            Return Units.ToPoints(unitString, Doc.DefaultUnit)
        End Function

        Friend Sub EnsurePage()
            If Page Is Nothing Then NewPage()
        End Sub

        Friend Sub NewPage()
            Page = New Page(Doc, Landscape, HF)
            Pages.Add(Page)
            ColIndex = 0
            ColTop = Page.BodyTop
            Y = ColTop
            ColMaxY = Y
        End Sub

        ''' <summary>True when something was placed on (or space taken from) the current page.</summary>
        Friend ReadOnly Property PageUsed As Boolean
            Get
                Return Page IsNot Nothing AndAlso (Page.Items.Count > 0 OrElse ColIndex > 0 OrElse Y > Page.BodyTop + 0.01F)
            End Get
        End Property

        Friend Sub BreakPage()
            If PageUsed Then NewPage()
        End Sub

        ''' <summary>Drops a current page that holds nothing, so the next page is made afresh.</summary>
        Friend Sub DropUnusedPage()
            If Page IsNot Nothing AndAlso Not PageUsed Then
                Pages.RemoveAt(Pages.Count - 1)
                Page = Nothing
            End If
        End Sub

        Friend ReadOnly Property ColWidth As Single
            Get
                EnsurePage()
                Return (Page.BodyWidth - (ColCount - 1) * ColumnGap) / ColCount
            End Get
        End Property

        Friend ReadOnly Property ColLeft As Single
            Get
                EnsurePage()
                Return Page.BodyLeft + ColIndex * (ColWidth + ColumnGap)
            End Get
        End Property

        Friend ReadOnly Property ColBottom As Single
            Get
                EnsurePage()
                Return Page.BodyBottom
            End Get
        End Property

        Friend Function Width(ByVal indentLeft As Single, ByVal indentRight As Single) As Single
            Return Math.Max(10.0F, ColWidth - indentLeft - indentRight)
        End Function

        Friend Sub NextColumn()
            ColMaxY = Math.Max(ColMaxY, Y)
            If ColIndex < ColCount - 1 Then
                ColIndex += 1
                Y = ColTop
            Else
                NewPage()
            End If
        End Sub

        ''' <summary>Moves to the next column or page when h does not fit below Y (unless the column is empty).</summary>
        Friend Sub EnsureRoom(ByVal h As Single)
            EnsurePage()
            If Y + h > ColBottom + 0.01F AndAlso Y > ColTop + 0.01F Then NextColumn()
        End Sub

        Friend Sub Skip(ByVal h As Single)
            If h = 0 Then Return
            EnsurePage()
            Y += h
        End Sub

        Friend Sub BeginColumns(ByVal n As Integer)
            EnsurePage()
            ColCount = Math.Max(1, n)
            ColIndex = 0
            ColTop = Y
            ColMaxY = Y
        End Sub

        Friend Sub EndColumns(ByVal outerCount As Integer)
            If Page IsNot Nothing Then
                Y = Math.Max(ColMaxY, Y)
                ColTop = Page.BodyTop
            End If
            ColIndex = 0
            ColCount = Math.Max(1, outerCount)
        End Sub

        ''' <summary>The object's page is the page its first drawn item lands on.</summary>
        Friend Sub Anchor(ByVal ro As RenderObject)
            Pending.Add(ro)
        End Sub

        Friend Sub AddItem(ByVal item As PageItem)
            EnsurePage()
            Page.Items.Add(item)
            If Pending.Count > 0 Then
                For Each ro As RenderObject In Pending
                    If Not Map.ContainsKey(ro) Then Map(ro) = Pages.Count
                Next
                Pending.Clear()
            End If
        End Sub

        ''' <summary>Places wrapped lines one below the other, breaking columns/pages between lines.</summary>
        Friend Sub PlaceLines(ByVal lines As List(Of WrappedLine), ByVal indentLeft As Single)
            For Each line As WrappedLine In lines
                EnsureRoom(line.Height)
                AddItem(New TextLineItem(line, ColLeft + indentLeft, Y))
                Y += line.Height
            Next
        End Sub

        ''' <summary>Page number text of a target from the previous pass (page numbers are settled by repeating passes).</summary>
        Friend Function PageRef(ByVal target As RenderObject) As String
            UsesPageRefs = True
            If target Is Nothing Then Return ""
            Dim n As Integer
            If PrevMap IsNot Nothing AndAlso PrevMap.TryGetValue(target, n) Then Return n.ToString()
            Return "0"
        End Function

        Friend Function PageNumber(ByVal target As RenderObject) As Integer
            UsesPageRefs = True
            Dim n As Integer
            If target IsNot Nothing AndAlso PrevMap IsNot Nothing AndAlso PrevMap.TryGetValue(target, n) Then Return n
            Return 0
        End Function

        ''' <summary>Ends the pass: every page exists, anchors left pending go to the last page.</summary>
        Friend Sub Finish()
            EnsurePage()
            For Each ro As RenderObject In Pending
                If Not Map.ContainsKey(ro) Then Map(ro) = Pages.Count
            Next
            Pending.Clear()
        End Sub

    End Class

End Namespace
