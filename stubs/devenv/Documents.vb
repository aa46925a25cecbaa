' A plain stand-in for Visual Studio (part of the host), not Visual Studio's code.
'
' Documents of the stand-in IDE: the text of a source file read from disk, its TextDocument,
' points in it (TextPoint / EditPoint), the caret or selection (TextSelection), and the items
' selected in the Solution Explorer (SelectedItems).
Imports EnvDTE

''' <summary>A source file as the editor holds it: its lines (line breaks are vbCrLf).</summary>
Public Class HostTextBuffer
    Public ReadOnly Property Lines As String()

    Public Sub New(text As String)
        Lines = text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(ChrW(10))
    End Sub

    Public ReadOnly Property LineCount As Integer
        Get
            Return Lines.Length
        End Get
    End Property

    Public Function LineLength(line As Integer) As Integer
        Return Lines(Clamp(line) - 1).Length
    End Function

    Friend Function Clamp(line As Integer) As Integer
        Return Math.Max(1, Math.Min(line, Lines.Length))
    End Function

    ''' <summary>1-based offset where a line break counts as one character.</summary>
    Public Function Absolute(line As Integer, col As Integer) As Integer
        Dim n As Integer = 0
        For i As Integer = 0 To Clamp(line) - 2
            n += Lines(i).Length + 1
        Next
        Return n + col
    End Function

    Public Sub FromAbsolute(offset As Integer, ByRef line As Integer, ByRef col As Integer)
        line = 1
        Dim rest As Integer = Math.Max(1, offset)
        While line < Lines.Length AndAlso rest > Lines(line - 1).Length + 1
            rest -= Lines(line - 1).Length + 1
            line += 1
        End While
        col = Math.Min(rest, Lines(line - 1).Length + 1)
    End Sub

    ''' <summary>The text between two positions (in either order), lines joined by vbCrLf.</summary>
    Public Function GetText(l1 As Integer, c1 As Integer, l2 As Integer, c2 As Integer) As String
        If l2 < l1 OrElse (l2 = l1 AndAlso c2 < c1) Then
            Dim tl As Integer = l1, tc As Integer = c1
            l1 = l2 : c1 = c2 : l2 = tl : c2 = tc
        End If
        l1 = Clamp(l1) : l2 = Clamp(l2)
        c1 = Math.Max(1, Math.Min(c1, Lines(l1 - 1).Length + 1))
        c2 = Math.Max(1, Math.Min(c2, Lines(l2 - 1).Length + 1))
        If l1 = l2 Then Return Lines(l1 - 1).Substring(c1 - 1, c2 - c1)
        Dim sb As New System.Text.StringBuilder()
        sb.Append(Lines(l1 - 1).Substring(c1 - 1))
        For i As Integer = l1 + 1 To l2 - 1
            sb.Append(vbCrLf).Append(Lines(i - 1))
        Next
        sb.Append(vbCrLf).Append(Lines(l2 - 1).Substring(0, c2 - 1))
        Return sb.ToString()
    End Function
End Class

''' <summary>A document (a source file) of the stand-in IDE.</summary>
Public Class HostDocument
    Inherits StandIn

    Friend ReadOnly m_Dte As HostDTE
    Private ReadOnly m_ProjectItem As HostProjectItem
    Private m_Buffer As HostTextBuffer
    Private m_TextDocument As HostTextDocument
    Private m_Selection As HostTextSelection
    ''' <summary>True once the document is open in the editor.</summary>
    Friend IsOpen As Boolean
    ''' <summary>The code model of a file outside the solution.</summary>
    Friend LooseCodeModel As HostFileCodeModel

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(Document)}
    End Function

    Friend Sub New(dte As HostDTE, fullName As String, projectItem As HostProjectItem)
        m_Dte = dte
        Me.FullName = fullName
        m_ProjectItem = projectItem
    End Sub

    Public ReadOnly Property FullName As String

    Public ReadOnly Property Name As String
        Get
            Return System.IO.Path.GetFileName(FullName)
        End Get
    End Property

    Public ReadOnly Property Path As String
        Get
            Return System.IO.Path.GetDirectoryName(FullName) & System.IO.Path.DirectorySeparatorChar
        End Get
    End Property

    Public ReadOnly Property ProjectItem As HostProjectItem
        Get
            Return m_ProjectItem
        End Get
    End Property

    Public ReadOnly Property DTE As HostDTE
        Get
            Return m_Dte
        End Get
    End Property

    ''' <summary>"Basic", "CSharp", "HTML", "XML", "CSS" or "Plain Text".</summary>
    Public ReadOnly Property Language As String
        Get
            Return LanguageOf(FullName)
        End Get
    End Property

    Friend Shared Function LanguageOf(file As String) As String
        Select Case System.IO.Path.GetExtension(file).ToLowerInvariant()
            Case ".vb" : Return "Basic"
            Case ".cs" : Return "CSharp"
            Case ".jsl" : Return "JSharp"
            Case ".htm", ".html", ".aspx", ".ascx", ".asp", ".master", ".asmx" : Return "HTML"
            Case ".css" : Return "CSS"
            Case ".xml", ".xsd", ".xslt", ".config", ".resx", ".vbproj", ".csproj", ".addin" : Return "XML"
            Case Else : Return "Plain Text"
        End Select
    End Function

    Public ReadOnly Property Kind As String
        Get
            Return "{8E7B96A8-E33D-11D0-A6D5-00C04FB67F6A}"
        End Get
    End Property

    Public ReadOnly Property Type As String
        Get
            Return "Text"
        End Get
    End Property

    ''' <summary>
    ''' Always True in this stub, unlike Visual Studio, where Saved is False while the document has
    ''' unsaved changes.
    ''' </summary>
    Public ReadOnly Property Saved As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Always False in this stub, whatever the file's attributes; Visual Studio reports True for a
    ''' document that cannot be edited.
    ''' </summary>
    Public ReadOnly Property [ReadOnly] As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>The text as read from disk.</summary>
    Public ReadOnly Property Buffer As HostTextBuffer
        Get
            If m_Buffer Is Nothing Then m_Buffer = New HostTextBuffer(System.IO.File.ReadAllText(FullName))
            Return m_Buffer
        End Get
    End Property

    Public ReadOnly Property TextDocument As HostTextDocument
        Get
            If m_TextDocument Is Nothing Then m_TextDocument = New HostTextDocument(Me)
            Return m_TextDocument
        End Get
    End Property

    Public ReadOnly Property Selection As HostTextSelection
        Get
            If m_Selection Is Nothing Then m_Selection = New HostTextSelection(Me)
            Return m_Selection
        End Get
    End Property

    ''' <summary>Object("TextDocument") gives the TextDocument.</summary>
    Public Function [Object](Optional ModelKind As String = "") As Object
        Return TextDocument
    End Function

    Public Sub Activate()
        IsOpen = True
        m_Dte.m_ActiveDocument = Me
        m_Dte.m_ExplorerActive = False
    End Sub

    ''' <summary>
    ''' Ignores Save, never writes or prompts, and always reports success; in Visual Studio, Close
    ''' prompts by default when there are unsaved changes, and it saves or discards them as Save
    ''' asks.
    ''' </summary>
    Public Function Close(Optional Save As vsSaveChanges = vsSaveChanges.vsSaveChangesPrompt) As vsSaveStatus
        IsOpen = False
        If m_Dte.m_ActiveDocument Is Me Then m_Dte.m_ActiveDocument = Nothing
        Return vsSaveStatus.vsSaveSucceeded
    End Function
End Class

''' <summary>Document.Object("TextDocument").</summary>
Public Class HostTextDocument
    Inherits StandIn

    Friend ReadOnly Doc As HostDocument

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(TextDocument)}
    End Function

    Friend Sub New(doc As HostDocument)
        Me.Doc = doc
    End Sub

    Public ReadOnly Property Parent As HostDocument
        Get
            Return Doc
        End Get
    End Property

    Public ReadOnly Property DTE As HostDTE
        Get
            Return Doc.DTE
        End Get
    End Property

    Public ReadOnly Property Language As String
        Get
            Return Doc.Language
        End Get
    End Property

    Public ReadOnly Property Type As String
        Get
            Return "Text"
        End Get
    End Property

    Public ReadOnly Property StartPoint As HostTextPoint
        Get
            Return New HostTextPoint(Doc, 1, 1)
        End Get
    End Property

    Public ReadOnly Property EndPoint As HostTextPoint
        Get
            Dim b As HostTextBuffer = Doc.Buffer
            Return New HostTextPoint(Doc, b.LineCount, b.LineLength(b.LineCount) + 1)
        End Get
    End Property

    Public ReadOnly Property Selection As HostTextSelection
        Get
            Return Doc.Selection
        End Get
    End Property

    Public Function CreateEditPoint(Optional TextPoint As Object = Nothing) As HostTextPoint
        Dim p As HostTextPoint = TryCast(TextPoint, HostTextPoint)
        If p Is Nothing Then Return New HostTextPoint(Doc, 1, 1)
        Return New HostTextPoint(Doc, p.Line, p.LineCharOffset)
    End Function
