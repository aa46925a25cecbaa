' A plain stand-in for the print/preview library's print document, written for this project; it is
' not that library's code. Generate lays the body out into pages (in points), Draw paints a page,
' Print sends the pages through System.Drawing.Printing, Export writes HTML or RTF.
Imports System.Drawing.Printing

Namespace C1.C1Preview

    Public Class C1PrintDocument

        Private ReadOnly m_Style As New Style()
        Private ReadOnly m_Body As New RenderBody()
        Private ReadOnly m_Pages As New PageCollection()
        Private ReadOnly m_Outlines As New OutlineNodeCollection()
        Private ReadOnly m_PageLayout As New DocumentPageLayout()
        Private m_PageMap As New Dictionary(Of RenderObject, Integer)
        Friend Engine As New TextEngine()
        Friend Generated As Boolean

        Public Sub New()
            m_Body.Style.Parent = m_Style
        End Sub

        ''' <summary>The root style: Arial 10pt black unless set.</summary>
        Public ReadOnly Property Style As Style
            Get
                Return m_Style
            End Get
        End Property

        ''' <summary>The document's content, laid out in order.</summary>
        Public ReadOnly Property Body As RenderObject
            Get
                Return m_Body
            End Get
        End Property

        ''' <summary>The pages made by the last Generate (0-based Item).</summary>
        Public ReadOnly Property Pages As PageCollection
            Get
                Return m_Pages
            End Get
        End Property

        Public ReadOnly Property Outlines As OutlineNodeCollection
            Get
                Return m_Outlines
            End Get
        End Property

        Public ReadOnly Property PageLayout As DocumentPageLayout
            Get
                Return m_PageLayout
            End Get
        End Property

        ''' <summary>The unit of bare numbers in unit strings.</summary>
        Public Property DefaultUnit As UnitTypeEnum = UnitTypeEnum.Point
        Public Property ResolvedUnit As UnitTypeEnum = UnitTypeEnum.Point

        ''' <summary>
        ''' Lays the body out into pages. When a table of contents or an index refers to page
        ''' numbers, the layout is repeated (at most 5 times) until the page numbers settle.
        ''' </summary>
        Public Sub Generate()
            Dim prev As Dictionary(Of RenderObject, Integer) = Nothing
            Dim ctx As LayoutContext = Nothing
            For pass As Integer = 1 To 5
                ctx = New LayoutContext(Me, prev)
                m_Body.DoLayout(ctx, 0, 0)
                ctx.Finish()
                If Not ctx.UsesPageRefs Then Exit For
                If prev IsNot Nothing AndAlso SameMap(prev, ctx.Map) Then Exit For
                prev = ctx.Map
            Next
            m_PageMap = ctx.Map
            m_Pages.SetPages(ctx.Pages)
            For i As Integer = 0 To ctx.Pages.Count - 1
                ctx.Pages(i).MakeHeaderFooter(Engine, i + 1, ctx.Pages.Count)
            Next
            Generated = True
        End Sub

        Private Shared Function SameMap(ByVal a As Dictionary(Of RenderObject, Integer), ByVal b As Dictionary(Of RenderObject, Integer)) As Boolean
            If a.Count <> b.Count Then Return False
            For Each kv As KeyValuePair(Of RenderObject, Integer) In a
                Dim n As Integer
                If Not b.TryGetValue(kv.Key, n) OrElse n <> kv.Value Then Return False
            Next
            Return True
        End Function

        ''' <summary>1-based page on which ro was placed by the last Generate; 0 when it was not placed.</summary>
        Public Function PageNumberOf(ByVal ro As RenderObject) As Integer
            Dim n As Integer
            If ro IsNot Nothing AndAlso m_PageMap.TryGetValue(ro, n) Then Return n
            Return 0
        End Function

        Friend Shared ReadOnly OnMono As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing

        ''' <summary>
        ''' pixelsPerInch: 0 = the Graphics' DpiX/DpiY; -1 = the device's own unit is the point
        ''' (Mono's printer surfaces, where libgdiplus draws text right only with PageUnit Point and
        ''' no scaling); otherwise that many device pixels per inch (Mono's preview pages are
        ''' bitmaps of one pixel per 1/100 inch while reporting 96 dpi).
        ''' </summary>
        Friend Sub DrawPage(ByVal g As Graphics, ByVal pageIndex As Integer, ByVal offsetX As Single, ByVal offsetY As Single, ByVal pixelsPerInch As Single)
            If pageIndex < 0 OrElse pageIndex >= m_Pages.Count Then Return
            Dim pg As Page = m_Pages(pageIndex)
            Dim oldUnit As GraphicsUnit = g.PageUnit
            Dim oldScale As Single = g.PageScale
            Dim state As Drawing2D.GraphicsState = g.Save()
            ' World units are points: Pixel page unit scaled by the device resolution.
            g.PageScale = 1
            If pixelsPerInch < 0 Then
                g.PageUnit = GraphicsUnit.Point
            ElseIf pixelsPerInch > 0 Then
                g.PageUnit = GraphicsUnit.Pixel
                g.ScaleTransform(pixelsPerInch / 72.0F, pixelsPerInch / 72.0F)
            Else
                g.PageUnit = GraphicsUnit.Pixel
                g.ScaleTransform(g.DpiX / 72.0F, g.DpiY / 72.0F)
            End If
            If offsetX <> 0 OrElse offsetY <> 0 Then g.TranslateTransform(offsetX, offsetY)
            Dim wm As Image = m_PageLayout.Watermark
            If wm IsNot Nothing AndAlso wm.Width > 0 AndAlso wm.Height > 0 Then
                Dim scale As Single = Math.Min(pg.Width / wm.Width, pg.Height / wm.Height)
                Dim w As Single = wm.Width * scale, h As Single = wm.Height * scale
                g.DrawImage(wm, New RectangleF((pg.Width - w) / 2, (pg.Height - h) / 2, w, h))
            End If
            For Each item As PageItem In pg.AllItems()
                item.Draw(g, Engine)
            Next
            g.Restore(state)
            g.PageUnit = oldUnit
            g.PageScale = oldScale
        End Sub

        ''' <summary>Prints every page to the named printer (the default printer when empty).</summary>
        Public Sub Print(ByVal printerName As String)
            If Not Generated Then Generate()
            Using pd As New PagePrintDocument(Me, False)
                If Not String.IsNullOrEmpty(printerName) Then pd.PrinterSettings.PrinterName = printerName
                pd.PrintController = New StandardPrintController()
                pd.ApplyDefaults()
                pd.Print()
            End Using
        End Sub

        ''' <summary>Writes the document as HTML (.htm, .html) or RTF (.rtf).</summary>
        Public Sub Export(ByVal fileName As String)
            If Not Generated Then Generate()
            Dim ext As String = IO.Path.GetExtension(fileName).ToLowerInvariant()
            Select Case ext
                Case ".htm", ".html"
                    IO.File.WriteAllText(fileName, Exporter.ToHtml(Me), New Text.UTF8Encoding(False))
                Case ".rtf"
                    IO.File.WriteAllText(fileName, Exporter.ToRtf(Me), Text.Encoding.ASCII)
                Case Else
                    ' Only HTML and RTF are written here, and any other extension throws; the
                    ' library's own Export instead picks among more formats by the extension, PDF
                    ' among them.
                    Throw New NotSupportedException("Export supports .htm, .html and .rtf, not '" & ext & "'.")
            End Select
        End Sub

        ''' <summary>Portrait paper size in points for the page settings' PaperKind.</summary>
        Friend Function PaperPoints() As SizeF
            Dim kind As PaperKind = m_PageLayout.PageSettings.PaperKind
            Dim w As Integer = 0, h As Integer = 0
            Select Case kind
                Case PaperKind.Letter, PaperKind.LetterSmall : w = 850 : h = 1100
                Case PaperKind.Legal : w = 850 : h = 1400
                Case PaperKind.A4, PaperKind.A4Small : w = 827 : h = 1169
                Case PaperKind.A3 : w = 1169 : h = 1654
                Case PaperKind.A5 : w = 583 : h = 827
                Case PaperKind.B4 : w = 1012 : h = 1433
                Case PaperKind.B5 : w = 717 : h = 1012
                Case PaperKind.Executive : w = 725 : h = 1050
                Case PaperKind.Tabloid : w = 1100 : h = 1700
                Case PaperKind.Ledger : w = 1700 : h = 1100
                Case PaperKind.Statement : w = 550 : h = 850
                Case PaperKind.Folio : w = 850 : h = 1300
                Case PaperKind.Quarto : w = 846 : h = 1083
                Case Else
                    Try
                        For Each ps As PaperSize In New PrinterSettings().PaperSizes
                            If ps.Kind = kind Then w = ps.Width : h = ps.Height : Exit For
                        Next
                    Catch
                    End Try
                    If w <= 0 OrElse h <= 0 Then w = 850 : h = 1100
            End Select
            Return New SizeF(Math.Min(w, h) * 0.72F, Math.Max(w, h) * 0.72F)
        End Function

    End Class

    ''' <summary>The body of a document: a plain container.</summary>
    Friend Class RenderBody
        Inherits RenderObject
    End Class

    Public Class DocumentPageLayout
        Private ReadOnly m_PageSettings As New DocumentPageSettings()
        Public ReadOnly Property PageSettings As DocumentPageSettings
            Get
                Return m_PageSettings
            End Get
        End Property
        ''' <summary>Drawn behind the text of every page, scaled to fit the page; Nothing for none.</summary>
        Public Property Watermark As Image
    End Class

    Public Class DocumentPageSettings
        Public Property Landscape As Boolean
        Public Property PaperKind As PaperKind = PaperKind.Letter
        Public Property LeftMargin As String = "1in"
        Public Property TopMargin As String = "1in"
        Public Property RightMargin As String = "1in"
        Public Property BottomMargin As String = "1in"
    End Class

    Public Class PageCollection
        Private m_Pages As New List(Of Page)
        Friend Sub SetPages(ByVal pages As List(Of Page))
            m_Pages = pages
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return m_Pages.Count
            End Get
        End Property
        ''' <summary>The last page's number (pages are numbered from 1).</summary>
        Public ReadOnly Property MaxPageNo As Integer
            Get
                Return m_Pages.Count
            End Get
        End Property
        ''' <summary>0-based.</summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As Page
            Get
                Return m_Pages(index)
            End Get
        End Property
    End Class

    Public Class Page
        Friend ReadOnly Items As New List(Of PageItem)
        Friend ReadOnly HeaderItems As New List(Of PageItem)
        Friend ReadOnly FooterItems As New List(Of PageItem)
        Friend ReadOnly Width As Single
        Friend ReadOnly Height As Single
        Friend ReadOnly Landscape As Boolean
        Friend ReadOnly HF As HeaderFooter
        Friend ReadOnly MarginLeft, MarginTop, MarginRight, MarginBottom As Single
        Friend ReadOnly BodyLeft, BodyTop, BodyWidth, BodyBottom As Single

        Friend Sub New(ByVal doc As C1PrintDocument, ByVal landscape As Boolean, ByVal hf As HeaderFooter)
            Dim paper As SizeF = doc.PaperPoints()
            Me.Landscape = landscape
            If landscape Then
                Width = paper.Height : Height = paper.Width
            Else
                Width = paper.Width : Height = paper.Height
            End If
            Me.HF = hf
            Dim ps As DocumentPageSettings = doc.PageLayout.PageSettings
            MarginLeft = Units.ToPoints(ps.LeftMargin, doc.DefaultUnit)
            MarginTop = Units.ToPoints(ps.TopMargin, doc.DefaultUnit)
            MarginRight = Units.ToPoints(ps.RightMargin, doc.DefaultUnit)
            MarginBottom = Units.ToPoints(ps.BottomMargin, doc.DefaultUnit)
            BodyLeft = MarginLeft
            BodyWidth = Math.Max(36.0F, Width - MarginLeft - MarginRight)
            BodyTop = MarginTop
            BodyBottom = Height - MarginBottom
            If hf IsNot Nothing Then
                If HasText(hf.Header) Then BodyTop += doc.Engine.LineHeight(hf.Style) + 6
                If HasText(hf.Footer) Then BodyBottom -= doc.Engine.LineHeight(hf.Style) + 6
            End If
            If BodyBottom < BodyTop + 36 Then BodyBottom = BodyTop + 36
        End Sub

        Private Shared Function HasText(ByVal s As String) As Boolean
            Return s IsNot Nothing AndAlso s.Replace("|", "").Trim() <> ""
        End Function

        Friend Sub MakeHeaderFooter(ByVal engine As TextEngine, ByVal pageNo As Integer, ByVal pageCount As Integer)
            HeaderItems.Clear()
            FooterItems.Clear()
            If HF Is Nothing Then Return
            If HasText(HF.Header) Then AddParts(engine, HF.Header, MarginTop, pageNo, pageCount, HeaderItems)
            If HasText(HF.Footer) Then AddParts(engine, HF.Footer, Height - MarginBottom - engine.LineHeight(HF.Style), pageNo, pageCount, FooterItems)
        End Sub

        Private Sub AddParts(ByVal engine As TextEngine, ByVal spec As String, ByVal top As Single, ByVal pageNo As Integer, ByVal pageCount As Integer, ByVal target As List(Of PageItem))
            Dim parts() As String = spec.Replace("~~~[PageNo~~~]", pageNo.ToString()).Replace("~~~[PageCount~~~]", pageCount.ToString()).Split("|"c)
            For i As Integer = 0 To Math.Min(parts.Length, 3) - 1
                If parts(i) = "" Then Continue For
                Dim runs As New List(Of TextPiece)
                runs.Add(New TextPiece(parts(i).Replace(vbCr, " ").Replace(vbLf, " "), HF.Style))
                Dim line As WrappedLine = engine.Wrap(runs, 100000, HF.Style, 100)(0)
                Dim x As Single
                Select Case i
                    Case 0 : x = BodyLeft
                    Case 1 : x = BodyLeft + (BodyWidth - line.Width) / 2
                    Case Else : x = BodyLeft + BodyWidth - line.Width
                End Select
                target.Add(New TextLineItem(line, x, top))
            Next
        End Sub

        Friend Iterator Function AllItems() As IEnumerable(Of PageItem)
            For Each i As PageItem In HeaderItems
                Yield i
            Next
            For Each i As PageItem In Items
                Yield i
            Next
            For Each i As PageItem In FooterItems
                Yield i
            Next
        End Function

        ''' <summary>All text drawn on the page in drawing order (header, body, footer), one line per drawn line, joined with vbLf.</summary>
        Public ReadOnly Property Text As String
            Get
                Dim lines As New List(Of String)
                For Each i As PageItem In AllItems()
                    Dim t As String = i.TextLine
                    If t IsNot Nothing Then lines.Add(t)
                Next
                Return String.Join(vbLf, lines)
            End Get
        End Property
    End Class

    ''' <summary>A PrintDocument whose pages are the generated pages of a C1PrintDocument.</summary>
    Friend Class PagePrintDocument
        Inherits PrintDocument

        Private ReadOnly m_Doc As C1PrintDocument
        Private ReadOnly m_ForPreview As Boolean
        Private m_Next As Integer

        Friend Sub New(ByVal doc As C1PrintDocument, ByVal forPreview As Boolean)
            m_Doc = doc
            m_ForPreview = forPreview
            DocumentName = "Document"
            OriginAtMargins = False
        End Sub

        ''' <summary>Copies paper, orientation and margins into the default page settings.</summary>
        Friend Sub ApplyDefaults()
            Try
                Apply(DefaultPageSettings, 0)
            Catch ex As Exception
                Debug.WriteLine("Page settings not applied: " & ex.Message)
            End Try
        End Sub

        Private Sub Apply(ByVal ps As PageSettings, ByVal pageIndex As Integer)
            Dim landscape As Boolean = m_Doc.PageLayout.PageSettings.Landscape
            If pageIndex < m_Doc.Pages.Count Then landscape = m_Doc.Pages(pageIndex).Landscape
            If C1PrintDocument.OnMono AndAlso m_ForPreview Then
                ' Mono's preview ignores Landscape: it gets a paper of the turned size instead.
                Dim pts As SizeF = m_Doc.PaperPoints()
                Dim w As Integer = CInt(pts.Width / 0.72F), h As Integer = CInt(pts.Height / 0.72F)
                ps.Landscape = False
                ps.PaperSize = New PaperSize(m_Doc.PageLayout.PageSettings.PaperKind.ToString(), If(landscape, h, w), If(landscape, w, h))
            Else
                ps.Landscape = landscape
                ps.PaperSize = FindPaperSize(ps)
            End If
            Dim s As DocumentPageSettings = m_Doc.PageLayout.PageSettings
            ps.Margins = New Margins(Hundredths(s.LeftMargin), Hundredths(s.RightMargin), Hundredths(s.TopMargin), Hundredths(s.BottomMargin))
        End Sub

        Private Function Hundredths(ByVal unitString As String) As Integer
            Return CInt(Units.ToPoints(unitString, m_Doc.DefaultUnit) / 0.72F)
        End Function

        Private Function FindPaperSize(ByVal ps As PageSettings) As PaperSize
            Dim kind As PaperKind = m_Doc.PageLayout.PageSettings.PaperKind
            If Not m_ForPreview Then
                Try
                    For Each size As PaperSize In PrinterSettings.PaperSizes
                        If size.Kind = kind Then Return size
                    Next
                Catch
                End Try
            End If
            Dim pts As SizeF = m_Doc.PaperPoints()
            Return New PaperSize(kind.ToString(), CInt(pts.Width / 0.72F), CInt(pts.Height / 0.72F))
        End Function

        Protected Overrides Sub OnBeginPrint(ByVal e As PrintEventArgs)
            m_Next = 0
            MyBase.OnBeginPrint(e)
        End Sub

        Protected Overrides Sub OnQueryPageSettings(ByVal e As QueryPageSettingsEventArgs)
            Try
                Apply(e.PageSettings, m_Next)
            Catch ex As Exception
                Debug.WriteLine("Page settings not applied: " & ex.Message)
            End Try
            MyBase.OnQueryPageSettings(e)
        End Sub

        Protected Overrides Sub OnPrintPage(ByVal e As PrintPageEventArgs)
            MyBase.OnPrintPage(e)
            If m_Doc.Pages.Count = 0 Then
                e.HasMorePages = False
                Return
            End If
            Dim dx As Single = 0, dy As Single = 0
            If Not m_ForPreview Then
                ' The printer's origin is the corner of its printable area.
                dx = -e.PageSettings.HardMarginX * 0.72F
                dy = -e.PageSettings.HardMarginY * 0.72F
            End If
            Dim ppi As Single = 0
            If C1PrintDocument.OnMono Then ppi = If(m_ForPreview, 100.0F, -1.0F)
            m_Doc.DrawPage(e.Graphics, m_Next, dx, dy, ppi)
            m_Next += 1
            e.HasMorePages = m_Next < m_Doc.Pages.Count
        End Sub

    End Class

End Namespace
