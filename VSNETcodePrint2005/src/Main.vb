Imports System.IO
Imports System.Xml
Imports System.Globalization

''' <summary>
''' The add-in's globals, enums, option structures and shared helpers.
''' </summary>
Friend Module Main

#Region "Enums"
    ''' <summary>
    ''' Nothing in this module or in clsCodeProcessor reads these product codes.
    ''' </summary>
    Friend Enum en_PRODUCT_CODES
        PRODUCT_CODE_NONE
        PRODUCT_CODE_VSNETCODEPRINT_2005
        PRODUCT_CODE_VSNETCODEPRINT_2005_UPGRADE
    End Enum

    ''' <summary>
    ''' LanguageOf maps file extensions onto these members, and NONE marks an extension it does not
    ''' know. IsWanted skips NONE files, and Tokenize prints them as one plain-text run.
    ''' ShowEvaluationNotice has no case for NONE or XML, and it checks HTML against the ASP
    ''' registration.
    ''' </summary>
    Friend Enum enSupportedLanguages
        NONE
        BASIC
        CSHARP
        JSHARP
        HTML
        CSS
        XML
    End Enum

    ''' <summary>The member name is the font key (clsFonts.Font).</summary>
    Friend Enum enFONTS
        PAGE_HEADER
        TABLE_OF_CONTENTS
        TEXT
    End Enum

    ''' <summary>The member name is the style key (clsOptions.Style).</summary>
    Friend Enum enSTYLES
        PAGE_HEADER
        TEXT
        KEYWORD
        COMMENT
        ''' <summary>
        ''' The brackets are needed because String is a Visual Basic keyword; the member is still
        ''' named STRING.
        ''' </summary>
        [STRING]
        NUMBER
        PREPROCESSOR_KEYWORD
        LINE_NUMBERS
        ''' <summary>
        ''' Only TokenizeMarkup chooses the HTML_ and XML_ styles, only TokenizeCss chooses the CSS_
        ''' styles, and TokenizeCode and OutputLine use the rest.
        ''' </summary>
        HTML_ATTRIBUTE
        HTML_ATTRIBUTE_VALUE
        HTML_COMMENT
        HTML_ELEMENT_NAME
        HTML_ENTITY
        HTML_TAG_DELIMITER
        CSS_COMMENT
        CSS_KEYWORD
        CSS_PROPERTY_NAME
        CSS_PROPERTY_VALUE
        CSS_SELECTOR
        XML_ATTRIBUTE
        XML_ATTRIBUTE_VALUE
        XML_COMMENT
        XML_DELIMITER
        XML_NAME
    End Enum

    ''' <summary>
    ''' These members index g_objOptions.Dividers. NAMESPACES goes before a namespace, PROCEDURES
    ''' before a function or property, and CLASS_MODULES before classes, modules, structures and
    ''' interfaces; an enum gets no divider.
    ''' </summary>
    Friend Enum enDividers
        NAMESPACES
        CLASS_MODULES
        PROCEDURES
    End Enum

    Friend Enum enDividerKind
        ''' <summary>
        ''' With DIVIDER_NONE, OutputDivider adds nothing to the canvas.
        ''' </summary>
        DIVIDER_NONE
        DIVIDER_LINE
    End Enum

    Friend Enum enFormBitmapsAlignments
        ALIGN_LEFT
        ALIGN_CENTER
        ALIGN_RIGHT
    End Enum

    Friend Enum enPrintProcedureIndex
        ''' <summary>
        ''' The END_OF values are the boundaries that clsCodeProcessor signals to m_Extras.EndOf:
        ''' the end of each laid-out file, of each project and of the whole solution.
        ''' </summary>
        pxa_NEVER
        pxa_END_OF_PROJECT_ITEM
        pxa_END_OF_PROJECT
        pxa_END_OF_SOLUTION
        pxa_END_OF_PRINTOUT
    End Enum

    Friend Enum enPrintWhat
        ''' <summary>
        ''' Each member is one branch of the Select in OutputSourceCode. A Selection argument passed
        ''' to that method bypasses the option altogether.
        ''' </summary>
        pwCurrentSolution
        pwCurrentProject
        pwCurrentProjectItem
        pwCurrentNamespace
        pwCurrentClass
        pwCurrentModule
        pwCurrentProcedure
        pwCurrentSelection
        pwSelectedProjects
        pwSelectedProjectItems
        pwSolutionDetails
        pwProjectDetails
        pwCustomSelection
    End Enum

    Friend Enum enResetLineNumber
        ''' <summary>
        ''' With the never setting neither reset check in clsCodeProcessor fires, so numbers run on
        ''' from one file to the next within an output.
        ''' </summary>
        RESET_LINE_NUMBER__NEVER
        RESET_LINE_NUMBER_START_OF_PROCEDURE
        RESET_LINE_NUMBER_START_OF_PROJECT_ITEM
    End Enum

    Friend Enum enOutputType
        ''' <summary>
        ''' otPreview hands the generated document to frmPreview, otPrint sends it to
        ''' Printer.Device, and otExport writes it as HTML or RTF.
        ''' </summary>
        otPrint
        otPreview
        otExport
    End Enum

    Friend Enum enPrinting
        PRINTING_CODE
        PRINTING_PROCEDURE_INDEX
    End Enum

    Friend Enum enIndentStyle
        NONE = 0
        BLOCK = 1
        SMART = 2
    End Enum

    Friend Enum enImages
        PlusSign
        MinusSign
    End Enum

    Friend Enum enOptionsTabs
        TBMAIN_FONTS
        TBMAIN_PAGEMARGINS
        TBMAIN_HEADER
        TBMAIN_BASIC_INDENTING
        TBMAIN_CSHARP_INDENTING
        TBMAIN_JSHARP_INDENTING
        TBMAIN_HTML_INDENTING
        TBMAIN_CSS_INDENTING
        TBMAIN_XML_INDENTING
        TBMAIN_CONNECTING_LINES
        TBMAIN_LINE_NUMBERS
        TBMAIN_DIVIDERS
        TBMAIN_BITMAPS
        TBMAIN_MISC
        TBMAIN_COVERSHEET
        TBMAIN_WATERMARK
        TBMAIN_EXCLUDE_FILES
        TBMAIN_LINE_SPACING
        TBMAIN_PRINT_QUALITY
    End Enum

    Friend Enum PageOrientationSettings
        ''' <summary>
        ''' orLandscape sets Landscape on the document's page settings and is also passed to each
        ''' canvas's header and footer.
        ''' </summary>
        orPortrait
        orLandscape
    End Enum