End Class

''' <summary>A place in a document: TextPoint, VirtualPoint and EditPoint (which can move).</summary>
Public Class HostTextPoint
    Inherits StandIn

    Friend ReadOnly Doc As HostDocument
    Private m_Line As Integer
    Private m_Col As Integer

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(TextPoint), GetType(EditPoint), GetType(VirtualPoint), GetType(EnvDTE80.EditPoint2)}
    End Function

    Friend Sub New(doc As HostDocument, line As Integer, col As Integer)
        Me.Doc = doc
        m_Line = line
        m_Col = col
    End Sub

    Private ReadOnly Property Buf As HostTextBuffer
        Get
            Return Doc.Buffer
        End Get
    End Property

    Public ReadOnly Property Line As Integer
        Get
            Return m_Line
        End Get
    End Property

    Public ReadOnly Property LineCharOffset As Integer
        Get
            Return m_Col
        End Get
    End Property

    ''' <summary>
    ''' Always equals LineCharOffset in this stub; Visual Studio's DisplayColumn expands tabs to the
    ''' tab size, so after a tab it is larger than the character offset.
    ''' </summary>
    Public ReadOnly Property DisplayColumn As Integer
        Get
            Return m_Col
        End Get
    End Property

    Public ReadOnly Property AbsoluteCharOffset As Integer
        Get
            Return Buf.Absolute(m_Line, m_Col)
        End Get
    End Property

    Public ReadOnly Property LineLength As Integer
        Get
            Return Buf.LineLength(m_Line)
        End Get
    End Property

    Public ReadOnly Property AtStartOfDocument As Boolean
        Get
            Return m_Line = 1 AndAlso m_Col = 1
        End Get
    End Property

    Public ReadOnly Property AtEndOfDocument As Boolean
        Get
            Return m_Line = Buf.LineCount AndAlso m_Col > Buf.LineLength(m_Line)
        End Get
    End Property

    Public ReadOnly Property AtStartOfLine As Boolean
        Get
            Return m_Col = 1
        End Get
    End Property

    Public ReadOnly Property AtEndOfLine As Boolean
        Get
            Return m_Col > Buf.LineLength(m_Line)
        End Get
    End Property

    Public ReadOnly Property Parent As HostTextDocument
        Get
            Return Doc.TextDocument
        End Get
    End Property

    Public ReadOnly Property DTE As HostDTE
        Get
            Return Doc.DTE
        End Get
    End Property

    ''' <summary>The innermost code element of that kind around this point, or Nothing.</summary>
    Public ReadOnly Property CodeElement(Scope As vsCMElement) As HostCodeElement
        Get
            Dim fcm As HostFileCodeModel = HostFileCodeModel.ForDocument(Doc)
            If fcm Is Nothing Then Return Nothing
            Return fcm.ElementAt(m_Line, m_Col, Scope)
        End Get
    End Property

    Public Function CreateEditPoint() As HostTextPoint
        Return New HostTextPoint(Doc, m_Line, m_Col)
    End Function

    Public Function EqualTo(Point As HostTextPoint) As Boolean
        Return AbsoluteCharOffset = Point.AbsoluteCharOffset
    End Function

    Public Function GreaterThan(Point As HostTextPoint) As Boolean
        Return AbsoluteCharOffset > Point.AbsoluteCharOffset
    End Function

    Public Function LessThan(Point As HostTextPoint) As Boolean
        Return AbsoluteCharOffset < Point.AbsoluteCharOffset
    End Function

    ''' <summary>
    ''' Returns True without scrolling anything; in Visual Studio, TryToShow scrolls the text view
    ''' to bring the point into sight.
    ''' </summary>
    Public Function TryToShow(Optional How As vsPaneShowHow = vsPaneShowHow.vsPaneShowCentered, Optional PointOrCount As Object = Nothing) As Boolean
        Return True
    End Function

    ' ---- EditPoint ----

    ''' <summary>The text from here to a point, or the next (negative: previous) count characters.</summary>
    Public Function GetText(PointOrCount As Object) As String
        Dim p As HostTextPoint = TryCast(PointOrCount, HostTextPoint)
        If p IsNot Nothing Then Return Buf.GetText(m_Line, m_Col, p.Line, p.LineCharOffset)
        Dim l As Integer, c As Integer
        Buf.FromAbsolute(AbsoluteCharOffset + CInt(PointOrCount), l, c)
        Return Buf.GetText(m_Line, m_Col, l, c)
    End Function

    ''' <summary>Lines Start to ExclusiveEnd - 1, joined by vbCrLf.</summary>
    Public Function GetLines(Start As Integer, ExclusiveEnd As Integer) As String
        If ExclusiveEnd <= Start Then Return ""
        Dim last As Integer = Buf.Clamp(ExclusiveEnd - 1)
        Return Buf.GetText(Start, 1, last, Buf.LineLength(last) + 1)
    End Function

    Public Sub MoveToLineAndOffset(Line As Integer, LineOffset As Integer)
        m_Line = Buf.Clamp(Line)
        m_Col = Math.Max(1, Math.Min(LineOffset, Buf.LineLength(m_Line) + 1))
    End Sub

    Public Sub MoveToPoint(Point As HostTextPoint)
        MoveToLineAndOffset(Point.Line, Point.LineCharOffset)
    End Sub

    Public Sub MoveToAbsoluteOffset(Offset As Integer)
        Buf.FromAbsolute(Offset, m_Line, m_Col)
    End Sub

    Public Sub StartOfLine()
        m_Col = 1
    End Sub

    Public Sub EndOfLine()
        m_Col = Buf.LineLength(m_Line) + 1
    End Sub

    Public Sub StartOfDocument()
        m_Line = 1 : m_Col = 1
    End Sub

    Public Sub EndOfDocument()
        m_Line = Buf.LineCount
        EndOfLine()
    End Sub

    Public Sub LineDown(Optional Count As Integer = 1)
        MoveToLineAndOffset(m_Line + Count, m_Col)
    End Sub

    Public Sub LineUp(Optional Count As Integer = 1)
        MoveToLineAndOffset(m_Line - Count, m_Col)
    End Sub

    Public Sub CharRight(Optional Count As Integer = 1)
        MoveToAbsoluteOffset(AbsoluteCharOffset + Count)
    End Sub

    Public Sub CharLeft(Optional Count As Integer = 1)
        MoveToAbsoluteOffset(AbsoluteCharOffset - Count)
    End Sub

    Public Overrides Function ToString() As String
        Return m_Line & "," & m_Col
    End Function
