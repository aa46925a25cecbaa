'  Class Name: clsCodeProcessor
'  Synopsis: Gathers the code of the chosen scope from the IDE and lays it out in a print
'  document, which then goes to the preview window, the printer or an export file.

Imports System.IO
Imports EnvDTE
Imports C1.C1Preview
Imports S1PrintPreviewControl

''' <summary>
''' The print engine behind g_objCodeProcessor. OutputSourceCode builds one S1PrintDocument per
''' call: one canvas (own pages, header and footer) per project item, one paragraph of styled runs
''' per source line.
''' </summary>
Friend Class clsCodeProcessor

    ''' <summary>
    ''' This name is passed to g_objTrace.SetContext so error contexts name this class.
    ''' </summary>
    Private Const COMPONENT_NAME As String = "clsCodeProcessor"

    ''' <summary>The construct a line ends inside, carried on to the next line.</summary>
    Private Enum enLexMode
        ''' <summary>
        ''' LEX_BLOCK_COMMENT serves both C-style comments in code and CSS comments. For CSS,
        ''' m_CssMode keeps the mode to resume when the comment closes.
        ''' </summary>
        LEX_NORMAL
        LEX_BLOCK_COMMENT
        LEX_VERBATIM_STRING
        LEX_MARKUP_COMMENT
        LEX_MARKUP_TAG
        LEX_CSS_DECLARATIONS
        LEX_CSS_VALUE
    End Enum

    ''' <summary>A run of text of one style.</summary>
    Private Structure stToken
        ''' <summary>
        ''' AddToken merges neighbouring runs of the same style, so a line becomes a few runs rather
        ''' than one run per character.
        ''' </summary>
        Dim Text As String
        Dim StyleId As enSTYLES
    End Structure

    ''' <summary>
    ''' NewDocument replaces this at the start of each OutputSourceCode or RenderFile call, and
    ''' every canvas of that output is added to its body.
    ''' </summary>
    Private m_Document As S1PrintDocument
    ''' <summary>
    ''' SetFont sets this style, and NewDetailsTable makes it the parent of a table's style.
    ''' </summary>
    Private m_FontStyle As C1.C1Preview.Style
    ''' <summary>The languages of the code laid out, for the evaluation notice.</summary>
    Private m_Languages As New List(Of enSupportedLanguages)
    ''' <summary>The files laid out whole, so that a file is not laid out twice.</summary>
    Private m_FilesOutput As New List(Of String)
    ''' <summary>The CSS mode a comment returns to.</summary>
    Private m_CssMode As enLexMode
    ''' <summary>The cover sheet, table of contents, procedure index and watermark of the output.</summary>
    Private m_Extras As New clsOutputExtras

    ''' <summary>When set, Export writes this file instead of asking with the save dialog.</summary>
    Friend ExportFileName As String = ""

    ''' <summary>The document of the last output.</summary>
    Friend ReadOnly Property Document() As S1PrintDocument
        Get
            Return m_Document
        End Get
    End Property

#Region "Output"

    ''' <summary>
    ''' Lays out the scope in General.PrintWhat (or, when Selection holds a list of Project,
    ''' ProjectItem and CodeElement objects, those) and previews, prints or exports it.
    ''' </summary>
    Friend Sub OutputSourceCode(ByVal OutputType As enOutputType, ByVal Selection As Object)
        Dim sProblem As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "OutputSourceCode", "")

            ' Without a saved solution FullName is empty. The method then stops before building a
            ' new document, so Document still holds the previous output.
            If g_objDTE.Solution Is Nothing OrElse g_objDTE.Solution.FullName = "" Then
                MsgBox("There is no open solution.", MsgBoxStyle.Information, g_ProductDisplayName)
                Exit Sub
            End If

            ' Each call gets a fresh document. NewDocument also clears the current solution,
            ' project and item, and the solution is filled in again straight after.
            NewDocument(New S1PrintDocument)
            g_CurrentSolution = g_objDTE.Solution
            ' Begin runs before any content is added, while the document body is still empty.
            m_Extras.Begin(m_Document)

            ' A Selection argument overrides the PrintWhat option completely.
            If Selection IsNot Nothing Then
                OutputCustomSelection(Selection)
            Else
                Select Case g_objOptions.General.PrintWhat
                    Case enPrintWhat.pwCurrentSolution
                        ' Every project of the solution is laid out in turn, and the
                        ' end-of-solution boundary follows only after the last one.
                        For Each objProject As Project In g_objDTE.Solution.Projects
                            OutputProject(objProject)
                        Next
                        m_Extras.EndOf(enPrintProcedureIndex.pxa_END_OF_SOLUTION)
                    Case enPrintWhat.pwCurrentProject
                        Dim objProject As Project = CurrentProject()
                        If objProject Is Nothing Then
                            sProblem = "There is no current project."
                        Else
                            OutputProject(objProject)
                        End If
                    Case enPrintWhat.pwCurrentProjectItem
                        Dim objItem As ProjectItem = ActiveProjectItem()
                        If objItem Is Nothing Then
                            sProblem = "There is no active document in a project."
                        Else
                            ' A folder given as the current item prints its filtered contents
                            ' rather than itself.
                            OutputNamedItem(objItem)
                        End If
                    Case enPrintWhat.pwCurrentNamespace
                        ' OutputElementAtCaret returns either its own message or "" on success.
                        sProblem = OutputElementAtCaret(vsCMElement.vsCMElementNamespace, "namespace")
                    Case enPrintWhat.pwCurrentClass
                        sProblem = OutputElementAtCaret(vsCMElement.vsCMElementClass, "class")
                    Case enPrintWhat.pwCurrentModule
                        sProblem = OutputElementAtCaret(vsCMElement.vsCMElementModule, "module")
                    Case enPrintWhat.pwCurrentProcedure
                        sProblem = OutputElementAtCaret(vsCMElement.vsCMElementFunction, "procedure")
                    Case enPrintWhat.pwCurrentSelection
                        Dim objItem As ProjectItem = ActiveProjectItem()
                        If objItem Is Nothing Then
                            sProblem = "There is no active document in a project."
                        Else
                            Dim objSelection As TextSelection = CType(g_objDTE.ActiveDocument.Selection, TextSelection)
                            OutputItem(objItem, objSelection.TopPoint.Line, objSelection.BottomPoint.Line)
                        End If
                    Case enPrintWhat.pwSelectedProjects
                        For Each objSelected As SelectedItem In g_objDTE.SelectedItems
                            If objSelected.Project IsNot Nothing Then OutputProject(objSelected.Project)
                        Next
                        ' The body's child count shows whether any canvas was added, because each
                        ' laid-out file adds exactly one.
                        If m_Document.Body.Children.Count = 0 Then sProblem = "No project with code to output is selected."
                    Case enPrintWhat.pwSelectedProjectItems
                        For Each objSelected As SelectedItem In g_objDTE.SelectedItems
                            If objSelected.ProjectItem IsNot Nothing Then OutputNamedItem(objSelected.ProjectItem)
                        Next
                        If m_Document.Body.Children.Count = 0 Then sProblem = "No project item with code to output is selected."
                    Case enPrintWhat.pwSolutionDetails
                        OutputSolutionDetails()
                    Case enPrintWhat.pwProjectDetails
                        Dim objProject As Project = CurrentProject()
                        If objProject Is Nothing Then
                            sProblem = "There is no current project."
                        Else
                            OutputProjectDetails(objProject)
                        End If
                    Case enPrintWhat.pwCustomSelection
                        ' WindowSelection is read through the control's type, so it holds the
                        ' Custom Selection window's current choice and not one tied to an
                        ' instance.
                        OutputCustomSelection(ctlCustomSelection.WindowSelection)
                        If m_Document.Body.Children.Count = 0 Then sProblem = "Nothing is chosen for the custom selection."
                End Select
            End If

            ' A branch that set no message but added nothing, such as a project without wanted
            ' files, still leaves the user a message.
            If sProblem = "" AndAlso m_Document.Body.Children.Count = 0 Then
                sProblem = "There is nothing to output."
            End If
            ' When there is a problem the document is never generated, and nothing is previewed,
            ' printed or exported.
            If sProblem <> "" Then
                MsgBox(sProblem, MsgBoxStyle.Information, g_ProductDisplayName)
                Exit Sub
            End If

            Dim frm As frmPreview = Nothing
            ' Finish receives the new preview form, or Nothing when printing or exporting.
            If OutputType = enOutputType.otPreview Then frm = New frmPreview
            m_Extras.Finish(frm)

            ' Generate must follow Finish so that everything the extras add is included in the
            ' pagination.
            m_Document.Generate()
            g_SomeOutputGenerated = True

            Select Case OutputType
                Case enOutputType.otPreview
                    frm.Document = m_Document
                    frm.Languages.AddRange(m_Languages)
                    frm.Show()
                Case enOutputType.otPrint
                    ' The evaluation notice is checked here for printing and, further on, for
                    ' export; the preview form is handed m_Languages.
                    ShowEvaluationNotice(m_Languages)
                    m_Document.Print(g_objOptions.Printer.Device)
                Case enOutputType.otExport
                    Dim sFileName As String = ExportFileName
                    ' When no file name is preset the save dialog asks for one. Cancelling leaves
                    ' the method with the document generated but not written.
                    If sFileName = "" Then
                        Using dlg As New SaveFileDialog
                            dlg.Title = g_ProductDisplayName
                            dlg.Filter = "HTML|*.html;*.htm|Rich Text|*.rtf"
                            If dlg.ShowDialog() <> DialogResult.OK Then Exit Sub
                            sFileName = dlg.FileName
                        End Using
                    End If
                    ShowEvaluationNotice(m_Languages)
                    ' The file name chosen in the dialog comes from a filter offering HTML or RTF.
                    m_Document.Export(sFileName)
            End Select

        Catch ex As Exception
            ShowError(ex, g_objTrace.Context)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the font of the output that follows (the details tables use it), coloured black when
    ''' the printer prints in monochrome.
    ''' </summary>
    Friend Sub SetFont(ByVal Name As String, ByVal Size As Single, ByVal Foreground As String, ByVal Bold As Boolean, ByVal Italic As Boolean, ByVal Underline As Boolean)
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "SetFont", "")
            ' Before any output there is no document to own the style, so a detached style is
            ' created. Once a document exists the style becomes a child of its root style and
            ' inherits from it.
            If m_Document Is Nothing Then
                m_FontStyle = New C1.C1Preview.Style
            Else
                m_FontStyle = m_Document.Style.Children.Add
            End If
            With m_FontStyle
                .FontName = Name
                .FontSize = Size
                .FontBold = Bold
                .FontItalic = Italic
                .FontUnderline = Underline
                .TextColor = TranslateColor(Foreground)
                ' In monochrome mode the colour just set is replaced by black.
                If Not g_objOptions.Printer.ColorMode Then .TextColor = Color.Black
            End With
        Catch ex As Exception
            ShowError(ex, g_objTrace.Context)
        End Try
    End Sub

    ''' <summary>
    ''' Lays out a file of Language that is in no project (the options dialog's sample) in an empty
    ''' Document with the current options, and generates its pages.
    ''' </summary>
    Friend Sub RenderFile(ByVal FileName As String, ByVal Language As enSupportedLanguages, ByVal Document As S1PrintDocument)
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "RenderFile", FileName)
            ' NewDocument clears the current project and item, so the sample's project and item
            ' macros expand to empty text.
            NewDocument(Document)
            g_LineNumber = 1
            ' Without a project item there is no code model and no collapsed-region lookup, and
            ' (0, 0) selects the whole file.
            OutputFile(FileName, Language, Nothing, 0, 0)
            m_Document.Generate()
        Catch ex As Exception
            ShowError(ex, g_objTrace.Context)
        End Try
    End Sub

    ''' <summary>Makes an empty document the one laid out, with the options' page settings and fonts.</summary>
    Private Sub NewDocument(ByVal Document As S1PrintDocument)
        g_objTrace.SetContext(COMPONENT_NAME, "NewDocument", "")
        Dim sUnit As String = g_objOptions.PageLayout.Margins.MeasuringSystem

        m_Document = Document
        ' Per-output state is cleared so the language list, the duplicate-file check and the
        ' header macros all start afresh.
        m_Languages.Clear()
        m_FilesOutput.Clear()
        g_CurrentSolution = Nothing
        g_CurrentProject = Nothing
        g_CurrentProjectItem = Nothing

        With m_Document.PageLayout.PageSettings
            .Landscape = (g_objOptions.PageLayout.Orientation = PageOrientationSettings.orLandscape)
            .PaperKind = g_objOptions.Printer.PaperSize
            ' Each margin is formatted in en-US with the unit appended; for example, Top 1 with
            ' "cm" gives "1cm".
            .LeftMargin = g_objOptions.PageLayout.Margins.Left.ToString(g_enUS) & sUnit
            .TopMargin = g_objOptions.PageLayout.Margins.Top.ToString(g_enUS) & sUnit
            .RightMargin = g_objOptions.PageLayout.Margins.Right.ToString(g_enUS) & sUnit
            .BottomMargin = g_objOptions.PageLayout.Margins.Bottom.ToString(g_enUS) & sUnit
        End With

        ' The options file keeps no line spacing until the dialog sets one: single spacing.
        If g_objOptions.Printer.LineSpacing > 0 Then
            m_Document.Style.LineSpacing = g_objOptions.Printer.LineSpacing
        End If

        ' LoadStyles is given the new document, since every output builds its own document.
        g_objOptions.LoadStyles(m_Document)
    End Sub

    ''' <summary>A canvas for the current project item, starting a new page with its header and footer.</summary>
    Private Function NewCanvas() As S1RenderCanvas
        Dim objCanvas As New S1RenderCanvas
        With g_objOptions.PageLayout
            ' Header and footer are each the three expanded parts joined by "|". Because the
            ' macros are expanded here, they use whatever project and item are current when the
            ' canvas is made, so OutputItem and OutputProjectDetails set those first.
            objCanvas.SetPageHeaderFooter( _
                ExpandMacros(.HeaderCodes.Left) & "|" & ExpandMacros(.HeaderCodes.Center) & "|" & ExpandMacros(.HeaderCodes.Right), _
                ExpandMacros(.FooterCodes.Left) & "|" & ExpandMacros(.FooterCodes.Center) & "|" & ExpandMacros(.FooterCodes.Right), _
                g_objOptions.Style(enSTYLES.PAGE_HEADER, False), 1, _
                .Orientation = PageOrientationSettings.orLandscape, True)
        End With
        ' Front pages are offered to m_Extras before each canvas is added, so anything it inserts
        ' comes ahead of that file's code.
        m_Extras.AddFrontPages(m_Document)
        m_Document.Body.Children.Add(objCanvas)
        Return objCanvas
    End Function

    ''' <summary>Header or footer text with each {macro} replaced by its value.</summary>
    Private Function ExpandMacros(ByVal Codes As String) As String
        Dim sResult As String = ""
        Dim i, j As Integer
        If Codes Is Nothing Then Return ""
        i = 0
        Do
            ' The loop copies the text up to each "{", then the value of the macro. For example,
            ' "Page {Page Number} of {Bad" copies "Page ", expands the first macro, copies " of ",
            ' and then keeps "{Bad" as it stands.
            j = Codes.IndexOf("{"c, i)
            If j < 0 Then Exit Do
            sResult &= Codes.Substring(i, j - i)
            i = Codes.IndexOf("}"c, j)
            ' With no closing "}", i is moved back to the "{" so the rest of the text is copied
            ' literally.
            If i < 0 Then
                i = j
                Exit Do
            End If
            ' The macro is passed with its braces, which is the form GetMacroValue's cases expect;
            ' an unknown name expands to "".
            sResult &= GetMacroValue(Codes.Substring(j, i - j + 1))
            i += 1
        Loop
        ' This appends whatever follows the last macro, or the whole text when there was none.
        Return sResult & Codes.Substring(i)
    End Function

    ''' <summary>
    ''' Shows the evaluation notice unless the copy is registered (a language is) and each of
    ''' Languages, the languages laid out, is registered.
    ''' </summary>
    Friend Sub ShowEvaluationNotice(ByVal Languages As List(Of enSupportedLanguages))
        Dim bRegistered As Boolean
        With g_RegisteredLanguages
            ' The flag starts True only when at least one language is registered. After that,
            ' every laid-out language must be registered too.
            bRegistered = .Basic Or .CSharp Or .JSharp Or .ASP Or .CSS
        End With
        ' For example, with only Basic registered and an output of Basic and C#: the flag starts
        ' True, Basic keeps it, C# clears it, and the notice shows. XML and NONE have no case
        ' here, so they never clear it.
        For Each enLanguage As enSupportedLanguages In Languages
            Select Case enLanguage
                Case enSupportedLanguages.BASIC : bRegistered = bRegistered And g_RegisteredLanguages.Basic
                Case enSupportedLanguages.CSHARP : bRegistered = bRegistered And g_RegisteredLanguages.CSharp
                Case enSupportedLanguages.JSHARP : bRegistered = bRegistered And g_RegisteredLanguages.JSharp
                Case enSupportedLanguages.HTML : bRegistered = bRegistered And g_RegisteredLanguages.ASP
                Case enSupportedLanguages.CSS : bRegistered = bRegistered And g_RegisteredLanguages.CSS
            End Select
        Next
        If Not bRegistered Then
            ' The notice is modal, so printing or export waits until it is closed.
            Using frm As New frmNag
                frm.ShowDialog()
            End Using
        End If
    End Sub