#End Region

#Region "Structures"
    Friend Structure stCulture
        Dim Name As String
    End Structure

    ''' <summary>
    ''' OutputDivider uses Color only when Printer.ColorMode is on; otherwise the line is drawn
    ''' black with the same Thickness.
    ''' </summary>
    Friend Structure stLine
        Dim Color As Color
        Dim Thickness As Short
    End Structure

    Friend Structure stDivider
        Dim Kind As enDividerKind
        Dim Line As stLine
    End Structure

    Friend Structure stBitmaps
        Dim Alignment As enFormBitmapsAlignments
        Dim Directory As String
        Dim FileExtension As String
        Dim IncludeBitmaps As Boolean
        Dim NewPageAfter As Boolean
    End Structure

    Friend Structure stGeneral
        Dim CoverSheetFileName As String
        ''' <summary>
        ''' Patterns are separated by CR, LF or ";". IsWanted lower-cases each trimmed pattern and
        ''' matches it against the lower-cased file name with Like, so "*.Designer.vb" also excludes
        ''' "Form1.designer.vb".
        ''' </summary>
        Dim ExcludeFiles As String
        Dim HideASPNETFontItems As Boolean
        Dim KeepProcLinesTogether As Boolean
        ''' <summary>
        ''' When this is False, each collapsed outline of an open document prints as its banner
        ''' alone (see CollectCollapsedLines).
        ''' </summary>
        Dim OutputCodeInClosedOutlines As Boolean
        ''' <summary>
        ''' When this is False, OutputItemTree skips the "My Project" folder together with
        ''' everything below it.
        ''' </summary>
        Dim OutputMyProjectItems As Boolean
        Dim PreviewLanguage As enSupportedLanguages
        ''' <summary>
        ''' When this is False, DropComments strips the comment runs, and a line left with nothing
        ''' but blanks is not printed at all.
        ''' </summary>
        Dim PrintComments As Boolean
        Dim PrintConnections As Boolean
        Dim PrintCoversheet As Boolean
        Dim PrintGeneratedCode As Boolean
        Dim PrintProcedureIndex As enPrintProcedureIndex
        Dim PrintTOC As Boolean
        Dim PrintWatermark As Boolean
        Dim PrintWhat As enPrintWhat
        Dim SynchroniseWithEditorFonts As Boolean
        Dim UseEditorFonts As Boolean
        Dim WatermarkBitmapFile As String
    End Structure

    Friend Structure stLanguageIndenting
        Dim FormatSourceCode As Boolean
    End Structure

    Friend Structure stIndenting
        Dim Basic As stLanguageIndenting
        Dim CSharp As stLanguageIndenting
        Dim JSharp As stLanguageIndenting
        Dim HTML As stLanguageIndenting
        Dim XML As stLanguageIndenting
        Dim CSS As stLanguageIndenting
        Dim ASP As stLanguageIndenting
    End Structure

    Friend Structure stLineNumbers
        Dim Required As Boolean
        Dim Reset As Boolean
        Dim ResetOn As enResetLineNumber
        Dim LineStep As Integer
    End Structure

    Friend Structure stHeaderFooterCodes
        ''' <summary>
        ''' Each part holds macro text such as "{Project Name} - {Date}". NewCanvas expands the
        ''' three parts and joins them as left|centre|right.
        ''' </summary>
        Dim Left As String
        Dim Center As String
        Dim Right As String
    End Structure

    Friend Structure stMargins
        ''' <summary>
        ''' This is appended as a unit after each margin value, which is formatted with g_enUS so
        ''' the decimal mark is always a dot. For example, Left 0.75 with "in" gives "0.75in".
        ''' </summary>
        Dim MeasuringSystem As String
        Dim Top As Decimal
        Dim Bottom As Decimal
        Dim Left As Decimal
        Dim Right As Decimal
    End Structure

    Friend Structure stPageLayout
        Dim Orientation As PageOrientationSettings
        Dim HeaderCodes As stHeaderFooterCodes
        Dim FooterCodes As stHeaderFooterCodes
        Dim Margins As stMargins
    End Structure

    Friend Structure stPreview
        Dim WindowCoordinates As String
        Dim ZoomMode As C1.Win.C1Preview.ZoomModeEnum
    End Structure

    Friend Structure stPrinter
        ''' <summary>
        ''' When ColorMode is off, SetFont and OutputDivider force black text and lines.
        ''' </summary>
        Dim ColorMode As Boolean
        Dim Device As String
        ''' <summary>
        ''' A value of zero or less leaves the document's default line spacing in place.
        ''' </summary>
        Dim LineSpacing As Integer
        Dim PaperBin As Integer
        Dim PaperSize As Printing.PaperKind
        Dim PrintQuality As Printing.PrinterResolutionKind
        Dim ScaleOutput As Boolean
    End Structure

    Friend Structure stRegistration
        Dim UserName As String
        Dim RegistrationCode_DeveloperSuite As String
        Dim RegistrationCode_Basic As String
        Dim RegistrationCode_CSharp As String
        Dim RegistrationCode_JSharp As String
        Dim UpgradeRegistrationCode As String
    End Structure

    Friend Structure stToolbar
        Dim Create As Boolean
        Dim Index As Integer
        Dim Left As Integer
        Dim Top As Integer
        Dim Position As Integer
        Dim Visible As Boolean
    End Structure

    Friend Structure stLanguagePreference
        Dim Language As enSupportedLanguages
    End Structure

    Friend Structure stInstalledLanguages
        Dim Basic As Boolean
        Dim CSharp As Boolean
        Dim JSharp As Boolean
        Dim HTML As Boolean
        Dim XML As Boolean
    End Structure

    Friend Structure stRegisteredLanguages
        Dim Basic As Boolean
        Dim CSharp As Boolean
        Dim JSharp As Boolean
        ''' <summary>
        ''' ShowEvaluationNotice checks the HTML language against this flag.
        ''' </summary>
        Dim ASP As Boolean
        Dim CSS As Boolean
    End Structure
