'  Class Name: clsHTMLElementProfiles
'  Date Written: 5/27/2003
'  Synopsis: Object to process a collection of customized HTML Tags
'  This class ensures that a dictionary of clsHTMLElementProfile can be managed.
'

''' <summary>
''' Unlike clsFonts, keys are used exactly as given, so lookups are case-sensitive: "TABLE" and
''' "table" are separate entries.
''' </summary>
Friend Class clsHTMLElementProfiles
    Inherits DictionaryBase

#Region "DictionaryBase"
    ' This class inherits from base class DictionaryBase
    ' that in turn implements IDictionary and ICollection
    ' All make up an dictionary type collection

#Region "standard functions required by DictionaryBase"
#Region "Add"
    ' methods in the IDictionary interface
    ' Add specified key, and value (object) to collection
    ' Add(clsHTMLElementProfile)
    Public Sub Add(ByVal HTMLElementProfile As clsHTMLElementProfile)
        ' The key and value are one and the same in this methodology
        ' Thereby eliminating the need to pass two parameters
        Dictionary.Add(HTMLElementProfile.ElementName, HTMLElementProfile)
    End Sub

    ' Create a new clsHTMLElementProfile from the values and add it,
    ' keyed by the element name
    Public Sub Add(ByVal ElementName As String, ByVal Before As Integer, ByVal InsideStart As Integer, ByVal InsideEnd As Integer, ByVal After As Integer, ByVal Indent As Boolean, ByVal Format As Boolean)

        ' A duplicate ElementName throws ArgumentException, and Nothing throws
        ' ArgumentNullException.
        Dictionary.Add(ElementName, New clsHTMLElementProfile(ElementName, Before, InsideStart, InsideEnd, After, Indent, Format))

    End Sub
#End Region

#Region "Remove"
    ' Remove element with specified key
    ' Remove(key)
    Public Sub Remove(ByVal ElementName As String)
        ' Removing a name that is not present does nothing.
        Dictionary.Remove(ElementName)
    End Sub

    ' Remove specified value (object)
    ' Remove(clsHTMLElementProfile)
    Public Sub Remove(ByVal HTMLElementProfile As clsHTMLElementProfile)
        Dictionary.Remove(HTMLElementProfile.ElementName)
    End Sub
#End Region

#Region "Contains"
    ' Return true if specified object is in collection
    ' Contains(clsHTMLElementProfile)
    Public Function Contains(ByVal HTMLElementProfile As clsHTMLElementProfile) As Boolean
        Return Dictionary.Contains(HTMLElementProfile.ElementName)
    End Function

    ' Return true if specified key is in collection
    ' Contains(key)
    Public Function Contains(ByVal ElementName As String) As Boolean
        Return Dictionary.Contains(ElementName)
    End Function
#End Region
#End Region

#Region "Shared"
#Region "Clear"
    ' Remove all elements from collection
    ' Clear()
    Public Sub RemoveAll()
        Dictionary.Clear()
    End Sub
#End Region
#Region "Keys"
    ' Return collection of keys
    Public Function Keys() As ICollection
        Return Dictionary.Keys
    End Function
#End Region
#End Region

#Region "This overloaded item property allows direct access into the collection"
    Default Public Property Item(ByVal ElementName As String) As clsHTMLElementProfile
        Get
            ' Returns Nothing for an unknown element name.
            Return CType(Dictionary.Item(ElementName), clsHTMLElementProfile)
        End Get
        Set(ByVal Value As clsHTMLElementProfile)
            ' Adds the entry if the name is absent. The key need not equal Value.ElementName.
            Dictionary.Item(ElementName) = Value
        End Set
    End Property
#End Region

#End Region

End Class
