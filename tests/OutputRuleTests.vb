Imports C1.C1Preview

Public Class OutputRuleTests
    Inherits OutputCheck

    ''' <summary>
    ''' Builds paths into data/Output/Rules under the test binaries' folder, where the language-rule
    ''' fixtures sit.
    ''' </summary>
    Private Shared Function Rules(ByVal Name As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "Output", "Rules", Name)
    End Function

    ''' <summary>The lines, each run after its style's initial: {K}eyword, {C}omment, {S}tring, {N}umber, {P}reprocessor, {T}ext.</summary>
    Private Shared Function Tagged() As List(Of String)
        ' Styles are dictionary keys: if two ids return the same Style object, they share one tag,
        ' and the later id in the list wins.
        Dim tags As New Dictionary(Of Style, String)
        For Each id As enSTYLES In {enSTYLES.TEXT, enSTYLES.KEYWORD, enSTYLES.COMMENT, enSTYLES.STRING, enSTYLES.NUMBER, enSTYLES.PREPROCESSOR_KEYWORD}
            ' The tag is the enum name's first letter, e.g. PREPROCESSOR_KEYWORD gives {P}.
            tags(g_objOptions.Style(id, False)) = "{" & id.ToString()(0) & "}"
        Next
        ' A run whose style is not in the map is tagged {?}, so an unexpected style shows up in
        ' the failing string instead of vanishing.
        Return Found(Of RenderParagraph)().Select(Function(p) String.Concat(Runs(p).Select(Function(r) If(tags.ContainsKey(r.Item2), tags(r.Item2), "{?}") & r.Item1))).ToList
    End Function

    <Fact>
    Public Sub TokensFollowEachLanguagesRulesAlsoInASelection()
        Using boxes As New ModalCloser
            ' Line numbers are turned off, so each paragraph holds only code runs and the first
            ' tag starts the line.
            Dim ide As devenv.IDE = StartPlain(Sub(xml) SetOption(xml, "Options/LineNumbers", "Print", "0"))
            ide.OpenSolution(Rules("Rules.vbproj"))
            ide.OpenDocument(Rules("Tricky.vb"))
            Exec(ide, "Preview_CurrentProjectItem")
            ' These VB cases trip a naive scan: a quote inside a string hides ', doubled quotes,
            ' the c suffix of a char literal, a bracketed [End], &H numbers, and Remark used as a
            ' name rather than REM. Keywords match in any case (dim, STRING).
            Assert.Equal({"{C}Rem a remark",
                          "{K}Dim{T} s {K}As{T} {K}String{T} = {S}""it's ' no comment""{T} {C}' a comment",
                          "{K}dim{T} t {K}as{T} {K}STRING{T} = {S}""say """"hi""""""{T} : {C}REM again",
                          "{K}Dim{T} c {K}As{T} {K}Char{T} = {S}""x""c{T}, [End] {K}As{T} {K}Integer{T} = {N}&HFF",
                          "{P}#Region{T} {S}""R""",
                          "{K}Dim{T} Remark {K}As{T} {K}Integer{T} = {N}1{T} {C}' Remark is no REM"}, Tagged())

            ide.OpenDocument(Rules("Tricky.cs"))
            Exec(ide, "Preview_CurrentProjectItem")
            ' The C# cases are a block comment over two lines, // inside a string, verbatim
            ' strings with doubled quotes (one spanning two lines), escaped quotes and a char
            ' literal, and hex numbers. Dim, String and Class are plain text here.
            Assert.Equal({"{C}/* starts",
                          "{C}   goes on */{T} {K}class{T} Dim { }",
                          "{K}string{T} s = {S}""a // b""{T}; {C}// real",
                          "{K}string{T} v = {S}@""C:\x"""" still""{T}; {K}char{T} q = {S}'\''{T};",
                          "{T}String Class = {S}""say \""hi\""""{T}; {K}int{T} n = {N}0x1F{T};",
                          "{P}#region{T} R",
                          "{K}string{T} w = {S}@""two",
                          "{S}lines""{T};"}, Tagged())

            ' A selection starts inside what earlier lines left open.
            ide.SelectLines(Rules("Tricky.cs"), 2, 2)
            Exec(ide, "Preview_CurrentSelection")
            Assert.Equal({"{C}   goes on */{T} {K}class{T} Dim { }"}, Tagged())
            ide.SelectLines(Rules("Tricky.cs"), 8, 8)
            Exec(ide, "Preview_CurrentSelection")
            Assert.Equal({"{S}lines""{T};"}, Tagged())

            ' Closes the previews so no window leaks into the next test; the ModalCloser must have
            ' recorded no box.
            PreviewsShown()
            Assert.Empty(boxes.Shown)
            ide.DisconnectAddIn()
        End Using
    End Sub

    <Fact>
    Public Sub LineNumbersComeEveryStepAndRestartAtProcedureOrItem()
        Dim module1 As String = Sample("VbApp/Module1.vb")
        Using boxes As New ModalCloser
            Dim ide As devenv.IDE = StartPlain(Sub(xml)
                                                   ' Step 3 prints a number only on every third counted
                                                   ' line, and ResetOn 1 restarts the count at each
                                                   ' procedure.
                                                   SetOption(xml, "Options/LineNumbers", "Step", "3")
                                                   SetOption(xml, "Options/LineNumbers", "ResetOn", "1")
                                               End Sub)
            ide.OpenDocument(module1)
            Exec(ide, "Preview_CurrentProjectItem")
            ' Sub Main (line 4) and Function Twice (line 9) start again at 1.
            Dim blank As String = Space(6), three As String = "    3 "
            Assert.Equal({blank, blank, three, blank, blank, three, blank, blank, blank, blank, three, blank, blank}, Lines().Select(Function(s) s.Substring(0, 6)))

            ' These are changed on the live options without restarting. With step 1 and a per-item
            ' reset, each selected file numbers from 1, as Numbered produces per file.
            g_objOptions.LineNumbers.LineStep = 1
            g_objOptions.LineNumbers.ResetOn = enResetLineNumber.RESET_LINE_NUMBER_START_OF_PROJECT_ITEM
            ide.SelectItems("Module1.vb", "Util.vb")
            Exec(ide, "Preview_SelectedProjectItems")
            Assert.Equal(Numbered(SourceLines(module1)).Concat(Numbered(SourceLines(Sample("VbApp/Helpers/Util.vb")))), Lines())
            PreviewsShown()
            Assert.Empty(boxes.Shown)
            ide.DisconnectAddIn()
        End Using
    End Sub

    <Fact>
    Public Sub MacrosGiveTheFactsOfTheOutput()
        Dim module1 As String = Sample("VbApp/Module1.vb")
        Dim project As String = Sample("VbApp/VbApp.vbproj")
        Using boxes As New ModalCloser
            Dim ide As devenv.IDE = StartPlain(Sub(xml)
                                                   ' The header mixes known macros with an unknown
                                                   ' macro, {Blank} and an unterminated brace.
                                                   SetOption(xml, "Options/PageLayout/HeaderCodes", "Left", "Page {Page Number} of {Solution Name}{Blank}")
                                                   SetOption(xml, "Options/PageLayout/HeaderCodes", "Center", "{Unknown}{Project Short Filename}")
                                                   SetOption(xml, "Options/PageLayout/HeaderCodes", "Right", "{ProjectItem Name} {unclosed")
                                               End Sub)
            ide.OpenDocument(module1)
            Exec(ide, "Preview_CurrentProjectItem")
            ' {Unknown} and {Blank} produce nothing, {unclosed stays literal, and the left, center
            ' and right parts come back joined by "|".
            Assert.Equal({"Page 1 of Sample|VbApp.vbproj|Module1.vb {unclosed"}, Headers())

            Dim macros() As String = {"{Solution Name}", "{Project Name}", "{Project Long Filename}", "{Project Short Filename}", "{Project Last Modified}",
                                      "{ProjectItem Name}", "{ProjectItem Long Filename}", "{ProjectItem Short Filename}", "{ProjectItem Last Modified}", "{Blank}"}
            ' Each macro is also checked through GetMacroValue. The dates compare against
            ' DateTime's default ToString, so their text follows the current culture.
            Assert.Equal({"Sample", "VbApp", project, "VbApp.vbproj", File.GetLastWriteTime(project).ToString,
                          "Module1.vb", module1, "Module1.vb", File.GetLastWriteTime(module1).ToString, ""}, macros.Select(AddressOf GetMacroValue))
            PreviewsShown()
            Assert.Empty(boxes.Shown)
            ide.DisconnectAddIn()
        End Using
    End Sub

    <Fact>
    Public Sub FilesMatchingAnExcludePatternOrGeneratedAreLeftOut()
        Using boxes As New ModalCloser
            ' Patterns are separated by ";" and may have spaces. Case is ignored (UTIL.VB hides
            ' Util.vb), and * and ? are wildcards: form?.vb hides Form1.vb and *.css hides
            ' Site.css.
            Dim ide As devenv.IDE = StartPlain(Sub(xml) SetOption(xml, "Options/General", "ExcludeFiles", "UTIL.VB; *.css;form?.vb"))
            Exec(ide, "Preview_CurrentSolution")
            ' Items gives one entry per page, so the expectation also assumes each file fits on
            ' one page.
            Assert.Equal({"Module1.vb", "AssemblyInfo.vb", "Class1.cs"}, Items())

            ide.OpenSolution(Rules("Rules.vbproj"))
            ide.OpenDocument(Rules("Tricky.vb"))
            Exec(ide, "Preview_CurrentProject")
            ' Generated.vb and Panel.Designer.vb are left out while PrintGeneratedCode is off;
            ' switching it on adds them after the hand-written files.
            Assert.Equal({"Tricky.vb", "Tricky.cs"}, Items())
            g_objOptions.General.PrintGeneratedCode = True
            Exec(ide, "Preview_CurrentProject")
            Assert.Equal({"Tricky.vb", "Tricky.cs", "Generated.vb", "Panel.Designer.vb"}, Items())
            PreviewsShown()
            Assert.Empty(boxes.Shown)
            ide.DisconnectAddIn()
        End Using
    End Sub

End Class