#End Region

#Region "Globals"
    ''' <summary>
    ''' This fixed culture keeps margin strings and the lower-casing used for file-name matching the
    ''' same whatever the user's regional settings.
    ''' </summary>
    Friend g_enUS As New CultureInfo("en-US")
    ''' <summary>
    ''' Callers set a context with SetContext before risky work, and their Catch blocks pass
    ''' g_objTrace.Context to ShowError.
    ''' </summary>
    Friend g_objTrace As New clsTrace
    Friend g_xmlOptions As New XmlDocument
    Friend g_xmlTagPreferences As New XmlDocument
    Friend g_HTMLElementProfiles As New clsHTMLElementProfiles
    Friend g_imgOutlines As New ImageList
    Friend g_objOptions As New clsOptions

    ''' <summary>
    ''' clsCodeProcessor reads the solution, the active document, the selection and the selected
    ''' items through this object. ShowCustomSelectionWindow instead uses the DTE2 held in
    ''' g_Application to create its tool window.
    ''' </summary>
    Friend g_objDTE As EnvDTE.DTE
    Friend g_ApplicationObject As EnvDTE.DTE
    Friend g_Application As EnvDTE80.DTE2
    Friend g_objAddIn As EnvDTE.AddIn
    Friend g_objToolbar As Microsoft.VisualStudio.CommandBars.CommandBar
    Friend g_wndCustomSelection As EnvDTE.Window
    Friend g_frmOptions As frmOptions

    ''' <summary>
    ''' NewDocument clears these, and clsCodeProcessor sets them while it lays out each project and
    ''' item. GetMacroValue reads them for header and footer text, so they must be current before a
    ''' canvas is made.
    ''' </summary>
    Friend g_CurrentSolution As EnvDTE.Solution
    Friend g_CurrentProject As EnvDTE.Project
    Friend g_CurrentProjectItem As EnvDTE.ProjectItem

    Friend g_InstalledLanguages As stInstalledLanguages
    Friend g_RegisteredLanguages As stRegisteredLanguages

    Friend g_Initialised As Boolean
    Friend g_InitializingAddin As Boolean
    Friend g_LoadingOptions As Boolean
    Friend g_LoadingFonts As Boolean
    Friend g_fCancelPrinting As Boolean
    Friend g_SomeOutputGenerated As Boolean
    Friend g_CurrentPrintingMode As enPrinting
    ''' <summary>
    ''' This is the next line number to print, shared by every file of one output. OutputLine
    ''' advances it, while OutputFile, OutputElementStarts and RenderFile reset it to 1.
    ''' </summary>
    Friend g_LineNumber As Integer = 1

    ''' <summary>
    ''' g_ProductDisplayName is the title of every message box shown here and in clsCodeProcessor.
    ''' </summary>
    Friend g_ProductName As String = ""
    Friend g_ProductVersion As String = ""
    Friend g_ProductDisplayName As String = ""

    ''' <summary>Upgrade product numbers that isPuraniChabi accepts.</summary>
    Friend g_UpgradeproductCodes As Long() = New Long() {}

    ''' <summary>
    ''' The licence check's hidden data: the encrypted list of refused user names and its key. The
    ''' files hold no such data, so the list is empty.
    ''' </summary>
    Friend chorkey As Byte() = New Byte() {}
    Friend saltValue As String = ""
    Friend initVector As String = ""

    Friend Function getChor() As String()
        Return New String() {}
    End Function
    Friend g_objCodeProcessor As New clsCodeProcessor
    Friend g_objKeywords As New clsKeywords
