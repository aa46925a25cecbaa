'  Class Name: clsHTMLElementProfile
'  Date Written: 5/27/2003
'  Synopsis: Object to process a customized HTML element tag in a collection of HTML tags
'

''' <summary>
''' Layout for one HTML element: line counts around its open and close tags, plus indent and format
''' flags. ElementName is the key used by clsHTMLElementProfiles.
''' </summary>
Friend Class clsHTMLElementProfile

    ''' <summary>
    ''' Leaves ElementName Nothing, all counts zero and both flags False.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Values are stored without checks, so negative counts are kept as given.
    ''' </summary>
    Public Sub New(ByVal ElementName As String, ByVal Before As Integer, ByVal InsideStart As Integer, ByVal InsideEnd As Integer, ByVal After As Integer, ByVal Indent As Boolean, ByVal Format As Boolean)

        m_ElementName = ElementName
        m_Before = Before
        m_InsideStart = InsideStart
        m_InsideEnd = InsideEnd
        m_After = After
        m_Indent = Indent
        m_Format = Format

    End Sub

#Region "Declarations"
    Private m_ElementName As String
    Private m_Before As Integer
    Private m_InsideStart As Integer
    Private m_InsideEnd As Integer
    Private m_After As Integer
    Private m_Indent As Boolean
    Private m_Format As Boolean

#End Region

#Region "Properties"
    ' Element name
    Public Property ElementName() As String
        Get
            Return m_ElementName
        End Get
        Set(ByVal Value As String)
            ' Renaming after the profile is in a clsHTMLElementProfiles does not re-key its entry.
            m_ElementName = Value
        End Set
    End Property

    ' Lines BEFORE this open element
    Public Property Before() As Integer
        Get
            Return m_Before
        End Get
        Set(ByVal Value As Integer)
            m_Before = Value
        End Set
    End Property

    ' Lines inside at start of this open element
    Public Property InsideStart() As Integer
        Get
            Return m_InsideStart
        End Get
        Set(ByVal Value As Integer)
            m_InsideStart = Value
        End Set
    End Property

    ' Lines inside at end of this open element
    Public Property InsideEnd() As Integer
        Get
            Return m_InsideEnd
        End Get
        Set(ByVal Value As Integer)
            m_InsideEnd = Value
        End Set
    End Property

    ' Lines AFTER this close element
    Public Property After() As Integer
        Get
            Return m_After
        End Get
        Set(ByVal Value As Integer)
            m_After = Value
        End Set
    End Property

    ' Indent
    Public Property Indent() As Boolean
        Get
            Return m_Indent
        End Get
        Set(ByVal Value As Boolean)
            m_Indent = Value
        End Set
    End Property

    ' Format
    Public Property Format() As Boolean
        Get
            Return m_Format
        End Get
        Set(ByVal Value As Boolean)
            m_Format = Value
        End Set
    End Property

#End Region

End Class
