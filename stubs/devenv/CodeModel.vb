' A plain stand-in for Visual Studio (part of the host), not Visual Studio's code.
'
' A simple code model read from the source text of Visual Basic and C# files: namespaces,
' classes, modules, structures, interfaces, enums, procedures (Sub / Function / operators /
' constructors) and properties, each with its start and end points, its children and, for
' procedures, its parameters. Visual Basic is read block by block (Namespace ... End Namespace),
' C# by matching braces.
Imports System.Text.RegularExpressions
Imports EnvDTE

''' <summary>ProjectItem.FileCodeModel.</summary>
Public Class HostFileCodeModel
    Inherits StandIn

    Friend ReadOnly Doc As HostDocument
    Private ReadOnly m_ProjectItem As HostProjectItem
    Private m_Elements As HostCodeElements

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(FileCodeModel), GetType(EnvDTE80.FileCodeModel2)}
    End Function

    Friend Sub New(doc As HostDocument, projectItem As HostProjectItem)
        Me.Doc = doc
        m_ProjectItem = projectItem
    End Sub

    ''' <summary>The code model of a document (Nothing when it is not Basic or C#).</summary>
    Friend Shared Function ForDocument(doc As HostDocument) As HostFileCodeModel
        If doc.ProjectItem IsNot Nothing Then Return doc.ProjectItem.FileCodeModel
        If doc.Language <> "Basic" AndAlso doc.Language <> "CSharp" Then Return Nothing
        If doc.LooseCodeModel Is Nothing Then doc.LooseCodeModel = New HostFileCodeModel(doc, Nothing)
        Return doc.LooseCodeModel
    End Function

    Friend ReadOnly Property IsVB As Boolean
        Get
            Return Doc.Language = "Basic"
        End Get
    End Property

    Friend ReadOnly Property RootNamespace As String
        Get
            If m_ProjectItem Is Nothing OrElse Not IsVB Then Return ""
            Return m_ProjectItem.ContainingProject.RootNamespace
        End Get
    End Property

    Public ReadOnly Property CodeElements As HostCodeElements
        Get
            If m_Elements Is Nothing Then
                Dim top As List(Of HostCodeElement)
                If IsVB Then
                    top = New VbCodeReader(Me).Read()
                Else
                    top = New CsCodeReader(Me).Read()
                End If
                m_Elements = New HostCodeElements(top, Me)
            End If
            Return m_Elements
        End Get
    End Property

    Public ReadOnly Property Language As String
        Get
            Return If(IsVB, CodeModelLanguageConstants.vsCMLanguageVB, CodeModelLanguageConstants.vsCMLanguageCSharp)
        End Get
    End Property

    Public ReadOnly Property Parent As HostProjectItem
        Get
            Return m_ProjectItem
        End Get
    End Property

    Friend ReadOnly Property ProjectItem As HostProjectItem
        Get
            Return m_ProjectItem
        End Get
    End Property

    Public ReadOnly Property DTE As HostDTE
        Get
            Return Doc.DTE
        End Get
    End Property

    ''' <summary>The innermost element of that kind around the point; throws when there is none.</summary>
    Public Function CodeElementFromPoint(Point As HostTextPoint, Scope As vsCMElement) As HostCodeElement
        Dim e As HostCodeElement = ElementAt(Point.Line, Point.LineCharOffset, Scope)
        If e Is Nothing Then Throw New System.Runtime.InteropServices.COMException("No code element of that kind at this point.", &H80004005)
        Return e
    End Function

    ''' <summary>The innermost element of that kind whose lines contain the line, or Nothing.</summary>
    Friend Function ElementAt(line As Integer, col As Integer, scope As vsCMElement) As HostCodeElement
        Dim best As HostCodeElement = Nothing
        For Each e As HostCodeElement In CodeElements.AllElements()
            ' Only lines are compared and the col argument is never read, so any point on an
            ' element's lines counts as inside it; Visual Studio's CodeElementFromPoint tests the
            ' full position, line and column, against each element's range.
            If e.Kind = scope AndAlso e.StartLine <= line AndAlso line <= e.EndLine Then
                If best Is Nothing OrElse e.StartLine >= best.StartLine AndAlso e.EndLine <= best.EndLine Then best = e
            End If
        Next
        Return best
    End Function
End Class

''' <summary>Project.CodeModel: the language and the top-level elements of all its files.</summary>
Public Class HostCodeModel
    Inherits StandIn

    Private ReadOnly m_Project As HostProject

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(CodeModel), GetType(EnvDTE80.CodeModel2)}
    End Function

    Friend Sub New(project As HostProject)
        m_Project = project
    End Sub

    Public ReadOnly Property Language As String
        Get
            Return If(m_Project.IsVB, CodeModelLanguageConstants.vsCMLanguageVB, CodeModelLanguageConstants.vsCMLanguageCSharp)
        End Get
    End Property

    Public ReadOnly Property IsCaseSensitive As Boolean
        Get
            Return Not m_Project.IsVB
        End Get
    End Property

    Public ReadOnly Property CodeElements As HostCodeElements
        Get
            ' Only the top-level elements of the project's own files are gathered, one file's list
            ' appended after another, so a namespace declared in two files is listed twice; Visual
            ' Studio's project code model also lists namespaces and types that come from
            ' referenced assemblies.
            Dim all As New List(Of HostCodeElement)
            For Each i As HostProjectItem In m_Project.Items.AllItems()
                Dim fcm As HostFileCodeModel = i.FileCodeModel
                If fcm IsNot Nothing Then all.AddRange(fcm.CodeElements.List)
            Next
            Return New HostCodeElements(all, Me)
        End Get
    End Property

    Public ReadOnly Property Parent As HostProject
        Get
            Return m_Project
        End Get
    End Property

    Public ReadOnly Property DTE As HostDTE
        Get
            Return m_Project.DTE
        End Get
    End Property
End Class

''' <summary>A list of code elements (CodeElements).</summary>
Public Class HostCodeElements
    Inherits StandIn

    Friend ReadOnly List As List(Of HostCodeElement)
    Private ReadOnly m_Parent As Object

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(CodeElements)}
    End Function

    Friend Sub New(list As List(Of HostCodeElement), parent As Object)
        Me.List = list
        m_Parent = parent
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    ''' <summary>By 1-based index or name.</summary>
    Public Function Item(index As Object) As HostCodeElement
        If TypeOf index Is String Then
            For Each e As HostCodeElement In List
                If String.Equals(e.Name, CStr(index), StringComparison.OrdinalIgnoreCase) Then Return e
            Next
            Throw New ArgumentException("There is no code element '" & CStr(index) & "'.")
        End If
        Return List(CInt(index) - 1)
    End Function

    Public Function GetEnumerator() As IEnumerator
        Return List.ToArray().GetEnumerator()
    End Function

    Public ReadOnly Property Parent As Object
        Get
            Return m_Parent
        End Get
    End Property

    Friend Iterator Function AllElements() As IEnumerable(Of HostCodeElement)
        For Each e As HostCodeElement In List
            Yield e
            For Each c As HostCodeElement In e.ChildElements.AllElements()
                Yield c
            Next
        Next
    End Function
End Class

''' <summary>A code element: namespace, type, procedure, property or parameter.</summary>
Public Class HostCodeElement
    Inherits StandIn

    Friend ReadOnly Model As HostFileCodeModel
    Friend ReadOnly ParentElement As HostCodeElement
    Friend ReadOnly ChildElements As HostCodeElements
    Friend ReadOnly ParameterElements As HostCodeElements
    Friend StartLine As Integer, StartCol As Integer = 1
    Friend HeaderLine As Integer, HeaderCol As Integer = 1
    Friend EndLine As Integer, EndCol As Integer = 1
    ''' <summary>The first and last line inside the block (0 when it has no body).</summary>
    Friend BodyStartLine As Integer, BodyEndLine As Integer
    Friend TypeText As String = ""
    Friend FunctionKindValue As vsCMFunction = vsCMFunction.vsCMFunctionFunction
    Friend AccessValue As vsCMAccess = vsCMAccess.vsCMAccessPublic
    Friend SharedValue As Boolean
    Friend AbstractValue As Boolean

    Protected Overrides Function Interfaces() As System.Type()
        Select Case Kind
            Case vsCMElement.vsCMElementNamespace : Return {GetType(CodeElement), GetType(CodeNamespace)}
            Case vsCMElement.vsCMElementClass, vsCMElement.vsCMElementModule
                Return {GetType(CodeElement), GetType(CodeType), GetType(CodeClass)}
            Case vsCMElement.vsCMElementStruct : Return {GetType(CodeElement), GetType(CodeType), GetType(CodeStruct)}
            Case vsCMElement.vsCMElementInterface : Return {GetType(CodeElement), GetType(CodeType), GetType(CodeInterface)}
            Case vsCMElement.vsCMElementEnum : Return {GetType(CodeElement), GetType(CodeType), GetType(CodeEnum)}
            Case vsCMElement.vsCMElementFunction : Return {GetType(CodeElement), GetType(CodeFunction)}
            Case vsCMElement.vsCMElementProperty : Return {GetType(CodeElement), GetType(CodeProperty)}
            Case vsCMElement.vsCMElementParameter : Return {GetType(CodeElement), GetType(CodeParameter)}
            Case Else : Return {GetType(CodeElement)}
        End Select
    End Function

    Friend Sub New(model As HostFileCodeModel, parent As HostCodeElement, kind As vsCMElement, name As String)
        Me.Model = model
        ParentElement = parent
        Me.Kind = kind
        Me.Name = name
        ChildElements = New HostCodeElements(New List(Of HostCodeElement), Me)
        ParameterElements = New HostCodeElements(New List(Of HostCodeElement), Me)
    End Sub

    Public ReadOnly Property Kind As vsCMElement
    Public ReadOnly Property Name As String

    Public ReadOnly Property FullName As String
        Get
            If Kind = vsCMElement.vsCMElementParameter Then Return Name
            Dim n As String = Name
            If n.StartsWith("Global.", StringComparison.OrdinalIgnoreCase) Then Return n.Substring(7)
            If ParentElement IsNot Nothing Then Return ParentElement.FullName & "." & n
            Dim root As String = Model.RootNamespace
            Return If(root = "", n, root & "." & n)
        End Get
    End Property

    Public ReadOnly Property StartPoint As HostTextPoint
        Get
            Return New HostTextPoint(Model.Doc, StartLine, StartCol)
        End Get
    End Property

    Public ReadOnly Property EndPoint As HostTextPoint
        Get
            Return New HostTextPoint(Model.Doc, EndLine, EndCol)
        End Get
    End Property

    ''' <summary>Whole (default, with attributes), Header / Name (the declaration), Body (inside the block).</summary>
    Public Function GetStartPoint(Optional Part As vsCMPart = vsCMPart.vsCMPartWholeWithAttributes) As HostTextPoint
        Select Case Part
            Case vsCMPart.vsCMPartBody, vsCMPart.vsCMPartNavigate
                If BodyStartLine > 0 Then Return New HostTextPoint(Model.Doc, BodyStartLine, 1)
                Return New HostTextPoint(Model.Doc, HeaderLine, HeaderCol)
            Case vsCMPart.vsCMPartWholeWithAttributes, vsCMPart.vsCMPartAttributesWithDelimiter, vsCMPart.vsCMPartAttributes
                Return StartPoint
            Case Else
                Return New HostTextPoint(Model.Doc, HeaderLine, HeaderCol)
        End Select
    End Function

    Public Function GetEndPoint(Optional Part As vsCMPart = vsCMPart.vsCMPartWholeWithAttributes) As HostTextPoint
        If (Part = vsCMPart.vsCMPartBody OrElse Part = vsCMPart.vsCMPartBodyWithDelimiter) AndAlso BodyStartLine > 0 Then
            Return New HostTextPoint(Model.Doc, BodyEndLine + 1, 1)
        End If
        Return EndPoint
    End Function

    Public ReadOnly Property Children As HostCodeElements
        Get
            Return ChildElements
        End Get
    End Property

    Public ReadOnly Property Members As HostCodeElements
        Get
            Return ChildElements
        End Get
    End Property

    Public ReadOnly Property Parameters As HostCodeElements
        Get
            Return ParameterElements
        End Get
    End Property

    ''' <summary>The enclosing element, or the file's code model for a top-level element.</summary>
    Public ReadOnly Property Parent As Object
        Get
            If ParentElement IsNot Nothing Then Return ParentElement
            Return Model
        End Get
    End Property

    Public ReadOnly Property Collection As HostCodeElements
        Get
            If ParentElement Is Nothing Then Return Model.CodeElements
            If Kind = vsCMElement.vsCMElementParameter Then Return ParentElement.ParameterElements
            Return ParentElement.ChildElements
        End Get
    End Property

    ''' <summary>The namespace element around a type, or Nothing.</summary>
    Public ReadOnly Property [Namespace] As HostCodeElement
        Get
            Dim p As HostCodeElement = ParentElement
            While p IsNot Nothing AndAlso p.Kind <> vsCMElement.vsCMElementNamespace
                p = p.ParentElement
            End While
            Return p
        End Get
    End Property

    Public ReadOnly Property ProjectItem As HostProjectItem
        Get
            Return Model.ProjectItem
        End Get
    End Property

    Public ReadOnly Property Language As String
        Get
            Return Model.Language
        End Get
    End Property

    Public ReadOnly Property DTE As HostDTE
        Get
            Return Model.DTE
        End Get
    End Property

    Public ReadOnly Property InfoLocation As vsCMInfoLocation
        Get
            Return vsCMInfoLocation.vsCMInfoLocationProject
        End Get
    End Property

    Public ReadOnly Property IsCodeType As Boolean
        Get
            Select Case Kind
                Case vsCMElement.vsCMElementClass, vsCMElement.vsCMElementModule, vsCMElement.vsCMElementStruct,
                     vsCMElement.vsCMElementInterface, vsCMElement.vsCMElementEnum
                    Return True
            End Select
            Return False
        End Get
    End Property

    Public ReadOnly Property Access As vsCMAccess
        Get
            Return AccessValue
        End Get
    End Property

    Public ReadOnly Property IsShared As Boolean
        Get
            Return SharedValue
        End Get
    End Property

    Public ReadOnly Property MustImplement As Boolean
        Get
            Return AbstractValue
        End Get
    End Property

    Public ReadOnly Property IsAbstract As Boolean
        Get
            Return AbstractValue
        End Get
    End Property

    Public ReadOnly Property FunctionKind As vsCMFunction
        Get
            Return FunctionKindValue
        End Get
    End Property

    ''' <summary>The type of a procedure, property or parameter.</summary>
    Public ReadOnly Property Type As HostCodeTypeRef
        Get
            Return New HostCodeTypeRef(Me, TypeText)
        End Get
    End Property

    ''' <summary>
    ''' Always empty in this stub, while Visual Studio returns the element's documentation comment
    ''' as XML text.
    ''' </summary>
    Public ReadOnly Property DocComment As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Always empty in this stub, while Visual Studio returns the text of the ordinary comment
    ''' attached to the element.
    ''' </summary>
    Public ReadOnly Property Comment As String
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property IsOverloaded As Boolean
        Get
            If ParentElement Is Nothing Then Return False
            Return ParentElement.ChildElements.List.Where(Function(e) e.Kind = Kind AndAlso e.Name = Name).Count() > 1
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Kind.ToString() & " " & FullName & " (" & StartLine & "-" & EndLine & ")"
    End Function
End Class

''' <summary>CodeTypeRef: a type as written.</summary>
Public Class HostCodeTypeRef
    Inherits StandIn

    Private ReadOnly m_Parent As HostCodeElement

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(CodeTypeRef)}
    End Function

    Friend Sub New(parent As HostCodeElement, text As String)
        m_Parent = parent
        AsString = text
    End Sub

    Public ReadOnly Property AsString As String

    ''' <summary>
    ''' Returns the type exactly as written, for example "Integer" or an unqualified "List(Of
    ''' String)"; Visual Studio's AsFullName gives the fully qualified name, such as System.Int32.
    ''' </summary>
    Public ReadOnly Property AsFullName As String
        Get
            Return AsString
        End Get
    End Property

    Public ReadOnly Property Parent As HostCodeElement
        Get
            Return m_Parent
        End Get
    End Property

    Public ReadOnly Property TypeKind As vsCMTypeRef
        Get
            ' The kind comes from the lower-cased spelling alone, so only the spellings listed
            ' count as built-in types. "System.Int64" or "Integer?" falls through to
            ' vsCMTypeRefCodeType, or to vsCMTypeRefArray when it ends in a bracket. Visual Studio
            ' resolves the type instead and reports the built-in kind.
            Select Case AsString.ToLowerInvariant()
                Case "" , "void" : Return vsCMTypeRef.vsCMTypeRefVoid
                Case "integer", "int", "int32", "system.int32" : Return vsCMTypeRef.vsCMTypeRefInt
                Case "long", "int64" : Return vsCMTypeRef.vsCMTypeRefLong
                Case "short", "int16" : Return vsCMTypeRef.vsCMTypeRefShort
                Case "string", "system.string" : Return vsCMTypeRef.vsCMTypeRefString
                Case "boolean", "bool" : Return vsCMTypeRef.vsCMTypeRefBool
                Case "double" : Return vsCMTypeRef.vsCMTypeRefDouble
                Case "single", "float" : Return vsCMTypeRef.vsCMTypeRefFloat
                Case "decimal" : Return vsCMTypeRef.vsCMTypeRefDecimal
                Case "byte" : Return vsCMTypeRef.vsCMTypeRefByte
                Case "char" : Return vsCMTypeRef.vsCMTypeRefChar
                Case "object" : Return vsCMTypeRef.vsCMTypeRefObject
                Case Else
                    If AsString.EndsWith(")") OrElse AsString.EndsWith("]") Then Return vsCMTypeRef.vsCMTypeRefArray
                    Return vsCMTypeRef.vsCMTypeRefCodeType
            End Select
        End Get
    End Property

    Public ReadOnly Property DTE As HostDTE
        Get
            Return m_Parent.DTE
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return AsString
    End Function
