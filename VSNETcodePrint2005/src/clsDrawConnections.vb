' Records where block keywords (If/End If, Sub/End Sub, braces and the like) fall on the printed
' page and draws connector lines linking each opening keyword, its middle keywords and its closing
' keyword. The parsing methods FilterConnectionKeyword, AnalyseVBStatementForConnections and
' AnalyseSharpStatementForConnections classify each statement and call PushKeyword. PushKeyword
' captures the current g_vsPrinter position on m_ConnectionStack, whose bottom is the outermost
' open block. DrawConnections walks that stack and has DrawConnection turn each closed pair into a
' polyline and pop it; at a page or column break it also draws open stubs to the column edges and
' numbers them. Unstack, UnstackAll and PopKeyword remove entries without drawing them. Option
' Compare Text makes the = and Select Case string tests below case-insensitive, while
' ArrayList.Contains and String.Equals stay case-sensitive.
Option Compare Text
Option Strict Off
Friend Class clsDrawConnections

    '---------------------------------------------------------------------------------------
    ' Module    : clsDrawConnections
    ' DateTime  : 13/03/2005 17:41
    ' Purpose   : Creates and manages the connection array
    '---------------------------------------------------------------------------------------
    '
    Private Const COMPONENT_NAME As String = "clsDrawConnections"

    ''' <summary>
    ''' Entries are clsConnection objects added only by PushKeyword, in the order their keywords
    ''' were printed, so the last index is the most recent. Because the list holds Object, members
    ''' such as .yPos are reached by late binding, which Option Strict Off permits.
    ''' </summary>
    Private m_ConnectionStack As New ArrayList
    ''' <summary>
    ''' Words that may precede a construct name in a declaration. isPairingConstruct blanks them out
    ''' to decide whether a line is nothing but a declaration.
    ''' </summary>
    Private m_ConstructModifiers As New ArrayList
    ''' <summary>
    ''' Construct words isPairingConstruct searches for; the first one found in a statement becomes
    ''' the keyword pushed as a start entry.
    ''' </summary>
    Private m_ConstructNames As New ArrayList

    ''' <summary>
    ''' Offset in printer units. The tick tip at a keyword sits GAP left of the keyword's x, the
    ''' vertical line runs a further GAP left, and endpoints at the page edges sit GAP inside Y1 and
    ''' Y2.
    ''' </summary>
    Private Const GAP As Integer = 48

    ''' <summary>
    ''' X positions of lines entering the current column from the top. Each new value is written
    ''' into the last slot and the array then grows by one, so the last slot is always a free
    ''' placeholder. DrawConnections prints a number beside each and resets the array to one slot.
    ''' </summary>
    Private m_OpenTopConnections(0) As Double
    ''' <summary>
    ''' Same layout as m_OpenTopConnections, for lines leaving at the bottom of the column, one per
    ''' start entry still open at a break.
    ''' </summary>
    Private m_OpenBottomConnections(0) As Double

    ''' <summary>
    ''' Brace state for AnalyseSharpStatementForConnections: whether a "{" should start a connector
    ''' and whether a "}" may close one. The fields persist between calls, so a block can span many
    ''' lines.
    ''' </summary>
    Private m_ExpectingOpenBracket As Boolean = False
    Private m_ExpectingCloseBracket As Boolean = False
    ''' <summary>
    ''' Number of pushed "{" entries not yet matched by a pushed "}".
    ''' </summary>
    Private m_OpenBracketCount As Integer = 0
    ''' <summary>
    ''' Count of "{" seen when none was expected. Each one must be cancelled by a "}" that is then
    ''' ignored, so an unconnected inner block cannot close a connector early.
    ''' </summary>
    Private m_UnwantedOpenBracketCount As Integer = 0
    ''' <summary>
    ''' Backing field for IndentSize, the horizontal step DrawConnection uses when it moves an entry
    ''' left of the start entry above it.
    ''' </summary>
    Private m_IndentSize As Integer

    ''' <summary>
    ''' mvasInProc holds the procedure-heading prefixes that isProcHeader and isDeclaration match.
    ''' The next three hold block-opening and block-closing words; all four are arrays built by
    ''' Initialise.
    ''' </summary>
    Private mvasInProc As Object
    Private mvasInCode As Object
    Private mvasOutProc As Object
    Private mvasOutCode As Object
    Private mbContinued As Boolean
    Private mbIndentProc As Boolean
    Private mbIndentCmt As Boolean
    Private mbIndentCase As Boolean
    Private mbIndentFirst As Boolean
    Private mbAlignEOL As Boolean
    Private miIndentSpaces As Integer
    Private miAlignEOLCol As Integer
    Private miIndents As Integer
    Private miIndentNext As Integer

    ''' <summary>
    ''' Set when AnalyseVBStatementForConnections finds an Interface declaration. It is cleared at
    ''' the start of every call and on an End Interface token.
    ''' </summary>
    Private isInterface As Boolean

    '---------------------------------------------------------------------------------------
    ' Procedure : Initialise
    ' DateTime  : 12/03/2005 09:03
    '---------------------------------------------------------------------------------------
    '
    Public Sub Initialise()
        Dim sModifier As String = ""
        Dim nModIndex As Integer
        Dim nMethodIndex As Integer
        Dim nProcIndex As Integer
        Dim vasModifiers() As String
        Dim vasMethodModifiers() As String
        Dim vasProcedures() As String
        Dim nCnt As Integer

        Try
            ' Initialise adds to these lists without clearing them, so calling it again after New
            ' appends duplicates. Contains lookups give the same answers either way.
            With m_ConstructModifiers
                .Add("Default")
                .Add("Friend")
                .Add("MustOverride")
                .Add("NotInheritable")
                .Add("NotOverridable")
                .Add("Overloads")
                .Add("Overridable")
                .Add("Overrides")
                .Add("Partial")
                .Add("Private")
                .Add("Protected")
                .Add("Public")
                .Add("ReadOnly")
                .Add("Shadows")
                .Add("Shared")
                .Add("WriteOnly")
            End With

            With m_ConstructNames
                .Add("Class")
                .Add("Enum")
                .Add("Function")
                .Add("Get")
                .Add("Interface")
                .Add("Module")
                .Add("Namespace")
                .Add("Property")
                .Add("Set")
                .Add("Structure")
                .Add("Sub")
            End With

            ' Indent settings start at zero indent, with procedures indented and Case not
            ' indented.
            miIndents = 0
            miIndentNext = 0
            mbIndentProc = True
            mbIndentCase = False
            mbIndentFirst = False


            ' Each Split on "," keeps the space that followed the comma. The first piece of the
            ' modifier and method-modifier lists is empty, so a heading with no modifier is also
            ' generated.
            vasModifiers = ", Public, Private, Friend".Split(CChar(","))
            vasMethodModifiers = ", Static ".Split(CChar(","))
            vasProcedures = "Sub, Function, Property Let, Property Get, Property Set, Type, Enum".Split(CChar(","))
            nCnt = 0
            ReDim mvasInProc(1)
            ' The triple loop builds the cross product of 4 modifier pieces, 2 method-modifier
            ' pieces and 7 procedure pieces: 56 strings at indexes 0 to 55, with the modifier
            ' varying slowest. ReDim Preserve grows the array by one slot per string.
            For nModIndex = 0 To UBound(vasModifiers)
                For nMethodIndex = 0 To UBound(vasMethodModifiers)
                    For nProcIndex = 0 To UBound(vasProcedures)
                        ReDim Preserve mvasInProc(nCnt)
                        mvasInProc(nCnt) = CStr(vasModifiers(nModIndex)) & CStr(vasMethodModifiers(nMethodIndex)) & CStr(vasProcedures(nProcIndex))
                        nCnt = nCnt + 1
                    Next
                Next
            Next

            ' Opener and closer word lists, split the same way as the procedure lists above.
            mvasInCode = "If, ElseIf, Else, #If, #ElseIf, #Else, Select Case, Case, With, For, Do, While".Split(CChar(","))
            mvasOutProc = "End Sub, End Function, End Property, End Type, End Enum".Split(CChar(","))
            mvasOutCode = "ElseIf, Else, End If, #ElseIf, #Else, #End If, Case, End Select, End With, Next, Loop, Wend".Split(CChar(","))
            ' This block runs only when mbIndentCase is True; Initialise sets it False just above,
            ' so it does not run from New.
            If mbIndentCase Then
                ReDim Preserve mvasInCode(UBound(mvasInCode) + 1)
                mvasInCode(UBound(mvasInCode)) = "Select Case"
                ReDim Preserve mvasOutCode(UBound(mvasOutCode) + 1)
                mvasOutCode(UBound(mvasOutCode)) = "End Select"
            End If

        Catch e As Exception
            ' A failure is shown in a message box and not rethrown, so the tables may be left
            ' partly built.
            MsgBox("DrawConnections class failed to initalise")
        End Try
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure : isProcHeader
    ' DateTime  : 03/03/2008 08:12
    ' Purpose   : Determine if the current statement is the start of a procedure
    '---------------------------------------------------------------------------------------
    '
    Public Function isProcHeader(ByVal statement As String) As Boolean
        Dim nCnt As Integer
        Dim sTmp As String

        Dim bRetVal As Boolean = False

        ' A blank or whitespace-only statement is never a heading.
        If Trim(statement) = "" Then
            Return bRetVal
        End If

        ' Tries each generated prefix in table order and stops at the first hit. A prefix matches
        ' when the statement starts with it (compared upper-cased) and the next character is a
        ' space or a colon. So "Sub Main()" matches the prefix "Sub", whose next character is a
        ' space, but "Subtotal = 1" does not, because the fourth character is "t".
        For nCnt = LBound(mvasInProc) To UBound(mvasInProc)
            sTmp = UCase(mvasInProc(nCnt))
            If UCase(Left(statement, Len(sTmp))) = sTmp And (Mid(statement, Len(sTmp) + 1, 1) = " " Or Mid(statement, Len(sTmp) + 1, 1) = ":") Then
                bRetVal = True
                Exit For
            End If
        Next

        Return bRetVal

    End Function

    Public Function isDeclaration(ByVal statement As String) As Boolean
        Dim nCnt As Integer
        Dim sTmp As String

        Dim bRetVal As Boolean = False

        ' Uses the same prefix match as isProcHeader but has no blank check. An empty statement
        ' matches nothing, because every prefix ends in a procedure word. The first matching
        ' prefix decides the result.
        For nCnt = LBound(mvasInProc) To UBound(mvasInProc)
            sTmp = UCase(mvasInProc(nCnt))
            If UCase(Left(statement, Len(sTmp))) = sTmp And (Mid(statement, Len(sTmp) + 1, 1) = " " Or Mid(statement, Len(sTmp) + 1, 1) = ":") Then
                ' Headings whose prefix ends in Type or Enum match but return False, so only Sub,
                ' Function and Property headings count. FilterConnectionKeyword handles Type and
                ' Enum through its own cases.
                If Right(sTmp, 4) = "TYPE" Or Right(sTmp, 4) = "ENUM" Then
                    bRetVal = False
                Else
                    bRetVal = True
                End If
                Exit For
            End If
        Next

        Return bRetVal
    End Function

    ''' <summary>
    ''' Determine the indent Size for the Basic language
    ''' </summary>
    ''' <value>Size (integer)</value>
    ''' <returns>Size (integer)</returns>
    Public Property IndentSize() As Integer
        Get
            Return m_IndentSize
        End Get
        Set(ByVal value As Integer)
            m_IndentSize = value
        End Set
    End Property

    Public Sub AdjustCoordinates(ByVal Reason As ConnectionReasons)
        Dim nIndex As Integer
        Dim sSource As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "AdjustCoordinates", "")

            ' With an empty stack there is nothing to move.
            Dim nStart As Integer = m_ConnectionStack.Count - 1
            If nStart = -1 Then Exit Sub

            ' Every pending entry is moved to the top margin and flagged Continued, so when it is
            ' drawn later it begins at the top of the printable area rather than at its earlier y.
            ' GetMargins is called before MarginTop is read.
            For nIndex = nStart To 0 Step -1
                With m_ConnectionStack(nIndex)
                    g_vsPrinter.GetMargins()
                    .yPos = g_vsPrinter.MarginTop
                    .Continued = True
                End With
            Next
        Catch ex As Exception
            ShowError(ex, sSource)
        End Try
    End Sub

    '
    '---------------------------------------------------------------------------------------
    ' Procedure : FilterConnectionKeyword
    ' DateTime  : 13/03/2005 08:46
    ' Purpose   : Apply general filtering for the current language
    '---------------------------------------------------------------------------------------
    '
    Public Sub FilterConnectionKeyword(ByVal SourceLine As String, ByVal Keyword As String)
        Dim sSource As String = ""
        Dim nPos As Long
        Dim nEndPos As Long
        Dim nCurrentPos As Long
        Dim asLines() As String
        Dim sLine As String
        Dim nThenPresent As Long
        Dim sSection As String
        Dim sWord As String
        Dim nIndex As Integer
        Dim asWords() As String
        Dim nStartPos As Integer
        Dim sKeyword As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "FilterConnectionKeyword", "")

            sKeyword = Keyword
            ' Statements are split only at a colon followed by a space, so "a:b" stays one piece.
            ' Each piece is classified in turn.
            asLines = Split(SourceLine, ": ")
            nStartPos = 0
            For nCurrentPos = 0 To UBound(asLines)
                sLine = asLines(nCurrentPos).Trim
                ' A blank piece ends processing of the whole line, not just this statement.
                If sLine = "" Then
                    Exit Sub
                End If
                ' The <% and %> markers are removed so that embedded code starts with its keyword.
                sLine = Trim(Replace(sLine, "<%", ""))
                sLine = Replace(sLine, "%>", "")
                '-----------------------------------------
                'Handle the use of the If( version of the
                'IIf operator in earlier versions of VB.NET
                'to maintain compatibility with earlier
                'versions. This is not required in later
                'versions of VB.NET
                '-----------------------------------------
                sLine = Replace(sLine, "If(", "If (")
                ' Words are split on single spaces, so the first word is the statement's leading
                ' keyword.
                asWords = Split(sLine, " ")
                'Must have at least 1 word
                If UBound(asWords) < 0 Then Exit Sub
                sSection = asWords(0)

                ' Keyword gates only the first statement: its first word must equal Keyword,
                ' unless Keyword is "#", which accepts any first word.
                If nCurrentPos = 0 Then
                    If Not sSection = sKeyword And Not sKeyword = "#" Then
                        Exit Sub
                    End If
                End If

                ' Procedure headings found by isDeclaration become a generic start entry named
                ' "Proc/Sub/Property". Every other statement is classified by its first word.
                If isDeclaration(sLine) Then
                    PushKeyword("Proc/Sub/Property", True, False, False)
                Else
                    sWord = sSection
                    Select Case sWord
                        Case "#If"
                            PushKeyword("#If", True, False, False)
                        Case "#Else"
                            PushKeyword("#Else", False, True, False)
                        Case "#ElseIf"
                            PushKeyword("#ElseIf", False, True, False)
                        ' "#End If" arrives with the first word "#End" and is pushed as the end
                        ' entry "#EndIf".
                        Case "#End"
                            PushKeyword("#EndIf", False, False, True)
                        Case "Enum"
                            PushKeyword("Enum", True, False, False)

                        ' Private and Public push only for Type or Enum. Any other second word
                        ' ends processing of the rest of the line, while a bare "Private" or
                        ' "Public" pushes nothing and moves on to the next statement.
                        Case "Private"
                            If UBound(asWords) >= 1 Then
                                Select Case asWords(1)
                                    Case "Type"
                                        PushKeyword("Private Type", True, False, False)
                                    Case "Enum"
                                        PushKeyword("Private Enum", True, False, False)
                                    Case Else
                                        Exit Sub
                                End Select
                            End If
                        Case "Public"
                            If UBound(asWords) >= 1 Then
                                Select Case asWords(1)
                                    Case "Type"
                                        PushKeyword("Public Type", True, False, False)
                                    Case "Enum"
                                        PushKeyword("Public Enum", True, False, False)
                                    Case Else
                                        Exit Sub
                                End Select
                            End If
                        ' "Case" and "Case Else" are both middle entries of the enclosing Select.
                        Case "Case"
                            If UBound(asWords) >= 1 Then
                                If asWords(1) = "Else" Then
                                    PushKeyword("Case Else", False, True, False)
                                Else
                                    PushKeyword("Case", False, True, False)
                                End If
                            Else
                                PushKeyword("Case", False, True, False)
                            End If
                        ' A block If is a start entry, but a single-line If is not, since no later
                        ' line closes it. Quoted literals are cut out first (an unclosed quote
                        ' runs to the end of the text), a trailing ' comment is dropped, and the
                        ' padded text is searched for " Then ". Example: for If s = "a Then b"
                        ' Then, the literal's own " Then " would otherwise be found first with
                        ' text after it. After removal, the only " Then " has nothing after it, so
                        ' the If is pushed.
                        Case "If"
                            nThenPresent = 1
                            sLine = Trim(sLine)
                            If Left(sLine, 3) = "If " Or Left(sLine, 4) = "#If " Then
                                nPos = InStr(1, sLine, vbQuote)
                                While nPos <> 0
                                    nIndex = nPos + 1
                                    nEndPos = InStr(nIndex, sLine, vbQuote)
                                    If nEndPos = 0 Then nEndPos = Len(sLine)
                                    sLine = Left(sLine, nPos - 1) & Mid(sLine, nEndPos + 1)
                                    nPos = InStr(1, sLine, vbQuote)
                                End While
                                nPos = InStr(1, sLine, "'")
                                If nPos > 0 Then sLine = Left(sLine, nPos - 1)
                                sLine = " " & sLine & " "
                                nPos = InStr(1, sLine, " Then ")
                                If nPos > 0 Then
                                    ' Text after Then means the statement is complete on this
                                    ' line. nPos + 5 starts at the space after Then, so for " If x
                                    ' Then y = 1 " the Trim leaves "y = 1" and nothing is pushed.
                                    If Trim(Mid(sLine, nPos + 5)) <> "" Then
                                        nThenPresent = 0
                                    End If
                                End If
                            End If
                            If nThenPresent = 1 Then
                                PushKeyword(sWord, True, False, False)
                            End If
                        ' Select Case takes the first matching Case, so If and Case were already
                        ' handled above. This arm pushes start entries for Select, With, For, Do
                        ' and While; Type pushes nothing.
                        Case "Select", "If", "Case", "With", "For", "Do", "While", "Type"
                            If sWord <> "Type" Then
                                PushKeyword(sWord, True, False, False)
                            End If
                        Case "ElseIf"
                            PushKeyword(sWord, False, True, False)
                        Case "Else"
                            ' "Else If" written as two words is pushed as its own middle entry; a
                            ' plain Else is also a middle entry.
                            If UBound(asWords) >= 1 Then
                                Select Case asWords(1)
                                    Case "If"
                                        PushKeyword("Else If", False, True, False)
                                    Case Else
                                        PushKeyword(sWord, False, True, False)
                                End Select
                            Else
                                PushKeyword(sWord, False, True, False)
                            End If
                        ' Only the listed End forms push end entries. Under Option Compare Text
                        ' the lower-case "sub", "function" and "property" also match "Sub" and so
                        ' on. Any other End form ends processing of the line, and a bare End
                        ' pushes nothing.
                        Case "End"
                            If UBound(asWords) >= 1 Then
                                Select Case asWords(1)
                                    Case "If"
                                        PushKeyword("End If", False, False, True)
                                    Case "Select"
                                        PushKeyword("End Select", False, False, True)
                                    Case "With"
                                        PushKeyword("End With", False, False, True)
                                    Case "Type"
                                        PushKeyword("End Type", False, False, True)
                                    Case "Enum"
                                        PushKeyword("End Enum", False, False, True)
                                    Case "sub"
                                        PushKeyword("End Sub", False, False, True)
                                    Case "function"
                                        PushKeyword("End Function", False, False, True)
                                    Case "property"
                                        PushKeyword("End Property", False, False, True)
                                    Case Else
                                        Exit Sub
                                End Select
                            End If
                        ' Loop closers are end entries that have no middle entries.
                        Case "Next", "Loop", "Wend"
                            PushKeyword(sWord, False, False, True)
                        Case "#Endif"
                            PushKeyword(sWord, False, False, True)
                    End Select
                End If
            Next

        Catch ex As Exception
            ShowError(ex, sSource)
        End Try


    End Sub
    '
    '---------------------------------------------------------------------------------------
    ' Procedure : AnalyseVBStatementForConnections
    ' DateTime  : 13/03/2005 17:42
    ' Purpose   : Parse the specified source line for connections
    '---------------------------------------------------------------------------------------
    '
    Public Sub AnalyseVBStatementForConnections(ByVal SourceLine As String, ByVal Tokens As ArrayList, ByVal inHeader As Boolean)
        Dim sSource As String = ""
        Dim bInTag As Boolean

        Dim c As Char

        Dim sb As Text.StringBuilder
        Dim bRes As Boolean
        Dim Token As Main.TokenEntry
        Dim bInString As Boolean
        Dim sWork As String
        Dim sLine As String

        Dim bIsMultiLine As Boolean
        Dim asLines() As String
        Dim nPos As Integer
        Dim nStartPos As Integer
        Dim nEndPos As Integer
        Dim sForCheck As String
        Dim sTokenValue As String
        Dim bContinueLineFound As Boolean
        Dim nThenPresent As Integer
        Dim TokenIndex As Integer
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "AnalyseVBStatementForConnections", "")
            ' Splits SourceLine into colon-separated segments and analyses them one at a time. A
            ' declaration found by isPairingConstruct is pushed as a start entry. Otherwise the
            ' first meaningful token in Tokens is classified through g_objKeywords.
            bInTag = False
            asLines = Nothing
            TokenIndex = 0
            nPos = -1
            bIsMultiLine = False
            sLine = SourceLine
            ' The first character is read before the splitting loop so the loop's Select Case
            ' always has a character to test.
            c = GetNextChar(sLine)


            sb = New Text.StringBuilder
            sb.Append(c)


            '
            '- Split the line at the first statement separator,
            '  ignoring separators within strings.
            '
            If InStr(SourceLine, ":") > 0 Then
' Only lines containing a colon are split. A colon closes the current segment and is removed from
' the builder. A quote switches to ConsumeString, so colons inside literals do not split. Chr(13)
' closes the last segment and ends the loop, because that arm has no GoTo.
LineLoop:
                Select Case c
                    Case ":"c
                        sb.Remove(sb.Length - 1, 1)
                        nPos = nPos + 1
                        ReDim Preserve asLines(nPos)
                        asLines(nPos) = sb.ToString

                        sb = New Text.StringBuilder
                        c = CChar(GetNextChar(sLine))
                        sb.Append(c)

                    Case Chr(13)
                        sb.Append(c)
                        nPos = nPos + 1
                        ReDim Preserve asLines(nPos)
                        asLines(nPos) = sb.ToString

                    Case vbQuote
' Inside a literal every character is kept. At a quote, the following character is read and the
' loop resumes at LineLoop, so a doubled quote re-enters string mode and the literal continues.
ConsumeString:
                        c = CChar(GetNextChar(sLine))
                        sb.Append(c)
                        Select Case c
                            Case vbQuote
                                c = CChar(GetNextChar(sLine))
                                sb.Append(c)
                            Case Chr(13)
                                GoTo LineLoop
                            Case Else
                                GoTo ConsumeString
                        End Select
                        GoTo LineLoop
                    Case Else
                        c = CChar(GetNextChar(sLine))
                        sb.Append(c)
                        GoTo LineLoop
                End Select
            End If

            ' Without a split, the whole line becomes the only segment, at index 0, and nPos
            ' becomes 0.
            If asLines Is Nothing Then
                nPos = nPos + 1
                ReDim Preserve asLines(nPos)
                asLines(0) = SourceLine
            End If
            ' True only when at least three segments were stored. The segment analysed below is
            ' asLines(nPos).
            bIsMultiLine = UBound(asLines) > 1
CheckLoop:
            ' Tabs are expanded using the BasicTabSize option, the segment is trimmed, and one
            ' leading space is added, which the loop below then skips.
            sWork = " " & ReplaceTabsWithSpaces(asLines(nPos), g_objOptions.BasicTabSize, enSupportedLanguages.NONE).Trim
LoopTwo:
            ' Skips leading spaces. A leading "<" marks a bracketed block to skip, and any other
            ' character is put back in front of sWork.
            c = GetNextChar(sWork)
            Select Case c
                Case "<"c
                    bInTag = True
                Case " "c
                    GoTo LoopTwo
                Case Chr(13)
                Case Else
                    sWork = c & sWork
            End Select

            If bInTag Then
' Skips the bracketed block up to its closing ">" and also reads one character after it. Quoted
' text inside the block is skipped, with a backslash escaping the next quote, so a ">" inside
' quotes does not end the block. Chr(13) stops the scan.
CheckTag:
                c = GetNextChar(sWork)
                Select Case c
                    Case Chr(13)
                    Case ">"c
                        c = GetNextChar(sWork)
                    Case vbQuote
                        bInString = False
GetString:
                        c = GetNextChar(sWork)
                        Select Case c
                            Case vbQuote
                                If bInString Then
                                    bInString = False
                                    GoTo GetString
                                Else
                                    c = GetNextChar(sWork)
                                End If
                            Case "\"c
                                bInString = True
                                GoTo GetString
                            Case Chr(13)
                            Case Else
                                bInString = False
                                GoTo GetString
                        End Select
                        GoTo CheckTag
                    Case Else
                        GoTo CheckTag
                End Select
            End If

            Dim Construct As String = ""
            ' Cleared for every statement; set only when this statement itself declares an
            ' Interface.
            isInterface = False
            ' A declaration line, meaning only modifiers followed by a construct name, pushes that
            ' construct as a start entry. It also sets inHeader, so the token classification below
            ' is skipped. For example, "Public Shared Function Foo(x)" pushes "Function".
            If isPairingConstruct(sWork, Construct) Then
                PushKeyword(Construct, True, False, False)
                isInterface = Construct.Equals("Interface")
                inHeader = True
            End If

            If Not (inHeader) Then
                '
                '- Determine the first token (could be an EOL, for comments)
                '
                For TokenIndex = TokenIndex To Tokens.Count - 1
                    Token = Tokens.Item(TokenIndex)
                    If Not (Trim(Token.Value) = "") Or Token.Kind = TOKEN_KINDS.TOKEN_EOL Then
                        Exit For
                    End If
                Next

                ' The token reached is the first non-blank token or EOL token; its Value is the
                ' keyword that gets looked up.
                Token = Tokens.Item(TokenIndex)
                sTokenValue = Token.Value
                bContinueLineFound = True
                ' Only recognised BASIC keywords can push entries.
                If g_objKeywords.isKeyword(sTokenValue, enSupportedLanguages.BASIC) Then
                    bContinueLineFound = False
                    Select Case sTokenValue
                        ' Applies the same single-line If test as FilterConnectionKeyword, but to
                        ' sWork: literals are removed, the comment is dropped, and the If is
                        ' pushed only when nothing follows " Then ".
                        Case "If"
                            nThenPresent = 1
                            sForCheck = LTrim(sWork)
                            If Left(sForCheck, 3) = "If " Or Left(sForCheck, 4) = "#If " Then
                                nStartPos = InStr(1, sForCheck, vbQuote)
                                While nStartPos <> 0
                                    nEndPos = InStr(nStartPos + 1, sForCheck, vbQuote)
                                    If nEndPos = 0 Then nEndPos = Len(sForCheck)
                                    sForCheck = Left(sForCheck, nStartPos - 1) & Mid(sForCheck, nEndPos + 1)
                                    nStartPos = InStr(1, sForCheck, vbQuote)
                                End While
                                nStartPos = InStr(1, sForCheck, "'")
                                If nStartPos > 0 Then sForCheck = Left(sForCheck, nStartPos - 1)
                                sForCheck = " " & sForCheck & " "
                                nStartPos = InStr(1, sForCheck, " Then ")
                                If nStartPos > 0 Then
                                    If Trim(Mid(sForCheck, nStartPos + 5)) <> "" Then
                                        nThenPresent = 0
                                    End If
                                End If
                            End If
                            If nThenPresent = 1 Then
                                PushKeyword(sTokenValue, True, False, False)
                            End If
                        Case Else
                            ' Other keywords are pushed as start, middle or end according to
                            ' g_objKeywords.ConnectionStart, ConnectionMiddle and ConnectionEnd.
                            ' These are tested in that order, so the first true flag wins, and a
                            ' keyword with none of them set pushes nothing.
                            If sTokenValue = "End Interface" Then
                                isInterface = False
                            End If
                            If Not isInterface Then
                                If g_objKeywords.ConnectionStart Then
                                    PushKeyword(sTokenValue, True, False, False)
                                ElseIf g_objKeywords.ConnectionMiddle Then
                                    PushKeyword(sTokenValue, False, True, False)
                                ElseIf g_objKeywords.ConnectionEnd Then
                                    PushKeyword(sTokenValue, False, False, True)
                                End If
                            End If
                    End Select
                End If
            End If


            ' A single-statement line is finished here. For a multi-statement line, the next ":"
            ' token marks where the next segment's tokens begin.
            If Not bIsMultiLine Then Exit Sub

            bRes = False
            ' The search continues from TokenIndex. A ":" token advances both nPos and TokenIndex
            ' past it and sends control back to CheckLoop for the next segment. If no ":" token is
            ' found, the method ends.
            For TokenIndex = TokenIndex To Tokens.Count - 1
                Token = Tokens.Item(TokenIndex)

                If Token.Value = ":" Then
                    bRes = True
                    nPos = nPos + 1
                    TokenIndex = TokenIndex + 1
                    Exit For
                End If
            Next
            If Not bRes Then Exit Sub
            GoTo CheckLoop

        Catch ex As Exception
            ShowError(ex, sSource)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when Buffer names one of m_ConstructNames and every word before that name
    ''' is in m_ConstructModifiers. Construct is set whenever a name is found, even if the result is
    ''' then False.
    ''' </summary>
    Private Function isPairingConstruct(ByVal Buffer As String, ByRef Construct As String) As Boolean
        Dim idx As Integer
        Dim tidy As String
        Dim toks() As String

        ' Buffer is reduced with Main.Before at "(" so that words inside an argument list are not
        ' scanned.
        If Buffer.Contains("(") Then Buffer = Main.Before(Buffer, "(")

        ' Splits on single spaces; repeated spaces give empty words, which the Join and Trim below
        ' absorb. ArrayList.Contains is case-sensitive, so "class" does not match "Class".
        toks = Buffer.Split(" "c)
        For idx = 0 To toks.Length - 1
            If m_ConstructNames.Contains(toks(idx)) Then
                isPairingConstruct = True
                Construct = toks(idx)
                Exit For
            End If
        Next

        ' Without a construct name, the function falls through and returns its default, False.
        If isPairingConstruct Then
            'We have found a keyword, must also check the left over contents
            'contain only keywords. If other text is contained, then this
            'type of information is being used in code NOT a declaration
            ReDim Preserve toks(idx - 1)
            ' toks now holds only the words before the construct name. It is empty when the name
            ' came first, because ReDim to -1 leaves a zero-length array. Modifiers among those
            ' words are blanked.
            For idx = 0 To toks.Length - 1
                If m_ConstructModifiers.Contains(toks(idx)) Then
                    toks(idx) = ""
                End If
            Next
            ' Example: "Public Shared Function Foo(x)" leaves "Public Shared"; both are blanked,
            ' tidy is "" and the result is True. "Exit Sub" leaves "Exit", which is not a
            ' modifier, so the result is False.
            tidy = String.Join(" ", toks).Trim
            If tidy.Equals("") Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    '---------------------------------------------------------------------------------------
    ' Procedure : AnalyseSharpStatementForConnections
    ' DateTime  : 02/03/2006 08:19
    ' Purpose   : Determine Connections for C+/Java
    '---------------------------------------------------------------------------------------
    '
    Public Sub AnalyseSharpStatementForConnections(ByVal Language As enSupportedLanguages, _
                                                   ByVal Tokens As ArrayList,
                                                   ByVal TokenIndex As Integer,
                                                   ByVal Token As Main.TokenEntry,
                                                   ByVal FirstPrintPosition As Double,
                                                   ByVal Header As Boolean)

        Dim sSource As String = ""
        Dim nCnt As Integer
        Dim sText As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "AnalyseSharpStatementForConnections", "")

            ' A header statement makes the next "{" the start of a connector and discards any
            ' outstanding unwanted-brace count.
            If Header Then
                m_ExpectingOpenBracket = True
                m_UnwantedOpenBracketCount = 0
            End If
            ' Scans from TokenIndex to the end of Tokens. Braces and keywords are examined only
            ' when the token kind is TOKEN_KEYWORD.
            For nCnt = TokenIndex To Tokens.Count - 1
                Token = Tokens.Item(nCnt)
                sText = Token.Value
                If Token.Kind = TOKEN_KINDS.TOKEN_KEYWORD Then
                    If Not sText.Trim = "" Then
                        Select Case sText
                            ' An expected "{" becomes a start entry at FirstPrintPosition; an
                            ' unexpected one is only counted. Example: the header "void f() {"
                            ' pushes an entry and sets m_OpenBracketCount to 1. A later "{" with
                            ' no keyword before it raises m_UnwantedOpenBracketCount to 1.
                            Case "{"
                                If m_ExpectingOpenBracket Then
                                    m_ExpectingCloseBracket = True
                                    m_ExpectingOpenBracket = False
                                    PushKeyword(sText, True, False, False, FirstPrintPosition)
                                    m_OpenBracketCount += 1
                                Else
                                    m_UnwantedOpenBracketCount += 1
                                End If
                            ' A "}" closes a connector only while no unwanted "{" is outstanding;
                            ' otherwise it cancels one unwanted "{". Continuing the example: the
                            ' first "}" drops the unwanted count to 0 and pushes nothing. The
                            ' second "}" pushes the end entry, drops m_OpenBracketCount to 0 and
                            ' stops expecting a close.
                            Case "}"
                                If m_ExpectingCloseBracket And m_UnwantedOpenBracketCount = 0 Then
                                    m_OpenBracketCount -= 1
                                    PushKeyword(sText, False, False, True, FirstPrintPosition)
                                    m_ExpectingCloseBracket = m_OpenBracketCount > 0
                                    ' After a pushed "}", the next "{" is expected again.
                                    m_ExpectingOpenBracket = True
                                ElseIf m_UnwantedOpenBracketCount > 0 Then
                                    m_UnwantedOpenBracketCount -= 1
                                End If
                            Case Else
                                ' A recognised keyword arms the open-brace expectation when this
                                ' is a header or g_objKeywords.ExpectOpenBracketAfter is True.
                                ' Once armed, only a brace changes it.
                                If g_objKeywords.isKeyword(sText, Language) Then
                                    If Not m_ExpectingOpenBracket Then
                                        m_ExpectingOpenBracket = (Header Or g_objKeywords.ExpectOpenBracketAfter)
                                    End If
                                End If
                        End Select
                    End If
                End If
            Next

        Catch ex As Exception
            ShowError(ex, sSource)
        End Try
    End Sub


    '---------------------------------------------------------------------------------------
    ' Procedure : DrawConnection
    ' DateTime  : 24/04/2005 13:07
    ' Purpose   : draws one connection line
    '---------------------------------------------------------------------------------------
    '
    Private Sub DrawConnection(ByVal StackIndex As Integer, ByVal Reason As ConnectionReasons)
        Dim sSource As String = ""
        Dim SavePage As Integer
        Dim SaveLinenumber As Integer
        Dim nCnt As Integer
        Dim nIndex As Integer
        Dim oStartToken As clsConnection
        Dim oEndToken As clsConnection
        Dim sPointsList As String
        Dim sPointsList2 As String
        Dim dStartX As Double
        Dim dStartY As Double
        Dim nStackEnd As Integer
        Dim dEndX As Double
        Dim dStartYAdj As Double
        Dim oDrawControl As clsConnection

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "DrawConnection", "")
            nStackEnd = m_ConnectionStack.Count - 1

            With g_vsPrinter
                .GetMargins()
                ' nIndex is the line height from TextHeight("Ag"); half of it places a tick at the
                ' middle of a keyword's text line.
                nIndex = CInt(.TextHeight("Ag"))
                SaveLinenumber = CInt(.TextWidth("9"))

                Select Case Reason
                    ' For CLOSED_CONNECTIONS, StackIndex is an end entry. The line is drawn at the
                    ' smaller of its x and the x of the nearest start entry at or below
                    ' StackIndex, in the column now being printed; SavePage holds a column number
                    ' here.
                    Case ConnectionReasons.CLOSED_CONNECTIONS
                        'Find last OPEN connection;
                        SavePage = .CurrentColumn
                        For nCnt = StackIndex To 0 Step -1
                            oDrawControl = m_ConnectionStack(nCnt)
                            If Not oDrawControl Is Nothing Then
                                If oDrawControl.isStartKeyword Then
                                    dStartX = oDrawControl.xPos
                                    Exit For
                                End If
                            End If

                        Next

                        oStartToken = m_ConnectionStack(StackIndex)
                        If oStartToken.xPos < dStartX Then
                            dStartX = oStartToken.xPos
                        End If
                        ' Worked numbers: with x = 720, g_ColumnStart = 1440 and GAP = 48, the
                        ' tick tip is at 2112. An end keyword at yPos 5000 with a line height of
                        ' 240 gives y = 5120, so the polyline starts "2112 5120 2064 5072", a tick
                        ' rising left to the vertical at 2064.
                        dEndX = dStartX + g_ColumnStart(SavePage) - GAP
                        dStartYAdj = oStartToken.yPos + nIndex \ 2
                        dStartY = dStartYAdj
                        dStartX = dEndX

                        sPointsList = CStr(CLng(dEndX)) & " " & CLng(dStartYAdj)
                        sPointsList = sPointsList & " " & CLng(dEndX - GAP) & " " & CLng(dStartYAdj - GAP)
                        ' The end entry is removed before the walk, so the stack top is now the
                        ' entry that was just below it.
                        PopKeyword(StackIndex)

                        oEndToken = Nothing
                        nStackEnd = m_ConnectionStack.Count - 1
                        ' Walks down from the top. Middle entries add a notch and are popped. The
                        ' first start entry finishes the line and is popped. Any other entry stops
                        ' the walk without drawing.
                        While m_ConnectionStack.Count - 1 >= 0

                            nStackEnd = m_ConnectionStack.Count - 1
                            oEndToken = m_ConnectionStack(nStackEnd)
                            If Not oEndToken Is Nothing Then

                                If oEndToken.isStartKeyword Then
                                    ' When the start was printed in this column and page, the line
                                    ' finishes with a tick down into it. Continuing the example, a
                                    ' start at yPos 3000 adds "2064 3168 2112 3120", so the
                                    ' vertical at 2064 runs from 5072 up to 3168.
                                    If oEndToken.Column = SavePage And oEndToken.Page = .CurrentPage Then
                                        dStartYAdj = oEndToken.yPos + nIndex \ 2
                                        dEndX = dStartX
                                        sPointsList2 = CStr(CLng(dEndX - GAP)) & " " & CLng(dStartYAdj + GAP)
                                        sPointsList2 = sPointsList2 & " " & CLng(dEndX) & " " & CLng(dStartYAdj)
                                    Else
                                        ' When the start was printed before this column, the line
                                        ' runs up to Y1 + GAP instead. Its x goes into the free
                                        ' last slot of m_OpenTopConnections so that
                                        ' DrawConnections numbers it.
                                        dEndX = dStartX
                                        dStartYAdj = .Y1 + nIndex
                                        sPointsList2 = CStr(CLng(dEndX - GAP)) & " " & CLng(dStartYAdj - nIndex + GAP)
                                        m_OpenTopConnections(UBound(m_OpenTopConnections)) = dEndX
                                        ReDim Preserve m_OpenTopConnections(UBound(m_OpenTopConnections) + 1)
                                    End If

                                    .Polyline = sPointsList & " " & sPointsList2
                                    PopKeyword()
                                    Exit Sub
                                End If
                                ' Every middle entry met here is popped. Only those on this column
                                ' and page add an arrow-shaped notch and are marked Dead.
                                If oEndToken.isMiddleKeyword Then
                                    If oEndToken.Column = SavePage And oEndToken.Page = .CurrentPage Then
                                        dStartYAdj = oEndToken.yPos + nIndex \ 2
                                        dEndX = dStartX
                                        sPointsList = sPointsList & " " & CLng(dEndX - GAP) & " " & CLng(dStartYAdj + GAP)
                                        sPointsList = sPointsList & " " & CLng(dEndX) & " " & CLng(dStartYAdj)
                                        sPointsList = sPointsList & " " & CLng(dEndX - GAP) & " " & CLng(dStartYAdj - GAP)
                                        oEndToken.Dead = True
                                    End If
                                    PopKeyword()
                                Else
                                    Exit While
                                End If
                            End If
                        End While
                        Exit Sub

                    ' For a break, StackIndex is a start entry still open. A line runs from it, or
                    ' from the top of the column, down to the bottom, and its x is recorded for
                    ' numbering. SavePage is the column being left: the last column on a new page,
                    ' the previous column on a new column, or 1 for single-column output.
                    Case ConnectionReasons.NEW_PAGE, ConnectionReasons.NEW_COLUMN
                        Dim bHasMiddleKeywords As Boolean = False
                        Dim sMidPointList As String = ""
                        If .Columns > 1 Then
                            If Reason = ConnectionReasons.NEW_PAGE Then
                                SavePage = .Columns
                            Else
                                SavePage = .CurrentColumn - 1
                            End If
                        Else
                            SavePage = 1
                        End If
                        oEndToken = m_ConnectionStack(StackIndex)
                        dEndX = oEndToken.xPos + g_ColumnStart(SavePage) - GAP

                        ' If the entry just above is a start entry and this one is not to its
                        ' left, this entry is moved IndentSize left of it so the two lines do not
                        ' coincide. In this case dEndX does not subtract GAP.
                        If StackIndex + 1 <= nStackEnd Then
                            oStartToken = m_ConnectionStack(StackIndex + 1)
                            If oEndToken.xPos >= oStartToken.xPos And oStartToken.isStartKeyword Then
                                'Move the current token (a middle keyword) to align with the start keyword
                                oEndToken.xPos = oStartToken.xPos - IndentSize
                                dEndX = oEndToken.xPos + g_ColumnStart(SavePage)
                            End If
                        End If

                        ' A start printed on the column and page being left gets a tick down from
                        ' the keyword. Otherwise the line begins at Y1 + GAP and is recorded as an
                        ' open top connection.
                        If oEndToken.Column = SavePage And oEndToken.Page = .CurrentPage Then
                            dStartYAdj = oEndToken.yPos + nIndex \ 2
                            sPointsList = CStr(CLng(dEndX)) & " " & CLng(dStartYAdj)
                            sPointsList = sPointsList & " " & CLng(dEndX - GAP) & " " & CLng(dStartYAdj + GAP)
                        Else
                            dStartYAdj = .Y1 + nIndex
                            sPointsList = CStr(CLng(dEndX - GAP)) & " " & CLng(dStartYAdj - nIndex + GAP)
                            m_OpenTopConnections(UBound(m_OpenTopConnections)) = dEndX
                            ReDim Preserve m_OpenTopConnections(UBound(m_OpenTopConnections) + 1)
                        End If
                        dStartX = dEndX
                        dStartY = dStartYAdj
                        oStartToken = Nothing
                        nStackEnd = m_ConnectionStack.Count - 1
                        ' Middle entries that share this start's PairMarker and were printed in
                        ' this column get a notch and are marked Dead, but they stay on the stack.
                        For nCnt = 0 To nStackEnd
                            oStartToken = m_ConnectionStack(nCnt)
                            If oStartToken Is Nothing Then Continue For
                            If oStartToken.isMiddleKeyword And oStartToken.PairMarker = oEndToken.PairMarker Then
                                If oStartToken.Column = SavePage And oStartToken.Page = .CurrentPage Then
                                    dStartYAdj = oStartToken.yPos + nIndex \ 2
                                    dEndX = dStartX
                                    sMidPointList = sMidPointList & " " & CLng(dEndX - GAP) & " " & CLng(dStartYAdj - GAP)
                                    sMidPointList = sMidPointList & " " & CLng(dEndX) & " " & CLng(dStartYAdj)
                                    sMidPointList = sMidPointList & " " & CLng(dEndX - GAP) & " " & CLng(dStartYAdj + GAP)
                                    oStartToken.Dead = True
                                    bHasMiddleKeywords = True
                                End If
                            End If
                        Next
                        ' The line ends at Y2 - nIndex + GAP near the bottom edge, and its x goes
                        ' into the free last slot of m_OpenBottomConnections.
                        dStartYAdj = .Y2 - nIndex + GAP
                        sPointsList = sPointsList & " " & sMidPointList & " " & CLng(dEndX - GAP) & " " & CLng(dStartYAdj)
                        .Polyline = sPointsList
                        m_OpenBottomConnections(UBound(m_OpenBottomConnections)) = dEndX
                        ReDim Preserve m_OpenBottomConnections(UBound(m_OpenBottomConnections) + 1)

                End Select
            End With
        Catch ex As Exception
            ShowError(ex, sSource)
        End Try
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure : DrawConnections
    ' DateTime  : 13/03/2005 17:42
    ' Purpose   : Draw the connection lines
    '---------------------------------------------------------------------------------------
    '
    Public Sub DrawConnections(ByVal Reason As ConnectionReasons)
        Dim sSource As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "DrawConnections", "")

            Dim nIndex As Integer
            Dim oDrawControl As clsConnection
            Dim oLineNumberFont As clsFont
            Dim oConnectionFont As clsFont
            Dim OldFontsize As Double
            Dim savex As Double
            Dim SaveLinenumber As Integer
            Dim savey As Double
            Dim saveOldPen As System.Drawing.Color

            Dim oldcolor As System.Drawing.Color
            Dim nIndex2 As Integer
            Dim bStartOKtoDraw As Boolean
            Dim sOldFontname As String
            oLineNumberFont = g_ObjFonts.Font(enFONTS.FONT_LINE_NUMBERS)
            oConnectionFont = g_ObjFonts.Font(enFONTS.FONT_KEYWORD)

            ' The printer's font, position, pen colour and text colour are saved here and restored
            ' at the end, so the following text prints with the settings it had.
            With g_vsPrinter
                OldFontsize = .FontSize
                sOldFontname = .FontName
                savex = .CurrentX
                saveOldPen = .PenColor
                savey = .CurrentY
                oldcolor = .TextColor
                .GetMargins()
                .FontSize = oConnectionFont.Size
                .FontName = oConnectionFont.Name
                .PenWidth = CStr(g_objOptions.Lines.Thickness) & "pt"
                ' Colour printing uses the configured line colour; otherwise lines are gray.
                If g_objOptions.Printer.ColorMode Then
                    .PenColor = g_objOptions.Lines.Color
                Else
                    .PenColor = System.Drawing.Color.Gray
                End If
                nIndex = CInt(.TextHeight("Ag"))
                SaveLinenumber = CInt(.TextWidth("9"))
                bStartOKtoDraw = True
                ' Each pass draws the topmost end entry's closed connection, which pops that entry
                ' and its partners. When a full pass finds no end entry, the For leaves nIndex2 at
                ' -1 and the While stops.
                While bStartOKtoDraw And m_ConnectionStack.Count > 0
                    For nIndex2 = m_ConnectionStack.Count - 1 To 0 Step -1
                        oDrawControl = m_ConnectionStack(nIndex2)
                        If oDrawControl Is Nothing Then Continue For
                        If oDrawControl.isEndKeyword Then
                            DrawConnection(nIndex2, ConnectionReasons.CLOSED_CONNECTIONS)
                            Exit For
                        End If
                    Next
                    bStartOKtoDraw = nIndex2 >= 0
                End While

                ' At a break, every remaining start entry also gets an open line to the bottom,
                ' and from the top too if it began earlier.
                If Reason = ConnectionReasons.NEW_COLUMN Or Reason = ConnectionReasons.NEW_PAGE Then
                    'Draw the start part of our connection lines
                    For nIndex2 = 0 To m_ConnectionStack.Count - 1
                        oDrawControl = m_ConnectionStack(nIndex2)
                        If oDrawControl Is Nothing Then Continue For
                        If oDrawControl.isStartKeyword Then
                            DrawConnection(nIndex2, Reason)
                        End If
                    Next

                    ' Labels are drawn in 8-point Courier New black. The line height and digit
                    ' width are measured again in that font to size the label boxes.
                    .TextColor = System.Drawing.Color.Black
                    .FontSize = 8
                    .FontName = "Courier New"
                    .GetMargins()
                    nIndex = CInt(.TextHeight("Ag"))
                    SaveLinenumber = CInt(.TextWidth("9"))
                    'Sort the open connections, mainly for the correct ordering of
                    'the open top connection numbers!
                    Array.Sort(m_OpenTopConnections)
                    Array.Sort(m_OpenBottomConnections)
                    ' Each array still ends with its unused slot holding 0. When the recorded
                    ' positions are positive, that 0 sorts to index 0, so indexes 1 to UBound are
                    ' the recorded ones and labels 1, 2, ... run left to right.
                    For nIndex2 = 1 To UBound(m_OpenTopConnections)
                        .TextBox(CStr(nIndex2), m_OpenTopConnections(nIndex2) - SaveLinenumber, .Y1 - (nIndex - GAP), SaveLinenumber, nIndex)
                    Next
                    For nIndex2 = 1 To UBound(m_OpenBottomConnections)
                        .TextBox(CStr(nIndex2), m_OpenBottomConnections(nIndex2) - SaveLinenumber, .Y2 - nIndex + GAP, SaveLinenumber, nIndex)
                    Next
                    ' Both lists go back to a single placeholder slot for the next column.
                    ReDim m_OpenTopConnections(0)
                    ReDim m_OpenBottomConnections(0)
                End If
                .FontSize = OldFontsize
                .FontName = sOldFontname
                .CurrentX = savex
                .CurrentY = savey
                .PenColor = saveOldPen
                .TextColor = oldcolor
            End With
            oConnectionFont = Nothing
            oLineNumberFont = Nothing

        Catch ex As Exception
            ShowError(ex, sSource)
        End Try
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure : Unstack
    ' DateTime  : 03/02/2005 10:24
    ' Purpose   : Delete all entries until the next be'gin stmt
    '---------------------------------------------------------------------------------------
    '
    Public Sub Unstack()
        Dim sSource As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "Initialise", "")

            Dim nIndex As Integer
            Dim bRemove As Boolean
            Dim nStackEnd As Integer

            ' With an empty stack there is nothing to remove.
            nStackEnd = m_ConnectionStack.Count - 1
            If nStackEnd = -1 Then Exit Sub

            ' Acts only when the top entry is an end entry or a "Case" entry. It pops entries from
            ' the top down to and including the nearest start entry. Example: a stack of Sub, If,
            ' Else, End If loses End If, Else and If, and keeps Sub. A top middle entry other than
            ' Case leaves the stack unchanged.
            If m_ConnectionStack(nStackEnd).isEndKeyword Or m_ConnectionStack(nStackEnd).Keyword = "Case" Then
                For nIndex = nStackEnd To 0 Step -1
                    bRemove = m_ConnectionStack(nIndex).isStartKeyword
                    PopKeyword()
                    If bRemove Then
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            ShowError(ex, sSource)
        End Try
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure : UnstackAll
    ' DateTime  : 04/02/2005 09:15
    ' Purpose   :Delete all entries until the next be'gin stmt
    '---------------------------------------------------------------------------------------
    '
    Public Sub UnstackAll()
        Dim sSource As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "Initialise", "")

            Dim nCnt As Long
            Dim nStackEnd As Integer

            nStackEnd = m_ConnectionStack.Count - 1

            ' Pops once for each entry counted before the loop, so the stack ends empty; the brace
            ' counters are reset as well.
            For nCnt = nStackEnd To 0 Step -1
                PopKeyword()
            Next

            m_OpenBracketCount = 0
            m_UnwantedOpenBracketCount = 0

        Catch ex As Exception
            ShowError(ex, sSource)
        End Try
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure : PushKeyword
    ' DateTime  : 12/03/2005 08:07
    ' Purpose   : Add a potential connector to the class for resolution later
    '---------------------------------------------------------------------------------------
    '
    Public Sub PushKeyword(ByVal Keyword As String,
                           ByRef StartKeyword As Boolean,
                           ByRef MiddleKeyword As Boolean,
                           ByRef EndKeyword As Boolean,
                           Optional FirstPrintPosition As Double = -1)
        Dim sSource As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "Initialise", "")
            Dim nStackEnd As Integer
            Dim oStack As clsConnection
            Dim oDrawControl As clsConnection
            Dim bPushOK As Boolean

            oStack = New clsConnection
            g_vsPrinter.GetMargins()
            bPushOK = True

            ' Captures where the keyword is printed: x relative to X1 (or FirstPrintPosition when
            ' one is passed), CurrentY, column, page and line. Continued is True on the first
            ' line.
            With oStack
                .Dead = False
                .Keyword = Keyword
                .isStartKeyword = StartKeyword
                .isMiddleKeyword = MiddleKeyword
                .isEndKeyword = EndKeyword
                If FirstPrintPosition <> -1 Then
                    .xPos = FirstPrintPosition
                Else
                    .xPos = g_vsPrinter.CurrentX - g_vsPrinter.X1
                End If
                .yPos = g_vsPrinter.CurrentY
                .Continued = (g_vsPrinter.CurrentLine = 1)
                .Column = g_vsPrinter.CurrentColumn
                .Page = g_vsPrinter.CurrentPage
                .Linenumber = g_vsPrinter.CurrentLine
                ' PairMarker starts as the current line number and is rewritten below when later
                ' middle or end entries join the same block.
                .PairMarker = g_vsPrinter.CurrentLine
            End With

            nStackEnd = m_ConnectionStack.Count - 1
            ' This check runs only when the stack already holds at least two entries. When the top
            ' entry and the new one are both sub, function or property start entries (in any
            ' case), the older one is popped, so consecutive procedure starts keep only the
            ' latest.
            If nStackEnd > 0 Then
                oDrawControl = m_ConnectionStack.Item(nStackEnd)

                If StartKeyword Then
                    If oDrawControl.isStartKeyword And (oDrawControl.Keyword = "sub" Or oDrawControl.Keyword = "function" Or oDrawControl.Keyword = "property") _
                        And (oStack.Keyword = "sub" Or oStack.Keyword = "function" Or oStack.Keyword = "property") Then
                        'Running in Free Format, consecutive connectors are not pushed
                        'into the array - to reduce unwanted connections
                        PopKeyword()
                        bPushOK = True
                    ElseIf EndKeyword And oStack.Keyword = "End Class" Then
                        oDrawControl = m_ConnectionStack.Item(nStackEnd)
                        If oDrawControl.isStartKeyword And (oDrawControl.Keyword = "sub" Or oDrawControl.Keyword = "function" Or oDrawControl.Keyword = "property") Then
                            PopKeyword()
                            bPushOK = True
                        End If
                    End If
                End If

            End If
            If bPushOK Then
                nStackEnd = m_ConnectionStack.Count - 1
                If EndKeyword Or MiddleKeyword Then
                    While nStackEnd >= 0
                        oDrawControl = m_ConnectionStack.Item(nStackEnd)
                        If oDrawControl.isMiddleKeyword Then
                            oDrawControl.PairMarker = g_vsPrinter.CurrentLine
                            If oDrawControl.Page = oStack.Page And oDrawControl.Column = oStack.Column And oDrawControl.yPos = oStack.yPos Then
                                'The Indent has already been displaced for this token so remove the connector
                                If g_vsPrinter.CurrentLine > 1 Then

                                    PopKeyword()
                                    bPushOK = False
                                End If
                            End If
                        ElseIf oDrawControl.isStartKeyword Then
                            oDrawControl.PairMarker = g_vsPrinter.CurrentLine
                            If oDrawControl.Page = oStack.Page And oDrawControl.Column = oStack.Column And oDrawControl.yPos = oStack.yPos Then
                                'The Indent has already been displaced for this token so remove the connector
                                If g_vsPrinter.CurrentLine > 1 Then
                                    PopKeyword()
                                    bPushOK = False
                                End If
                            End If
                            Exit While
                        Else
                            ' Any other entry, which is an end entry, stops the walk.
                            Exit While
                        End If
                        nStackEnd -= 1
                    End While
                End If
            End If
            If bPushOK Then
                m_ConnectionStack.Add(oStack)
            End If
        Catch ex As Exception
            ShowError(ex, sSource)
        End Try
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure : PopKeyword
    ' DateTime  : 22/03/2005 08:14
    ' Purpose   : Remove the entry from the Decon stack
    '---------------------------------------------------------------------------------------
    '
    Public Sub PopKeyword(Optional ByVal Index As Integer = -1)
        Dim sSource As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "PopKeyword", "")

            ' The default of -1 removes the top entry and does nothing on an empty stack. Any
            ' other index is removed only when it is below Count, so a too-large index is ignored.
            If Index = -1 Then
                Dim nIndex = m_ConnectionStack.Count - 1
                If nIndex >= 0 Then
                    m_ConnectionStack.Item(nIndex) = Nothing
                    m_ConnectionStack.RemoveAt(nIndex)
                End If
            Else
                If Index < m_ConnectionStack.Count Then
                    m_ConnectionStack.Item(Index) = Nothing
                    m_ConnectionStack.RemoveAt(Index)
                End If
            End If
        Catch ex As Exception
            ShowError(ex, sSource)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the keyword tables once per instance.
    ''' </summary>
    Public Sub New()
        Initialise()
    End Sub


    ''' <summary>
    ''' Why DrawConnections is called. CLOSED_CONNECTIONS draws completed blocks only; NEW_PAGE and
    ''' NEW_COLUMN also draw open lines to the column edges and number them.
    ''' </summary>
    Public Enum ConnectionReasons As Integer
        CLOSED_CONNECTIONS = 0
        NEW_PAGE = 1
        NEW_COLUMN = 2
    End Enum
End Class