End Class

''' <summary>The caret or selection of a document (anchor and active end).</summary>
Public Class HostTextSelection
    Inherits StandIn

    Friend ReadOnly Doc As HostDocument
    Private m_AnchorLine As Integer = 1, m_AnchorCol As Integer = 1
    Private m_ActiveLine As Integer = 1, m_ActiveCol As Integer = 1

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(TextSelection)}
    End Function

    Friend Sub New(doc As HostDocument)
        Me.Doc = doc
    End Sub

    ''' <summary>Sets the selection (a caret when both ends are the same).</summary>
    Public Sub SetRange(anchorLine As Integer, anchorCol As Integer, activeLine As Integer, activeCol As Integer)
        Dim b As HostTextBuffer = Doc.Buffer
        m_AnchorLine = b.Clamp(anchorLine)
        m_AnchorCol = Math.Max(1, Math.Min(anchorCol, b.LineLength(m_AnchorLine) + 1))
        m_ActiveLine = b.Clamp(activeLine)
        m_ActiveCol = Math.Max(1, Math.Min(activeCol, b.LineLength(m_ActiveLine) + 1))
    End Sub

    Private ReadOnly Property ActiveFirst As Boolean
        Get
            Return m_ActiveLine < m_AnchorLine OrElse (m_ActiveLine = m_AnchorLine AndAlso m_ActiveCol < m_AnchorCol)
        End Get
    End Property

    Public ReadOnly Property ActivePoint As HostTextPoint
        Get
            Return New HostTextPoint(Doc, m_ActiveLine, m_ActiveCol)
        End Get
    End Property

    Public ReadOnly Property AnchorPoint As HostTextPoint
        Get
            Return New HostTextPoint(Doc, m_AnchorLine, m_AnchorCol)
        End Get
    End Property

    Public ReadOnly Property TopPoint As HostTextPoint
        Get
            Return If(ActiveFirst, ActivePoint, AnchorPoint)
        End Get
    End Property

    Public ReadOnly Property BottomPoint As HostTextPoint
        Get
            Return If(ActiveFirst, AnchorPoint, ActivePoint)
        End Get
    End Property

    Public ReadOnly Property TopLine As Integer
        Get
            Return Math.Min(m_ActiveLine, m_AnchorLine)
        End Get
    End Property

    Public ReadOnly Property BottomLine As Integer
        Get
            Return Math.Max(m_ActiveLine, m_AnchorLine)
        End Get
    End Property

    Public ReadOnly Property CurrentLine As Integer
        Get
            Return m_ActiveLine
        End Get
    End Property

    Public ReadOnly Property CurrentColumn As Integer
        Get
            Return m_ActiveCol
        End Get
    End Property

    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return m_ActiveLine = m_AnchorLine AndAlso m_ActiveCol = m_AnchorCol
        End Get
    End Property

    Public ReadOnly Property IsActiveEndGreater As Boolean
        Get
            Return Not ActiveFirst
        End Get
    End Property

    Public ReadOnly Property Text As String
        Get
            Return Doc.Buffer.GetText(m_AnchorLine, m_AnchorCol, m_ActiveLine, m_ActiveCol)
        End Get
    End Property

    Public ReadOnly Property Parent As HostTextDocument
        Get
            Return Doc.TextDocument
        End Get
    End Property

    Public ReadOnly Property DTE As HostDTE
        Get
            Return Doc.DTE
        End Get
    End Property

    Public Sub MoveToLineAndOffset(Line As Integer, Offset As Integer, Optional Extend As Boolean = False)
        If Extend Then
            SetRange(m_AnchorLine, m_AnchorCol, Line, Offset)
        Else
            SetRange(Line, Offset, Line, Offset)
        End If
    End Sub

    Public Sub GotoLine(Line As Integer, Optional [Select] As Boolean = False)
        If [Select] Then
            SetRange(Line, 1, Line, Doc.Buffer.LineLength(Line) + 1)
        Else
            SetRange(Line, 1, Line, 1)
        End If
    End Sub

    Public Sub SelectAll()
        Dim b As HostTextBuffer = Doc.Buffer
        SetRange(1, 1, b.LineCount, b.LineLength(b.LineCount) + 1)
    End Sub