#End Region

#Region "Helpers"
    ''' <summary>Shows the error and its context in a message box and logs it.</summary>
    Friend Sub ShowError(ByVal ex As Exception, ByVal Context As String)
        ' The message box shows only the exception's message, while the trace receives ex.ToString
        ' with its full detail.
        Dim sMessage As String = ex.Message & vbCrLf & vbCrLf & "Context: " & Context
        g_objTrace.LogTrace("Error: " & ex.ToString & " Context: " & Context)
        MsgBox(sMessage, MsgBoxStyle.Critical, g_ProductDisplayName)
    End Sub

    ''' <summary>The text before the first Find, or all of it when Find is absent.</summary>
    Friend Function Before(ByVal Text As String, ByVal Find As String) As String
        ' InStr is 1-based and, with CompareMethod.Text, ignores case; 0 means Find was not found.
        ' An empty Find is found at position 1, so Before returns "".
        Dim i As Integer = InStr(Text, Find, CompareMethod.Text)
        If i = 0 Then Return Text
        ' For example, Before("Key=Value", "=") finds position 4 and returns the first 3
        ' characters, "Key".
        Return Text.Substring(0, i - 1)
    End Function

    ''' <summary>The text after the first Find, or nothing when Find is absent.</summary>
    Friend Function After(ByVal Text As String, ByVal Find As String) As String
        Dim i As Integer = InStr(Text, Find, CompareMethod.Text)
        If i = 0 Then Return ""
        ' The match itself is skipped: After("Key=Value", "=") returns Substring(4), which is
        ' "Value".
        Return Text.Substring(i - 1 + Find.Length)
    End Function

    Friend Function Includes(ByVal Text As String, ByVal Find As String) As Boolean
        ' The test ignores case: Includes("Hello", "LL") is True.
        Return InStr(Text, Find, CompareMethod.Text) > 0
    End Function

    ''' <summary>The folder of the add-in's assembly.</summary>
    Friend Function getAddinPath() As String
        Return Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
    End Function

    ''' <summary>The add-in's folder under the user's application data, created when absent.</summary>
    Friend Function getDataFilesPath() As String
        Dim sPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "VSNETcodePrint2005")
        ' The folder is created on the first call that finds it missing, so callers can write into
        ' the returned path straight away.
        If Not Directory.Exists(sPath) Then Directory.CreateDirectory(sPath)
        Return sPath
    End Function

    Friend Function FolderExists(ByVal FolderPath As String) As Boolean
        Return Directory.Exists(FolderPath)
    End Function

    ''' <summary>Copies the files and subfolders of Source into Destination.</summary>
    Friend Sub CopyDirectory(ByVal Source As String, ByVal Destination As String, ByVal Overwrite As Boolean)
        ' CreateDirectory also makes any missing parent folders, and it does nothing when
        ' Destination already exists.
        Directory.CreateDirectory(Destination)
        For Each sFile As String In Directory.GetFiles(Source)
            Dim sTarget As String = Path.Combine(Destination, Path.GetFileName(sFile))
            ' When Overwrite is False an existing target is left alone. File.Copy's own overwrite
            ' flag is True only because that check has already been made.
            If Overwrite OrElse Not File.Exists(sTarget) Then File.Copy(sFile, sTarget, True)
        Next
        For Each sFolder As String In Directory.GetDirectories(Source)
            ' Each subfolder is copied recursively into a folder of the same name under
            ' Destination.
            CopyDirectory(sFolder, Path.Combine(Destination, Path.GetFileName(sFolder)), Overwrite)
        Next
    End Sub

    ''' <summary>An HTML colour string ("#FF0000", "Red") or an IDE OLE colour number.</summary>
    Friend Function TranslateColor(ByVal ColorText As String) As Color
        ' Nothing, an empty string or a blank string all give black instead of raising an error.
        If ColorText Is Nothing OrElse ColorText.Trim = "" Then Return Color.Black
        ' A numeric text is read as an OLE colour. The mask keeps the low three bytes, with red in
        ' the lowest, so "255" gives red and "16711680" (&HFF0000) gives blue.
        If IsNumeric(ColorText) Then Return ColorTranslator.FromOle(CInt(CUInt(ColorText) And &HFFFFFF))
        ' Any other text is parsed as an HTML colour, either "#RRGGBB" or a known colour name.
        Return ColorTranslator.FromHtml(ColorText.Trim)
    End Function

    ''' <summary>The readable name of an EnvDTE project item kind.</summary>
    Friend Function DecodeProjectItemKind(ByVal Kind As String) As String
        ' Kind is upper-cased before the comparison, so a kind GUID given in lower case still
        ' matches the EnvDTE constants.
        Select Case Kind.ToUpper
            Case EnvDTE.Constants.vsProjectItemKindPhysicalFile : Return "File"
            Case EnvDTE.Constants.vsProjectItemKindPhysicalFolder : Return "Folder"
            Case EnvDTE.Constants.vsProjectItemKindVirtualFolder : Return "Virtual Folder"
            Case EnvDTE.Constants.vsProjectItemKindSubProject : Return "Sub Project"
            Case EnvDTE.Constants.vsProjectItemKindSolutionItems : Return "Solution Item"
            Case EnvDTE.Constants.vsProjectItemKindMisc : Return "Miscellaneous"
            Case Else : Return "Unknown"
        End Select
    End Function

    Friend Function FileDate(ByVal FileName As String) As String
        ' The result is the last-write time in the current culture's format, or an empty string
        ' when the file does not exist.
        If File.Exists(FileName) Then Return File.GetLastWriteTime(FileName).ToString
        Return ""
    End Function

    ''' <summary>
    ''' The value of a header or footer macro (InitialiseForm lists them) for the current solution,
    ''' project and project item. Page Number becomes the print library's page tag.
    ''' </summary>
    Friend Function GetMacroValue(ByVal Macro As String) As String
        Try
            Select Case Macro
                Case "{Solution Name}"
                    ' The solution is filled in on demand, so {Solution Name} still works before
                    ' any project has been laid out.
                    If g_CurrentSolution Is Nothing Then g_CurrentSolution = g_objDTE.Solution
                    Return Path.GetFileNameWithoutExtension(g_CurrentSolution.FullName)
                Case "{Project Name}" : Return g_CurrentProject.Name
                Case "{Project Long Filename}" : Return g_CurrentProject.FullName
                Case "{Project Short Filename}" : Return Path.GetFileName(g_CurrentProject.FullName)
                Case "{Project Last Modified}" : Return FileDate(g_CurrentProject.FullName)
                Case "{ProjectItem Name}" : Return g_CurrentProjectItem.Name
                ' FileNames is 1-based, and index 1 is the item's first file.
                Case "{ProjectItem Long Filename}" : Return g_CurrentProjectItem.FileNames(1)
                Case "{ProjectItem Short Filename}" : Return Path.GetFileName(g_CurrentProjectItem.FileNames(1))
                Case "{ProjectItem Last Modified}" : Return FileDate(g_CurrentProjectItem.FileNames(1))
                Case "{Date}" : Return Now.ToShortDateString
                Case "{Time}" : Return Now.ToShortTimeString
                Case "{Datetime}" : Return Now.ToString
                Case "{Page Number}" : Return "~~~[PageNo~~~]"
                Case "{Blank}" : Return ""
            End Select
        Catch ex As Exception
            ' No solution, project or item at hand: the macro stays blank.
        End Try
        ' Both unknown macros and lookups that threw end up here, giving an empty string.
        Return ""
    End Function

    ''' <summary>
    ''' Opens a file or address with the desktop's opener (the Windows shell call is not to be had).
    ''' Returns more than 32 when it was handed on, as the shell call does.
    ''' </summary>
    Friend Function ShellExecute(ByVal hwnd As Integer, ByVal Operation As String, ByVal FileName As String, ByVal Parameters As String, ByVal Directory As String, ByVal ShowCmd As Integer) As Long
        Try
            ' The file name is wrapped in quotes so that a path containing spaces reaches the
            ' opener as a single argument.
            Process.Start("xdg-open", """" & FileName & """")
            ' 33 is the smallest value above 32, so a caller testing the shell's success
            ' convention sees success.
            Return 33
        Catch ex As Exception
            ' A failure to start the opener is logged, and the 0 return tells the caller the file
            ' was not opened.
            g_objTrace.LogTrace("No opener for '" & FileName & "': " & ex.Message)
            Return 0
        End Try
    End Function

    ''' <summary>The new-version announcement shows itself and checks the published version.</summary>
    Friend Sub CheckForUpdates()
        Dim frm As New frmAnnounceNewVersion
        frm.CheckVersion()
    End Sub

    Friend Sub DoEvents()
        ' This pumps pending window messages so the IDE stays responsive during long loops.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Opens the Custom Selection tool window, whose user control (ctlCustomSelection) the IDE
    ''' creates from this assembly, and keeps it in g_wndCustomSelection; asked again, shows the
    ''' same window. Its tree is read again when another solution is open.
    ''' </summary>
    Friend Sub ShowCustomSelectionWindow()
        ' CreateToolWindow2 registers the tool window under this identifier.
        Const GUID_CUSTOM_SELECTION As String = "{B1859A97-A86B-41E3-A895-58080BBED4AC}"
        Dim objControl As Object = Nothing
        Dim objWindows As EnvDTE80.Windows2

        Try
            g_objTrace.SetContext("Main", "ShowCustomSelectionWindow", "")
            ' On the first call the window is created, and CreateToolWindow2 returns the hosted
            ' control through its ByRef objControl argument.
            If g_wndCustomSelection Is Nothing Then
                objWindows = CType(g_Application.Windows, EnvDTE80.Windows2)
                g_wndCustomSelection = objWindows.CreateToolWindow2(g_objAddIn, System.Reflection.Assembly.GetExecutingAssembly.Location, _
                                                                    GetType(ctlCustomSelection).FullName, "VS.NETcodePrint Custom Selection", _
                                                                    GUID_CUSTOM_SELECTION, objControl)
            Else
                ' Later calls reuse the same window and get its control back from Window.Object.
                objControl = g_wndCustomSelection.Object
            End If
            ' ShowSolution runs every time the window is shown, before the window is made visible.
            CType(objControl, ctlCustomSelection).ShowSolution()
            g_wndCustomSelection.Visible = True
        Catch ex As Exception
            ShowError(ex, g_objTrace.Context)
        End Try
    End Sub
#End Region

End Module
