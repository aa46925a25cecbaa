' Holds the settings for one customizable font entry: the item it applies to, an ID, a display
' name, face name, size, colors kept as strings, bold, italic and underline flags, and two further
' flags. An instance is filled either by the parameterized constructor or by the empty constructor
' followed by Add, and each property then reads or writes one field with no validation. clsFonts
' stores these objects keyed by FontFor, so that field ties an instance to its place in the
' collection.
Imports System.Drawing

Friend Class clsFont

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Despite its name, Add inserts nothing into a collection; it overwrites all twelve fields of
    ''' this instance with the same assignments as the parameterized constructor, so the two must be
    ''' kept in step when a field is added.
    ''' </summary>
    Public Sub Add(ByVal FontFor As String, ByVal Id As Integer, ByVal DisplayName As String, ByVal FontName As String, _
                   ByVal FontSize As Integer, ByVal FontForeground As String, _
                   ByVal FontBackground As String, ByVal FontBold As Boolean, _
                   ByVal FontItalic As Boolean, ByVal FontUnderline As Boolean, _
                   ByVal IndividuallySet As Boolean, ByVal ASPNETFont As Boolean)

        m_FontFor = FontFor
        m_Id = Id
        m_DisplayName = DisplayName
        m_Name = FontName
        ' The size is stored exactly as passed; zero or negative values are accepted here.
        m_Size = FontSize
        ' Store the colors as HTML codes as this is platform independent
        m_Foreground = FontForeground
        m_Background = FontBackground
        m_Bold = FontBold
        m_Italic = FontItalic
        m_Underline = FontUnderline
        m_IndividuallySet = IndividuallySet
        m_ASPNETFont = ASPNETFont

    End Sub

    ''' <summary>
    ''' This is the constructor that the value-taking clsFonts.Add overload uses to build each entry
    ''' before keying it by FontFor.
    ''' </summary>
    Public Sub New(ByVal FontFor As String, ByVal Id As Integer, ByVal DisplayName As String, ByVal FontName As String, _
                    ByVal FontSize As Integer, ByVal FontForeground As String, _
                    ByVal FontBackground As String, ByVal FontBold As Boolean, _
                    ByVal FontItalic As Boolean, ByVal FontUnderline As Boolean, _
                    ByVal IndividuallySet As Boolean, ByVal ASPNETFont As Boolean)

        m_FontFor = FontFor
        m_Id = Id
        m_DisplayName = DisplayName
        m_Name = FontName
        m_Size = FontSize
        ' Store the colors as HTML codes as this is platform independent
        m_Foreground = FontForeground
        m_Background = FontBackground
        m_Bold = FontBold
        m_Italic = FontItalic
        m_Underline = FontUnderline
        m_IndividuallySet = IndividuallySet
        m_ASPNETFont = ASPNETFont

    End Sub

#Region "Declarations"
    ''' <summary>
    ''' clsFonts upper-cases this value with g_enUS to form the dictionary key, so "Keyword" and
    ''' "KEYWORD" map to the same key, and adding both throws on the duplicate.
    ''' </summary>
    Private m_FontFor As String
    Private m_Id As Integer
    Private m_DisplayName As String
    Private m_Name As String
    Private m_Size As Integer
    ''' <summary>
    ''' Colors stay as text and are never parsed in this class, so whatever string is passed in is
    ''' returned unchanged.
    ''' </summary>
    Private m_Foreground As String
    Private m_Background As String
    Private m_Bold As Boolean
    Private m_Italic As Boolean
    Private m_Underline As Boolean
    Private m_IndividuallySet As Boolean
    Private m_ASPNETFont As Boolean

#End Region


#Region "Properties"
    ' Added to support general access to the font entries
    Public Property FontFor() As String
        Get
            Return m_FontFor
        End Get
        Set(ByVal Value As String)
            ' Changing FontFor on an instance already in clsFonts leaves it stored under the key
            ' computed when it was added; lookups by the new name will not find it.
            m_FontFor = Value
        End Set
    End Property

    ''' <summary>
    ''' Uniqueness of ID is not enforced here, and clsFonts keys by FontFor rather than by ID.
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return m_Id
        End Get
        Set(ByVal Value As Integer)
            m_Id = Value
        End Set
    End Property

    Public Property DisplayName() As String
        Get
            Return m_DisplayName
        End Get
        Set(ByVal Value As String)
            m_DisplayName = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property

    ' Font size
    Public Property Size() As Integer
        Get
            Return m_Size
        End Get
        Set(ByVal Value As Integer)
            m_Size = Value
        End Set
    End Property

    ' The font's foreground color.
    Public Property Foreground() As String
        Get
            Return m_Foreground
        End Get
        Set(ByVal Value As String)
            m_Foreground = Value
        End Set
    End Property

    ' The font's background color.
    Public Property Background() As String
        Get
            Return m_Background
        End Get
        Set(ByVal Value As String)
            m_Background = Value
        End Set
    End Property

    ' Bold
    Public Property Bold() As Boolean
        Get
            Return m_Bold
        End Get
        Set(ByVal Value As Boolean)
            m_Bold = Value
        End Set
    End Property

    ' Italic
    Public Property Italic() As Boolean
        Get
            Return m_Italic
        End Get
        Set(ByVal Value As Boolean)
            m_Italic = Value
        End Set
    End Property

    ' Underline
    Public Property Underline() As Boolean
        Get
            Return m_Underline
        End Get
        Set(ByVal Value As Boolean)
            m_Underline = Value
        End Set
    End Property

    ' Individually set
    Public Property IndividuallySet() As Boolean
        Get
            Return m_IndividuallySet
        End Get
        Set(ByVal Value As Boolean)
            m_IndividuallySet = Value
        End Set
    End Property

    ' ASP/NET Font
    Public Property ASPNETFont() As Boolean
        Get
            Return m_ASPNETFont
        End Get
        Set(ByVal Value As Boolean)
            m_ASPNETFont = Value
        End Set
    End Property

#End Region


End Class
