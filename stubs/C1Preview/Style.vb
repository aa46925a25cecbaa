' A plain stand-in for the print/preview library's Style, written for this project; it is not
' that library's code. Each property not set on a style comes from its Parent; the root default is
' Arial 10pt, black text, no background, single line spacing.
Namespace C1.C1Preview

    ''' <summary>
    ''' Holds only fonts, colours, line spacing and padding; the library's Style also carries
    ''' borders, alignment, spacing and much more, none of which exist in this stub.
    ''' </summary>
    Public Class Style

        Private m_FontName As String
        Private m_FontSize As Single?
        Private m_FontBold As Boolean?
        Private m_FontItalic As Boolean?
        Private m_FontUnderline As Boolean?
        Private m_TextColor As Color?
        Private m_BackColor As Color?
        Private m_LineSpacing As Single?
        Private ReadOnly m_Padding As New StylePadding()
        Private ReadOnly m_Children As StyleCollection

        Public Property Parent As Style

        Public Sub New()
            m_Children = New StyleCollection(Me)
        End Sub

        Public Property FontName As String
            Get
                If m_FontName IsNot Nothing Then Return m_FontName
                If Parent IsNot Nothing Then Return Parent.FontName
                Return "Arial"
            End Get
            Set(ByVal value As String)
                m_FontName = value
            End Set
        End Property

        Public Property FontSize As Single
            Get
                If m_FontSize.HasValue Then Return m_FontSize.Value
                If Parent IsNot Nothing Then Return Parent.FontSize
                Return 10.0F
            End Get
            Set(ByVal value As Single)
                m_FontSize = value
            End Set
        End Property

        Public Property FontBold As Boolean
            Get
                If m_FontBold.HasValue Then Return m_FontBold.Value
                If Parent IsNot Nothing Then Return Parent.FontBold
                Return False
            End Get
            Set(ByVal value As Boolean)
                m_FontBold = value
            End Set
        End Property

        Public Property FontItalic As Boolean
            Get
                If m_FontItalic.HasValue Then Return m_FontItalic.Value
                If Parent IsNot Nothing Then Return Parent.FontItalic
                Return False
            End Get
            Set(ByVal value As Boolean)
                m_FontItalic = value
            End Set
        End Property

        Public Property FontUnderline As Boolean
            Get
                If m_FontUnderline.HasValue Then Return m_FontUnderline.Value
                If Parent IsNot Nothing Then Return Parent.FontUnderline
                Return False
            End Get
            Set(ByVal value As Boolean)
                m_FontUnderline = value
            End Set
        End Property

        Public Property TextColor As Color
            Get
                If m_TextColor.HasValue Then Return m_TextColor.Value
                If Parent IsNot Nothing Then Return Parent.TextColor
                Return Color.Black
            End Get
            Set(ByVal value As Color)
                m_TextColor = value
            End Set
        End Property

        Public Property BackColor As Color
            Get
                If m_BackColor.HasValue Then Return m_BackColor.Value
                If Parent IsNot Nothing Then Return Parent.BackColor
                Return Color.Transparent
            End Get
            Set(ByVal value As Color)
                m_BackColor = value
            End Set
        End Property

        ''' <summary>Percent of the font's line height; 100 = single spacing.</summary>
        Public Property LineSpacing As Single
            Get
                If m_LineSpacing.HasValue Then Return m_LineSpacing.Value
                If Parent IsNot Nothing Then Return Parent.LineSpacing
                Return 100.0F
            End Get
            Set(ByVal value As Single)
                m_LineSpacing = value
            End Set
        End Property

        ''' <summary>The effective font; setting it sets name, size (points), bold, italic, underline.</summary>
        Public Property Font As Font
            Get
                Return New Font(FontName, FontSize, FontStyleOf(), GraphicsUnit.Point)
            End Get
            Set(ByVal value As Font)
                If value Is Nothing Then Return
                ' OriginalFontName is the name asked for; Name may be a substitute (Mono, missing fonts).
                FontName = If(String.IsNullOrEmpty(value.OriginalFontName), value.Name, value.OriginalFontName)
                FontSize = value.SizeInPoints
                FontBold = value.Bold
                FontItalic = value.Italic
                FontUnderline = value.Underline
            End Set
        End Property

        Public ReadOnly Property Children As StyleCollection
            Get
                Return m_Children
            End Get
        End Property

        Public ReadOnly Property Padding As StylePadding
            Get
                Return m_Padding
            End Get
        End Property

        Friend Function FontStyleOf() As FontStyle
            Dim fs As FontStyle = FontStyle.Regular
            If FontBold Then fs = fs Or FontStyle.Bold
            If FontItalic Then fs = fs Or FontStyle.Italic
            If FontUnderline Then fs = fs Or FontStyle.Underline
            Return fs
        End Function

        ''' <summary>Key naming the effective font, for caches.</summary>
        Friend Function FontKey() As String
            Return FontName & "|" & FontSize.ToString(Globalization.CultureInfo.InvariantCulture) & "|" & CInt(FontStyleOf()).ToString()
        End Function

    End Class

    ''' <summary>The child styles of a style.</summary>
    Public Class StyleCollection
        Private ReadOnly m_Owner As Style
        Friend Sub New(ByVal owner As Style)
            m_Owner = owner
        End Sub

        ''' <summary>A new style whose Parent is the owning style.</summary>
        Public Function Add() As Style
            ' The new style is only returned, never stored: this collection keeps no list or count
            ' of its children, unlike the library's, which holds each style it adds.
            Dim s As New Style()
            s.Parent = m_Owner
            Return s
        End Function
    End Class

    ''' <summary>Space around a render object, as unit strings ("2mm"); not inherited.</summary>
    Public Class StylePadding
        Public Property Top As String = ""
        Public Property Left As String = ""
        Public Property Right As String = ""
        Public Property Bottom As String = ""
    End Class

End Namespace