End Class

''' <summary>DTE.SelectedItems: what is selected in the Solution Explorer.</summary>
Public Class HostSelectedItems
    Inherits StandIn

    Private ReadOnly m_Dte As HostDTE
    Friend ReadOnly List As New List(Of HostSelectedItem)

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(SelectedItems)}
    End Function

    Friend Sub New(dte As HostDTE)
        m_Dte = dte
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    Public Function Item(index As Object) As HostSelectedItem
        Return List(CInt(index) - 1)
    End Function

    Public ReadOnly Property MultiSelect As Boolean
        Get
            Return List.Count > 1
        End Get
    End Property

    Public ReadOnly Property DTE As HostDTE
        Get
            Return m_Dte
        End Get
    End Property

    Public ReadOnly Property Parent As HostDTE
        Get
            Return m_Dte
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator
        Return List.ToArray().GetEnumerator()
    End Function
End Class

''' <summary>One selected project or project item.</summary>
Public Class HostSelectedItem
    Inherits StandIn

    Private ReadOnly m_Items As HostSelectedItems

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(SelectedItem)}
    End Function

    Friend Sub New(items As HostSelectedItems, project As HostProject, projectItem As HostProjectItem)
        m_Items = items
        Me.Project = project
        Me.ProjectItem = projectItem
    End Sub

    ''' <summary>The project when a project is selected, else Nothing.</summary>
    Public ReadOnly Property Project As HostProject
    ''' <summary>The item when a project item is selected, else Nothing.</summary>
    Public ReadOnly Property ProjectItem As HostProjectItem

    Public ReadOnly Property Name As String
        Get
            If Project IsNot Nothing Then Return Project.Name
            Return ProjectItem.Name
        End Get
    End Property

    Public ReadOnly Property Collection As HostSelectedItems
        Get
            Return m_Items
        End Get
    End Property

    Public ReadOnly Property DTE As HostDTE
        Get
            Return m_Items.DTE
        End Get
    End Property
End Class
