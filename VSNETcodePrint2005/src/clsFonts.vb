'  Class Name: clsFonts
'  Date Written: 5/27/2003
'  Synopsis: Object to process a collection of customized Fonts
'  This class ensures that a dictionary of clsFont objects can be managed.
'

''' <summary>
''' Keys are FontFor upper-cased with en-US, so lookups ignore case and do not depend on the current
''' culture.
''' </summary>
Friend Class clsFonts
    Inherits DictionaryBase

#Region "DictionaryBase"
    ' This class inherits from base class DictionaryBase
    ' that in turn implements IDictionary and ICollection
    ' All make up an dictionary type collection

#Region "standard functions required by DictionaryBase"
#Region "Add"
    ' methods in the IDictionary interface
    ' Add specified key, and value (object) to collection
    ' Add(clsFont)
    Public Sub Add(ByVal Font As clsFont)
        ' Key and object are one and the same in this methodology
        ' Thereby eliminating the need to pass two parameters
        ' This also ensures the uniqueness of the keys

        Dictionary.Add(Font.FontFor.ToUpper(g_enUS), Font)
    End Sub

    ' Create a new clsFont from the values and add it,
    ' keyed by the FontFor value
    Public Sub Add(ByVal FontFor As String, ByVal ID As Integer, ByVal DisplayName As String, ByVal FontName As String, ByVal FontSize As Integer, _
                ByVal FontForeground As String, ByVal FontBackground As String, ByVal FontBold As Boolean, _
                ByVal FontItalic As Boolean, ByVal FontUnderlined As Boolean, _
                ByVal IndividuallySet As Boolean, ByVal ASPNETFont As Boolean)

        ' A FontFor already present, even in different case, throws ArgumentException. A Nothing
        ' FontFor throws before anything is added.
        Dictionary.Add(FontFor.ToUpper(g_enUS), New clsFont(FontFor, ID, DisplayName, FontName, FontSize, _
        FontForeground, FontBackground, _
             FontBold, FontItalic, FontUnderlined, IndividuallySet, ASPNETFont))

    End Sub
#End Region

#Region "Remove"
    ' Remove element with specified key
    ' Remove(key)
    Public Sub Remove(ByVal FontFor As String)
        ' Removing a key that is not present does nothing.
        Dictionary.Remove(FontFor.ToUpper(g_enUS))
    End Sub

    ' Remove specified value (object)
    ' Remove(clsFont)
    Public Sub Remove(ByVal Font As clsFont)
        Dictionary.Remove(Font.FontFor.ToUpper(g_enUS))
    End Sub
#End Region

#Region "Replace"
    ' Replace value of element associated with specified key
    Public Sub Replace(ByVal Font As clsFont)
        ' Works whether or not the key existed. The new entry is keyed by its own FontFor.
        Dictionary.Remove(Font.FontFor.ToUpper(g_enUS))
        Add(Font)
    End Sub
#End Region

#Region "Contains"
    ' Return true if specified object is in collection
    ' Contains(clsFont)
    Public Function Contains(ByVal Font As clsFont) As Boolean
        Return Dictionary.Contains(Font.FontFor.ToUpper(g_enUS))
    End Function

    ' Return true if specified key is in collection
    ' Contains(key)
    Public Function Contains(ByVal FontFor As String) As Boolean
        Return Dictionary.Contains(FontFor.ToUpper(g_enUS))
    End Function
#End Region

#Region "Shared"
    ' Retrieve clsFont with specified key
    ' Font(key)
    ' This returns Nothing when the key is not in the collection
    Public Function Font(ByVal FontFor As String) As clsFont

        If Contains(FontFor) Then
            ' Unknown keys return Nothing instead of throwing.
            Return CType(Dictionary.Item(FontFor.ToUpper(g_enUS)), clsFont)
        End If

        Return Nothing

    End Function

    ' Retrieve clsFont with specified enumerator
    Public Function Font(ByVal FontFor As enFONTS) As clsFont
        ' Looks up the enum member's name, so enFONTS.X finds an entry added with FontFor "x" in
        ' any case. Returns Nothing if absent.
        Return CType(Dictionary.Item(FontFor.ToString.ToUpper(g_enUS)), clsFont)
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

#Region "Helper function"
    ' Returns a string representation of the collection ->
    Public Overrides Function ToString() As String
        Dim tempString As String = ""

        Dim KeyEnum As IDictionaryEnumerator = CType(Keys.GetEnumerator, IDictionaryEnumerator)

        Do While KeyEnum.MoveNext
            tempString = tempString & KeyEnum.Key & vbCrLf
        Loop

        Return tempString
    End Function
#End Region

#Region "This overloaded item property allows direct access into the collection"
    Default Public Property Item(ByVal FontFor As String) As clsFont
        Get
            Return CType(Dictionary.Item(FontFor.ToUpper(g_enUS)), clsFont)
        End Get
        Set(ByVal Value As clsFont)
            ' Adds the entry if the key is absent. The key need not match Value.FontFor.
            Dictionary.Item(FontFor.ToUpper(g_enUS)) = Value
        End Set
    End Property
#End Region

#End Region

End Class
