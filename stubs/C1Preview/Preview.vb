' A plain stand-in for the print/preview library's preview types (C1.Win.C1Preview and the
' S1PrintPreviewControl wrapper), written for this project; it is not that library's code.
Imports System.Drawing.Printing
Imports C1.C1Preview

Namespace C1.Win.C1Preview

    Public Enum ZoomModeEnum
        Custom = 0
        ActualSize = 1
        PageWidth = 2
        WholePage = 3
    End Enum

End Namespace

Namespace S1PrintPreviewControl

    ''' <summary>
    ''' A container of render objects with its own page header/footer, columns, orientation and an
    ''' optional page break before it.
    ''' </summary>
    Public Class S1RenderCanvas
        Inherits RenderObject

        Private m_HF As HeaderFooter
        Private m_Columns As Integer = 1
        Private m_Landscape As Boolean
        Friend NewPage As Boolean

        ''' <summary>
        ''' header and footer are "left|centre|right"; ~~~[PageNo~~~] and ~~~[PageCount~~~] become
        ''' the page number and page count. They apply to the pages this canvas's content lands on.
        ''' columns 0 or 1 = one column; landscape turns this canvas's pages; newPage starts it on a
        ''' new page.
        ''' </summary>
        Public Sub SetPageHeaderFooter(ByVal header As String, ByVal footer As String, ByVal style As Style, ByVal columns As Integer, ByVal landscape As Boolean, ByVal newPage As Boolean)
            m_HF = New HeaderFooter()
            m_HF.Header = If(header, "")
            m_HF.Footer = If(footer, "")
            m_HF.Style = If(style, Me.Style)
            m_Columns = Math.Max(1, columns)
            m_Landscape = landscape
            Me.NewPage = newPage
        End Sub

        Friend Overrides Sub LayoutContent(ByVal ctx As LayoutContext, ByVal indentLeft As Single, ByVal indentRight As Single)
            Dim savedHF As HeaderFooter = ctx.HF
            Dim savedLandscape As Boolean = ctx.Landscape
            Dim savedColumns As Integer = ctx.ColCount
            If m_HF IsNot Nothing Then ctx.HF = m_HF
            Dim landscape As Boolean = m_Landscape OrElse ctx.Doc.PageLayout.PageSettings.Landscape
            If NewPage OrElse (ctx.Page IsNot Nothing AndAlso ctx.Page.Landscape <> landscape) Then ctx.BreakPage()
            ctx.Landscape = landscape
            ' An empty current page is made again with this canvas's header/footer and orientation.
            ctx.DropUnusedPage()
            If m_Columns > 1 Then ctx.BeginColumns(m_Columns)
            LayoutOwn(ctx, indentLeft, indentRight)
            LayoutChildren(ctx, indentLeft, indentRight)
            If m_Columns > 1 Then ctx.EndColumns(savedColumns)
            ctx.HF = savedHF
            ctx.Landscape = savedLandscape
        End Sub
    End Class

    ''' <summary>A print document that also lists the installed printers and paper sizes.</summary>
    Public Class S1PrintDocument
        Inherits C1PrintDocument

        ''' <summary>Installed printer names, 1-based.</summary>
        Public ReadOnly Property Printers As Collection
            Get
                Dim c As New Collection()
                Try
                    For Each name As String In PrinterSettings.InstalledPrinters
                        c.Add(name)
                    Next
                Catch ex As Exception
                    Debug.WriteLine("No printers: " & ex.Message)
                End Try
                Return c
            End Get
        End Property

        ''' <summary>The default printer's paper sizes (common sizes when it reports none).</summary>
        Public ReadOnly Property PaperSizes As PrinterSettings.PaperSizeCollection
            Get
                Try
                    Dim ps As New PrinterSettings()
                    If ps.PaperSizes.Count > 0 Then Return ps.PaperSizes
                Catch ex As Exception
                    Debug.WriteLine("No paper sizes: " & ex.Message)
                End Try
                Return New PrinterSettings.PaperSizeCollection(New PaperSize() {
                    MakeSize("Letter", PaperKind.Letter, 850, 1100),
                    MakeSize("Legal", PaperKind.Legal, 850, 1400),
                    MakeSize("Executive", PaperKind.Executive, 725, 1050),
                    MakeSize("A4", PaperKind.A4, 827, 1169),
                    MakeSize("A3", PaperKind.A3, 1169, 1654),
                    MakeSize("A5", PaperKind.A5, 583, 827)})
            End Get
        End Property

        Private Shared Function MakeSize(ByVal name As String, ByVal kind As PaperKind, ByVal w As Integer, ByVal h As Integer) As PaperSize
            Dim s As New PaperSize(name, w, h)
            Try
                s.RawKind = CInt(kind)
            Catch
            End Try
            Return s
        End Function

        Public Property PaperKind As PaperKind
            Get
                Return PageLayout.PageSettings.PaperKind
            End Get
            Set(ByVal value As PaperKind)
                PageLayout.PageSettings.PaperKind = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Shows a document's generated pages in a Windows Forms PrintPreviewControl, with a small
    ''' tool strip (page back/forward, zoom, Print).
    ''' </summary>
    Public Class S1PrintPreviewControl
        Inherits UserControl

        Private ReadOnly m_Preview As New FocusKeepingPreview()
        Private ReadOnly m_Tools As New ToolStrip()
        Private ReadOnly m_PageLabel As New ToolStripLabel()
        Private m_Document As S1PrintDocument = New S1PrintDocument()
        Private m_ZoomMode As Global.C1.Win.C1Preview.ZoomModeEnum = Global.C1.Win.C1Preview.ZoomModeEnum.WholePage

        Public Sub New()
            m_Preview.Dock = DockStyle.Fill
            m_Preview.AutoZoom = True
            m_Preview.UseAntiAlias = True
            m_Tools.Dock = DockStyle.Top
            m_Tools.GripStyle = ToolStripGripStyle.Hidden
            m_Tools.Items.Add(New ToolStripButton("<", Nothing, Sub() GoToPage(m_Preview.StartPage - 1)) With {.ToolTipText = "Previous page"})
            m_Tools.Items.Add(m_PageLabel)
            m_Tools.Items.Add(New ToolStripButton(">", Nothing, Sub() GoToPage(m_Preview.StartPage + 1)) With {.ToolTipText = "Next page"})
            m_Tools.Items.Add(New ToolStripSeparator())
            m_Tools.Items.Add(New ToolStripButton("Whole page", Nothing, Sub() ZoomMode = Global.C1.Win.C1Preview.ZoomModeEnum.WholePage))
            m_Tools.Items.Add(New ToolStripButton("Page width", Nothing, Sub() ZoomMode = Global.C1.Win.C1Preview.ZoomModeEnum.PageWidth))
            m_Tools.Items.Add(New ToolStripButton("100%", Nothing, Sub() ZoomMode = Global.C1.Win.C1Preview.ZoomModeEnum.ActualSize))
            m_Tools.Items.Add(New ToolStripButton("-", Nothing, Sub() ZoomBy(1 / 1.25)) With {.ToolTipText = "Zoom out"})
            m_Tools.Items.Add(New ToolStripButton("+", Nothing, Sub() ZoomBy(1.25)) With {.ToolTipText = "Zoom in"})
            m_Tools.Items.Add(New ToolStripSeparator())
            m_Tools.Items.Add(New ToolStripButton("Print", Nothing, Sub() PrintDocument()))
            Controls.Add(m_Preview)
            Controls.Add(m_Tools)
            UpdatePageLabel()
        End Sub

        ''' <summary>Not used by this stand-in; kept for callers.</summary>
        Public Property ExportFileName As String

        ''' <summary>Not used by this stand-in (there is no outline panel); kept for callers.</summary>
        Public Property NavigationPanel As Boolean

        Private m_ShowToolBars As Boolean = True

        Public Property ShowToolBars As Boolean
            Get
                Return m_ShowToolBars
            End Get
            Set(ByVal value As Boolean)
                m_ShowToolBars = value
                m_Tools.Visible = value
            End Set
        End Property

        Public Property ZoomMode As Global.C1.Win.C1Preview.ZoomModeEnum
            Get
                Return m_ZoomMode
            End Get
            Set(ByVal value As Global.C1.Win.C1Preview.ZoomModeEnum)
                m_ZoomMode = value
                ApplyZoom()
            End Set
        End Property

        ''' <summary>The document shown; never Nothing. Setting it shows it (generated first if it never was).</summary>
        Public Property Document As S1PrintDocument
            Get
                Return m_Document
            End Get
            Set(ByVal value As S1PrintDocument)
                m_Document = If(value, New S1PrintDocument())
                ShowDocument()
            End Set
        End Property

        Private Sub ShowDocument()
            If Not m_Document.Generated Then m_Document.Generate()
            Dim pd As New PagePrintDocument(m_Document, True)
            pd.ApplyDefaults()
            Dim old As PrintDocument = m_Preview.Document
            m_Preview.StartPage = 0
            m_Preview.Document = pd
            m_Preview.InvalidatePreview()
            If old IsNot Nothing Then old.Dispose()
            ApplyZoom()
            UpdatePageLabel()
        End Sub

        Private Sub GoToPage(ByVal index As Integer)
            Dim n As Integer = m_Document.Pages.Count
            If n = 0 Then Return
            m_Preview.StartPage = Math.Max(0, Math.Min(n - 1, index))
            UpdatePageLabel()
        End Sub

        Private Sub UpdatePageLabel()
            Dim n As Integer = m_Document.Pages.Count
            m_PageLabel.Text = If(n = 0, "No pages", "Page " & (m_Preview.StartPage + 1) & " of " & n)
        End Sub

        Private Sub ZoomBy(ByVal factor As Double)
            ' Mono's control reads Zoom 0 while it fits the pages itself: to its width, or to half its
            ' height (it leaves room for two rows), inside 8-pixel margins. Zoom steps from that size.
            Dim z As Double = m_Preview.Zoom
            If m_Preview.AutoZoom Then
                Dim page As SizeF = PageSizeInPixels()
                z = Math.Min((m_Preview.ClientSize.Width - 16) / page.Width, (m_Preview.ClientSize.Height - 24) / 2 / page.Height)
            End If
            z *= factor
            m_ZoomMode = Global.C1.Win.C1Preview.ZoomModeEnum.Custom
            m_Preview.AutoZoom = False
            m_Preview.Zoom = Math.Max(0.05, Math.Min(10, z))
        End Sub

        Private Sub ApplyZoom()
            Select Case m_ZoomMode
                Case Global.C1.Win.C1Preview.ZoomModeEnum.WholePage
                    m_Preview.AutoZoom = True
                Case Global.C1.Win.C1Preview.ZoomModeEnum.ActualSize
                    m_Preview.AutoZoom = False
                    m_Preview.Zoom = 1.0
                Case Global.C1.Win.C1Preview.ZoomModeEnum.PageWidth
                    m_Preview.AutoZoom = False
                    Dim available As Integer = m_Preview.ClientSize.Width - 50
                    If available > 50 Then m_Preview.Zoom = available / PageSizeInPixels().Width
                Case Else
                    m_Preview.AutoZoom = False
            End Select
        End Sub

        ''' <summary>The shown page's size on screen at 100%: a pixel for each hundredth of an inch.</summary>
        Private Function PageSizeInPixels() As SizeF
            Dim size As New SizeF(612, 792)
            If m_Document.Pages.Count > 0 Then
                Dim page = m_Document.Pages(Math.Min(m_Preview.StartPage, m_Document.Pages.Count - 1))
                size = New SizeF(page.Width, page.Height)
            End If
            Return New SizeF(size.Width / 0.72F, size.Height / 0.72F)
        End Function

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            If m_ZoomMode = Global.C1.Win.C1Preview.ZoomModeEnum.PageWidth Then ApplyZoom()
        End Sub

        ''' <summary>Raised when the Print button is clicked, before the print dialog.</summary>
        Public Event PrintClicked As EventHandler

        Private Sub PrintDocument()
            Try
                RaiseEvent PrintClicked(Me, EventArgs.Empty)
                Using dlg As New PrintDialog()
                    dlg.UseEXDialog = True
                    If dlg.ShowDialog(Me) = DialogResult.OK Then m_Document.Print(dlg.PrinterSettings.PrinterName)
                End Using
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, "Print", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End Sub

    End Class

    ''' <summary>
    ''' Mono's preview control shows a printing status window while it draws new pages, which takes
    ''' the keyboard focus from the window's control; the focus, and a text box's caret, are given
    ''' back after drawing.
    ''' </summary>
    Friend Class FocusKeepingPreview
        Inherits PrintPreviewControl

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim frm As Form = FindForm()
            Dim focused As Control = If(frm Is Nothing, Nothing, frm.ActiveControl)
            If focused Is Nothing OrElse Not focused.Focused Then
                MyBase.OnPaint(e)
                Return
            End If
            Dim box As Object = If(TypeOf focused Is ComboBox OrElse TypeOf focused Is TextBoxBase, focused, Nothing)
            Dim start, length As Integer
            If box IsNot Nothing Then start = box.SelectionStart : length = box.SelectionLength
            MyBase.OnPaint(e)
            If focused.Focused Then Return
            focused.Focus()
            If box IsNot Nothing Then box.Select(start, length)
        End Sub
    End Class

End Namespace