#End Region

#Region "Scopes"

    ''' <summary>The project of the active document or the one selected (the IDE decides).</summary>
    Private Function CurrentProject() As Project
        ' ActiveSolutionProjects returns an array of objects, which is empty when no project is
        ' active or selected.
        Dim aProjects As Array = CType(g_objDTE.ActiveSolutionProjects, Array)
        If aProjects Is Nothing OrElse aProjects.Length = 0 Then Return Nothing
        ' When several projects are selected, only the first one is used.
        Return CType(aProjects.GetValue(0), Project)
    End Function

    Private Function ActiveProjectItem() As ProjectItem
        If g_objDTE.ActiveDocument Is Nothing Then Return Nothing
        ' A document outside any project has a ProjectItem of Nothing, and callers treat that the
        ' same as having no document.
        Return g_objDTE.ActiveDocument.ProjectItem
    End Function

    ''' <summary>
    ''' Lays out the element of Kind around the caret (a procedure is a Sub, Function or Property).
    ''' Returns the message to show when there is none.
    ''' </summary>
    Private Function OutputElementAtCaret(ByVal Kind As vsCMElement, ByVal KindName As String) As String
        Dim objItem As ProjectItem = ActiveProjectItem()
        Dim objElement As CodeElement
        If objItem Is Nothing Then Return "There is no active document in a project."

        ' ActivePoint is the caret end of the selection, so with a selection it is the end where
        ' the caret sits that decides the element.
        Dim objPoint As TextPoint = CType(g_objDTE.ActiveDocument.Selection, TextSelection).ActivePoint
        objElement = ElementAt(objPoint, Kind)
        ' For the procedure scope, a caret inside a property finds no function, so a property is
        ' looked up next.
        If objElement Is Nothing AndAlso Kind = vsCMElement.vsCMElementFunction Then
            objElement = ElementAt(objPoint, vsCMElement.vsCMElementProperty)
        End If
        If objElement Is Nothing Then Return "There is no " & KindName & " at the caret."

        ' The output is bounded by the element's start and end lines.
        OutputItem(objItem, objElement.StartPoint.Line, objElement.EndPoint.Line)
        Return ""
    End Function

    ''' <summary>The element of Kind at the point, or Nothing (the IDE throws when there is none).</summary>
    Private Function ElementAt(ByVal Point As TextPoint, ByVal Kind As vsCMElement) As CodeElement
        Try
            Return Point.CodeElement(Kind)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The custom selection: each Project with its items, each ProjectItem (a folder with its
    ''' items), each CodeElement with its lines.
    ''' </summary>
    Private Sub OutputCustomSelection(ByVal Selection As Object)
        ' Selection can be any enumerable. Entries that are not a Project, ProjectItem or
        ' CodeElement are ignored.
        For Each objChosen As Object In CType(Selection, IEnumerable)
            If TypeOf objChosen Is Project Then
                OutputProject(CType(objChosen, Project))
            ElseIf TypeOf objChosen Is ProjectItem Then
                OutputNamedItem(CType(objChosen, ProjectItem))
            ElseIf TypeOf objChosen Is CodeElement Then
                Dim objElement As CodeElement = CType(objChosen, CodeElement)
                ' A code element is laid out from its own project item, from its start line to its
                ' end line.
                OutputItem(objElement.ProjectItem, objElement.StartPoint.Line, objElement.EndPoint.Line)
            End If
        Next
    End Sub

    ''' <summary>Every item of the project that the filters let through.</summary>
    Private Sub OutputProject(ByVal objProject As Project)
        ' This is set before the items so the headers and details name this project. OutputItem
        ' then sets it again for each item from ContainingProject.
        g_CurrentProject = objProject
        ' A project without an item collection is left without sending the end-of-project
        ' boundary.
        If objProject.ProjectItems Is Nothing Then Exit Sub
        For Each objItem As ProjectItem In objProject.ProjectItems
            OutputItemTree(objItem)
        Next
        m_Extras.EndOf(enPrintProcedureIndex.pxa_END_OF_PROJECT)
    End Sub

    ''' <summary>An item the user named: a file is laid out as it is, a folder by its contents.</summary>
    Private Sub OutputNamedItem(ByVal objItem As ProjectItem)
        ' A file named directly bypasses the language, exclusion, generated-code and My Project
        ' filters. A folder's contents instead go through OutputItemTree and are filtered.
        If IsFile(objItem) Then
            OutputItem(objItem, 0, 0)
        ElseIf objItem.ProjectItems IsNot Nothing Then
            For Each objChild As ProjectItem In objItem.ProjectItems
                OutputItemTree(objChild)
            Next
        End If
    End Sub

    ''' <summary>An item and the items below it (folder contents, dependent files), filtered.</summary>
    Private Sub OutputItemTree(ByVal objItem As ProjectItem)
        ' Skipping a My Project item also skips everything below it.
        If Not g_objOptions.General.OutputMyProjectItems AndAlso IsMyProjectItem(objItem) Then Exit Sub

        If IsFile(objItem) AndAlso IsWanted(objItem) Then OutputItem(objItem, 0, 0)

        ' The recursion also covers file items, because a file can own dependent items such as
        ' designer files.
        If objItem.ProjectItems IsNot Nothing Then
            For Each objChild As ProjectItem In objItem.ProjectItems
                OutputItemTree(objChild)
            Next
        End If
    End Sub

    Private Function IsFile(ByVal objItem As ProjectItem) As Boolean
        Return String.Equals(objItem.Kind, EnvDTE.Constants.vsProjectItemKindPhysicalFile, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>The "My Project" folder and the files in it.</summary>
    Private Function IsMyProjectItem(ByVal objItem As ProjectItem) As Boolean
        ' A folder or file named "My Project" matches, ignoring case.
        If String.Equals(objItem.Name, "My Project", StringComparison.OrdinalIgnoreCase) Then Return True
        If Not IsFile(objItem) Then Return False
        ' A file counts when its folder is named My Project. For example, App\My
        ' Project\Settings.settings has the folder name "My Project".
        Return String.Equals(Path.GetFileName(Path.GetDirectoryName(objItem.FileNames(1))), "My Project", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' A file of a language that is printed, not excluded by General.ExcludeFiles and, unless
    ''' PrintGeneratedCode, not generated.
    ''' </summary>
    Private Function IsWanted(ByVal objItem As ProjectItem) As Boolean
        Dim sFile As String = objItem.FileNames(1)
        ' The name is lower-cased in en-US so that Like, comparing against patterns lowered the
        ' same way, matches regardless of case.
        Dim sName As String = Path.GetFileName(sFile).ToLower(g_enUS)

        ' A file in a language that cannot be printed is never wanted, whatever the other settings
        ' are.
        If LanguageOf(sFile) = enSupportedLanguages.NONE Then Return False

        ' Empty pieces between separators are dropped. For example, "*.resx;temp*" excludes both
        ' "form1.resx" and "tempdata.vb".
        For Each sPattern As String In g_objOptions.General.ExcludeFiles.Split(New Char() {ControlChars.Cr, ControlChars.Lf, ";"c}, StringSplitOptions.RemoveEmptyEntries)
            ' Like understands the wildcards *, ?, # and character lists in brackets.
            If sPattern.Trim <> "" AndAlso sName Like sPattern.Trim.ToLower(g_enUS) Then Return False
        Next

        If Not g_objOptions.General.PrintGeneratedCode Then
            If sName Like "*.designer.vb" OrElse sName Like "*.designer.cs" Then Return False
            ' Only the first 20 lines are searched for the marker words, so a marker further down
            ' does not exclude the file.
            If File.Exists(sFile) Then
                Dim nLines As Integer = 0
                For Each sLine As String In File.ReadAllLines(sFile)
                    If sLine.IndexOf("auto-generated", StringComparison.OrdinalIgnoreCase) >= 0 _
                        OrElse sLine.IndexOf("autogenerated", StringComparison.OrdinalIgnoreCase) >= 0 Then Return False
                    nLines += 1
                    If nLines >= 20 Then Exit For
                Next
            End If
        End If

        Return True
    End Function

    ''' <summary>The language of a file, by its extension.</summary>
    Private Function LanguageOf(ByVal FileName As String) As enSupportedLanguages
        ' The extension is compared in lower case. An .aspx page counts as HTML, and .config and
        ' .resx files count as XML.
        Select Case Path.GetExtension(FileName).ToLower(g_enUS)
            Case ".vb" : Return enSupportedLanguages.BASIC
            Case ".cs" : Return enSupportedLanguages.CSHARP
            Case ".jsl" : Return enSupportedLanguages.JSHARP
            Case ".htm", ".html", ".aspx" : Return enSupportedLanguages.HTML
            Case ".css" : Return enSupportedLanguages.CSS
            Case ".xml", ".config", ".resx" : Return enSupportedLanguages.XML
            Case Else : Return enSupportedLanguages.NONE
        End Select
    End Function

#End Region

#Region "Code layout"

    ''' <summary>Lays out lines FromLine to ToLine of the item's file (0, 0: the whole file).</summary>
    Private Sub OutputItem(ByVal objItem As ProjectItem, ByVal FromLine As Integer, ByVal ToLine As Integer)
        ' FileNames is 1-based, and index 1 is the item's file.
        Dim sFile As String = objItem.FileNames(1)

        g_objTrace.SetContext(COMPONENT_NAME, "OutputItem", sFile)

        ' A file missing from disk is skipped silently, counting as neither output nor an error.
        If Not File.Exists(sFile) Then Exit Sub
        ' FromLine 0 means a whole-file request. The same file reached through two folders or two
        ' selected entries prints only once.
        If FromLine = 0 Then
            If m_FilesOutput.Contains(sFile) Then Exit Sub
            m_FilesOutput.Add(sFile)
        End If

        ' These are set before OutputFile makes the canvas, so its header macros expand for this
        ' item and its project.
        g_CurrentProjectItem = objItem
        g_CurrentProject = objItem.ContainingProject
        OutputFile(sFile, LanguageOf(sFile), objItem, FromLine, ToLine)
    End Sub

    ''' <summary>
    ''' Lays out lines FromLine to ToLine of a file (0, 0: the whole file) on a new canvas: line
    ''' numbers, dividers before namespaces, classes and procedures (from the code model of the
    ''' project item, when there is one), tokens in their styles.
    ''' </summary>
    Private Sub OutputFile(ByVal FileName As String, ByVal Language As enSupportedLanguages, ByVal objItem As ProjectItem, ByVal FromLine As Integer, ByVal ToLine As Integer)
        Dim aLines() As String
        Dim enMode As enLexMode = enLexMode.LEX_NORMAL
        Dim objStarts As New Dictionary(Of Integer, List(Of CodeElement))
        Dim objHidden As New Dictionary(Of Integer, String)
        Dim objCanvas As S1RenderCanvas
        Dim nTabSize As Integer = TabSizeOf(Language)
        Dim iLine As Integer

        ' The language is recorded even when no lines come out, so the evaluation check covers it.
        If Not m_Languages.Contains(Language) Then m_Languages.Add(Language)

        aLines = ReadLines(FileName)
        ' A FromLine of 0 asks for every line of the file.
        If FromLine = 0 Then
            FromLine = 1
            ToLine = aLines.Length
        End If
        ' ToLine is capped at the file's length, so a range ending beyond the text read from disk
        ' stops at its last line.
        ToLine = Math.Min(ToLine, aLines.Length)

        If objItem IsNot Nothing Then
            CollectElementStarts(objItem, objStarts)
            ' Collapsed regions are only looked up for files that have a project item.
            If Not g_objOptions.General.OutputCodeInClosedOutlines Then CollectCollapsedLines(objItem, aLines, objHidden)
        End If

        ' A reset at each project item happens here, once per laid-out file or range.
        If g_objOptions.LineNumbers.ResetOn = enResetLineNumber.RESET_LINE_NUMBER_START_OF_PROJECT_ITEM Then g_LineNumber = 1
        ' CSS's resume mode starts afresh for every file.
        m_CssMode = enLexMode.LEX_NORMAL

        ' One canvas is made per file or range, before the loop, so its header uses the item that
        ' OutputItem set.
        objCanvas = NewCanvas()
        m_Extras.AnchorItem(objCanvas, objItem)

        For iLine = 1 To ToLine
            ' Earlier lines are read only for the constructs they leave open.
            Dim objTokens As List(Of stToken) = Tokenize(ExpandTabs(aLines(iLine - 1), nTabSize), Language, enMode)
            If iLine < FromLine Then Continue For

            ' A collapsed region prints its first line as a plain-text banner and drops its other
            ' lines. Dropped lines take no line number, because OutputLine never runs for them.
            If objHidden.ContainsKey(iLine) Then
                If objHidden(iLine) Is Nothing Then Continue For
                objTokens = New List(Of stToken)
                AddToken(objTokens, ExpandTabs(objHidden(iLine), nTabSize), enSTYLES.TEXT)
            End If

            ' Dividers and anchors are output only for lines that are actually printed. An element
            ' starting on a hidden line or before FromLine gets none.
            If objStarts.ContainsKey(iLine) Then OutputElementStarts(objCanvas, objStarts(iLine))

            If Not g_objOptions.General.PrintComments Then
                ' A comment-only line is dropped entirely and takes no number, while a line of
                ' code with a trailing comment keeps its code.
                If Not DropComments(objTokens) Then Continue For
            End If

            OutputLine(objCanvas, objTokens)
        Next
        m_Extras.EndOf(enPrintProcedureIndex.pxa_END_OF_PROJECT_ITEM)
    End Sub

    ''' <summary>The lines of a file as the editor shows them.</summary>
    Private Function ReadLines(ByVal FileName As String) As String()
        Dim sText As String = File.ReadAllText(FileName)
        ' One trailing line break is removed, LF first and then CR, which together cover CRLF.
        ' This way a file ending in a newline gives no extra empty last line.
        If sText.EndsWith(vbLf) Then sText = sText.Substring(0, sText.Length - 1)
        If sText.EndsWith(vbCr) Then sText = sText.Substring(0, sText.Length - 1)
        ' CRLF, a lone CR and LF all become one separator. For example, "a" CRLF "b" CRLF gives
        ' {"a", "b"}, and an empty file gives one empty line.
        Return sText.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(ControlChars.Lf)
    End Function

    Private Function TabSizeOf(ByVal Language As enSupportedLanguages) As Integer
        Select Case Language
            Case enSupportedLanguages.BASIC : Return g_objOptions.BasicTabSize
            Case enSupportedLanguages.CSHARP : Return g_objOptions.CSharpTabSize
            Case enSupportedLanguages.JSHARP : Return g_objOptions.JSharpTabSize
            Case enSupportedLanguages.HTML : Return g_objOptions.HTMLTabSize
            Case enSupportedLanguages.CSS : Return g_objOptions.CSSTabSize
            Case enSupportedLanguages.XML : Return g_objOptions.XMLTabSize
            ' Languages without a tab size option use 4.
            Case Else : Return 4
        End Select
    End Function

    ''' <summary>Tabs replaced by spaces up to the next tab stop.</summary>
    Private Function ExpandTabs(ByVal Line As String, ByVal TabSize As Integer) As String
        ' Without a tab there is nothing to do, and a tab size below 1 would make the Mod below
        ' divide by zero.
        If Line.IndexOf(ControlChars.Tab) < 0 OrElse TabSize < 1 Then Return Line
        Dim sb As New System.Text.StringBuilder
        For Each c As Char In Line
            If c = ControlChars.Tab Then
                ' The spaces run to the next multiple of TabSize, measured on the output built so
                ' far. With size 4, "ab<tab>c" gets 2 spaces and "abcd<tab>c" gets 4.
                sb.Append(" "c, TabSize - (sb.Length Mod TabSize))
            Else
                sb.Append(c)
            End If
        Next
        Return sb.ToString
    End Function

    ''' <summary>The start lines of the namespaces, types and procedures of the item's code model.</summary>
    Private Sub CollectElementStarts(ByVal objItem As ProjectItem, ByVal Starts As Dictionary(Of Integer, List(Of CodeElement)))
        Dim objCodeModel As FileCodeModel = Nothing
        Try
            ' Reading FileCodeModel can throw for files the language service does not model, and
            ' that is treated as having no model.
            objCodeModel = objItem.FileCodeModel
        Catch ex As Exception
            ' No code model for this kind of file.
        End Try
        If objCodeModel Is Nothing Then Exit Sub
        CollectElementStarts(objCodeModel.CodeElements, Starts)
    End Sub

    Private Sub CollectElementStarts(ByVal Elements As CodeElements, ByVal Starts As Dictionary(Of Integer, List(Of CodeElement)))
        If Elements Is Nothing Then Exit Sub
        For Each objElement As CodeElement In Elements
            Select Case objElement.Kind
                Case vsCMElement.vsCMElementNamespace, vsCMElement.vsCMElementClass, vsCMElement.vsCMElementModule, _
                     vsCMElement.vsCMElementStruct, vsCMElement.vsCMElementInterface, vsCMElement.vsCMElementEnum, _
                     vsCMElement.vsCMElementFunction, vsCMElement.vsCMElementProperty
                    ' Several elements can start on the same line, and all of them are kept in
                    ' code-model order.
                    Dim iLine As Integer = objElement.StartPoint.Line
                    If Not Starts.ContainsKey(iLine) Then Starts.Add(iLine, New List(Of CodeElement))
                    Starts(iLine).Add(objElement)
                    ' The walk descends into namespaces and types but not into procedures or
                    ' properties, so nothing nested inside them gets a divider.
                    If objElement.Kind <> vsCMElement.vsCMElementFunction AndAlso objElement.Kind <> vsCMElement.vsCMElementProperty Then
                        CollectElementStarts(objElement.Children, Starts)
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' The lines of collapsed regions of the open document: the first line becomes its text before
    ''' the region and the region's banner (the value), the others are left out (Nothing).
    ''' </summary>
    Private Sub CollectCollapsedLines(ByVal objItem As ProjectItem, ByVal Lines() As String, ByVal Hidden As Dictionary(Of Integer, String))
        ' Outline state exists only for a document open in the editor, so a closed file always
        ' prints in full.
        If objItem.Document Is Nothing Then Exit Sub
        Dim objOutlines As New Outlining.DocumentOutlines(objItem.Document.FullName)
        For Each objOutline As Outlining.Outline In objOutlines.getOutlines.Values
            ' Only the first outline met on a given start line is used. An outline whose start
            ' line is already hidden by an earlier region is skipped as well.
            If objOutline.IsCollapsed AndAlso Not Hidden.ContainsKey(objOutline.StartLine) Then
                Dim sFirst As String = Lines(objOutline.StartLine - 1)
                ' The text before the outline's start offset is kept, followed by the banner. For
                ' example, "    #Region ..." with offset 4 becomes four spaces plus the banner. An
                ' offset beyond the end of the line is clamped to the line's length.
                Hidden(objOutline.StartLine) = sFirst.Substring(0, Math.Min(objOutline.StartLineOffset, sFirst.Length)) & objOutline.BannerText
                ' The remaining lines through EndLine are marked with Nothing, and OutputFile
                ' skips those lines.
                For iLine As Integer = objOutline.StartLine + 1 To objOutline.EndLine
                    Hidden(iLine) = Nothing
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' The dividers before the elements starting on a line, and the line number reset at a
    ''' procedure; each element is anchored first for its table of contents and index entries.
    ''' </summary>
    Private Sub OutputElementStarts(ByVal objCanvas As S1RenderCanvas, ByVal Elements As List(Of CodeElement))
        For Each objElement As CodeElement In Elements
            ' Every element is anchored before its divider, enums included, so table of contents
            ' and index entries point at the element's first line.
            m_Extras.AnchorElement(objCanvas, objElement)
            Select Case objElement.Kind
                Case vsCMElement.vsCMElementNamespace
                    OutputDivider(objCanvas, enDividers.NAMESPACES)
                Case vsCMElement.vsCMElementEnum
                    ' An enum is anchored for its table of contents entry only; it has no divider.
                Case vsCMElement.vsCMElementFunction, vsCMElement.vsCMElementProperty
                    OutputDivider(objCanvas, enDividers.PROCEDURES)
                    ' The divider comes before the reset and takes no line number itself.
                    If g_objOptions.LineNumbers.ResetOn = enResetLineNumber.RESET_LINE_NUMBER_START_OF_PROCEDURE Then g_LineNumber = 1
                Case Else
                    ' Classes, modules, structures and interfaces all share the CLASS_MODULES
                    ' divider.
                    OutputDivider(objCanvas, enDividers.CLASS_MODULES)
            End Select
        Next
    End Sub

    Private Sub OutputDivider(ByVal objCanvas As S1RenderCanvas, ByVal DividerFor As enDividers)
        With g_objOptions.Dividers(DividerFor)
            If .Kind = enDividerKind.DIVIDER_LINE Then
                If g_objOptions.Printer.ColorMode Then
                    ' The line uses the option's colour only in colour mode; in monochrome it
                    ' stays black with the same thickness.
                    objCanvas.Children.Add(New RenderLine(.Line.Color, .Line.Thickness))
                Else
                    objCanvas.Children.Add(New RenderLine(Color.Black, .Line.Thickness))
                End If
            End If
        End With
    End Sub

    ''' <summary>Removes the comments; False when nothing but blanks is left of a line that had one.</summary>
    Private Function DropComments(ByVal Tokens As List(Of stToken)) As Boolean
        Dim bHadComment As Boolean = False
        Dim sRest As String = ""
        ' The list is walked backwards so that RemoveAt does not shift entries still to be
        ' visited.
        For i As Integer = Tokens.Count - 1 To 0 Step -1
            Select Case Tokens(i).StyleId
                Case enSTYLES.COMMENT, enSTYLES.HTML_COMMENT, enSTYLES.CSS_COMMENT, enSTYLES.XML_COMMENT
                    Tokens.RemoveAt(i)
                    bHadComment = True
                Case Else
                    sRest &= Tokens(i).Text
            End Select
        Next
        ' A blank line without a comment is kept. "x = 1 ' set" keeps "x = 1 ", while "  ' note"
        ' returns False.
        Return Not (bHadComment AndAlso sRest.Trim = "")
    End Function

    ''' <summary>One source line: its line number (every LineStep lines) and its tokens, as one paragraph.</summary>
    Private Sub OutputLine(ByVal objCanvas As S1RenderCanvas, ByVal Tokens As List(Of stToken))
        Dim objParagraph As New RenderParagraph
        With g_objOptions.LineNumbers
            If .Required Then
                If g_LineNumber Mod Math.Max(1, .LineStep) = 0 Then
                    ' Numbers are padded to 5 characters plus a space, so 7 becomes "    7 ".
                    ' Numbers above 99999 make the column wider.
                    objParagraph.Content.AddText(g_LineNumber.ToString.PadLeft(5) & " ", g_objOptions.Style(enSTYLES.LINE_NUMBERS, False))
                Else
                    ' Six spaces keep unnumbered lines the same width as numbered ones.
                    objParagraph.Content.AddText(Space(6), g_objOptions.Style(enSTYLES.LINE_NUMBERS, False))
                End If
            End If
        End With
        If Tokens.Count = 0 Then
            ' An empty line gets one space so its paragraph still has text to lay out.
            objParagraph.Content.AddText(" ", g_objOptions.Style(enSTYLES.TEXT, False))
        Else
            For Each objToken As stToken In Tokens
                objParagraph.Content.AddText(objToken.Text, g_objOptions.Style(objToken.StyleId, False))
            Next
        End If
        objCanvas.Children.Add(objParagraph)
        ' Every printed line advances the counter, whether it was numbered or not.
        g_LineNumber += 1
    End Sub

#End Region

#Region "Tokens"

    ''' <summary>Adds a run, joined to the previous one when it has the same style.</summary>
    Private Sub AddToken(ByVal Tokens As List(Of stToken), ByVal Text As String, ByVal StyleId As enSTYLES)
        Dim objToken As stToken
        ' Empty runs are dropped, so callers may pass zero-length substrings.
        If Text = "" Then Exit Sub
        ' stToken is a structure, so the last entry is copied, extended and written back. Changing
        ' only the copy would leave the list as it was.
        If Tokens.Count > 0 AndAlso Tokens(Tokens.Count - 1).StyleId = StyleId Then
            objToken = Tokens(Tokens.Count - 1)
            objToken.Text &= Text
            Tokens(Tokens.Count - 1) = objToken
        Else
            objToken.Text = Text
            objToken.StyleId = StyleId
            Tokens.Add(objToken)
        End If
    End Sub

    ''' <summary>The styled runs of one line; Mode carries what the line leaves open to the next.</summary>
    Private Function Tokenize(ByVal Line As String, ByVal Language As enSupportedLanguages, ByRef Mode As enLexMode) As List(Of stToken)
        ' Mode is ByRef and belongs to OutputFile, which carries it from each line to the next.
        Select Case Language
            Case enSupportedLanguages.BASIC, enSupportedLanguages.CSHARP, enSupportedLanguages.JSHARP
                Return TokenizeCode(Line, Language, Mode)
            Case enSupportedLanguages.HTML
                Return TokenizeMarkup(Line, Mode, False)
            Case enSupportedLanguages.XML
                Return TokenizeMarkup(Line, Mode, True)
            Case enSupportedLanguages.CSS
                Return TokenizeCss(Line, Mode)
            Case Else
                Dim objTokens As New List(Of stToken)
                AddToken(objTokens, Line, enSTYLES.TEXT)
                Return objTokens
        End Select
    End Function

    ''' <summary>The index after the quote closing a string that starts at Start (the line's end when open).</summary>
    Private Function EndOfQuoted(ByVal Line As String, ByVal Start As Integer, ByVal Quote As Char, ByVal Escapes As Boolean, ByVal Doubled As Boolean) As Integer
        Dim i As Integer = Start + 1
        While i < Line.Length
            ' With Escapes a backslash skips the next character, so "a\"b" is one string. A
            ' backslash at the very end steps past the line and ends the string there.
            If Escapes AndAlso Line(i) = "\"c Then
                i += 2
            ElseIf Line(i) = Quote Then
                ' With Doubled a pair of quotes stays inside the string, so "say ""hi""" ends only
                ' after its final quote.
                If Doubled AndAlso i + 1 < Line.Length AndAlso Line(i + 1) = Quote Then
                    i += 2
                Else
                    Return i + 1
                End If
            Else
                i += 1
            End If
        End While
        ' An unclosed string ends with the line, and no mode is carried over for it.
        Return Line.Length
    End Function

    ''' <summary>Visual Basic, C# and J#: keywords, comments, strings, numbers, preprocessor lines.</summary>
    Private Function TokenizeCode(ByVal Line As String, ByVal Language As enSupportedLanguages, ByRef Mode As enLexMode) As List(Of stToken)
        Dim objTokens As New List(Of stToken)
        Dim bBasic As Boolean = (Language = enSupportedLanguages.BASIC)
        ' A line whose first non-blank character is # is a directive line. That decides both
        ' whether a leading # starts a word and how words on the line are styled.
        Dim bDirective As Boolean = Line.TrimStart.StartsWith("#")
        Dim n As Integer = Line.Length
        Dim i As Integer = 0
        Dim j As Integer
        Dim c, cNext As Char

        While i < n
            c = Line(i)
            If i + 1 < n Then cNext = Line(i + 1) Else cNext = ControlChars.NullChar

            If Mode = enLexMode.LEX_BLOCK_COMMENT Then
                j = Line.IndexOf("*/", i)
                If j < 0 Then
                    j = n
                Else
                    j += 2
                    Mode = enLexMode.LEX_NORMAL
                End If
                AddToken(objTokens, Line.Substring(i, j - i), enSTYLES.COMMENT)

            ElseIf Mode = enLexMode.LEX_VERBATIM_STRING Then
                ' The search starts at i because the opening @" was on an earlier line; -1 means
                ' the string goes on past this line.
                j = EndOfVerbatim(Line, i)
                If j < 0 Then
                    j = n
                Else
                    Mode = enLexMode.LEX_NORMAL
                End If
                AddToken(objTokens, Line.Substring(i, j - i), enSTYLES.STRING)

            ElseIf (bBasic AndAlso (c = "'"c OrElse c = ChrW(&H2018) OrElse c = ChrW(&H2019))) _
                OrElse (Not bBasic AndAlso c = "/"c AndAlso cNext = "/"c) Then
                j = n
                AddToken(objTokens, Line.Substring(i), enSTYLES.COMMENT)

            ElseIf Not bBasic AndAlso c = "/"c AndAlso cNext = "*"c Then
                j = Line.IndexOf("*/", i + 2)
                If j < 0 Then
                    j = n
                    Mode = enLexMode.LEX_BLOCK_COMMENT
                Else
                    j += 2
                End If
                AddToken(objTokens, Line.Substring(i, j - i), enSTYLES.COMMENT)

            ElseIf c = """"c Then
                ' Basic strings double their quotes and have no escapes, while C# and J# strings
                ' use backslash escapes and no doubling.
                j = EndOfQuoted(Line, i, """"c, Not bBasic, bBasic)
                ' A Basic c or C directly after the closing quote belongs to the literal, as in
                ' "x"c.
                If bBasic AndAlso j < n AndAlso (Line(j) = "c"c OrElse Line(j) = "C"c) Then j += 1
                AddToken(objTokens, Line.Substring(i, j - i), enSTYLES.STRING)

            ElseIf Not bBasic AndAlso c = "@"c AndAlso cNext = """"c Then
                j = EndOfVerbatim(Line, i + 2)
                If j < 0 Then
                    j = n
                    Mode = enLexMode.LEX_VERBATIM_STRING
                End If
                AddToken(objTokens, Line.Substring(i, j - i), enSTYLES.STRING)

            ElseIf Not bBasic AndAlso c = "'"c Then
                ' In C# and J# a single quote starts a character literal with backslash escapes.
                j = EndOfQuoted(Line, i, "'"c, True, False)
                AddToken(objTokens, Line.Substring(i, j - i), enSTYLES.STRING)

            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso Char.IsDigit(cNext)) _
                OrElse (bBasic AndAlso c = "&"c AndAlso (cNext = "H"c OrElse cNext = "h"c OrElse cNext = "O"c OrElse cNext = "o"c) _
                        AndAlso i + 2 < n AndAlso Char.IsLetterOrDigit(Line(i + 2))) Then
                ' A number keeps taking letters, digits, and dots followed by a digit. So "1.5e3",
                ' "10UL" and "&HFF" are single runs, but "1.ToString" stops at the dot.
                j = i + 1
                While j < n AndAlso (Char.IsLetterOrDigit(Line(j)) OrElse (Line(j) = "."c AndAlso j + 1 < n AndAlso Char.IsDigit(Line(j + 1))))
                    j += 1
                End While
                AddToken(objTokens, Line.Substring(i, j - i), enSTYLES.NUMBER)

            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse (c = "#"c AndAlso bDirective AndAlso Line.Substring(0, i).Trim = "") Then
                j = i + 1
                While j < n AndAlso (Char.IsLetterOrDigit(Line(j)) OrElse Line(j) = "_"c)
                    j += 1
                End While
                Dim sWord As String = Line.Substring(i, j - i)
                ' In Basic, REM as a whole word makes the rest of the line a comment.
                If bBasic AndAlso String.Equals(sWord, "REM", StringComparison.OrdinalIgnoreCase) Then
                    j = n
                    AddToken(objTokens, Line.Substring(i), enSTYLES.COMMENT)
                ElseIf bDirective Then
                    ' On a directive line a keyword is styled as preprocessor when it carries the
                    ' # or the language is Basic. In Basic that covers words such as Then in "#If
                    ' DEBUG Then", while non-keywords stay plain text.
                    If g_objKeywords.isKeyword(sWord, Language) _
                        AndAlso (c = "#"c OrElse bBasic) Then
                        AddToken(objTokens, sWord, enSTYLES.PREPROCESSOR_KEYWORD)
                    ElseIf bBasic AndAlso String.Equals(sWord, "Region", StringComparison.OrdinalIgnoreCase) Then
                        AddToken(objTokens, sWord, enSTYLES.PREPROCESSOR_KEYWORD)
                    Else
                        AddToken(objTokens, sWord, enSTYLES.TEXT)
                    End If
                ElseIf g_objKeywords.isKeyword(sWord, Language) Then
                    AddToken(objTokens, sWord, enSTYLES.KEYWORD)
                Else
                    AddToken(objTokens, sWord, enSTYLES.TEXT)
                End If

            ElseIf bBasic AndAlso c = "["c AndAlso Line.IndexOf("]"c, i) > i Then
                j = Line.IndexOf("]"c, i) + 1
                AddToken(objTokens, Line.Substring(i, j - i), enSTYLES.TEXT)

            Else
                ' Any other character becomes a one-character plain run, which AddToken merges
                ' with neighbouring plain text.
                j = i + 1
                AddToken(objTokens, c, enSTYLES.TEXT)
            End If

            i = j
        End While

        Return objTokens
    End Function

    ''' <summary>The index after the quote ending a C# verbatim string going on at Start; -1 when it goes on to the next line.</summary>
    Private Function EndOfVerbatim(ByVal Line As String, ByVal Start As Integer) As Integer
        Dim i As Integer = Start
        While i < Line.Length
            If Line(i) = """"c Then
                ' A doubled quote stays inside a verbatim string and does not end it.
                If i + 1 < Line.Length AndAlso Line(i + 1) = """"c Then
                    i += 2
                Else
                    Return i + 1
                End If
            Else
                i += 1
            End If
        End While
        Return -1
    End Function

    ''' <summary>The index after the ";" of a character entity such as "&amp;lt;" at Start, or -1.</summary>
    Private Function EndOfEntity(ByVal Line As String, ByVal Start As Integer) As Integer
        Dim i As Integer = Start + 1
        ' At most ten characters after the ampersand are examined, and only letters, digits and #
        ' are allowed. "&amp;" gives the index after its ";", while "&;" and "& x" give -1.
        While i < Line.Length AndAlso i - Start <= 10
            If Line(i) = ";"c Then
                If i > Start + 1 Then Return i + 1
                Return -1
            End If
            If Not (Char.IsLetterOrDigit(Line(i)) OrElse Line(i) = "#"c) Then Return -1
            i += 1
        End While
        Return -1
    End Function

    ''' <summary>HTML (and ASP.NET pages) or XML: delimiters, element names, attributes and values, comments, entities.</summary>
    Private Function TokenizeMarkup(ByVal Line As String, ByRef Mode As enLexMode, ByVal IsXml As Boolean) As List(Of stToken)
        Dim objTokens As New List(Of stToken)
        Dim enDelimiter, enName, enAttribute, enValue, enComment, enEntity As enSTYLES
        Dim n As Integer = Line.Length
        Dim i As Integer = 0
        Dim j As Integer
        Dim c, cNext As Char
        Dim bAfterEquals As Boolean = False

        If IsXml Then
            enDelimiter = enSTYLES.XML_DELIMITER : enName = enSTYLES.XML_NAME : enAttribute = enSTYLES.XML_ATTRIBUTE
            ' XML has no entity style, so its entities are styled as plain text.
            enValue = enSTYLES.XML_ATTRIBUTE_VALUE : enComment = enSTYLES.XML_COMMENT : enEntity = enSTYLES.TEXT
        Else
            enDelimiter = enSTYLES.HTML_TAG_DELIMITER : enName = enSTYLES.HTML_ELEMENT_NAME : enAttribute = enSTYLES.HTML_ATTRIBUTE
            enValue = enSTYLES.HTML_ATTRIBUTE_VALUE : enComment = enSTYLES.HTML_COMMENT : enEntity = enSTYLES.HTML_ENTITY
        End If

        While i < n
            c = Line(i)
            If i + 1 < n Then cNext = Line(i + 1) Else cNext = ControlChars.NullChar

            ' A comment opened on an earlier line runs up to "-->" before anything else is read.
            If Mode = enLexMode.LEX_MARKUP_COMMENT Then
                j = Line.IndexOf("-->", i)
                If j < 0 Then
                    j = n
                Else
                    j += 3
                    Mode = enLexMode.LEX_NORMAL
                End If
                AddToken(objTokens, Line.Substring(i, j - i), enComment)

            ElseIf Mode = enLexMode.LEX_MARKUP_TAG Then
                If c = ">"c Then
                    j = i + 1
                    Mode = enLexMode.LEX_NORMAL
                    AddToken(objTokens, ">", enDelimiter)
                ElseIf (c = "/"c OrElse c = "?"c OrElse c = "%"c) AndAlso cNext = ">"c Then
                    j = i + 2
                    Mode = enLexMode.LEX_NORMAL
                    AddToken(objTokens, Line.Substring(i, 2), enDelimiter)
                ElseIf c = """"c OrElse c = "'"c Then
                    ' A quoted value ends at the same quote character on this line. An unclosed
                    ' value runs to the end of the line while tag mode stays on.
                    j = Line.IndexOf(c, i + 1)
                    If j < 0 Then j = n Else j += 1
                    AddToken(objTokens, Line.Substring(i, j - i), enValue)
                    bAfterEquals = False
                ElseIf Char.IsWhiteSpace(c) Then
                    j = i + 1
                    AddToken(objTokens, c, enSTYLES.TEXT)
                ElseIf c = "="c Then
                    j = i + 1
                    AddToken(objTokens, c, enSTYLES.TEXT)
                    ' After "=" the next unquoted word is a value, so width=100 gives the
                    ' attribute width and the value 100. The flag is local to the line, so an "="
                    ' at a line's end does not reach the next line.
                    bAfterEquals = True
                Else
                    j = i + 1
                    ' A word stops at whitespace, "=", ">", a quote or "/>".
                    While j < n AndAlso Not Char.IsWhiteSpace(Line(j)) AndAlso "=>""'".IndexOf(Line(j)) < 0 _
                        AndAlso Not (Line(j) = "/"c AndAlso j + 1 < n AndAlso Line(j + 1) = ">"c)
                        j += 1
                    End While
                    If bAfterEquals Then
                        AddToken(objTokens, Line.Substring(i, j - i), enValue)
                    Else
                        AddToken(objTokens, Line.Substring(i, j - i), enAttribute)
                    End If
                    bAfterEquals = False
                End If

            ElseIf String.CompareOrdinal(Line, i, "<!--", 0, 4) = 0 Then
                j = Line.IndexOf("-->", i + 4)
                If j < 0 Then
                    j = n
                    Mode = enLexMode.LEX_MARKUP_COMMENT
                Else
                    j += 3
                End If
                AddToken(objTokens, Line.Substring(i, j - i), enComment)

            ElseIf c = "<"c AndAlso (Char.IsLetter(cNext) OrElse "/!?%".IndexOf(cNext) >= 0) Then
                j = i + 1
                ' The delimiter takes the whole run of / ! ? % @ characters. In "<%@ Page", "<%@"
                ' is the delimiter and the name is empty, which AddToken drops.
                While j < n AndAlso "/!?%@".IndexOf(Line(j)) >= 0
                    j += 1
                End While
                AddToken(objTokens, Line.Substring(i, j - i), enDelimiter)
                i = j
                While j < n AndAlso (Char.IsLetterOrDigit(Line(j)) OrElse ":-_.[".IndexOf(Line(j)) >= 0)
                    j += 1
                End While
                AddToken(objTokens, Line.Substring(i, j - i), enName)
                ' Tag mode carries on to later lines, so attributes of a tag spread over several
                ' lines keep their styles.
                Mode = enLexMode.LEX_MARKUP_TAG
                bAfterEquals = False

            ElseIf c = "&"c AndAlso EndOfEntity(Line, i) > 0 Then
                j = EndOfEntity(Line, i)
                AddToken(objTokens, Line.Substring(i, j - i), enEntity)

            Else
                ' Plain text runs up to the next "<" or "&", so each of those gets its own test.
                j = i + 1
                While j < n AndAlso Line(j) <> "<"c AndAlso Line(j) <> "&"c
                    j += 1
                End While
                AddToken(objTokens, Line.Substring(i, j - i), enSTYLES.TEXT)
            End If

            i = j
        End While

        Return objTokens
    End Function

    ''' <summary>CSS: selectors, property names and values, at-rules and !important, comments.</summary>
    Private Function TokenizeCss(ByVal Line As String, ByRef Mode As enLexMode) As List(Of stToken)
        Dim objTokens As New List(Of stToken)
        Dim n As Integer = Line.Length
        Dim i As Integer = 0
        Dim j As Integer
        Dim c, cNext As Char

        While i < n
            c = Line(i)
            If i + 1 < n Then cNext = Line(i + 1) Else cNext = ControlChars.NullChar

            If Mode = enLexMode.LEX_BLOCK_COMMENT Then
                j = Line.IndexOf("*/", i)
                If j < 0 Then
                    j = n
                Else
                    j += 2
                    Mode = m_CssMode
                End If
                AddToken(objTokens, Line.Substring(i, j - i), enSTYLES.CSS_COMMENT)

            ElseIf c = "/"c AndAlso cNext = "*"c Then
                j = Line.IndexOf("*/", i + 2)
                If j < 0 Then
                    j = n
                    ' The current mode is saved so that a comment inside a declaration block
                    ' resumes in that block.
                    m_CssMode = Mode
                    Mode = enLexMode.LEX_BLOCK_COMMENT
                Else
                    j += 2
                End If
                AddToken(objTokens, Line.Substring(i, j - i), enSTYLES.CSS_COMMENT)

            ElseIf Char.IsWhiteSpace(c) Then
                j = i + 1
                AddToken(objTokens, c, enSTYLES.TEXT)

            ElseIf (c = "@"c AndAlso Mode = enLexMode.LEX_NORMAL) OrElse (c = "!"c AndAlso Mode = enLexMode.LEX_CSS_VALUE) Then
                j = i + 1
                While j < n AndAlso (Char.IsLetterOrDigit(Line(j)) OrElse Line(j) = "-"c)
                    j += 1
                End While
                If g_objKeywords.isKeyword(Line.Substring(i, j - i), enSupportedLanguages.CSS) Then
                    AddToken(objTokens, Line.Substring(i, j - i), enSTYLES.CSS_KEYWORD)
                ElseIf Mode = enLexMode.LEX_NORMAL Then
                    AddToken(objTokens, Line.Substring(i, j - i), enSTYLES.CSS_SELECTOR)
                Else
                    AddToken(objTokens, Line.Substring(i, j - i), enSTYLES.CSS_PROPERTY_VALUE)
                End If

            ElseIf c = "{"c Then
                j = i + 1
                AddToken(objTokens, c, enSTYLES.TEXT)
                ' A brace opens a declaration block, where words are property names.
                Mode = enLexMode.LEX_CSS_DECLARATIONS

            ElseIf c = "}"c Then
                j = i + 1
                AddToken(objTokens, c, enSTYLES.TEXT)
                Mode = enLexMode.LEX_NORMAL

            ElseIf c = ";"c Then
                j = i + 1
                AddToken(objTokens, c, enSTYLES.TEXT)
                ' A semicolon ends a value, and the next word is a property name again.
                If Mode = enLexMode.LEX_CSS_VALUE Then Mode = enLexMode.LEX_CSS_DECLARATIONS

            ElseIf c = ":"c AndAlso Mode = enLexMode.LEX_CSS_DECLARATIONS Then
                j = i + 1
                AddToken(objTokens, c, enSTYLES.TEXT)
                ' For example, "color: red;" in a block gives the property name "color", the ":"
                ' switching to value mode, a space, the value "red", and ";" returning to
                ' declarations.
                Mode = enLexMode.LEX_CSS_VALUE

            ElseIf (c = """"c OrElse c = "'"c) AndAlso Mode = enLexMode.LEX_CSS_VALUE Then
                j = EndOfQuoted(Line, i, c, True, False)
                AddToken(objTokens, Line.Substring(i, j - i), enSTYLES.CSS_PROPERTY_VALUE)

            Else
                j = i + 1
                ' A colon ends a word only inside declarations, so the selector "a:hover" stays
                ' one run.
                While j < n AndAlso Not Char.IsWhiteSpace(Line(j)) AndAlso "{};!".IndexOf(Line(j)) < 0 _
                    AndAlso Not (Line(j) = "/"c AndAlso j + 1 < n AndAlso Line(j + 1) = "*"c) _
                    AndAlso Not (Line(j) = ":"c AndAlso Mode = enLexMode.LEX_CSS_DECLARATIONS)
                    j += 1
                End While
                Select Case Mode
                    Case enLexMode.LEX_CSS_DECLARATIONS
                        AddToken(objTokens, Line.Substring(i, j - i), enSTYLES.CSS_PROPERTY_NAME)
                    Case enLexMode.LEX_CSS_VALUE
                        AddToken(objTokens, Line.Substring(i, j - i), enSTYLES.CSS_PROPERTY_VALUE)
                    Case Else
                        AddToken(objTokens, Line.Substring(i, j - i), enSTYLES.CSS_SELECTOR)
                End Select
            End If

            i = j
        End While

        Return objTokens
    End Function

#End Region

#Region "Details"

    ''' <summary>The solution's name and file, then a table of its projects.</summary>
    Private Sub OutputSolutionDetails()
        g_objTrace.SetContext(COMPONENT_NAME, "OutputSolutionDetails", "")
        ' The canvas is made first so its header can use the solution that OutputSourceCode set.
        Dim objCanvas As S1RenderCanvas = NewCanvas()
        Dim objText As C1.C1Preview.Style = g_objOptions.Style(enSTYLES.TEXT, False)
        Dim objTable As RenderTable = NewDetailsTable("Project", "File", "Last Modified")
        ' Row 0 holds the headings from NewDetailsTable, so projects start at row 1.
        Dim iRow As Integer = 1

        ' Going through GetMacroValue keeps the solution name the same as in headers: the file
        ' name without its extension.
        objCanvas.Children.Add(New RenderText("Solution: " & GetMacroValue("{Solution Name}"), objText))
        objCanvas.Children.Add(New RenderText("File: " & g_CurrentSolution.FullName, objText))
        objCanvas.Children.Add(New RenderText(" ", objText))

        For Each objProject As Project In g_CurrentSolution.Projects
            objTable.Cells(iRow, 0).Text = objProject.Name
            objTable.Cells(iRow, 1).Text = objProject.FullName
            objTable.Cells(iRow, 2).Text = FileDate(objProject.FullName)
            iRow += 1
        Next
        objTable.Cols(0).Width = "1.6in"
        ' Only the name and date columns get fixed widths.
        objTable.Cols(2).Width = "1.5in"
        objCanvas.Children.Add(objTable)
    End Sub

    ''' <summary>The project's name, file, date and root namespace, then a table of its items.</summary>
    Private Sub OutputProjectDetails(ByVal objProject As Project)
        g_objTrace.SetContext(COMPONENT_NAME, "OutputProjectDetails", "")
        ' This is set before NewCanvas, so the header macros and the detail lines name this
        ' project.
        g_CurrentProject = objProject
        Dim objCanvas As S1RenderCanvas = NewCanvas()
        Dim objText As C1.C1Preview.Style = g_objOptions.Style(enSTYLES.TEXT, False)
        Dim objTable As RenderTable = NewDetailsTable("Name", "Kind", "File", "Size", "Last Modified")
        Dim sRootNamespace As String = ""

        Try
            ' Not every project type has a RootNamespace property; when the lookup throws, the
            ' root namespace is left empty.
            sRootNamespace = CStr(objProject.Properties.Item("RootNamespace").Value)
        Catch ex As Exception
            ' A project without a root namespace.
        End Try

        objCanvas.Children.Add(New RenderText("Project: " & GetMacroValue("{Project Name}"), objText))
        objCanvas.Children.Add(New RenderText("File: " & GetMacroValue("{Project Long Filename}"), objText))
        objCanvas.Children.Add(New RenderText("Last Modified: " & GetMacroValue("{Project Last Modified}"), objText))
        objCanvas.Children.Add(New RenderText("Root Namespace: " & sRootNamespace, objText))
        objCanvas.Children.Add(New RenderText(" ", objText))

        AddItemRows(objTable, objProject.ProjectItems)
        objTable.Cols(0).Width = "1.4in"
        objTable.Cols(1).Width = "0.6in"
        objTable.Cols(3).Width = "0.6in"
        objTable.Cols(4).Width = "1.5in"
        objCanvas.Children.Add(objTable)
    End Sub

    ''' <summary>A table in the plain text font at 8 points (as the old grid printed) with a bold heading row.</summary>
    Private Function NewDetailsTable(ByVal ParamArray Headings() As String) As RenderTable
        Dim objFont As clsFont = g_objOptions.Fonts.Font(enFONTS.TEXT)
        Dim objTable As New RenderTable
        Dim objHeading As C1.C1Preview.Style

        ' SetFont adds a child of the document's root style and keeps it in m_FontStyle. The
        ' table, and a bold child style for the headings, inherit the text font's name and colour
        ' from it.
        SetFont(objFont.Name, 8, objFont.Foreground, objFont.Bold, objFont.Italic, objFont.Underline)
        objTable.Style.Parent = m_FontStyle
        objHeading = m_FontStyle.Children.Add
        objHeading.FontBold = True
        For iCol As Integer = 0 To Headings.Length - 1
            objTable.Cells(0, iCol).Text = Headings(iCol)
            objTable.Cells(0, iCol).Style.Parent = objHeading
        Next
        Return objTable
    End Function

    ''' <summary>One row per item, the items below an item following it.</summary>
    Private Sub AddItemRows(ByVal objTable As RenderTable, ByVal Items As ProjectItems)
        If Items Is Nothing Then Exit Sub
        For Each objItem As ProjectItem In Items
            ' Rows.Count is the next free row, because the headings fill row 0 and each call
            ' appends. The depth-first walk puts an item's children straight after it.
            Dim iRow As Integer = objTable.Rows.Count
            Dim sFile As String = objItem.FileNames(1)
            objTable.Cells(iRow, 0).Text = objItem.Name
            objTable.Cells(iRow, 1).Text = DecodeProjectItemKind(objItem.Kind)
            objTable.Cells(iRow, 2).Text = sFile
            If File.Exists(sFile) Then
                ' The size is shown in bytes with digit grouping, so 1234567 appears as 1,234,567
                ' where the comma is the group separator.
                objTable.Cells(iRow, 3).Text = New FileInfo(sFile).Length.ToString("#,##0")
                objTable.Cells(iRow, 4).Text = FileDate(sFile)
            End If
            ' The items below are added recursively; an item without children returns at once,
            ' since its collection is Nothing.
            AddItemRows(objTable, objItem.ProjectItems)
        Next
    End Sub

#End Region

End Class