End Class

''' <summary>Reads the code elements of a Visual Basic file.</summary>
Friend Class VbCodeReader
    Private ReadOnly m_Model As HostFileCodeModel
    Private ReadOnly m_Lines As String()

    ''' <summary>A logical line: the text without comments, joined over continuations.</summary>
    Private Class Statement
        Public Text As String
        Public FirstLine As Integer
        Public LastLine As Integer
        Public AttributeOnly As Boolean
    End Class

    ''' <summary>An open block: its keyword and the element it makes (or Nothing).</summary>
    Private Class Block
        Public Keyword As String
        Public Element As HostCodeElement
        Public IsLambda As Boolean
    End Class

    Private Const MODS As String = "Public|Private|Protected|Friend|Shared|Shadows|Overrides|Overridable|NotOverridable|MustOverride|MustInherit|NotInheritable|Partial|Overloads|ReadOnly|WriteOnly|Default|WithEvents|Widening|Narrowing|Static|Async|Iterator|Custom"
    Private Shared ReadOnly s_Decl As New Regex("^((?:(?:" & MODS & ")\s+)*)(Namespace|Class|Module|Structure|Interface|Enum|Sub|Function|Property|Operator|Event|Declare|Delegate)\b\s*(.*)$", RegexOptions.IgnoreCase)
    Private Shared ReadOnly s_End As New Regex("^End\s+(Namespace|Class|Module|Structure|Interface|Enum|Sub|Function|Property|Operator|Event|Get|Set|AddHandler|RemoveHandler|RaiseEvent)\b", RegexOptions.IgnoreCase)
    Private Shared ReadOnly s_Accessor As New Regex("^(?:(?:Public|Private|Protected|Friend)\s+)*(Get|Set|AddHandler|RemoveHandler|RaiseEvent)\b", RegexOptions.IgnoreCase)
    Private Shared ReadOnly s_Lambda As New Regex("\b(Sub|Function)\s*\(([^()]|\([^()]*\))*\)\s*(As\s+[\w.]+(\([^()]*\))?\s*)?$", RegexOptions.IgnoreCase)

    Friend Sub New(model As HostFileCodeModel)
        m_Model = model
        m_Lines = model.Doc.Buffer.Lines
    End Sub

    Friend Function Read() As List(Of HostCodeElement)
        Dim statements As List(Of Statement) = ReadStatements()
        Dim top As New List(Of HostCodeElement)
        Dim stack As New List(Of Block)
        Dim attrStart As Integer = 0

        For si As Integer = 0 To statements.Count - 1
            Dim st As Statement = statements(si)
            If st.AttributeOnly Then
                If attrStart = 0 Then attrStart = st.FirstLine
                Continue For
            End If
            Dim s As String = st.Text
            Dim startLine As Integer = If(attrStart > 0, attrStart, st.FirstLine)
            attrStart = 0
            Dim current As Block = If(stack.Count > 0, stack(stack.Count - 1), Nothing)
            Dim inBody As Boolean = current IsNot Nothing AndAlso
                (current.IsLambda OrElse {"Sub", "Function", "Operator", "Get", "Set", "AddHandler", "RemoveHandler", "RaiseEvent"}.Contains(current.Keyword, StringComparer.OrdinalIgnoreCase))

            Dim mEnd As Match = s_End.Match(s)
            If mEnd.Success Then
                Dim kw As String = mEnd.Groups(1).Value
                ' Close up to the matching block.
                For k As Integer = stack.Count - 1 To 0 Step -1
                    If String.Equals(stack(k).Keyword, kw, StringComparison.OrdinalIgnoreCase) Then
                        For j As Integer = stack.Count - 1 To k Step -1
                            Close(stack(j), st.LastLine)
                            stack.RemoveAt(j)
                        Next
                        Exit For
                    End If
                Next
                Continue For
            End If

            If inBody Then
                If s_Lambda.IsMatch(s) Then
                    Dim kw As String = s_Lambda.Match(s).Groups(1).Value
                    stack.Add(New Block With {.Keyword = kw, .IsLambda = True})
                End If
                Continue For
            End If

            If current IsNot Nothing AndAlso (String.Equals(current.Keyword, "Property", StringComparison.OrdinalIgnoreCase) OrElse
                                              String.Equals(current.Keyword, "Event", StringComparison.OrdinalIgnoreCase)) Then
                Dim ma As Match = s_Accessor.Match(s)
                If ma.Success Then stack.Add(New Block With {.Keyword = ma.Groups(1).Value})
                Continue For
            End If
            ' Enum members give no elements in this stub, while Visual Studio lists each enum
            ' member as a variable element among the enum's children.
            If current IsNot Nothing AndAlso String.Equals(current.Keyword, "Enum", StringComparison.OrdinalIgnoreCase) Then Continue For

            Dim m As Match = s_Decl.Match(s)
            ' Any other statement, such as a field, a Dim or an Imports line, gives no element
            ' here; Visual Studio's code model lists fields as variable elements and Imports
            ' statements as import elements.
            If Not m.Success Then Continue For
            Dim mods As String = m.Groups(1).Value
            Dim keyword As String = m.Groups(2).Value
            Dim rest As String = m.Groups(3).Value
            Dim parentEl As HostCodeElement = Nothing
            For k As Integer = stack.Count - 1 To 0 Step -1
                If stack(k).Element IsNot Nothing Then parentEl = stack(k).Element : Exit For
            Next
            Dim inInterface As Boolean = current IsNot Nothing AndAlso String.Equals(current.Keyword, "Interface", StringComparison.OrdinalIgnoreCase)
            Dim hasMod As Func(Of String, Boolean) = Function(x) Regex.IsMatch(mods, "\b" & x & "\b", RegexOptions.IgnoreCase)

            Dim kind As vsCMElement
            Dim isBlock As Boolean = True
            Select Case keyword.ToLowerInvariant()
                Case "namespace" : kind = vsCMElement.vsCMElementNamespace
                Case "class" : kind = vsCMElement.vsCMElementClass
                Case "module" : kind = vsCMElement.vsCMElementModule
                Case "structure" : kind = vsCMElement.vsCMElementStruct
                Case "interface" : kind = vsCMElement.vsCMElementInterface
                Case "enum" : kind = vsCMElement.vsCMElementEnum
                Case "sub", "function", "operator"
                    kind = vsCMElement.vsCMElementFunction
                    isBlock = Not (inInterface OrElse hasMod("MustOverride"))
                Case "declare"
                    kind = vsCMElement.vsCMElementFunction
                    isBlock = False
                    Dim md As Match = Regex.Match(rest, "^(?:(?:Ansi|Unicode|Auto)\s+)?(Sub|Function)\s+(.*)$", RegexOptions.IgnoreCase)
                    If Not md.Success Then Continue For
                    keyword = md.Groups(1).Value
                    rest = Regex.Replace(md.Groups(2).Value, "\s+Lib\s+""[^""]*""(\s+Alias\s+""[^""]*"")?", "", RegexOptions.IgnoreCase)
                Case "property"
                    kind = vsCMElement.vsCMElementProperty
                    isBlock = Not (inInterface OrElse hasMod("MustOverride")) AndAlso NextIsAccessor(statements, si)
                ' Events give no element in this stub, unlike Visual Studio, which lists them as
                ' event elements. A Custom Event is pushed as a block without an element only so
                ' that its AddHandler, RemoveHandler and RaiseEvent blocks are passed over up to
                ' End Event.
                Case "event"
                    If hasMod("Custom") Then stack.Add(New Block With {.Keyword = "Event"})
                    Continue For
                ' Only Delegate reaches this branch, and it gives no element, whereas Visual
                ' Studio gives a delegate element for each delegate declaration.
                Case Else
                    Continue For
            End Select

            Dim name As String
            Dim afterName As String
            If kind = vsCMElement.vsCMElementFunction AndAlso String.Equals(keyword, "Operator", StringComparison.OrdinalIgnoreCase) Then
                Dim mo As Match = Regex.Match(rest, "^(\S+?)\s*(\(.*)$")
                name = If(mo.Success, mo.Groups(1).Value, rest.Trim())
                afterName = If(mo.Success, mo.Groups(2).Value, "")
            Else
                Dim mn As Match = Regex.Match(rest, "^\[?([\w.]+)\]?\s*(.*)$")
                If Not mn.Success Then Continue For
                name = mn.Groups(1).Value
                afterName = mn.Groups(2).Value
            End If

            Dim el As New HostCodeElement(m_Model, parentEl, kind, name)
            el.StartLine = startLine
            el.StartCol = FirstColumn(startLine)
            el.HeaderLine = st.FirstLine
            el.HeaderCol = FirstColumn(st.FirstLine)
            el.EndLine = st.LastLine
            el.EndCol = m_Lines(st.LastLine - 1).TrimEnd().Length + 1
            el.SharedValue = hasMod("Shared") OrElse kind = vsCMElement.vsCMElementModule OrElse
                (current IsNot Nothing AndAlso String.Equals(current.Keyword, "Module", StringComparison.OrdinalIgnoreCase))
            el.AbstractValue = hasMod("MustOverride") OrElse hasMod("MustInherit") OrElse inInterface
            el.AccessValue = AccessOf(mods, kind, current)
            If kind = vsCMElement.vsCMElementFunction OrElse kind = vsCMElement.vsCMElementProperty Then
                ReadSignature(el, keyword, afterName)
            End If

            If parentEl Is Nothing Then top.Add(el) Else parentEl.ChildElements.List.Add(el)
            If isBlock Then
                el.BodyStartLine = st.LastLine + 1
                stack.Add(New Block With {.Keyword = keyword, .Element = el})
            End If
        Next
        ' Blocks left open end with the file.
        For j As Integer = stack.Count - 1 To 0 Step -1
            Close(stack(j), m_Lines.Length)
        Next
        Return top
    End Function

    Private Sub Close(b As Block, endLine As Integer)
        If b.Element Is Nothing Then Return
        b.Element.EndLine = endLine
        b.Element.EndCol = m_Lines(endLine - 1).TrimEnd().Length + 1
        b.Element.BodyEndLine = endLine - 1
        If b.Element.BodyEndLine < b.Element.BodyStartLine Then b.Element.BodyStartLine = 0
    End Sub

    Private Function NextIsAccessor(statements As List(Of Statement), si As Integer) As Boolean
        For k As Integer = si + 1 To statements.Count - 1
            If statements(k).AttributeOnly Then Continue For
            Return s_Accessor.IsMatch(statements(k).Text)
        Next
        Return False
    End Function

    Private Function FirstColumn(line As Integer) As Integer
        Dim t As String = m_Lines(line - 1)
        Return t.Length - t.TrimStart().Length + 1
    End Function

    Private Shared Function AccessOf(mods As String, kind As vsCMElement, container As Block) As vsCMAccess
        Dim has As Func(Of String, Boolean) = Function(x) Regex.IsMatch(mods, "\b" & x & "\b", RegexOptions.IgnoreCase)
        If has("Protected") AndAlso has("Friend") Then Return vsCMAccess.vsCMAccessProjectOrProtected
        If has("Public") Then Return vsCMAccess.vsCMAccessPublic
        If has("Private") Then Return vsCMAccess.vsCMAccessPrivate
        If has("Protected") Then Return vsCMAccess.vsCMAccessProtected
        If has("Friend") Then Return vsCMAccess.vsCMAccessProject
        Select Case kind
            Case vsCMElement.vsCMElementFunction, vsCMElement.vsCMElementProperty, vsCMElement.vsCMElementNamespace
                Return vsCMAccess.vsCMAccessPublic
        End Select
        Return If(container IsNot Nothing AndAlso container.Element IsNot Nothing AndAlso container.Element.Kind <> vsCMElement.vsCMElementNamespace,
                  vsCMAccess.vsCMAccessPublic, vsCMAccess.vsCMAccessProject)
    End Function

    ''' <summary>Parameters, return type and kind of a procedure or property.</summary>
    Private Sub ReadSignature(el As HostCodeElement, keyword As String, afterName As String)
        Dim s As String = afterName.Trim()
        ' (Of T) after the name is not the parameter list.
        If Regex.IsMatch(s, "^\(\s*Of\b", RegexOptions.IgnoreCase) Then s = s.Substring(Group(s).Length).Trim()
        Dim params As String = ""
        If s.StartsWith("(") Then
            Dim g As String = Group(s)
            params = g.Substring(1, Math.Max(0, g.Length - 2))
            s = s.Substring(g.Length).Trim()
        End If
        For Each p As String In SplitTop(params)
            Dim t As String = Regex.Replace(p, "<[^>]*>", "").Trim()
            t = Regex.Replace(t, "^((Optional|ByVal|ByRef|ParamArray)\s+)+", "", RegexOptions.IgnoreCase)
            If t = "" Then Continue For
            Dim mp As Match = Regex.Match(t, "^\[?(\w+)\]?(\(\s*\))?\??\s*(?:As\s+(.+?))?\s*(=.*)?$", RegexOptions.IgnoreCase)
            If Not mp.Success Then Continue For
            Dim pe As New HostCodeElement(m_Model, el, vsCMElement.vsCMElementParameter, mp.Groups(1).Value)
            pe.TypeText = If(mp.Groups(3).Success, mp.Groups(3).Value.Trim(), "Object") & If(mp.Groups(2).Success, "()", "")
            pe.StartLine = el.HeaderLine : pe.HeaderLine = el.HeaderLine : pe.EndLine = el.HeaderLine
            el.ParameterElements.List.Add(pe)
        Next
        Dim mt As Match = Regex.Match(s, "^As\s+(?:New\s+)?(.+?)(\s*=.*|\s+(Implements|Handles)\b.*)?$", RegexOptions.IgnoreCase)
        If mt.Success Then el.TypeText = Regex.Replace(mt.Groups(1).Value, "^<[^>]*>\s*", "").Trim()
        Select Case keyword.ToLowerInvariant()
            Case "sub"
                el.FunctionKindValue = If(String.Equals(el.Name, "New", StringComparison.OrdinalIgnoreCase),
                                          vsCMFunction.vsCMFunctionConstructor, vsCMFunction.vsCMFunctionSub)
            Case "operator"
                el.FunctionKindValue = vsCMFunction.vsCMFunctionOperator
            Case "property"
                el.FunctionKindValue = vsCMFunction.vsCMFunctionPropertyGet
            Case Else
                el.FunctionKindValue = vsCMFunction.vsCMFunctionFunction
        End Select
    End Sub

    ''' <summary>The parenthesised group at the start of s (with its parentheses).</summary>
    Private Shared Function Group(s As String) As String
        Dim depth As Integer = 0
        Dim inStr As Boolean = False
        For i As Integer = 0 To s.Length - 1
            Dim c As Char = s(i)
            If c = """"c Then inStr = Not inStr
            If inStr Then Continue For
            If c = "("c Then depth += 1
            If c = ")"c Then
                depth -= 1
                If depth = 0 Then Return s.Substring(0, i + 1)
            End If
        Next
        Return s
    End Function

    ''' <summary>Splits at commas outside parentheses, braces and strings.</summary>
    Friend Shared Function SplitTop(s As String) As List(Of String)
        Dim parts As New List(Of String)
        Dim depth As Integer = 0
        Dim inStr As Boolean = False
        Dim start As Integer = 0
        For i As Integer = 0 To s.Length - 1
            Dim c As Char = s(i)
            If c = """"c Then inStr = Not inStr
            If inStr Then Continue For
            Select Case c
                Case "("c, "{"c, "<"c, "["c : depth += 1
                Case ")"c, "}"c, ">"c, "]"c : depth -= 1
                Case ","c
                    If depth = 0 Then parts.Add(s.Substring(start, i - start)) : start = i + 1
            End Select
        Next
        If s.Trim() <> "" Then parts.Add(s.Substring(start))
        Return parts
    End Function

    ''' <summary>The logical lines: comments removed, continuations joined, attributes noted.</summary>
    Private Function ReadStatements() As List(Of Statement)
        Dim list As New List(Of Statement)
        Dim i As Integer = 0
        While i < m_Lines.Length
            Dim first As Integer = i + 1
            Dim text As String = StripComment(m_Lines(i)).TrimEnd()
            While (text.EndsWith(" _") OrElse text = "_") AndAlso i + 1 < m_Lines.Length
                i += 1
                text = text.Substring(0, text.Length - 1) & " " & StripComment(m_Lines(i)).Trim()
                text = text.TrimEnd()
            End While
            ' Implicit continuation: a line ending in a comma or an open parenthesis.
            While (text.EndsWith(",") OrElse text.EndsWith("(")) AndAlso i + 1 < m_Lines.Length
                i += 1
                text &= " " & StripComment(m_Lines(i)).Trim()
                text = text.TrimEnd()
            End While
            Dim st As New Statement With {.FirstLine = first, .LastLine = i + 1}
            Dim t As String = text.Trim()
            If t.StartsWith("<") Then
                Dim rest As String = StripAttributes(t)
                If rest = "" Then st.AttributeOnly = True
                t = rest
            End If
            st.Text = t
            If t <> "" OrElse st.AttributeOnly Then list.Add(st)
            i += 1
        End While
        Return list
    End Function

    Private Shared Function StripAttributes(t As String) As String
        While t.StartsWith("<")
            Dim depth As Integer = 0
            Dim inStr As Boolean = False
            Dim endAt As Integer = -1
            For k As Integer = 0 To t.Length - 1
                Dim c As Char = t(k)
                If c = """"c Then inStr = Not inStr
                If inStr Then Continue For
                If c = "<"c Then depth += 1
                If c = ">"c Then
                    depth -= 1
                    If depth = 0 Then endAt = k : Exit For
                End If
            Next
            If endAt < 0 Then Return t
            t = t.Substring(endAt + 1).Trim()
        End While
        Return t
    End Function

    Private Shared Function StripComment(line As String) As String
        Dim inStr As Boolean = False
        For k As Integer = 0 To line.Length - 1
            Dim c As Char = line(k)
            If c = """"c Then inStr = Not inStr
            If Not inStr AndAlso (c = "'"c OrElse c = ChrW(&H2018) OrElse c = ChrW(&H2019)) Then Return line.Substring(0, k)
        Next
        If Regex.IsMatch(line, "^\s*REM(\s|$)", RegexOptions.IgnoreCase) Then Return ""
        Return line
    End Function
End Class

''' <summary>Reads the code elements of a C# file by matching braces.</summary>
Friend Class CsCodeReader
    Private ReadOnly m_Model As HostFileCodeModel
    Private ReadOnly m_Lines As String()
    Private ReadOnly m_Tokens As New List(Of Token)
    Private m_Pos As Integer

    Private Structure Token
        Public Text As String
        Public Line As Integer
        Public Col As Integer
    End Structure

    Private Enum Ctx
        Space      ' file or namespace: namespaces and types
        TypeBody   ' class, struct, interface: members and nested types
        Other      ' method bodies, accessors, enums, initializers
    End Enum

    Private Shared ReadOnly s_Modifiers As New HashSet(Of String) From {
        "public", "private", "protected", "internal", "static", "virtual", "override", "abstract", "sealed", "readonly",
        "extern", "unsafe", "new", "partial", "async", "const", "volatile", "implicit", "explicit", "required"}

    Friend Sub New(model As HostFileCodeModel)
        m_Model = model
        m_Lines = model.Doc.Buffer.Lines
        Tokenize()
    End Sub

    Friend Function Read() As List(Of HostCodeElement)
        Dim top As New List(Of HostCodeElement)
        m_Pos = 0
        ParseBlock(Ctx.Space, Nothing, Nothing, top)
        Return top
    End Function

    ''' <summary>Reads up to the closing brace of the block (or the end of the file).</summary>
    Private Sub ParseBlock(ctx As Ctx, owner As HostCodeElement, ownerKeyword As String, list As List(Of HostCodeElement))
        Dim header As New List(Of Token)
        While m_Pos < m_Tokens.Count
            Dim t As Token = m_Tokens(m_Pos)
            m_Pos += 1
            If t.Text = "}" Then
                If owner IsNot Nothing Then
                    owner.EndLine = t.Line : owner.EndCol = t.Col + 1
                    owner.BodyEndLine = t.Line - 1
                    If owner.BodyEndLine < owner.BodyStartLine Then owner.BodyStartLine = 0
                End If
                Return
            End If
            If ctx = Ctx.Other Then
                If t.Text = "{" Then ParseBlock(Ctx.Other, Nothing, Nothing, Nothing)
                Continue While
            End If
            If t.Text = "{" Then
                Dim el As HostCodeElement = Nothing
                Dim inner As Ctx = Ctx.Other
                Dim keyword As String = Classify(header, ctx, owner, ownerKeyword, el, inner, True)
                If el IsNot Nothing Then
                    el.BodyStartLine = t.Line + 1
                    list.Add(el)
                    ParseBlock(inner, el, keyword, el.ChildElements.List)
                Else
                    ParseBlock(Ctx.Other, Nothing, Nothing, Nothing)
                End If
                header.Clear()
            ElseIf t.Text = ";" Then
                If header.Count > 0 Then
                    Dim el As HostCodeElement = Nothing
                    Dim inner As Ctx
                    Dim keyword As String = Classify(header, ctx, owner, ownerKeyword, el, inner, False)
                    If el IsNot Nothing Then
                        el.EndLine = t.Line : el.EndCol = t.Col + 1
                        list.Add(el)
                        If keyword = "namespace" Then
                            ' A file-scoped namespace holds the rest of the file.
                            el.BodyStartLine = t.Line + 1
                            ParseBlock(Ctx.Space, el, keyword, el.ChildElements.List)
                            el.EndLine = m_Lines.Length : el.EndCol = m_Lines(m_Lines.Length - 1).Length + 1
                        End If
                    End If
                End If
                header.Clear()
            Else
                header.Add(t)
            End If
        End While
        If owner IsNot Nothing Then
            owner.EndLine = m_Lines.Length
            owner.EndCol = m_Lines(m_Lines.Length - 1).Length + 1
        End If
    End Sub

    ''' <summary>Makes the element a block header (or a statement ending in ';') declares, if any.</summary>
    Private Function Classify(header As List(Of Token), ctx As Ctx, owner As HostCodeElement, ownerKeyword As String,
                              ByRef el As HostCodeElement, ByRef inner As Ctx, isBlock As Boolean) As String
        el = Nothing
        inner = Ctx.Other
        If header.Count = 0 Then Return Nothing
        Dim words As List(Of String) = StripAttributes(header).Select(Function(x) x.Text).ToList()
        Dim first As Token = header(0)

        ' namespace
        Dim ni As Integer = words.IndexOf("namespace")
        If ctx = Ctx.Space AndAlso ni >= 0 Then
            el = NewElement(owner, vsCMElement.vsCMElementNamespace, String.Join("", words.Skip(ni + 1)), first)
            inner = Ctx.Space
            Return "namespace"
        End If

        ' type
        Dim paren As Integer = words.IndexOf("(")
        For k As Integer = 0 To words.Count - 2
            Dim w As String = words(k)
            If paren >= 0 AndAlso k > paren Then Exit For
            If Not {"class", "struct", "interface", "enum", "record"}.Contains(w) Then Continue For
            If k > 0 AndAlso (words(k - 1) = ":" OrElse words(k - 1) = ",") Then Continue For
            Dim nameAt As Integer = k + 1
            If w = "record" AndAlso (words(nameAt) = "struct" OrElse words(nameAt) = "class") Then nameAt += 1
            If nameAt >= words.Count Then Exit For
            Dim kind As vsCMElement
            Select Case w
                Case "struct" : kind = vsCMElement.vsCMElementStruct
                Case "interface" : kind = vsCMElement.vsCMElementInterface
                Case "enum" : kind = vsCMElement.vsCMElementEnum
                Case Else : kind = If(nameAt > k + 1 AndAlso words(k + 1) = "struct", vsCMElement.vsCMElementStruct, vsCMElement.vsCMElementClass)
            End Select
            el = NewElement(owner, kind, words(nameAt), first)
            el.AccessValue = AccessOf(words, If(owner Is Nothing OrElse owner.Kind = vsCMElement.vsCMElementNamespace, vsCMAccess.vsCMAccessProject, vsCMAccess.vsCMAccessPrivate))
            el.SharedValue = words.Contains("static")
            el.AbstractValue = words.Contains("abstract")
            ' Enum bodies are read as Other, so their members give no element; Visual Studio lists
            ' enum members as variable children of the enum.
            inner = If(kind = vsCMElement.vsCMElementEnum, Ctx.Other, Ctx.TypeBody)
            Return w
        Next
        ' At file or namespace level, anything that is neither a namespace nor a type gives no
        ' element, a using directive among them; Visual Studio's code model lists using directives
        ' as import elements.
        If ctx <> Ctx.TypeBody Then Return Nothing
        ' Delegates and events give no element in this stub, while Visual Studio reports delegate
        ' and event elements for them.
        If words.Contains("delegate") OrElse words.Contains("event") Then Return Nothing

        Dim eq As Integer = words.IndexOf("=")
        Dim arrow As Integer = words.IndexOf("=>")
        Dim defaultAccess As vsCMAccess = If(ownerKeyword = "interface", vsCMAccess.vsCMAccessPublic, vsCMAccess.vsCMAccessPrivate)
        If paren >= 0 AndAlso (eq < 0 OrElse paren < eq) AndAlso (arrow < 0 OrElse paren < arrow) Then
            ' a method, constructor, destructor or operator
            Dim nameAt As Integer = paren - 1
            If nameAt >= 0 AndAlso words(nameAt) = ">" Then
                Dim depth As Integer = 0
                For k As Integer = nameAt To 0 Step -1
                    If words(k) = ">" Then depth += 1
                    If words(k) = "<" Then depth -= 1
                    If depth = 0 Then nameAt = k - 1 : Exit For
                Next
            End If
            If nameAt < 0 Then Return Nothing
            Dim name As String = words(nameAt)
            Dim fk As vsCMFunction = vsCMFunction.vsCMFunctionFunction
            Dim typeEnd As Integer = nameAt
            If nameAt > 0 AndAlso words(nameAt - 1) = "operator" Then
                name = "operator " & name : fk = vsCMFunction.vsCMFunctionOperator : typeEnd = nameAt - 1
            ElseIf nameAt > 0 AndAlso words(nameAt - 1) = "~" Then
                name = "~" & name : fk = vsCMFunction.vsCMFunctionDestructor : typeEnd = nameAt - 1
            ElseIf owner IsNot Nothing AndAlso name = owner.Name Then
                fk = vsCMFunction.vsCMFunctionConstructor
            End If
            el = NewElement(owner, vsCMElement.vsCMElementFunction, name, first)
            el.FunctionKindValue = fk
            el.TypeText = If(fk = vsCMFunction.vsCMFunctionConstructor, "", TypeBefore(words, typeEnd))
            el.AccessValue = AccessOf(words, defaultAccess)
            el.SharedValue = words.Contains("static")
            el.AbstractValue = words.Contains("abstract") OrElse ownerKeyword = "interface"
            ReadParameters(el, words, paren)
            Return "function"
        End If
        ' Fields, constants included, give no element here; Visual Studio lists them as variable
        ' elements.
        If Not isBlock AndAlso arrow < 0 Then Return Nothing                  ' a field
        If eq >= 0 AndAlso (arrow < 0 OrElse eq < arrow) Then Return Nothing  ' an initializer
        ' a property (or an indexer)
        Dim last As Integer = If(arrow >= 0, arrow - 1, words.Count - 1)
        If last < 0 Then Return Nothing
        Dim pname As String = words(last)
        Dim ptypeEnd As Integer = last
        If pname = "]" Then
            Dim b As Integer = words.LastIndexOf("[", last)
            If b <= 0 Then Return Nothing
            pname = words(b - 1) : ptypeEnd = b - 1
        End If
        If Not Regex.IsMatch(pname, "^@?\w+$") Then Return Nothing
        el = NewElement(owner, vsCMElement.vsCMElementProperty, pname, first)
        el.TypeText = TypeBefore(words, ptypeEnd)
        el.AccessValue = AccessOf(words, defaultAccess)
        el.SharedValue = words.Contains("static")
        el.AbstractValue = words.Contains("abstract") OrElse ownerKeyword = "interface"
        el.FunctionKindValue = vsCMFunction.vsCMFunctionPropertyGet
        Return "property"
    End Function

    Private Function NewElement(owner As HostCodeElement, kind As vsCMElement, name As String, first As Token) As HostCodeElement
        Dim el As New HostCodeElement(m_Model, owner, kind, name)
        el.StartLine = first.Line : el.StartCol = first.Col
        el.HeaderLine = first.Line : el.HeaderCol = first.Col
        el.EndLine = first.Line : el.EndCol = first.Col
        Return el
    End Function

    Private Shared Function StripAttributes(header As List(Of Token)) As List(Of Token)
        Dim r As New List(Of Token)
        Dim depth As Integer = 0
        Dim k As Integer = 0
        ' Leading [..] groups are attributes.
        While k < header.Count AndAlso header(k).Text = "["
            depth = 0
            Do
                If header(k).Text = "[" Then depth += 1
                If header(k).Text = "]" Then depth -= 1
                k += 1
            Loop While k < header.Count AndAlso depth > 0
        End While
        For j As Integer = k To header.Count - 1
            r.Add(header(j))
        Next
        Return r
    End Function

    Private Shared Function AccessOf(words As List(Of String), dflt As vsCMAccess) As vsCMAccess
        If words.Contains("protected") AndAlso words.Contains("internal") Then Return vsCMAccess.vsCMAccessProjectOrProtected
        If words.Contains("public") Then Return vsCMAccess.vsCMAccessPublic
        If words.Contains("private") Then Return vsCMAccess.vsCMAccessPrivate
        If words.Contains("protected") Then Return vsCMAccess.vsCMAccessProtected
        If words.Contains("internal") Then Return vsCMAccess.vsCMAccessProject
        Return dflt
    End Function

    ''' <summary>The type written before a name, modifiers left out.</summary>
    Private Shared Function TypeBefore(words As List(Of String), nameAt As Integer) As String
        Dim k As Integer = 0
        While k < nameAt AndAlso s_Modifiers.Contains(words(k))
            k += 1
        End While
        Return Join(words.Skip(k).Take(nameAt - k))
    End Function

    Private Shared Function Join(ws As IEnumerable(Of String)) As String
        Dim sb As New System.Text.StringBuilder()
        Dim prev As String = ""
        For Each w As String In ws
            If sb.Length > 0 AndAlso Regex.IsMatch(prev, "\w$") AndAlso Regex.IsMatch(w, "^[\w@]") Then sb.Append(" ")
            If prev = "," Then sb.Append(" ")
            sb.Append(w)
            prev = w
        Next
        Return sb.ToString()
    End Function

    Private Sub ReadParameters(el As HostCodeElement, words As List(Of String), paren As Integer)
        Dim depth As Integer = 0
        Dim current As New List(Of String)
        Dim params As New List(Of List(Of String))
        For k As Integer = paren + 1 To words.Count - 1
            Dim w As String = words(k)
            If w = "(" OrElse w = "<" OrElse w = "[" Then depth += 1
            If w = ")" OrElse w = ">" OrElse w = "]" Then
                If depth = 0 AndAlso w = ")" Then Exit For
                depth -= 1
            End If
            If w = "," AndAlso depth = 0 Then params.Add(current) : current = New List(Of String) : Continue For
            current.Add(w)
        Next
        If current.Count > 0 Then params.Add(current)
        For Each p As List(Of String) In params
            Dim ws As New List(Of String)(p)
            ' attributes
            If ws.Count > 0 AndAlso ws(0) = "[" Then
                Dim e As Integer = ws.IndexOf("]")
                ws.RemoveRange(0, e + 1)
            End If
            Dim eqAt As Integer = ws.IndexOf("=")
            If eqAt >= 0 Then ws.RemoveRange(eqAt, ws.Count - eqAt)
            While ws.Count > 0 AndAlso {"ref", "out", "in", "params", "this"}.Contains(ws(0))
                ws.RemoveAt(0)
            End While
            If ws.Count = 0 Then Continue For
            Dim pe As New HostCodeElement(m_Model, el, vsCMElement.vsCMElementParameter, ws(ws.Count - 1))
            pe.TypeText = Join(ws.Take(ws.Count - 1))
            pe.StartLine = el.HeaderLine : pe.HeaderLine = el.HeaderLine : pe.EndLine = el.HeaderLine
            el.ParameterElements.List.Add(pe)
        Next
    End Sub

    ''' <summary>Tokens with their line and column; comments, strings and directives skipped.</summary>
    Private Sub Tokenize()
        Dim inBlockComment As Boolean = False
        Dim inVerbatim As Boolean = False
        For li As Integer = 0 To m_Lines.Length - 1
            Dim s As String = m_Lines(li)
            Dim i As Integer = 0
            If Not inBlockComment AndAlso Not inVerbatim AndAlso s.TrimStart().StartsWith("#") Then Continue For
            While i < s.Length
                Dim c As Char = s(i)
                If inBlockComment Then
                    Dim e As Integer = s.IndexOf("*/", i)
                    If e < 0 Then i = s.Length : Continue While
                    i = e + 2 : inBlockComment = False : Continue While
                End If
                If inVerbatim Then
                    If c = """"c Then
                        If i + 1 < s.Length AndAlso s(i + 1) = """"c Then i += 2 : Continue While
                        inVerbatim = False
                    End If
                    i += 1 : Continue While
                End If
                If Char.IsWhiteSpace(c) Then i += 1 : Continue While
                If c = "/"c AndAlso i + 1 < s.Length AndAlso s(i + 1) = "/"c Then Exit While
                If c = "/"c AndAlso i + 1 < s.Length AndAlso s(i + 1) = "*"c Then inBlockComment = True : i += 2 : Continue While
                If (c = "@"c OrElse c = "$"c) AndAlso i + 1 < s.Length AndAlso (s(i + 1) = """"c OrElse s(i + 1) = "@"c OrElse s(i + 1) = "$"c) Then
                    Dim q As Integer = s.IndexOf(""""c, i)
                    If s.Substring(i, q - i).Contains("@") Then
                        inVerbatim = True : i = q + 1 : Continue While
                    End If
                    i = q   ' an interpolated string reads as a plain string
                    c = """"c
                End If
                If c = """"c OrElse c = "'"c Then
                    Dim k As Integer = i + 1
                    While k < s.Length AndAlso s(k) <> c
                        If s(k) = "\"c Then k += 1
                        k += 1
                    End While
                    m_Tokens.Add(New Token With {.Text = "0", .Line = li + 1, .Col = i + 1})
                    i = k + 1 : Continue While
                End If
                If Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "@"c Then
                    Dim k As Integer = i + 1
                    While k < s.Length AndAlso (Char.IsLetterOrDigit(s(k)) OrElse s(k) = "_"c)
                        k += 1
                    End While
                    m_Tokens.Add(New Token With {.Text = s.Substring(i, k - i), .Line = li + 1, .Col = i + 1})
                    i = k : Continue While
                End If
                Dim text As String = c.ToString()
                If c = "="c AndAlso i + 1 < s.Length AndAlso s(i + 1) = ">"c Then text = "=>"
                If c = "."c AndAlso m_Tokens.Count > 0 Then
                    ' Keep dotted names (namespaces, qualified types) together.
                    Dim prev As Token = m_Tokens(m_Tokens.Count - 1)
                    Dim k As Integer = i + 1
                    While k < s.Length AndAlso (Char.IsLetterOrDigit(s(k)) OrElse s(k) = "_"c)
                        k += 1
                    End While
                    If k > i + 1 AndAlso Regex.IsMatch(prev.Text, "\w$") Then
                        prev.Text &= s.Substring(i, k - i)
                        m_Tokens(m_Tokens.Count - 1) = prev
                        i = k : Continue While
                    End If
                End If
                If c = "="c OrElse c = "!"c OrElse c = "<"c OrElse c = ">"c Then
                    If i + 1 < s.Length AndAlso s(i + 1) = "="c AndAlso text <> "=>" Then text &= "="
                End If
                m_Tokens.Add(New Token With {.Text = text, .Line = li + 1, .Col = i + 1})
                i += text.Length
            End While
        Next
    End Sub
End Class
