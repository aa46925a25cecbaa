' A plain stand-in for Visual Studio (part of the host), not Visual Studio's code.
'
' The DTE object of the stand-in IDE, its option pages (Tools > Options values kept in memory)
' and the text editor's fonts and colours.
Imports EnvDTE

''' <summary>The DTE (DTE, _DTE and DTE2) the add-in is given.</summary>
Public Class HostDTE
    Inherits StandIn

    Private ReadOnly m_CommandBars As New HostCommandBars()
    Private ReadOnly m_Commands As HostCommands
    Private ReadOnly m_Windows As HostWindows
    Private ReadOnly m_Pages As New Dictionary(Of String, HostProperties)(StringComparer.OrdinalIgnoreCase)
    Friend m_Solution As HostSolution
    Friend m_ActiveDocument As HostDocument
    Friend ReadOnly m_SelectedItems As HostSelectedItems

    ''' <summary>
    ''' Writable in this stub; DTE.Version in Visual Studio is read-only and gives the version of
    ''' the IDE that is running.
    ''' </summary>
    Public Property Version As String = "8.0"
    Public ReadOnly Property Name As String = "Microsoft Visual Studio"
    Public ReadOnly Property Edition As String = "Professional"
    Public ReadOnly Property RegistryRoot As String = "Software\Microsoft\VisualStudio\8.0"
    Public ReadOnly Property LocaleID As Integer = 1033
    ''' <summary>
    ''' Always design mode here; Visual Studio's Mode changes to vsIDEModeDebug while debugging.
    ''' </summary>
    Public ReadOnly Property Mode As vsIDEMode = vsIDEMode.vsIDEModeDesign
    Public ReadOnly Property CommandLineArguments As String = ""

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(DTE), GetType(_DTE), GetType(EnvDTE80.DTE2)}
    End Function

    Public Sub New()
        m_Commands = New HostCommands(Me)
        m_Windows = New HostWindows(Me)
        m_Solution = New HostSolution(Me)
        m_SelectedItems = New HostSelectedItems(Me)
        AddTextEditorPages()
        AddFontsAndColors()
    End Sub

    Public ReadOnly Property CommandBars As HostCommandBars
        Get
            Return m_CommandBars
        End Get
    End Property

    Public ReadOnly Property Commands As HostCommands
        Get
            Return m_Commands
        End Get
    End Property

    Public ReadOnly Property Windows As HostWindows
        Get
            Return m_Windows
        End Get
    End Property

    Public ReadOnly Property Solution As HostSolution
        Get
            Return m_Solution
        End Get
    End Property

    ''' <summary>The open document, or Nothing.</summary>
    Public ReadOnly Property ActiveDocument As HostDocument
        Get
            Return m_ActiveDocument
        End Get
    End Property

    Public ReadOnly Property SelectedItems As HostSelectedItems
        Get
            Return m_SelectedItems
        End Get
    End Property

    ''' <summary>True when the Solution Explorer was used last (else the editor).</summary>
    Friend m_ExplorerActive As Boolean

    ''' <summary>The "current" projects (an array of Project): those of the items selected in the
    ''' Solution Explorer when it was used last or there is no active document, else the
    ''' active document's project.</summary>
    Public ReadOnly Property ActiveSolutionProjects As Object
        Get
            Dim list As New List(Of Object)
            Dim doc As HostDocument = m_ActiveDocument
            If doc IsNot Nothing AndAlso doc.ProjectItem IsNot Nothing AndAlso Not (m_ExplorerActive AndAlso m_SelectedItems.List.Count > 0) Then
                list.Add(doc.ProjectItem.ContainingProject)
            Else
                For Each s As HostSelectedItem In m_SelectedItems.List
                    Dim p As HostProject = If(s.Project, s.ProjectItem.ContainingProject)
                    If Not list.Contains(p) Then list.Add(p)
                Next
            End If
            Return list.ToArray()
        End Get
    End Property

    Public ReadOnly Property DTE As HostDTE
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property Application As HostDTE
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Gives the path of the assembly that holds this stub, not the IDE's executable as Visual
    ''' Studio's DTE.FullName does.
    ''' </summary>
    Public ReadOnly Property FullName As String
        Get
            Return GetType(HostDTE).Assembly.Location
        End Get
    End Property

    Public ReadOnly Property FileName As String
        Get
            Return FullName
        End Get
    End Property

    ''' <summary>Tools > Options pages; an unknown page (e.g. Visual JSharp) throws.</summary>
    Public ReadOnly Property Properties(Category As String, Page As String) As HostProperties
        Get
            Dim p As HostProperties = Nothing
            If m_Pages.TryGetValue(Category & "\" & Page, p) Then Return p
            Throw New ArgumentException("The options page '" & Category & "\" & Page & "' is not installed.")
        End Get
    End Property

    Private Sub AddTextEditorPages()
        For Each lang As String In {"Basic", "CSharp", "HTML", "CSS", "XML", "C/C++", "PlainText", "AllLanguages"}
            Dim props As New HostProperties(Me)
            Dim indent As Integer = If(lang = "HTML" OrElse lang = "XML" OrElse lang = "CSS", 2, 4)
            props.Add("TabSize", indent)
            props.Add("IndentSize", indent)
            props.Add("IndentStyle", CInt(vsIndentStyle.vsIndentStyleSmart))
            props.Add("InsertTabs", False)
            props.Add("ShowLineNumbers", False)
            props.Add("WordWrap", False)
            m_Pages("TextEditor\" & lang) = props
        Next
    End Sub

    Private Sub AddFontsAndColors()
        Dim items As New HostFontsAndColorsItems()
        ' Name, foreground, background (as Color), bold: the editor's usual default colours.
        Dim white As Color = Color.White
        items.Add("Plain Text", Color.Black, white, False)
        items.Add("Text", Color.Black, white, False)
        items.Add("Keyword", Color.Blue, white, False)
        items.Add("Comment", Color.Green, white, False)
        items.Add("String", Color.Maroon, white, False)
        items.Add("Number", Color.Black, white, False)
        items.Add("Identifier", Color.Black, white, False)
        items.Add("Operator", Color.Black, white, False)
        items.Add("Preprocessor Keyword", Color.Blue, white, False)
        items.Add("Line Numbers", Color.FromArgb(43, 145, 175), white, False)
        items.Add("User Types", Color.FromArgb(43, 145, 175), white, False)
        items.Add("XML Doc Comment", Color.Green, white, False)
        items.Add("XML Doc Tag", Color.Gray, white, False)
        items.Add("Selected Text", Color.White, Color.FromArgb(49, 106, 197), False)
        items.Add("HTML Attribute Name", Color.Red, white, False)
        items.Add("HTML Attribute Value", Color.Blue, white, False)
        items.Add("HTML Comment", Color.Green, white, False)
        items.Add("HTML Element Name", Color.Maroon, white, False)
        items.Add("HTML Entity", Color.Red, white, False)
        items.Add("HTML Operator", Color.Blue, white, False)
        items.Add("HTML Server-Side Script", Color.Black, Color.Yellow, False)
        items.Add("HTML Tag Delimiter", Color.Blue, white, False)
        items.Add("CSS Comment", Color.Green, white, False)
        items.Add("CSS Keyword", Color.Maroon, white, False)
        items.Add("CSS Property Name", Color.Red, white, False)
        items.Add("CSS Property Value", Color.Blue, white, False)
        items.Add("CSS Selector", Color.Maroon, white, False)
        items.Add("CSS String Value", Color.Blue, white, False)
        items.Add("XML Attribute", Color.Red, white, False)
        items.Add("XML Attribute Quotes", Color.Black, white, False)
        items.Add("XML Attribute Value", Color.Blue, white, False)
        items.Add("XML CData Section", Color.Gray, white, False)
        items.Add("XML Comment", Color.Green, white, False)
        items.Add("XML Delimiter", Color.Blue, white, False)
        items.Add("XML Keyword", Color.Blue, white, False)
        items.Add("XML Name", Color.Maroon, white, False)
        items.Add("XML Processing Instruction", Color.Gray, white, False)
        items.Add("XML Text", Color.Black, white, False)
        items.Add("XSLT Keyword", Color.Maroon, white, False)

        Dim props As New HostProperties(Me)
        props.Add("FontFamily", "Courier New")
        props.Add("FontSize", CShort(10))
        props.Add("FontCharacterSet", 0)
        props.Add("FontsAndColorsItems", Nothing).Object = items
        m_Pages("FontsAndColors\TextEditor") = props
    End Sub
End Class

''' <summary>An options page: its named values.</summary>
Public Class HostProperties
    Inherits StandIn

    Private ReadOnly m_Parent As Object
    Friend ReadOnly List As New List(Of HostProperty)

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(Properties)}
    End Function

    Friend Sub New(parent As Object)
        m_Parent = parent
    End Sub

    Friend Function Add(name As String, value As Object) As HostProperty
        Dim p As New HostProperty(Me, name, value)
        List.Add(p)
        Return p
    End Function

    ''' <summary>By name or 1-based index; throws when there is none.</summary>
    Public Function Item(index As Object) As HostProperty
        If TypeOf index Is String Then
            For Each p As HostProperty In List
                If String.Equals(p.Name, CStr(index), StringComparison.OrdinalIgnoreCase) Then Return p
            Next
            Throw New ArgumentException("There is no property '" & CStr(index) & "'.")
        End If
        Return List(CInt(index) - 1)
    End Function

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    Public ReadOnly Property Parent As Object
        Get
            Return m_Parent
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator
        Return List.ToArray().GetEnumerator()
    End Function
End Class

''' <summary>One named value of an options page or of a project.</summary>
Public Class HostProperty
    Inherits StandIn

    Private ReadOnly m_Parent As HostProperties
    Public ReadOnly Property Name As String
    Private m_Value As Object
    Public Property [Object] As Object

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType([Property])}
    End Function

    Friend Sub New(parent As HostProperties, name As String, value As Object)
        m_Parent = parent
        Me.Name = name
        m_Value = value
    End Sub

    Public Property Value As Object
        Get
            Return m_Value
        End Get
        Set(v As Object)
            ' Enums are kept as their numbers, as the IDE hands them back.
            If v IsNot Nothing AndAlso v.GetType().IsEnum Then v = Convert.ToInt32(v)
            m_Value = v
        End Set
    End Property

    Public ReadOnly Property Parent As HostProperties
        Get
            Return m_Parent
        End Get
    End Property

    Public ReadOnly Property Collection As HostProperties
        Get
            Return m_Parent
        End Get
    End Property

    Public ReadOnly Property NumIndices As Short
        Get
            Return 0
        End Get
    End Property
End Class

''' <summary>The text editor's display items (Property FontsAndColorsItems .Object).</summary>
Public Class HostFontsAndColorsItems
    Inherits StandIn

    Friend ReadOnly List As New List(Of HostColorableItem)

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(FontsAndColorsItems)}
    End Function

    Friend Sub Add(name As String, fore As Color, back As Color, bold As Boolean)
        List.Add(New HostColorableItem(name, CUInt(ColorTranslator.ToOle(fore)), CUInt(ColorTranslator.ToOle(back)), bold))
    End Sub

    Public Function Item(index As Object) As HostColorableItem
        If TypeOf index Is String Then
            For Each c As HostColorableItem In List
                If String.Equals(c.Name, CStr(index), StringComparison.OrdinalIgnoreCase) Then Return c
            Next
            Throw New ArgumentException("There is no display item '" & CStr(index) & "'.")
        End If
        Return List(CInt(index) - 1)
    End Function

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator
        Return List.ToArray().GetEnumerator()
    End Function
End Class

''' <summary>One display item: its colours as OLE colours (0x00BBGGRR) and bold.</summary>
Public Class HostColorableItem
    Inherits StandIn

    Public ReadOnly Property Name As String
    Public Property Foreground As UInteger
    Public Property Background As UInteger
    Public Property Bold As Boolean

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(ColorableItems)}
    End Function

    Friend Sub New(name As String, fore As UInteger, back As UInteger, bold As Boolean)
        Me.Name = name
        Foreground = fore
        Background = back
        Me.Bold = bold
    End Sub
End Class
