' A plain stand-in for the print/preview library's HTML and RTF export, written for this project;
' it is not that library's code. Both walk the document's render objects (not the pages): one
' paragraph per paragraph, every run with its font name, size, colour, bold, italic, underline.
Imports System.Globalization
Imports System.Text

Namespace C1.C1Preview

    Friend Module Exporter

        Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

        Private Function Pt(ByVal v As Single) As String
            Return Math.Round(v, 2).ToString(Inv) & "pt"
        End Function

        Private Function Hex6(ByVal c As Color) As String
            Return "#" & c.R.ToString("x2") & c.G.ToString("x2") & c.B.ToString("x2")
        End Function

        ''' <summary>Targets that a TOC or an index links to, each with an id.</summary>
        Private Sub CollectTargets(ByVal ro As RenderObject, ByVal ids As Dictionary(Of RenderObject, String))
            If TypeOf ro Is RenderToc Then
                For Each it As TocItem In DirectCast(ro, RenderToc).Items
                    If it.Target IsNot Nothing AndAlso Not ids.ContainsKey(it.Target) Then ids(it.Target) = "t" & ids.Count
                Next
            ElseIf TypeOf ro Is RenderIndex Then
                For Each e As IndexEntry In DirectCast(ro, RenderIndex).Entries.List
                    For Each o As IndexEntryOccurrence In e.Occurrences.List
                        If o.Target IsNot Nothing AndAlso o.Target.Target IsNot Nothing AndAlso Not ids.ContainsKey(o.Target.Target) Then ids(o.Target.Target) = "t" & ids.Count
                    Next
                Next
            End If
            If ro.HasChildren Then
                For Each c As RenderObject In ro.Children
                    CollectTargets(c, ids)
                Next
            End If
        End Sub

        ' ---------------------------------------------------------------- HTML

        Friend Function ToHtml(ByVal doc As C1PrintDocument) As String
            Dim ids As New Dictionary(Of RenderObject, String)
            CollectTargets(doc.Body, ids)
            Dim sb As New StringBuilder()
            Dim ps As DocumentPageSettings = doc.PageLayout.PageSettings
            sb.AppendLine("<!DOCTYPE html>")
            sb.AppendLine("<html><head><meta charset=""utf-8""><title>Document</title>")
            sb.AppendLine("<style>body{margin:" & Pt(Units.ToPoints(ps.TopMargin, doc.DefaultUnit)) & " " & Pt(Units.ToPoints(ps.RightMargin, doc.DefaultUnit)) & " " &
                          Pt(Units.ToPoints(ps.BottomMargin, doc.DefaultUnit)) & " " & Pt(Units.ToPoints(ps.LeftMargin, doc.DefaultUnit)) &
                          ";background:#ffffff} div{tab-size:4;-moz-tab-size:4} table{border-collapse:collapse} td{border:0.5pt solid gray;padding:2pt;vertical-align:top} a{color:inherit;text-decoration:none}</style>")
            sb.AppendLine("</head><body>")
            HtmlObject(doc, doc.Body, sb, ids)
            sb.AppendLine("</body></html>")
            Return sb.ToString()
        End Function

        Private Function Esc(ByVal s As String) As String
            If s Is Nothing Then Return ""
            Return s.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace(vbCrLf, vbLf).Replace(vbCr, vbLf)
        End Function

        Private Function Css(ByVal s As Style) As String
            Dim b As New StringBuilder()
            b.Append("font-family:'").Append(s.FontName.Replace("'", "")).Append("';")
            b.Append("font-size:").Append(Pt(s.FontSize)).Append(";")
            b.Append("color:").Append(Hex6(s.TextColor)).Append(";")
            b.Append("font-weight:").Append(If(s.FontBold, "bold", "normal")).Append(";")
            b.Append("font-style:").Append(If(s.FontItalic, "italic", "normal")).Append(";")
            b.Append("text-decoration:").Append(If(s.FontUnderline, "underline", "none")).Append(";")
            If s.BackColor.A > 0 Then b.Append("background-color:").Append(Hex6(s.BackColor)).Append(";")
            Return b.ToString()
        End Function

        Private Function Span(ByVal text As String, ByVal s As Style) As String
            Return "<span style=""" & Css(s) & """>" & Esc(text) & "</span>"
        End Function

        Private Function LineHeightCss(ByVal s As Style) As String
            If Math.Abs(s.LineSpacing - 100) < 0.01 Then Return ""
            Return "line-height:" & Math.Round(s.LineSpacing * 1.15 / 100, 3).ToString(Inv) & ";"
        End Function

        Private Function BoxCss(ByVal doc As C1PrintDocument, ByVal ro As RenderObject, ByVal pageBreak As Boolean) As String
            Dim b As New StringBuilder()
            If pageBreak Then b.Append("page-break-before:always;")
            Dim p As StylePadding = ro.Style.Padding
            Dim t As Single = Units.ToPoints(p.Top, doc.DefaultUnit), l As Single = Units.ToPoints(p.Left, doc.DefaultUnit)
            Dim r As Single = Units.ToPoints(p.Right, doc.DefaultUnit), bt As Single = Units.ToPoints(p.Bottom, doc.DefaultUnit)
            If t <> 0 OrElse l <> 0 OrElse r <> 0 OrElse bt <> 0 Then b.Append("padding:" & Pt(t) & " " & Pt(r) & " " & Pt(bt) & " " & Pt(l) & ";")
            Return b.ToString()
        End Function

        Private Sub HtmlObject(ByVal doc As C1PrintDocument, ByVal ro As RenderObject, ByVal sb As StringBuilder, ByVal ids As Dictionary(Of RenderObject, String))
            Dim id As String = Nothing
            If ids.TryGetValue(ro, id) Then sb.Append("<a id=""" & id & """></a>")
            Dim canvas = TryCast(ro, S1PrintPreviewControl.S1RenderCanvas)
            Dim box As String = BoxCss(doc, ro, canvas IsNot Nothing AndAlso canvas.NewPage)
            Dim st As Style = ro.Style

            If TypeOf ro Is RenderParagraph Then
                sb.Append("<div style=""white-space:pre;" & box & LineHeightCss(st) & """>")
                Dim any As Boolean = False
                For Each r As TextPiece In DirectCast(ro, RenderParagraph).Content.Runs
                    If String.IsNullOrEmpty(r.Text) Then Continue For
                    sb.Append(Span(r.Text, If(r.Style, st)))
                    any = True
                Next
                If Not any Then sb.Append("<br>")
                sb.AppendLine("</div>")
            ElseIf TypeOf ro Is RenderText Then
                Dim t As String = DirectCast(ro, RenderText).Text
                sb.Append("<div style=""white-space:pre;" & box & LineHeightCss(st) & """>")
                sb.Append(If(String.IsNullOrEmpty(t), "<br>", Span(t, st)))
                sb.AppendLine("</div>")
            ElseIf TypeOf ro Is RenderLine Then
                Dim l As RenderLine = DirectCast(ro, RenderLine)
                sb.AppendLine("<hr style=""border:none;border-top:" & Pt(l.Thickness) & " solid " & Hex6(l.LineColor) & ";margin:0;" & box & """>")
            ElseIf TypeOf ro Is RenderImage Then
                Dim img As RenderImage = DirectCast(ro, RenderImage)
                If img.Image IsNot Nothing Then
                    Dim size As SizeF = img.SizeInPoints()
                    Using ms As New IO.MemoryStream()
                        img.Image.Save(ms, Imaging.ImageFormat.Png)
                        sb.AppendLine("<div style=""" & box & """><img style=""width:" & Pt(size.Width) & ";max-width:100%"" alt="""" src=""data:image/png;base64," & Convert.ToBase64String(ms.ToArray()) & """></div>")
                    End Using
                End If
            ElseIf TypeOf ro Is RenderTable Then
                HtmlTable(doc, DirectCast(ro, RenderTable), box, sb)
            ElseIf TypeOf ro Is RenderToc Then
                Dim toc As RenderToc = DirectCast(ro, RenderToc)
                Dim spacing As Single = Units.ToPoints(toc.LevelSpacing, doc.DefaultUnit)
                sb.AppendLine("<div style=""" & box & """>")
                For Each it As TocItem In toc.Items
                    Dim href As String = Nothing
                    If it.Target IsNot Nothing Then ids.TryGetValue(it.Target, href)
                    Dim pg As Integer = doc.PageNumberOf(it.Target)
                    sb.Append("<div style=""display:flex;white-space:pre;margin-left:" & Pt(Math.Max(0, it.Level) * spacing) & ";" & LineHeightCss(st) & """>")
                    sb.Append(If(href Is Nothing, Span(it.Text, st), "<a href=""#" & href & """>" & Span(it.Text, st) & "</a>"))
                    sb.Append("<span style=""flex:1;border-bottom:1px dotted " & Hex6(st.TextColor) & ";margin:0 4pt 0.3em 4pt""></span>")
                    sb.Append(Span(If(pg > 0, pg.ToString(), ""), st))
                    sb.AppendLine("</div>")
                Next
                sb.AppendLine("</div>")
            ElseIf TypeOf ro Is RenderIndex Then
                HtmlIndex(doc, DirectCast(ro, RenderIndex), box, sb, ids)
            ElseIf TypeOf ro Is RenderEmpty Then
                ' Only its anchor.
            Else
                ' A container.
                sb.AppendLine("<div style=""" & box & """>")
                If ro.HasChildren Then
                    For Each c As RenderObject In ro.Children
                        HtmlObject(doc, c, sb, ids)
                    Next
                End If
                sb.AppendLine("</div>")
                Return
            End If
            If ro.HasChildren Then
                For Each c As RenderObject In ro.Children
                    HtmlObject(doc, c, sb, ids)
                Next
            End If
        End Sub

        Private Sub HtmlTable(ByVal doc As C1PrintDocument, ByVal t As RenderTable, ByVal box As String, ByVal sb As StringBuilder)
            sb.AppendLine("<table style=""width:100%;" & box & """>")
            sb.Append("<colgroup>")
            For c As Integer = 0 To t.ColCount - 1
                Dim w As String = t.Cols.WidthOf(c)
                If String.IsNullOrEmpty(w) OrElse w.Trim() = "" Then
                    sb.Append("<col>")
                Else
                    sb.Append("<col style=""width:" & Pt(Units.ToPoints(w, doc.DefaultUnit)) & """>")
                End If
            Next
            sb.AppendLine("</colgroup>")
            For r As Integer = 0 To t.RowCount - 1
                sb.Append("<tr>")
                For c As Integer = 0 To t.ColCount - 1
                    Dim cell As TableCell = t.Cells.Peek(r, c)
                    Dim st As Style = If(cell Is Nothing, t.Style, cell.Style)
                    Dim bg As String = If(st.BackColor.A > 0, "background-color:" & Hex6(st.BackColor) & ";", "")
                    sb.Append("<td style=""white-space:pre-wrap;" & bg & """>")
                    If cell IsNot Nothing AndAlso Not String.IsNullOrEmpty(cell.Text) Then sb.Append(Span(cell.Text, st))
                    sb.Append("</td>")
                Next
                sb.AppendLine("</tr>")
            Next
            sb.AppendLine("</table>")
        End Sub

        Private Sub HtmlIndex(ByVal doc As C1PrintDocument, ByVal ix As RenderIndex, ByVal box As String, ByVal sb As StringBuilder, ByVal ids As Dictionary(Of RenderObject, String))
            sb.AppendLine("<div style=""" & box & """>")
            Dim es As Style = ix.EntryStyles(0)
            Dim hs As Style = ix.HeadingStyle
            Dim lastLetter As String = Nothing
            For Each e As IndexEntry In ix.Entries.List
                Dim letter As String = RenderIndex.LetterOf(e.Text)
                If letter <> lastLetter Then
                    lastLetter = letter
                    sb.AppendLine("<div style=""white-space:pre;padding-top:" & Pt(Units.ToPoints(hs.Padding.Top, doc.DefaultUnit)) & """>" & Span(letter, hs) & "</div>")
                End If
                ' Each page number links to the first occurrence on that page.
                Dim links As New SortedDictionary(Of Integer, RenderObject)
                For Each o As IndexEntryOccurrence In e.Occurrences.List
                    If o.Target Is Nothing OrElse o.Target.Target Is Nothing Then Continue For
                    Dim pg As Integer = doc.PageNumberOf(o.Target.Target)
                    If pg > 0 AndAlso Not links.ContainsKey(pg) Then links(pg) = o.Target.Target
                Next
                Dim nums As New List(Of String)
                For Each kv As KeyValuePair(Of Integer, RenderObject) In links
                    Dim href As String = Nothing
                    ids.TryGetValue(kv.Value, href)
                    nums.Add(If(href Is Nothing, Esc(kv.Key.ToString()), "<a href=""#" & href & """>" & kv.Key & "</a>"))
                Next
                Dim numbers As String = "<span style=""" & Css(es) & """>" & String.Join(", ", nums) & "</span>"
                If ix.PageNumbersAtRight Then
                    Dim fill As String = If(Char.IsWhiteSpace(ix.FillChar) OrElse ix.FillChar = ChrW(0), "", "border-bottom:1px dotted " & Hex6(es.TextColor) & ";")
                    sb.AppendLine("<div style=""display:flex;white-space:pre"">" & Span(e.Text, es) & "<span style=""flex:1;" & fill & "margin:0 4pt 0.3em 4pt""></span>" & numbers & "</div>")
                Else
                    sb.AppendLine("<div style=""white-space:pre"">" & Span(e.Text & If(nums.Count > 0, ", ", ""), es) & numbers & "</div>")
                End If
            Next
            sb.AppendLine("</div>")
        End Sub

        ' ---------------------------------------------------------------- RTF

        Private Class RtfWriter
            Friend ReadOnly Doc As C1PrintDocument
            Friend ReadOnly Fonts As New List(Of String)
            Friend ReadOnly Colors As New List(Of Color)
            Friend ReadOnly Body As New StringBuilder()
            Friend BodyWidthTw As Integer

            Friend Sub New(ByVal doc As C1PrintDocument)
                Me.Doc = doc
            End Sub

            Friend Function FontIndex(ByVal name As String) As Integer
                Dim i As Integer = Fonts.IndexOf(name)
                If i < 0 Then
                    Fonts.Add(name)
                    i = Fonts.Count - 1
                End If
                Return i
            End Function

            ''' <summary>1-based index into the colour table (0 is "auto").</summary>
            Friend Function ColorIndex(ByVal c As Color) As Integer
                Dim rgb As Color = Color.FromArgb(c.R, c.G, c.B)
                For i As Integer = 0 To Colors.Count - 1
                    If Colors(i).ToArgb() = rgb.ToArgb() Then Return i + 1
                Next
                Colors.Add(rgb)
                Return Colors.Count
            End Function

            Friend Function Tw(ByVal unitString As String) As Integer
                Return CInt(Units.ToPoints(unitString, Doc.DefaultUnit) * 20)
            End Function
        End Class

        Private Function RtfEsc(ByVal s As String) As String
            If s Is Nothing Then Return ""
            Dim b As New StringBuilder()
            For Each ch As Char In s.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf)
                Select Case ch
                    Case "\"c : b.Append("\\")
                    Case "{"c : b.Append("\{")
                    Case "}"c : b.Append("\}")
                    Case ControlChars.Tab : b.Append("\tab ")
                    Case ControlChars.Lf : b.Append("\line ")
                    Case Else
                        If AscW(ch) > 126 OrElse AscW(ch) < 32 Then
                            Dim code As Integer = AscW(ch)
                            If code > 32767 Then code -= 65536
                            b.Append("\u").Append(code.ToString(Inv)).Append("?")
                        Else
                            b.Append(ch)
                        End If
                End Select
            Next
            Return b.ToString()
        End Function

        Private Function RtfRun(ByVal w As RtfWriter, ByVal text As String, ByVal s As Style) As String
            Dim b As New StringBuilder("{")
            b.Append("\f").Append(w.FontIndex(s.FontName))
            b.Append("\fs").Append(CInt(Math.Round(s.FontSize * 2)))
            b.Append("\cf").Append(w.ColorIndex(s.TextColor))
            If s.FontBold Then b.Append("\b")
            If s.FontItalic Then b.Append("\i")
            If s.FontUnderline Then b.Append("\ul")
            If s.BackColor.A > 0 Then b.Append("\chcbpat").Append(w.ColorIndex(s.BackColor)).Append("\highlight").Append(w.ColorIndex(s.BackColor))
            b.Append(" ").Append(RtfEsc(text)).Append("}")
            Return b.ToString()
        End Function

        Private Function RtfPara(ByVal s As Style) As String
            Dim b As New StringBuilder("\pard\plain")
            If Math.Abs(s.LineSpacing - 100) > 0.01 Then b.Append("\sl").Append(CInt(240 * s.LineSpacing / 100)).Append("\slmult1")
            Return b.ToString()
        End Function

        Friend Function ToRtf(ByVal doc As C1PrintDocument) As String
            Dim w As New RtfWriter(doc)
            w.FontIndex(doc.Style.FontName)
            Dim ps As DocumentPageSettings = doc.PageLayout.PageSettings
            Dim paper As SizeF = doc.PaperPoints()
            Dim pw As Integer = CInt(paper.Width * 20), ph As Integer = CInt(paper.Height * 20)
            If ps.Landscape Then
                Dim t As Integer = pw : pw = ph : ph = t
            End If
            w.BodyWidthTw = Math.Max(720, pw - w.Tw(ps.LeftMargin) - w.Tw(ps.RightMargin))
            RtfObject(w, doc.Body, 0)

            Dim sb As New StringBuilder()
            sb.Append("{\rtf1\ansi\ansicpg1252\deff0\uc1").AppendLine()
            sb.Append("{\fonttbl")
            For i As Integer = 0 To w.Fonts.Count - 1
                sb.Append("{\f").Append(i).Append("\fnil ").Append(RtfEsc(w.Fonts(i))).Append(";}")
            Next
            sb.AppendLine("}")
            sb.Append("{\colortbl;")
            For Each c As Color In w.Colors
                sb.Append("\red").Append(c.R).Append("\green").Append(c.G).Append("\blue").Append(c.B).Append(";")
            Next
            sb.AppendLine("}")
            sb.Append("\paperw").Append(pw).Append("\paperh").Append(ph)
            sb.Append("\margl").Append(w.Tw(ps.LeftMargin)).Append("\margr").Append(w.Tw(ps.RightMargin))
            sb.Append("\margt").Append(w.Tw(ps.TopMargin)).Append("\margb").Append(w.Tw(ps.BottomMargin))
            If ps.Landscape Then sb.Append("\landscape")
            sb.AppendLine()
            sb.Append(w.Body.ToString())
            sb.AppendLine("}")
            Return sb.ToString()
        End Function

        Private Sub RtfObject(ByVal w As RtfWriter, ByVal ro As RenderObject, ByVal indentTw As Integer)
            Dim b As StringBuilder = w.Body
            Dim st As Style = ro.Style
            Dim canvas = TryCast(ro, S1PrintPreviewControl.S1RenderCanvas)
            ' The first object of the document needs no break.
            If canvas IsNot Nothing AndAlso canvas.NewPage AndAlso b.Length > 0 Then b.AppendLine("\page")
            Dim pad As StylePadding = st.Padding
            indentTw += w.Tw(pad.Left)
            Dim padTop As Integer = w.Tw(pad.Top), padBottom As Integer = w.Tw(pad.Bottom)
            Dim li As String = If(indentTw > 0, "\li" & indentTw, "")
            Dim spacing As String = If(padTop > 0, "\sb" & padTop, "") & If(padBottom > 0, "\sa" & padBottom, "")

            If TypeOf ro Is RenderParagraph Then
                b.Append(RtfPara(st)).Append(li).Append(spacing).Append(" ")
                For Each r As TextPiece In DirectCast(ro, RenderParagraph).Content.Runs
                    If String.IsNullOrEmpty(r.Text) Then Continue For
                    b.Append(RtfRun(w, r.Text, If(r.Style, st)))
                Next
                b.AppendLine("\par")
            ElseIf TypeOf ro Is RenderText Then
                b.Append(RtfPara(st)).Append(li).Append(spacing).Append(" ")
                b.Append(RtfRun(w, DirectCast(ro, RenderText).Text, st))
                b.AppendLine("\par")
            ElseIf TypeOf ro Is RenderLine Then
                Dim l As RenderLine = DirectCast(ro, RenderLine)
                b.Append("\pard\plain").Append(li).Append("\brdrb\brdrs\brdrw").Append(Math.Min(75, Math.Max(1, CInt(l.Thickness * 20))))
                b.Append("\brdrcf").Append(w.ColorIndex(l.LineColor)).AppendLine("{\fs4\~}\par")
            ElseIf TypeOf ro Is RenderImage Then
                Dim img As RenderImage = DirectCast(ro, RenderImage)
                If img.Image IsNot Nothing Then
                    Dim size As SizeF = img.SizeInPoints()
                    Dim scale As Single = 1
                    If size.Width * 20 > w.BodyWidthTw - indentTw Then scale = (w.BodyWidthTw - indentTw) / (size.Width * 20)
                    Using ms As New IO.MemoryStream()
                        img.Image.Save(ms, Imaging.ImageFormat.Png)
                        b.Append("\pard\plain").Append(li).Append("{\pict\pngblip\picw").Append(img.Image.Width).Append("\pich").Append(img.Image.Height)
                        b.Append("\picwgoal").Append(CInt(size.Width * 20 * scale)).Append("\pichgoal").Append(CInt(size.Height * 20 * scale)).AppendLine()
                        Dim bytes() As Byte = ms.ToArray()
                        For i As Integer = 0 To bytes.Length - 1
                            b.Append(bytes(i).ToString("x2"))
                            If i Mod 64 = 63 Then b.AppendLine()
                        Next
                        b.AppendLine("}\par")
                    End Using
                End If
            ElseIf TypeOf ro Is RenderTable Then
                Dim t As RenderTable = DirectCast(ro, RenderTable)
                Dim widths() As Single = t.ColumnWidths((w.BodyWidthTw - indentTw) / 20.0F, w.Doc.DefaultUnit)
                For r As Integer = 0 To t.RowCount - 1
                    b.Append("\trowd\trgaph40\trleft").Append(indentTw)
                    Dim x As Integer = indentTw
                    For c As Integer = 0 To t.ColCount - 1
                        Dim cell As TableCell = t.Cells.Peek(r, c)
                        Dim cst As Style = If(cell Is Nothing, t.Style, cell.Style)
                        If cst.BackColor.A > 0 Then b.Append("\clcbpat").Append(w.ColorIndex(cst.BackColor))
                        b.Append("\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10")
                        x += CInt(widths(c) * 20)
                        b.Append("\cellx").Append(x)
                    Next
                    b.AppendLine()
                    For c As Integer = 0 To t.ColCount - 1
                        Dim cell As TableCell = t.Cells.Peek(r, c)
                        Dim cst As Style = If(cell Is Nothing, t.Style, cell.Style)
                        b.Append("\pard\plain\intbl ")
                        If cell IsNot Nothing AndAlso Not String.IsNullOrEmpty(cell.Text) Then b.Append(RtfRun(w, cell.Text, cst))
                        b.AppendLine("\cell")
                    Next
                    b.AppendLine("\row")
                Next
                b.AppendLine("\pard\plain\par")
            ElseIf TypeOf ro Is RenderToc Then
                Dim toc As RenderToc = DirectCast(ro, RenderToc)
                Dim spacingTw As Integer = w.Tw(toc.LevelSpacing)
                For Each it As TocItem In toc.Items
                    Dim pg As Integer = w.Doc.PageNumberOf(it.Target)
                    b.Append(RtfPara(st)).Append("\li").Append(indentTw + Math.Max(0, it.Level) * spacingTw)
                    b.Append("\tqr\tldot\tx").Append(w.BodyWidthTw).Append(" ")
                    b.Append(RtfRun(w, it.Text, st)).Append(RtfRun(w, vbTab & If(pg > 0, pg.ToString(), ""), st)).AppendLine("\par")
                Next
            ElseIf TypeOf ro Is RenderIndex Then
                Dim ix As RenderIndex = DirectCast(ro, RenderIndex)
                Dim es As Style = ix.EntryStyles(0)
                Dim hs As Style = ix.HeadingStyle
                Dim lastLetter As String = Nothing
                For Each e As IndexEntry In ix.Entries.List
                    Dim letter As String = RenderIndex.LetterOf(e.Text)
                    If letter <> lastLetter Then
                        lastLetter = letter
                        b.Append(RtfPara(hs)).Append(li).Append("\sb").Append(w.Tw(hs.Padding.Top)).Append("\keepn ").Append(RtfRun(w, letter, hs)).AppendLine("\par")
                    End If
                    Dim nums As String = ix.NumbersOf(e, AddressOf w.Doc.PageNumberOf)
                    b.Append(RtfPara(es)).Append(li)
                    If ix.PageNumbersAtRight Then
                        If ix.FillChar = "."c Then b.Append("\tldot")
                        b.Append("\tqr\tx").Append(w.BodyWidthTw).Append(" ")
                        b.Append(RtfRun(w, e.Text & vbTab & nums, es))
                    Else
                        b.Append(" ").Append(RtfRun(w, If(nums = "", e.Text, e.Text & ", " & nums), es))
                    End If
                    b.AppendLine("\par")
                Next
            ElseIf TypeOf ro Is RenderEmpty Then
                ' Nothing to write.
            Else
                If ro.HasChildren Then
                    For Each c As RenderObject In ro.Children
                        RtfObject(w, c, indentTw)
                    Next
                End If
                Return
            End If
            If ro.HasChildren Then
                For Each c As RenderObject In ro.Children
                    RtfObject(w, c, indentTw)
                Next
            End If
        End Sub

    End Module

End Namespace
