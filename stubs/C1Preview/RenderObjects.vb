' A plain stand-in for the print/preview library's render objects, written for this project; it is
' not that library's code.
Namespace C1.C1Preview

    ''' <summary>
    ''' Something laid out in a document. Children are stacked vertically below the object's own
    ''' content. Style.Parent becomes the container's style when added (unless already set).
    ''' </summary>
    Public MustInherit Class RenderObject

        Private ReadOnly m_Style As New Style()
        Private m_Children As RenderObjectCollection

        Public ReadOnly Property Style As Style
            Get
                Return m_Style
            End Get
        End Property

        Public ReadOnly Property Children As RenderObjectCollection
            Get
                If m_Children Is Nothing Then m_Children = New RenderObjectCollection(Me)
                Return m_Children
            End Get
        End Property

        Friend Sub SetParent(ByVal parent As RenderObject)
            If m_Style.Parent Is Nothing AndAlso parent IsNot Nothing Then m_Style.Parent = parent.Style
        End Sub

        Friend ReadOnly Property HasChildren As Boolean
            Get
                Return m_Children IsNot Nothing AndAlso m_Children.Count > 0
            End Get
        End Property

        ''' <summary>Anchor, padding, then the content.</summary>
        Friend Sub DoLayout(ByVal ctx As LayoutContext, ByVal indentLeft As Single, ByVal indentRight As Single)
            ctx.Anchor(Me)
            Dim pad As StylePadding = m_Style.Padding
            ctx.Skip(ctx.ToPoints(pad.Top))
            LayoutContent(ctx, indentLeft + ctx.ToPoints(pad.Left), indentRight + ctx.ToPoints(pad.Right))
            ctx.Skip(ctx.ToPoints(pad.Bottom))
        End Sub

        Friend Overridable Sub LayoutContent(ByVal ctx As LayoutContext, ByVal indentLeft As Single, ByVal indentRight As Single)
            LayoutOwn(ctx, indentLeft, indentRight)
            LayoutChildren(ctx, indentLeft, indentRight)
        End Sub

        Friend Overridable Sub LayoutOwn(ByVal ctx As LayoutContext, ByVal indentLeft As Single, ByVal indentRight As Single)
        End Sub

        Friend Sub LayoutChildren(ByVal ctx As LayoutContext, ByVal indentLeft As Single, ByVal indentRight As Single)
            If m_Children Is Nothing Then Return
            For Each child As RenderObject In m_Children
                child.DoLayout(ctx, indentLeft, indentRight)
            Next
        End Sub

    End Class

    Public Class RenderObjectCollection
        Implements IEnumerable

        Private ReadOnly m_Owner As RenderObject
        Private ReadOnly m_List As New List(Of RenderObject)

        Friend Sub New(ByVal owner As RenderObject)
            m_Owner = owner
        End Sub

        Public Sub Add(ByVal ro As RenderObject)
            ro.SetParent(m_Owner)
            m_List.Add(ro)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As RenderObject
            Get
                Return m_List(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_List.GetEnumerator()
        End Function
    End Class

    ''' <summary>Takes no space; an anchor whose page can be looked up.</summary>
    Public Class RenderEmpty
        Inherits RenderObject
    End Class

    ''' <summary>Text in the object's style, wrapped to the available width.</summary>
    Public Class RenderText
        Inherits RenderObject

        Public Property Text As String = ""

        ''' <summary>The given style becomes this object's Style.Parent.</summary>
        Public Sub New(ByVal text As String, ByVal style As Style)
            Me.Text = text
            Me.Style.Parent = style
        End Sub

        Friend Overrides Sub LayoutOwn(ByVal ctx As LayoutContext, ByVal indentLeft As Single, ByVal indentRight As Single)
            Dim runs As New List(Of TextPiece)
            runs.Add(New TextPiece(Text, Style))
            ctx.PlaceLines(ctx.Engine.Wrap(runs, ctx.Width(indentLeft, indentRight), Style, Style.LineSpacing), indentLeft)
        End Sub
    End Class

    ''' <summary>One paragraph of differently styled runs, wrapped to the available width.</summary>
    Public Class RenderParagraph
        Inherits RenderObject

        Private ReadOnly m_Content As New ParagraphContent()

        Public ReadOnly Property Content As ParagraphContent
            Get
                Return m_Content
            End Get
        End Property

        Friend Overrides Sub LayoutOwn(ByVal ctx As LayoutContext, ByVal indentLeft As Single, ByVal indentRight As Single)
            Dim runs As New List(Of TextPiece)
            For Each r As TextPiece In m_Content.Runs
                runs.Add(New TextPiece(r.Text, If(r.Style, Style)))
            Next
            ctx.PlaceLines(ctx.Engine.Wrap(runs, ctx.Width(indentLeft, indentRight), Style, Style.LineSpacing), indentLeft)
        End Sub
    End Class

    Public Class ParagraphContent
        Friend ReadOnly Runs As New List(Of TextPiece)

        ''' <summary>Adds a run; a Nothing style means the paragraph's own style.</summary>
        Public Sub AddText(ByVal text As String, ByVal style As Style)
            Runs.Add(New TextPiece(text, style))
        End Sub
    End Class

    ''' <summary>An image at its own size, scaled down to the width (and page height) when larger.</summary>
    Public Class RenderImage
        Inherits RenderObject

        Public Property Image As Image

        Public Sub New(ByVal image As Image)
            Me.Image = image
        End Sub

        Friend Function SizeInPoints() As SizeF
            If Image Is Nothing Then Return SizeF.Empty
            Dim dx As Single = Image.HorizontalResolution, dy As Single = Image.VerticalResolution
            If dx <= 0 Then dx = 96
            If dy <= 0 Then dy = 96
            Return New SizeF(Image.Width * 72.0F / dx, Image.Height * 72.0F / dy)
        End Function

        Friend Overrides Sub LayoutOwn(ByVal ctx As LayoutContext, ByVal indentLeft As Single, ByVal indentRight As Single)
            If Image Is Nothing Then Return
            Dim size As SizeF = SizeInPoints()
            Dim width As Single = ctx.Width(indentLeft, indentRight)
            Dim scale As Single = 1
            If size.Width > width Then scale = width / size.Width
            Dim maxH As Single = ctx.Page.BodyBottom - ctx.Page.BodyTop
            If size.Height * scale > maxH Then scale = maxH / size.Height
            Dim w As Single = size.Width * scale, h As Single = size.Height * scale
            ctx.EnsureRoom(h)
            ctx.AddItem(New ImageItem(New RectangleF(ctx.ColLeft + indentLeft, ctx.Y, w, h), Image))
            ctx.Y += h
        End Sub
    End Class

    ''' <summary>A horizontal line across the available width.</summary>
    Public Class RenderLine
        Inherits RenderObject

        Friend ReadOnly LineColor As Color
        Friend ReadOnly Thickness As Single

        Public Sub New(ByVal color As Color, ByVal thicknessPt As Single)
            LineColor = color
            Thickness = Math.Max(0.1F, thicknessPt)
        End Sub

        Friend Overrides Sub LayoutOwn(ByVal ctx As LayoutContext, ByVal indentLeft As Single, ByVal indentRight As Single)
            Dim width As Single = ctx.Width(indentLeft, indentRight)
            ctx.EnsureRoom(Thickness)
            Dim x As Single = ctx.ColLeft + indentLeft
            Dim y As Single = ctx.Y + Thickness / 2
            ctx.AddItem(New LineItem(x, y, x + width, y, LineColor, Thickness))
            ctx.Y += Thickness
        End Sub
    End Class

    ''' <summary>Marks a place in the document (the target of an index occurrence).</summary>
    Public Class C1LinkTargetDocumentLocation
        Friend ReadOnly Target As RenderObject
        Public Sub New(ByVal ro As RenderObject)
            Target = ro
        End Sub
    End Class

    Public Class OutlineNode
        Private ReadOnly m_Children As New OutlineNodeCollection()
        Public Property Text As String
        Public ReadOnly Property Children As OutlineNodeCollection
            Get
                Return m_Children
            End Get
        End Property
    End Class

    Public Class OutlineNodeCollection
        Private ReadOnly m_List As New List(Of OutlineNode)

        ''' <summary>Adds a node and returns its (0-based) index.</summary>
        Public Function Add(ByVal text As String, ByVal ro As RenderObject) As Integer
            ' The render object passed in is ignored, so a node keeps only its text and leads to
            ' no place in the document, unlike the library, where an outline node is tied to the
            ' render object it names.
            Dim n As New OutlineNode()
            n.Text = text
            m_List.Add(n)
            Return m_List.Count - 1
        End Function

        Default Public ReadOnly Property Item(ByVal index As Integer) As OutlineNode
            Get
                Return m_List(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return m_List.Count
            End Get
        End Property
    End Class

End Namespace
