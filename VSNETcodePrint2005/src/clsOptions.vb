' Holds the printing options in memory, reads them from the XML options document into the global
' g_objOptions, and writes them back to options.xml. LoadOptions loads the file into g_xmlOptions
' and fills each option group through LoadOption, which falls back to a caller-supplied default
' when a node or attribute is missing, empty, unparsable or out of a given range. SaveOptions
' walks the same groups through SaveOption, which sets attributes in memory and creates a missing
' last element, then writes the file with repeated attempts. Fonts are read by LoadFonts, can be
' overwritten with the IDE editor fonts by LoadEditorFontsAndColors, and are turned into preview
' styles by LoadStyles for Style to hand out. Indent, tab and line-number settings are read from
' the IDE text editor, cached at the end of LoadOptions, and written back to the IDE by the
' property setters.
Option Compare Text

Imports System.IO
Imports System.Xml
Imports C1.Win.C1Preview
Imports EnvDTE
Imports System.Drawing.Printing

Class clsOptions

    ''' <summary>
    ''' Passed to g_objTrace.SetContext by each method, so trace lines can be traced back to this
    ''' class.
    ''' </summary>
    Private Const COMPONENT_NAME As String = "clsOptions"

    ''' <summary>
    ''' Culture.Name is read first by LoadOptions because LoadOption uses it to parse Double values
    ''' such as margins; SaveOptions writes the current thread culture here so the numbers it writes
    ''' with CStr can be parsed back with the same culture.
    ''' </summary>
    Friend Culture As stCulture

    ''' <summary>
    ''' Keyed by the Name attribute of each Font node with spaces replaced by underscores, for
    ''' example "Plain Text" becomes "Plain_Text"; LoadFonts clears and refills it, and
    ''' LoadEditorFontsAndColors and LoadStyles look entries up by that key.
    ''' </summary>
    Friend Fonts As New clsFonts
    ''' <summary>
    ''' Resized to indexes 0 to 15 at the start of LoadOptions and indexed by enDividers values, so
    ''' LoadDivider and SaveDivider need that resize to have run first.
    ''' </summary>
    Friend Dividers() As stDivider
    Friend Bitmaps As stBitmaps
    Friend General As stGeneral
    Friend Indenting As stIndenting
    Friend Lines As stLine
    Friend LineNumbers As stLineNumbers
    Friend PageLayout As stPageLayout
    Friend Preview As stPreview
    Friend Printer As stPrinter
    Friend Registeration As stRegistration
    Friend Toolbar As stToolbar

    Friend LanguagePreferences As stLanguagePreference

    ' Text Editor parameters  from the IDE

    ' Tab Size and Indenting parameters are obtained from the IDE
    ' Setting them sets the values in the options file (Dynamically)
    ' They are therefore unavailable in the options dialogs
    ' IDE is the single point of truth.

    Private _BasicIndentStyle As Integer
    ''' <summary>
    ''' Each language keeps three cached values that LoadOptions fills from the IDE through
    ''' getTextEditorProperty; when the IDE read fails they hold the fallback of 2, and the
    ''' properties in the Text Editor region return them.
    ''' </summary>
    Private _BasicTabSize As Integer
    Private _BasicIndentSize As Integer
    Private _CSharpIndentStyle As Integer
    Private _CSharpTabSize As Integer
    Private _CSharpIndentSize As Integer
    Private _JSharpIndentStyle As Integer
    Private _JSharpTabSize As Integer
    Private _JSharpIndentSize As Integer
    Private _CSSIndentStyle As Integer
    Private _CSSTabSize As Integer
    Private _CSSIndentSize As Integer
    Private _HTMLIndentStyle As Integer
    Private _HTMLTabSize As Integer
    Private _HTMLIndentSize As Integer
    Private _XMLIndentStyle As Integer
    Private _XMLTabSize As Integer
    Private _XMLIndentSize As Integer

    ''' <summary>
    ''' A Visual Basic Collection whose keys are the Fonts keys; Collection keys match
    ''' case-insensitively, which is what lets Style find an entry by the upper-cased enum name.
    ''' </summary>
    Friend Styles As New Collection

    ''' <summary>
    ''' Reads one integer setting from an IDE text editor page, such as "TabSize" on the "CSharp"
    ''' page. Any exception, for example a page that is absent because the language is not installed
    ''' or a value that is not numeric, returns CInt(DefaultValue), so "2" gives 2.
    ''' </summary>
    Private Function getTextEditorProperty(ByVal Page As String, ByVal Name As String, ByVal DefaultValue As String) As Integer

        Try

            Return CInt(g_objDTE.Properties("TextEditor", Page).Item(Name).Value)

        Catch

            Return CInt(DefaultValue)

        End Try

    End Function

    ''' <summary>
    ''' Returns the style that LoadStyles stored for StyleId. The key is the enum member's name in
    ''' upper case, so LoadStyles must already have run for the current document; Collection.Item
    ''' raises when no style carries that key.
    ''' </summary>
    Friend Function Style(ByVal StyleId As enSTYLES, ByVal ForceBold As Boolean) As C1.C1Preview.Style

        Dim NewStyle As C1.C1Preview.Style

        ' Returns the shared style object itself, so any change a caller makes to a style returned
        ' without ForceBold affects every later user of that style.
        NewStyle = Styles.Item(StyleId.ToString.ToUpper)

        If ForceBold Then

            ' A child of the style held in Styles takes the bold, so later callers of that style
            ' are not made bold.
            NewStyle = NewStyle.Children.Add()
            NewStyle.FontBold = True
        End If

        Return NewStyle

    End Function

    ''' <summary>
    ''' Builds one child style of doc.Style for each font, so it has to run for every new print
    ''' document before Style is called. Clearing Styles first drops styles that belong to an
    ''' earlier document.
    ''' </summary>
    Friend Sub LoadStyles(ByVal doc As C1.C1Preview.C1PrintDocument)

        ' Convert the Dictionary of fonts to styles that C1PrintDocument can use

        Dim objFont As clsFont
        Dim NewStyle As C1.C1Preview.Style
        Dim Ite As IDictionaryEnumerator

        ' Each key is passed to Fonts.Item to get the font and is reused as the Styles key, so
        ' Style lookups and font keys stay the same strings.
        Ite = Fonts.Keys.GetEnumerator

        Styles.Clear()

        While Ite.MoveNext

            objFont = Fonts.Item(Ite.Key)

            NewStyle = doc.Style.Children.Add

            With NewStyle

                .FontName = objFont.Name
                .FontSize = objFont.Size
                .FontItalic = objFont.Italic
                .FontBold = objFont.Bold
                .FontUnderline = objFont.Underline
                ' TranslateColor turns the stored Foreground text into a Color before the
                ' monochrome check below can override it.
                .TextColor = TranslateColor(objFont.Foreground)

                ' With color printing off, every style prints black whatever color its font
                ' carries.
                If g_objOptions.Printer.ColorMode = False Then

                    .TextColor = Color.Black

                End If

            End With

            Styles.Add(NewStyle, Ite.Key)

        End While

    End Sub

    ''' <summary>
    ''' Writes every option group into the in-memory g_xmlOptions through SaveOption, and only the
    ''' last step touches the disk. SaveOption can create only the last element of a key, so each
    ''' key's parent element must already exist in the loaded file; for example
    ''' "Options/PageLayout/Margins" needs "Options/PageLayout".
    ''' </summary>
    Friend Sub SaveOptions()

        Dim ProcName As String = ""

        Try

            g_objTrace.SetContext(COMPONENT_NAME, "SaveOptions", "")

            Dim Key As String

            ' The leading slash makes this an absolute XPath; the other keys are relative to the
            ' document node, and both forms reach the same root Options element.
            Key = "/Options/Culture"

            With g_objOptions

                ' The culture recorded is the one CStr uses when it writes numbers below. For
                ' example, under de-DE a margin of 0.5 is written as "0,5", and LoadOption later
                ' parses it with this culture.
                SaveOption(Key, "Name", System.Globalization.CultureInfo.CurrentCulture.Name)

            End With

            ' FormatSourceCode is a Boolean, so SaveOption writes it as "1" or "0".
            Key = "Options/Indenting/Basic"

            With g_objOptions

                SaveOption(Key, "FormatSourceCode", .Indenting.Basic.FormatSourceCode)

            End With

            Key = "Options/Indenting/CSharp"

            With g_objOptions

                SaveOption(Key, "FormatSourceCode", .Indenting.CSharp.FormatSourceCode)

            End With

            Key = "Options/Indenting/JSharp"

            With g_objOptions

                SaveOption(Key, "FormatSourceCode", .Indenting.JSharp.FormatSourceCode)

            End With

            Key = "Options/Indenting/HTML"

            With g_objOptions

                SaveOption(Key, "FormatSourceCode", .Indenting.HTML.FormatSourceCode)

            End With

            Key = "Options/Indenting/XML"

            With g_objOptions

                SaveOption(Key, "FormatSourceCode", .Indenting.XML.FormatSourceCode)

            End With

            Key = "Options/Indenting/CSS"

            With g_objOptions

                SaveOption(Key, "FormatSourceCode", .Indenting.CSS.FormatSourceCode)

            End With

            Key = "Options/Bitmaps"

            With g_objOptions

                ' Alignment is an enum, so it is written through CStr; LoadOptions reads it back
                ' as an integer limited to 0 through 4.
                SaveOption(Key, "Alignment", .Bitmaps.Alignment)
                SaveOption(Key, "Directory", .Bitmaps.Directory)
                SaveOption(Key, "FileExtension", .Bitmaps.FileExtension)
                SaveOption(Key, "IncludeBitmaps", .Bitmaps.IncludeBitmaps)
                SaveOption(Key, "NewPageAfter", .Bitmaps.NewPageAfter)

            End With

            ' Each divider goes under its own element below Options/Dividers, with a Line child
            ' element for its color and thickness.
            SaveDivider(enDividers.CLASS_MODULES)
            SaveDivider(enDividers.NAMESPACES)
            SaveDivider(enDividers.PROCEDURES)

            ' SaveFonts writes nothing while UseEditorFonts is on, so fonts copied from the IDE do
            ' not replace the font values stored in the file.
            SaveFonts()

            Key = "Options/General"

            With g_objOptions

                ' The attribute names here must match the ones LoadOptions reads, because a
                ' renamed attribute quietly loads its default.
                SaveOption(Key, "CoverSheetFileName", .General.CoverSheetFileName)
                SaveOption(Key, "KeepProcLinesTogether", .General.KeepProcLinesTogether)
                SaveOption(Key, "PrintComments", .General.PrintComments)
                SaveOption(Key, "PrintConnections", .General.PrintConnections)
                SaveOption(Key, "PrintGeneratedCode", .General.PrintGeneratedCode)
                SaveOption(Key, "OutputMyProjectItems", .General.OutputMyProjectItems)
                SaveOption(Key, "PrintProcedureIndex", .General.PrintProcedureIndex)
                SaveOption(Key, "PrintTOC", .General.PrintTOC)
                SaveOption(Key, "PrintWhat", .General.PrintWhat)
                SaveOption(Key, "WatermarkBitmapFile", .General.WatermarkBitmapFile)
                SaveOption(Key, "UseEditorFonts", .General.UseEditorFonts)
                ' SF1612741
                SaveOption(Key, "SynchroniseWithEditorFonts", .General.SynchroniseWithEditorFonts)
                ' end SF1612741
                SaveOption(Key, "HideASPNETFontItems", .General.HideASPNETFontItems)
                SaveOption(Key, "PrintCoversheet", .General.PrintCoversheet)
                SaveOption(Key, "PreviewLanguage", .General.PreviewLanguage)
                SaveOption(Key, "PrintWatermark", .General.PrintWatermark)
                SaveOption(Key, "OutputCodeInClosedOutlines", .General.OutputCodeInClosedOutlines)

                ' This is really funky....the .Save method produces a file that is 
                ' unredable the VB.NET editor has trouble reading it and 
                ' System.Xml can compell errorrs when trying to load it.

                Dim s As String
                ' Replace the line breaks with semicolons.
                s = .General.ExcludeFiles.Replace(ControlChars.Cr, ";").Replace(ControlChars.Lf, "")
                ' Save the Option
                ' Well we have otu llegal charcters in the string from the listbox

                SaveOption(Key, "ExcludeFiles", s)

            End With

            ' The line color is written as a known color name or as "A,R,G,B", the two forms that
            ' LoadOptions can parse back.
            Key = "Options/Lines"

            With g_objOptions

                Dim s As String
                Dim sColorText As String
                ' Color.ToString gives "Color [LightSeaGreen]" for a named color and "Color
                ' [A=255, R=10, G=20, B=30]" for others; the text between the brackets is what
                ' gets tested.
                s = g_objOptions.Lines.Color.ToString()

                sColorText = Before(After(s, "color ["), "]")

                ' For the ARGB example above, the saved text is "255,10,20,30"; LoadOptions sees
                ' four parts and rebuilds the color from the last three, so alpha is not restored.
                If sColorText.StartsWith("A=") Then

                    SaveOption(Key, "Color", _
         g_objOptions.Lines.Color.A.ToString + "," + _
          g_objOptions.Lines.Color.R.ToString + "," + _
           g_objOptions.Lines.Color.G.ToString + "," + _
            g_objOptions.Lines.Color.B.ToString)

                Else

                    ' A known color is saved by name, for example "LightSeaGreen", which
                    ' Color.FromName accepts on load.
                    SaveOption(Key, "Color", sColorText)

                End If

                ' Thickness is a Short and goes through CStr.
                SaveOption(Key, "Thickness", .Lines.Thickness)

            End With

            Key = "Options/LineNumbers"

            With g_objOptions

                ' The attribute names differ from the field names: "Print" holds Required and
                ' "Step" holds LineStep, and LoadOptions uses the same pairs.
                SaveOption(Key, "Print", .LineNumbers.Required)
                SaveOption(Key, "Reset", .LineNumbers.Reset)
                SaveOption(Key, "ResetOn", .LineNumbers.ResetOn)
                SaveOption(Key, "Step", .LineNumbers.LineStep)

            End With

            Key = "Options/PageLayout"

            With g_objOptions

                ' The orientation enum is written as its numeric value through CStr.
                SaveOption(Key, "Orientation", .PageLayout.Orientation)

            End With

            Key = "Options/PageLayout/HeaderCodes"

            With g_objOptions

                SaveOption(Key, "Center", .PageLayout.HeaderCodes.Center)
                SaveOption(Key, "Left", .PageLayout.HeaderCodes.Left)
                SaveOption(Key, "Right", .PageLayout.HeaderCodes.Right)

            End With

            Key = "Options/PageLayout/FooterCodes"

            With g_objOptions

                SaveOption(Key, "Center", .PageLayout.FooterCodes.Center)
                SaveOption(Key, "Left", .PageLayout.FooterCodes.Left)
                SaveOption(Key, "Right", .PageLayout.FooterCodes.Right)

            End With

            Key = "Options/PageLayout/Margins"

            With g_objOptions

                ' MeasuringSystem is written first, but any order works because all of these are
                ' attributes on one element; on load it decides the default margins.
                SaveOption(Key, "MeasuringSystem", .PageLayout.Margins.MeasuringSystem)
                ' Margins are numbers, so CStr writes them in the current culture, which is the
                ' culture saved under Options/Culture above.
                SaveOption(Key, "Bottom", .PageLayout.Margins.Bottom)
                SaveOption(Key, "Left", .PageLayout.Margins.Left)
                SaveOption(Key, "Right", .PageLayout.Margins.Right)
                SaveOption(Key, "Top", .PageLayout.Margins.Top)

            End With

            Key = "Options/Preview"

            With g_objOptions

                ' WindowCoordinates is stored as text and is not checked here.
                SaveOption(Key, "WindowCoordinates", .Preview.WindowCoordinates)
                SaveOption(Key, "ZoomMode", .Preview.ZoomMode)

            End With

            Key = "Options/Printer"

            With g_objOptions

                ' ColorMode is a Boolean and goes through BooleanToString; LoadStyles reads it to
                ' choose between font colors and black.
                SaveOption(Key, "ColorMode", .Printer.ColorMode)
                SaveOption(Key, "Device", .Printer.Device)
                SaveOption(Key, "LineSpacing", .Printer.LineSpacing)
                SaveOption(Key, "PaperBin", .Printer.PaperBin)
                SaveOption(Key, "PaperSize", .Printer.PaperSize)
                SaveOption(Key, "PrintQuality", .Printer.PrintQuality)
                SaveOption(Key, "ScaleOutput", .Printer.ScaleOutput)

            End With

            Key = "Options/Registration"

            With g_objOptions

                ' These values are saved every time, but LoadOptions reads them back only when
                ' RestoreRegistration is true.
                SaveOption(Key, "RegistrationCode_DeveloperSuite", .Registeration.RegistrationCode_DeveloperSuite)
                SaveOption(Key, "RegistrationCode_Basic", .Registeration.RegistrationCode_Basic)
                SaveOption(Key, "RegistrationCode_CSharp", .Registeration.RegistrationCode_CSharp)
                SaveOption(Key, "RegistrationCode_JSharp", .Registeration.RegistrationCode_JSharp)
                SaveOption(Key, "UpgradeRegistrationCode", .Registeration.UpgradeRegistrationCode)
                SaveOption(Key, "UserName", .Registeration.UserName)

            End With

            Key = "Options/Toolbar"

            With g_objOptions

                ' Toolbar values are written through CStr or BooleanToString, depending on their
                ' type.
                SaveOption(Key, "Create", .Toolbar.Create)
                SaveOption(Key, "Index", .Toolbar.Index)
                SaveOption(Key, "Left", .Toolbar.Left)
                SaveOption(Key, "Position", .Toolbar.Position)
                SaveOption(Key, "Top", .Toolbar.Top)
                SaveOption(Key, "Visible", .Toolbar.Visible)

            End With

            ' Save the options file

            If Not g_xmlOptions Is Nothing Then

                ' A document with no children was never loaded from a file, so nothing is written
                ' and options.xml stays as it is.
                If g_xmlOptions.HasChildNodes Then
                    ' Options file exists, write any changes and close

                    ' Total kludge to address problem of .NET system.xml being unable
                    ' to overwrite existing (and loaded) XML file 
                    Dim Retries As Boolean
                    ' Counts save attempts. Each pass clears Retries and only a failed attempt
                    ' sets it again, so the loop ends on the first success or after ten passes,
                    ' with no pause between attempts.
                    Dim RetryCount As Int16

                    RetryCount = 1
                    Retries = True

                    While Retries And RetryCount <= 10
                        RetryCount += 1

                        ' kludge test for exclusive access

                        Retries = False

                        Try

                            ' The read-only attribute is cleared before saving. An exception from
                            ' either call counts as a failed attempt and sends the loop round
                            ' again.
                            System.IO.File.SetAttributes(getDataFilesPath() & "\options.xml", FileAttributes.Normal)
                            g_xmlOptions.Save(getDataFilesPath() & "\options.xml")

                        Catch ex As Exception

                            ' Locking occured......

                            Retries = True
                        End Try

                    End While

                    ' The user is told, but the in-memory options stay as set, so the next
                    ' successful save still writes them.
                    If RetryCount > 10 Then

                        MsgBox("Failure to save options. Please check that file '" & getDataFilesPath() & "\options.xml' exists and has write access", MsgBoxStyle.Critical)

                    End If

                End If

            End If

        Catch ex As Exception

            ' ProcName is empty here, so ShowError receives only the exception; the trace context
            ' set above names the method.
            ShowError(ex, ProcName)

        End Try

    End Sub

    ''' <summary>
    ''' Reads one divider's Kind, line color and line thickness from Options/Dividers/&lt;name&gt;
    ''' and its Line child. The Select picks the element name from the enum, and the same enum value
    ''' indexes Dividers.
    ''' </summary>
    Private Sub LoadDivider(ByVal DividerFor As enDividers)

        Dim ProcName As String = ""

        Try

            g_objTrace.SetContext(COMPONENT_NAME, "LoadDivider", "")

            Dim Key As String
            Dim S As String
            Dim Sa() As String

            Key = "Options/Dividers"

            Select Case DividerFor

                Case enDividers.CLASS_MODULES

                    Key &= "/ClassModules"

                Case enDividers.NAMESPACES

                    Key &= "/Namespaces"

                Case enDividers.PROCEDURES

                    Key &= "/Procedures"

            End Select

            With g_objOptions

                ' enDividerKind is not one of the types that LoadOption handles as a number, so
                ' the attribute text comes back as a string and CType converts it to the enum; the
                ' 0 to 4 bounds are not applied on that path.
                .Dividers(DividerFor).Kind = CType(
                    LoadOption(Key, "Kind", enDividerKind.DIVIDER_NONE, 0, 4), enDividerKind)

                'loadoption handles font color SF1510393 
                Key &= "/Line"

                ' The color is either a name or a comma list. "10,20,30" splits into three parts,
                ' so UBound is 2 and the color is RGB 10, 20, 30; "255,10,20,30" has UBound 3 and
                ' uses parts 1 to 3, dropping alpha.
                S = LoadOption(Key, "Color", "LightSeaGreen", -1, -1)
                If Includes(S, ",") Then
                    Sa = Split(S, ",")
                    If UBound(Sa) = 2 Then
                        .Dividers(DividerFor).Line.Color = Drawing.Color.FromArgb(CByte(Sa(0)), CByte(Sa(1)), CByte(Sa(2)))

                    Else
                        .Dividers(DividerFor).Line.Color = Drawing.Color.FromArgb(CByte(Sa(1)), CByte(Sa(2)), CByte(Sa(3)))

                    End If
                Else
                    ' A name that Color.FromName does not know gives a color whose ARGB values are
                    ' all zero rather than an exception.
                    .Dividers(DividerFor).Line.Color = Color.FromName(S)
                End If
                ' The default is the string "0", so LoadOption returns the raw attribute text and
                ' CShort converts it; non-numeric text raises and is reported by the catch below.
                .Dividers(DividerFor).Line.Thickness = CShort(LoadOption(Key, "Thickness", "0", -1, -1))

            End With

        Catch ex As Exception

            ShowError(ex, ProcName)

        End Try

    End Sub
    ''' <summary>
    ''' Writes the divider in the same shape LoadDivider reads. Because Key ends in "/Line" for
    ''' color and thickness, SaveOption can create a missing Line element under the divider element,
    ''' but not a missing divider element.
    ''' </summary>
    Private Sub SaveDivider(ByVal DividerFor As enDividers)

        Dim ProcName As String = ""

        Try

            g_objTrace.SetContext(COMPONENT_NAME, "SaveDivider", "")

            Dim Key As String
            Dim s As String

            Key = "Options/Dividers"

            Select Case DividerFor

                Case enDividers.CLASS_MODULES

                    Key &= "/ClassModules"

                Case enDividers.NAMESPACES

                    Key &= "/Namespaces"

                Case enDividers.PROCEDURES

                    Key &= "/Procedures"

            End Select

            With g_objOptions

                ' Kind is an enum, so it is written through CStr as its number.
                SaveOption(Key, "Kind", .Dividers(DividerFor).Kind)

                Key &= "/Line"

                ' SF1510393 
                s = Before(After(.Dividers(DividerFor).Line.Color.ToString(), "color ["), "]")

                ' Same split as the Lines color in SaveOptions: ARGB colors are written as
                ' "A,R,G,B" numbers and named colors by name.
                If s.StartsWith("A=") Then

                    Me.SaveOption(Key, "Color", _
                     .Dividers(DividerFor).Line.Color.A.ToString + "," + _
                      .Dividers(DividerFor).Line.Color.R.ToString + "," + _
                       .Dividers(DividerFor).Line.Color.G.ToString + "," + _
                        .Dividers(DividerFor).Line.Color.B.ToString)
                Else

                    Me.SaveOption(Key, "Color", s)
                End If

                ' Thickness is written under the Line element, next to Color.
                SaveOption(Key, "Thickness", .Dividers(DividerFor).Line.Thickness)

            End With

        Catch ex As Exception

            ShowError(ex, ProcName)

        End Try

    End Sub

    ''' <summary>
    ''' Writes each font's name, size, foreground and style flags onto the existing Font node whose
    ''' Name attribute equals the font's FontFor. The other attributes that LoadFonts needs, such as
    ''' Id and DisplayName, are left as they are in the file.
    ''' </summary>
    Private Sub SaveFonts()

        Dim ProcName As String = ""

        Try

            g_objTrace.SetContext(COMPONENT_NAME, "SaveFonts", "")

            Dim FontEnum As IDictionaryEnumerator
            Dim Key As String
            Dim objFont As clsFont

            ' Fonts Enumerations

            FontEnum = g_objOptions.Fonts.GetEnumerator

            With g_objOptions

                ' When editor fonts are in use, the fonts in memory came from the IDE, so nothing
                ' is written and the file keeps its own font values.
                If g_objOptions.General.UseEditorFonts = False Then

                    While FontEnum.MoveNext

                        objFont = CType(FontEnum.Value, clsFont)

                        ' An XPath predicate selects the matching node, for example
                        ' Options/Fonts/Font[@Name='Text'] when FontFor is "Text".
                        Key = "Options/Fonts/Font[@Name='" & objFont.FontFor & "']"

                        With objFont

                            SaveOption(Key, "FontName", .Name)
                            SaveOption(Key, "FontSize", .Size)
                            SaveOption(Key, "Foreground", .Foreground)
                            SaveOption(Key, "Bold", .Bold)
                            SaveOption(Key, "Italic", .Italic)
                            SaveOption(Key, "Underline", .Underline)

                        End With

                    End While

                End If

            End With

        Catch ex As Exception

            ShowError(ex, ProcName)

        End Try

    End Sub

    ''' <summary>
    ''' Only "-1", "1" and "True" give True. Under Option Compare Text the comparison ignores case,
    ''' so "true" matches too; any other text, including an empty string, gives False.
    ''' </summary>
    Friend Function StringToBoolean(ByVal szValue As String) As Boolean

        If szValue = "-1" Or szValue = "1" Or szValue = "True" Then

            Return True

        Else

            Return False

        End If

    End Function

    ''' <summary>
    ''' Writes Booleans as "1" or "0", which StringToBoolean and LoadOption's Boolean path both read
    ''' back correctly.
    ''' </summary>
    Friend Function BooleanToString(ByVal bValue As Boolean) As String

        Return CStr(IIf(bValue, "1", "0"))

    End Function

    ''' <summary>
    ''' Returns the attribute Keyword of the element at XPath Key, converted according to the
    ''' runtime type of DefaultValue. A missing element, a missing or empty attribute, or a value
    ''' that fails to parse or falls outside the range returns DefaultValue unchanged. Range checks
    ''' apply only when both minValue and maxValue are given, because -1 in either disables them.
    ''' Unexpected errors are logged and rethrown, unlike the other methods here, so the caller's
    ''' catch decides what happens.
    ''' </summary>
    Friend Function LoadOption(ByRef Key As String, ByRef Keyword As String, ByRef DefaultValue As Object, Optional ByVal minValue As Long = -1, Optional ByVal maxValue As Long = -1) As Object

        Dim ProcName As String = ""

        Try

            g_objTrace.SetContext(COMPONENT_NAME, "LoadOption", "")

            Dim cxnNode As XmlElement
            Dim iValue As Integer
            Dim lValue As Double
            Dim Ex As Exception
            Dim sMessage As String = ""
            Dim Value As String

            Try

                ' An invalid XPath raises here and is treated like a missing element, so the
                ' caller gets the default.
                cxnNode = DirectCast(g_xmlOptions.SelectSingleNode(Key), XmlElement)

            Catch Ex

                sMessage = "LoadOption('Option key" & Key & "' not found"
                g_objTrace.LogTrace(sMessage)
                cxnNode = Nothing

            End Try

            If cxnNode Is Nothing Then

                Return DefaultValue

            End If

            ' GetAttribute returns an empty string for a missing attribute, which the next test
            ' turns into the default.
            Value = cxnNode.GetAttribute(Keyword)

            sMessage = "LoadOption('" & Key & "', '" & Keyword & "') = " & Value

            g_objTrace.LogTrace(sMessage)

            If Value = "" Then

                Return DefaultValue

            End If

            ' Only these four enumerations and Integer take the integer path. A default of any
            ' other enum type falls through to the final branch and gets the raw attribute text
            ' back, which the caller converts with CType.
            If TypeOf (DefaultValue) Is enFormBitmapsAlignments Or _
                TypeOf (DefaultValue) Is enPrintProcedureIndex Or _
                    TypeOf (DefaultValue) Is enPrintWhat Or _
                        TypeOf (DefaultValue) Is enResetLineNumber Or _
                            TypeOf (DefaultValue) Is Integer Then

                If IsNumeric(Value) Then

                    '    Make sure it's in the range if the range was supplied

                    Try

                        ' IsNumeric also accepts text such as "2.5", which Integer.Parse rejects,
                        ' so the catch below falls back to the default.
                        iValue = Integer.Parse(Value)

                    Catch Ex

                        iValue = DefaultValue

                    End Try

                    If (minValue = -1) Or (maxValue = -1) Then

                        Return iValue

                    Else

                        ' Worked example: LineStep is loaded with bounds 1 and 100, so "250"
                        ' returns the default 1 and "5" returns 5.
                        If iValue < minValue Or iValue > maxValue Then

                            Return DefaultValue

                        Else

                            Return iValue

                        End If

                    End If

                Else

                    Return DefaultValue

                End If

            ElseIf (TypeOf (DefaultValue) Is Double) Then

                If IsNumeric(Value) Then

                    ' parse it with this cultureinfo

                    Dim MyCultureInfo As New System.Globalization.CultureInfo(g_objOptions.Culture.Name)

                    Try

                        ' Parsed with the culture saved in the file, not the current one. With
                        ' Culture.Name "de-DE", "0,75" gives 0.75; the decimal result is widened
                        ' into the Double variable.
                        lValue = Decimal.Parse(Value, System.Globalization.NumberStyles.Number, MyCultureInfo)

                    Catch Ex

                        lValue = DefaultValue

                    End Try

                    If (minValue = -1) Or (maxValue = -1) Then

                        Return lValue

                    Else

                        ' The Double result is compared to the Long bounds in the same way as the
                        ' integer path.
                        If (lValue < minValue) Or (lValue > maxValue) Then

                            Return DefaultValue

                        Else

                            Return lValue

                        End If

                    End If

                Else

                    Return DefaultValue

                End If

            ElseIf TypeOf (DefaultValue) Is Boolean Then

                ' Only "0" reads as False; "1", "-1" and any other non-empty text read as True.
                Return Not Value = "0"

            Else

                ' String defaults, and enum types not listed above, get the attribute text back
                ' unchanged.
                Return Value

            End If

        Catch Ex As Exception

            ' ProcName is empty, so this trace line carries no text; the rethrow sends the
            ' exception to the caller's handler, which for LoadOptions means a False result.
            g_objTrace.LogTrace(ProcName)

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Joins the parts of an array with a delimiter. SaveOption uses it to rebuild a parent path:
    ''' {"Options","PageLayout"} becomes "Options/PageLayout/" in the loop and "Options/PageLayout"
    ''' once the trailing delimiter is cut.
    ''' </summary>
    Private Function Combine(ByVal aParts As Object, ByVal strDelimiter As String) As String

        Dim strResult As String = ""
        Dim i As Integer

        For i = LBound(aParts) To UBound(aParts)

            strResult = strResult & aParts(i) & strDelimiter

        Next

        'Remove the delimiter from the end of the array elements result if the original last array element does not have a suffix equivalent to the delimiter.
        Combine = CType(IIf(Right$(strResult, Len(strDelimiter)) = strDelimiter, Left$(strResult, Len(strResult) - Len(strDelimiter)), strResult), String)

    End Function

    ''' <summary>
    ''' Sets attribute Keyword on the element at XPath Key in g_xmlOptions, in memory only. When the
    ''' element is missing, the last path segment is created as a new element under the element
    ''' named by the earlier segments, so only one level can be created. If that parent is also
    ''' missing, the append raises, the catch only logs, and the value is not stored.
    ''' </summary>
    Friend Sub SaveOption(ByRef Key As String, ByRef Keyword As String, ByRef Value As Object)

        Try

            Dim cxnNode As XmlElement
            Dim szMessage As String
            Dim cxnNew As XmlElement
            Dim sNewTagName As String
            Dim cxnParent As XmlElement
            Dim aKey() As String
            Dim sParent As String

            g_objTrace.SetContext(COMPONENT_NAME, "SaveOption", "")

            szMessage = "SaveOption('" & Key & "', '" & Keyword & "', '" & Value & "')"

            g_objTrace.LogTrace(szMessage)

            ' Booleans are written as "1" or "0" through BooleanToString; every other type goes
            ' through CStr, which formats numbers in the current culture.
            Select Case VarType(Value)

                Case VariantType.Boolean

                    cxnNode = DirectCast(g_xmlOptions.SelectSingleNode(Key), XmlElement)

                    If cxnNode Is Nothing Then

                        g_objTrace.LogTrace("Option for key '" & Key & "' is not found")

                        If Key.Contains("/") Then

                            ' Example: Key "Options/Dividers/Procedures/Line" drops its last
                            ' segment to give the parent path "Options/Dividers/Procedures".
                            aKey = Key.Split("/"c)

                            ReDim Preserve aKey(UBound(aKey) - 1)

                            sParent = Combine(aKey, "/")

                        Else

                            sParent = Key

                        End If

                        cxnParent = DirectCast(g_xmlOptions.SelectSingleNode(sParent), XmlElement)

                        If Key.Contains("/") Then

                            aKey = Key.Split("/"c)

                            ' The last segment, "Line" in the example above, becomes the name of
                            ' the new element.
                            sParent = aKey(UBound(aKey))

                        Else

                            sParent = Key

                        End If

                        cxnNew = g_xmlOptions.CreateElement(sParent)

                        cxnNew.SetAttribute(Keyword, BooleanToString(Value))

                        ' The new element holds only this one attribute; later SaveOption calls
                        ' with the same Key find it and add theirs.
                        cxnParent.AppendChild(cxnNew)

                    Else

                        cxnNode.SetAttribute(Keyword, BooleanToString(Value))

                    End If

                Case Else

                    ' This branch repeats the Boolean branch, differing only in how the value is
                    ' turned into text.
                    cxnNode = DirectCast(g_xmlOptions.SelectSingleNode(Key), XmlElement)

                    If cxnNode Is Nothing Then

                        If Key.Contains("/") Then

                            aKey = Key.Split("/"c)

                            ReDim Preserve aKey(UBound(aKey) - 1)

                            sNewTagName = Combine(aKey, "/")

                        Else

                            sNewTagName = Key

                        End If

                        cxnParent = DirectCast(g_xmlOptions.SelectSingleNode(sNewTagName), XmlElement)

                        If Key.Contains("/") Then

                            aKey = Key.Split("/"c)

                            sNewTagName = aKey(UBound(aKey))

                        Else

                            sNewTagName = Key

                        End If

                        cxnNew = g_xmlOptions.CreateElement(sNewTagName)

                        cxnNew.SetAttribute(Keyword, CStr(Value))

                        cxnParent.AppendChild(cxnNew)

                    Else

                        cxnNode.SetAttribute(Keyword, CStr(Value))

                    End If

            End Select

        Catch Ex As Exception

            ' Failures are logged but not reported to the user, so SaveOptions goes on to the next
            ' option.
            g_objTrace.LogTrace("An error has occured when saving option in SaveOption:" & vbNewLine & _
                "Key           = " & Key & vbNewLine & _
                "Keyword       = " & Keyword & "Value         = " & Value.ToString & vbNewLine & _
                "Error Message = " & Ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Loads CurrentHTMLTagProfiles.xml from the data files folder into g_xmlTagPreferences and
    ''' rebuilds g_HTMLElementProfiles with one profile for each HTMLTags/Tag node. A missing file
    ''' warns the user and returns False. A tag with a bad Breaks list is reported and skipped, and
    ''' any other exception returns False partway through the list.
    ''' </summary>
    Friend Function LoadTagPreferences(ByVal RestoreRegistration As Boolean) As Boolean

        Try

            g_objTrace.SetContext(COMPONENT_NAME, "LoadTagPreferences", "")

            Dim oElement As clsHTMLElementProfile
            Dim sCurrentHTMLTagProfilesFilename As String
            Dim cxnNodes As XmlNodeList
            Dim cxnNode As XmlElement
            Dim sBreaks As String
            Dim aBreaks() As String

            sCurrentHTMLTagProfilesFilename = getDataFilesPath() & "\CurrentHTMLTagProfiles.xml"

            If Not File.Exists(sCurrentHTMLTagProfilesFilename) Then

                g_objTrace.LogTrace("File '" & sCurrentHTMLTagProfilesFilename & "'does not exist")

                MsgBox("File '" & sCurrentHTMLTagProfilesFilename & "'does not exist. Please contact support. Consult the help file for details")

                LoadTagPreferences = False

                Exit Function

            End If

            g_xmlTagPreferences.Load(sCurrentHTMLTagProfilesFilename)

            ' Existing profiles are cleared before the loop, so a failure partway leaves only the
            ' tags read so far.
            g_HTMLElementProfiles.RemoveAll()

            cxnNodes = g_xmlTagPreferences.SelectNodes("HTMLTags/Tag")

            For Each cxnNode In cxnNodes

                oElement = New clsHTMLElementProfile

                With oElement

                    ' Name is the only key of a profile; Breaks, IndentContents and FormatContents
                    ' fill the rest.
                    .ElementName = cxnNode.GetAttribute("Name")
                    'SF1638160
                    sBreaks = cxnNode.GetAttribute("Breaks")

                    sBreaks = Replace(sBreaks, "(", "")
                    sBreaks = Replace(sBreaks, ")", "")
                    sBreaks = Replace(sBreaks, "", "")

                    ' Breaks holds four numbers in parentheses. For example, "(1,0,0,1)" becomes
                    ' "1,0,0,1" and then four parts. A shorter list fails the UBound test.
                    aBreaks = Split(sBreaks, ",")

                    If UBound(aBreaks) < 3 Then

                        MsgBox("Invalid line in HTMLTag configuration file " & sCurrentHTMLTagProfilesFilename & _
                            ControlChars.Cr & _
                            " Element name= " & .ElementName, MsgBoxStyle.Critical)

                    Else

                        ' CInt raises on a part that is not numeric, which ends the load through
                        ' the outer catch with a False result.
                        .Before = CInt(aBreaks(0))
                        .InsideStart = CInt(aBreaks(1))
                        .InsideEnd = CInt(aBreaks(2))
                        .After = CInt(aBreaks(3))

                        ' Only "Y" turns the flag on; Option Compare Text makes "y" match as well.
                        .Indent = cxnNode.GetAttribute("IndentContents") = "Y"
                        .Format = cxnNode.GetAttribute("FormatContents") = "Y"

                        Try

                            ' An Add that raises is ignored, so when two tags share a name the
                            ' first one read is kept.
                            g_HTMLElementProfiles.Add(oElement)

                        Catch ex As Exception

                            ' Already exists

                        End Try

                    End If

                End With

            Next

            Return True

        Catch ex As Exception

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Reads every option group from Filename into g_objOptions, then caches the IDE text editor
    ''' settings. The culture is read first because Double values use it when they are parsed, and
    ''' LoadFonts must run before the editor fonts replace entries in Fonts. It returns False when
    ''' the file is missing or an exception escapes, including one rethrown by LoadOption.
    ''' </summary>
    Friend Function LoadOptions(ByVal Filename As String, ByVal RestoreRegistration As Boolean) As Boolean

        Dim szProcName As String = ""

        Try

            g_objTrace.SetContext(COMPONENT_NAME, "LoadOptions", "")

            Dim Key As String
            Dim sVal As String
            Dim Sa() As String
            Dim MyCultureInfo As System.Globalization.CultureInfo
            Dim sValue As String
            Dim pd As PrintDocument

            ' Dividers is resized even when the file is missing, so LoadDivider and SaveDivider
            ' always have slots 0 to 15.
            ReDim g_objOptions.Dividers(15)

            If File.Exists(Filename) Then

                ' A malformed file raises here, and the outer catch turns that into a False
                ' result.
                g_xmlOptions.Load(Filename)

                '      Culture

                Key = "/Options/Culture"

                ' what about new options file PRBAKTC-5HVN33
                ' manually changing options file culture name for testing
                g_objOptions.Culture.Name = LoadOption(Key, "Name", System.Globalization.CultureInfo.CurrentCulture.Name)
                ' End PRBAKTC-5HVN33

                'Indent Basic
                Key = "Options/Indenting/Basic"

                ' A missing attribute leaves formatting on, because the default is True.
                g_objOptions.Indenting.Basic.FormatSourceCode = LoadOption(Key, "FormatSourceCode", True)

                'Indent CSharp
                Key = "Options/Indenting/CSharp"

                g_objOptions.Indenting.CSharp.FormatSourceCode = LoadOption(Key, "FormatSourceCode", True)

                'Indent JSharp
                Key = "Options/Indenting/JSharp"

                g_objOptions.Indenting.JSharp.FormatSourceCode = LoadOption(Key, "FormatSourceCode", True)

                'Indent HTML
                Key = "Options/Indenting/HTML"

                g_objOptions.Indenting.HTML.FormatSourceCode = LoadOption(Key, "FormatSourceCode", True)

                'Indent XML
                Key = "Options/Indenting/XML"

                g_objOptions.Indenting.XML.FormatSourceCode = LoadOption(Key, "FormatSourceCode", True)

                'Indent CSS
                Key = "Options/Indenting/CSS"
                g_objOptions.Indenting.CSS.FormatSourceCode = LoadOption(Key, "FormatSourceCode", True)

                'Bitmaps Options..
                Key = "Options/Bitmaps"

                With g_objOptions
                    ' Example: Alignment "7" is outside 0 to 4, so ALIGN_CENTER is used; "2" gives
                    ' member 2.
                    .Bitmaps.Alignment = CType(LoadOption(Key, "Alignment", enFormBitmapsAlignments.ALIGN_CENTER, 0, 4), enFormBitmapsAlignments)
                    .Bitmaps.Directory = LoadOption(Key, "Directory", "")
                    .Bitmaps.FileExtension = LoadOption(Key, "FileExtension", "GIF")
                    .Bitmaps.IncludeBitmaps = LoadOption(Key, "IncludeBitmaps", False)
                    .Bitmaps.NewPageAfter = LoadOption(Key, "NewPageAfter", False)
                End With

                ' Dividers load after Bitmaps, but they read their own keys, so their position in
                ' this sequence does not matter.
                LoadDivider(enDividers.CLASS_MODULES)
                LoadDivider(enDividers.NAMESPACES)
                LoadDivider(enDividers.PROCEDURES)

                ' General Options

                Key = "Options/General"

                With g_objOptions

                    .General.CoverSheetFileName = LoadOption(Key, "CoverSheetFileName", "")
                    .General.KeepProcLinesTogether = LoadOption(Key, "KeepProcLinesTogether", False)

                    .General.PrintConnections = LoadOption(Key, "PrintConnections", True)
                    .General.PrintComments = LoadOption(Key, "PrintComments", True)
                    .General.PrintGeneratedCode = LoadOption(Key, "PrintGeneratedCode", False)
                    .General.OutputMyProjectItems = LoadOption(Key, "OutputMyProjectItems", True)
                    ' No bounds are passed, so any integer is accepted and CType turns it into the
                    ' enum.
                    .General.PrintProcedureIndex = CType(LoadOption(Key, "PrintProcedureIndex", enPrintProcedureIndex.pxa_END_OF_PROJECT), enPrintProcedureIndex)
                    .General.PrintTOC = LoadOption(Key, "PrintTOC", True)
                    .General.PrintWhat = CType(LoadOption(Key, "PrintWhat", enPrintWhat.pwCurrentNamespace), enPrintWhat)
                    .General.WatermarkBitmapFile = LoadOption(Key, "WatermarkBitmapFile", "")
                    ' A string default makes LoadOption return the raw text, for example "1",
                    ' which the assignment converts to the Boolean field.
                    .General.UseEditorFonts = LoadOption(Key, "UseEditorFonts", "0")
                    ' SF1612741
                    .General.SynchroniseWithEditorFonts = LoadOption(Key, "SynchroniseWithEditorFonts", "0")
                    ' end SF1612741

                    .General.HideASPNETFontItems = LoadOption(Key, "HideASPNETFontItems", "0")
                    .General.OutputCodeInClosedOutlines = LoadOption(Key, "OutputCodeInClosedOutlines", "0")
                    ' An Integer default takes the integer path, so "1" comes back as 1.
                    .General.PrintCoversheet = LoadOption(Key, "PrintCoversheet", 0)
                    '    BUG  PRBAKTC-5RVDNK
                    .General.PreviewLanguage = CType(LoadOption(Key, "PreviewLanguage", enSupportedLanguages.BASIC), enSupportedLanguages)
                    ' end bug  PRBAKTC-5RVDNK
                    .General.PrintWatermark = LoadOption(Key, "PrintWatermark", 0)

                    ' ExcludeFiles is stored with semicolons between file names; "a.vb;b.vb"
                    ' becomes two lines here, and SaveOptions turns the line breaks back into
                    ' semicolons.
                    sVal = LoadOption(Key, "ExcludeFiles", "")
                    ' Convert the semi colon separated string to a listbox
                    ' build string of files to be excluded
                    .General.ExcludeFiles = sVal.Replace(";", ControlChars.CrLf)

                End With

                ' Fonts Enumerations
                LoadFonts()

                ' The IDE fonts replace entries that LoadFonts has just created, so this call has
                ' to follow it.
                If g_objOptions.General.UseEditorFonts Then
                    ' Swap out the fonts based on the current environments   PRBAKTC-5JXV65
                    g_objOptions.LoadEditorFontsAndColors()

                End If

                ' Lines Options
                Key = "Options/Lines"

                With g_objOptions
                    ' The default is the string "0", so the raw text is returned and CShort
                    ' converts it.
                    .Lines.Thickness = CShort(LoadOption(Key, "Thickness", "0"))
                    'SF1510393
                    sVal = LoadOption(Key, "Color", "LightSeaGreen")
                    ' Same parsing as LoadDivider: three comma parts are RGB, four parts are
                    ' A,R,G,B with alpha dropped, and anything else is taken as a color name.
                    If Includes(sVal, ",") Then
                        Sa = Split(sVal, ",")

                        If UBound(Sa) = 2 Then
                            .Lines.Color = Drawing.Color.FromArgb(CByte(Sa(0)), CByte(Sa(1)), CByte(Sa(2)))

                        Else
                            .Lines.Color = Drawing.Color.FromArgb(CByte(Sa(1)), CByte(Sa(2)), CByte(Sa(3)))

                        End If
                    Else
                        .Lines.Color = Color.FromName(sVal)
                    End If
                    '    end SF1510393
                End With
                ' LineNumbers Options
                Key = "Options/LineNumbers"

                With g_objOptions
                    ' Example: "0" or "250" falls outside 1 to 100 and gives the default step of
                    ' 1.
                    .LineNumbers.LineStep = LoadOption(Key, "Step", 1, 1, 100)
                    .LineNumbers.Required = LoadOption(Key, "Print", True)
                    .LineNumbers.Reset = LoadOption(Key, "Reset", False)
                    ' Values outside 0 to 5 give RESET_LINE_NUMBER__NEVER.
                    .LineNumbers.ResetOn = CType(LoadOption(Key, "ResetOn", enResetLineNumber.RESET_LINE_NUMBER__NEVER, 0, 5), enResetLineNumber)
                End With
                ' Page Layout Options
                Key = "Options/PageLayout"

                With g_objOptions
                    ' The default is portrait when the attribute is missing or empty.
                    .PageLayout.Orientation = CType(LoadOption(Key, "Orientation", PageOrientationSettings.orPortrait, 0, 1), PageOrientationSettings)
                End With
                ' Header Codes Options
                Key = "Options/PageLayout/HeaderCodes"

                With g_objOptions
                    ' The defaults are the brace codes used when no header text has been saved.
                    .PageLayout.HeaderCodes.Center = LoadOption(Key, "Center", "{Blank}")
                    .PageLayout.HeaderCodes.Left = LoadOption(Key, "Left", "{Project Name}")
                    .PageLayout.HeaderCodes.Right = LoadOption(Key, "Right", "{ProjectItem Name}")
                End With
                ' Footer Codes Options
                Key = "Options/PageLayout/FooterCodes"

                With g_objOptions
                    .PageLayout.FooterCodes.Center = LoadOption(Key, "Center", "{Blank}")
                    .PageLayout.FooterCodes.Left = LoadOption(Key, "Left", "{Project Name}")
                    .PageLayout.FooterCodes.Right = LoadOption(Key, "Right", "{ProjectItem Name}")
                End With
                ' Margin Options
                Key = "Options/PageLayout/Margins"
                With g_objOptions

                    ' Note the Culture Info concept REWRITES the default margin setting as ",50"
                    '   instead of ".50"   xml load exceptions occur.
                    Dim DefaultMarginSetting As Double
                    Dim DefaultMarginMinimum As Double
                    .PageLayout.Margins.MeasuringSystem = LoadOption(Key, "MeasuringSystem", "in")
                    ' Option Compare Text makes "CM" or "Cm" count as centimetres too; any other
                    ' value uses the inch defaults.
                    If .PageLayout.Margins.MeasuringSystem = "cm" Then

                        DefaultMarginSetting = 1.0  ' 1cm
                        DefaultMarginMinimum = 5.0  ' 5 cm
                    Else

                        DefaultMarginSetting = 0.5 ' 1/2 Inch
                        DefaultMarginMinimum = 3.0  ' 3 inches

                    End If

                    MyCultureInfo = New System.Globalization.CultureInfo(g_objOptions.Culture.Name)

                    ' The Double default sends these values through the culture-aware parse in
                    ' LoadOption, so under Culture "de-DE" "0,75" gives 0.75 and "abc" gives the
                    ' unit's default margin.
                    .PageLayout.Margins.Bottom = CDec(LoadOption(Key, "Bottom", DefaultMarginSetting, DefaultMarginMinimum))
                    .PageLayout.Margins.Left = CDec(LoadOption(Key, "Left", DefaultMarginSetting, DefaultMarginMinimum))
                    .PageLayout.Margins.Top = CDec(LoadOption(Key, "Top", DefaultMarginSetting, DefaultMarginMinimum))
                    .PageLayout.Margins.Right = CDec(LoadOption(Key, "Right", DefaultMarginSetting, DefaultMarginMinimum))

                End With

                ' Preview Options
                Key = "Options/Preview"

                With g_objOptions
                    ' Stored as a comma-separated string, and the default is used when the
                    ' attribute is missing.
                    .Preview.WindowCoordinates = LoadOption(Key, "WindowCoordinates", "0,0,400,500")
                    ' ZoomModeEnum is not on LoadOption's numeric list, so the raw text is
                    ' returned and CType converts it.
                    .Preview.ZoomMode = CType(LoadOption(Key, "ZoomMode", CType(3, ZoomModeEnum), 0, 4), ZoomModeEnum)
                End With
                ' Printer Options
                Key = "Options/Printer"

                With g_objOptions
                    ' LoadStyles reads this to decide whether styles keep their font colors.
                    .Printer.ColorMode = LoadOption(Key, "ColorMode", True)
                    'v7.2.7
                    sValue = Trim$(LoadOption(Key, "Device", " "))
                    ' Is printer still installed (L) (added v710)
                    'SF1555347
                    pd = New PrintDocument
                    ' Creating a PrintDocument gives the system's default printer name, which
                    ' becomes the fallback device.
                    Dim sDefaultPrinter As String = pd.PrinterSettings.PrinterName
                    Dim bPrinterFound As Boolean = False
                    ' The saved device is kept only if it is still installed; the comparison
                    ' ignores case under Option Compare Text. The default " " is trimmed to an
                    ' empty string, which matches no installed name, so the fallback is used.
                    For Each sPrinterName As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters

                        If sPrinterName = sValue Then

                            g_objOptions.Printer.Device = sValue
                            bPrinterFound = True
                            Exit For
                        End If

                    Next

                    If Not bPrinterFound Then

                        g_objOptions.Printer.Device = sDefaultPrinter
                    End If
                    'END 1555347
                    g_objOptions.Printer.PaperSize = CType(LoadOption(Key, "PaperSize", PaperKind.A3, 0, 255), PaperKind)
                    ' SaveOptions writes these four, so they are read back here.
                    g_objOptions.Printer.LineSpacing = LoadOption(Key, "LineSpacing", 100)
                    ' An Integer default, so a numeric value comes back as an integer with no
                    ' range check.
                    g_objOptions.Printer.PaperBin = LoadOption(Key, "PaperBin", 0)
                    ' The default is passed through CInt so that it takes the integer path, and
                    ' the result is then cast to the resolution enum.
                    g_objOptions.Printer.PrintQuality = CType(LoadOption(Key, "PrintQuality", CInt(PrinterResolutionKind.High)), PrinterResolutionKind)
                    g_objOptions.Printer.ScaleOutput = LoadOption(Key, "ScaleOutput", False)
                End With
                ' leave as is the registration information on options reset
                If RestoreRegistration Then
                    ' Registration Options
                    Key = "Options/Registration"

                    With g_objOptions
                        ' These are read only when RestoreRegistration is true; otherwise the
                        ' values already in memory are kept.
                        .Registeration.RegistrationCode_DeveloperSuite = LoadOption(Key, "RegistrationCode_DeveloperSuite", "")
                        .Registeration.RegistrationCode_Basic = LoadOption(Key, "RegistrationCode_Basic", "")
                        .Registeration.RegistrationCode_CSharp = LoadOption(Key, "RegistrationCode_CSharp", "")
                        .Registeration.RegistrationCode_JSharp = LoadOption(Key, "RegistrationCode_JSharp", "")
                        .Registeration.UpgradeRegistrationCode = LoadOption(Key, "UpgradeRegistrationCode", "")
                        ' When no user name is stored, this default text is used.
                        .Registeration.UserName = LoadOption(Key, "UserName", "Evaluation Copy")
                    End With
                End If
                ' Toolbar Options
                Key = "Options/Toolbar"

                With g_objOptions
                    .Toolbar.Create = LoadOption(Key, "Create", False)
                    ' Example: Index "9" is outside 0 to 5, so the default 2 is used.
                    .Toolbar.Index = LoadOption(Key, "Index", 2, 0, 5)
                    .Toolbar.Left = LoadOption(Key, "Left", 0)
                    .Toolbar.Position = LoadOption(Key, "Position", 1)
                    .Toolbar.Top = LoadOption(Key, "Top", 25)
                    .Toolbar.Visible = LoadOption(Key, "Visible", False)
                End With

                ' Kept in its own Try so that a failure while reading IDE settings is reported but
                ' LoadOptions still returns True.
                Try

                    ' The following code is necessary because otherwise the options can be accesed from the generators
                    ' and will not change if the users changes them in the Tools | Options IDE
                    ' so instead of calling g_objTextEditorProperties(15).Value etc we MUST access the IDE via the _DTE object

                    _CSharpTabSize = getTextEditorProperty("CSharp", "TabSize", CStr(2))
                    ' Each read that fails inside getTextEditorProperty caches 2, so a missing
                    ' language page does not stop the others.
                    _CSharpIndentSize = getTextEditorProperty("CSharp", "IndentSize", CStr(2))
                    _CSharpIndentStyle = getTextEditorProperty("CSharp", "IndentStyle", CStr(2))

                    ' J# settings live on the "Visual JSharp" page rather than under a short name.
                    _JSharpTabSize = getTextEditorProperty("Visual JSharp", "TabSize", CStr(2))
                    _JSharpIndentSize = getTextEditorProperty("Visual JSharp", "IndentSize", CStr(2))
                    _JSharpIndentStyle = getTextEditorProperty("Visual JSharp", "IndentStyle", CStr(2))

                    _BasicTabSize = getTextEditorProperty("Basic", "TabSize", CStr(2))
                    _BasicIndentSize = getTextEditorProperty("Basic", "IndentSize", CStr(2))
                    _BasicIndentStyle = getTextEditorProperty("Basic", "IndentStyle", CStr(2))

                    _CSSTabSize = getTextEditorProperty("CSS", "TabSize", CStr(2))
                    _CSSIndentSize = getTextEditorProperty("CSS", "IndentSize", CStr(2))
                    _CSSIndentStyle = getTextEditorProperty("CSS", "IndentStyle", CStr(2))

                    _HTMLTabSize = getTextEditorProperty("HTML", "TabSize", CStr(2))
                    _HTMLIndentSize = getTextEditorProperty("HTML", "IndentSize", CStr(2))
                    _HTMLIndentStyle = getTextEditorProperty("HTML", "IndentStyle", CStr(2))

                    _XMLTabSize = getTextEditorProperty("XML", "TabSize", CStr(2))
                    _XMLIndentSize = getTextEditorProperty("XML", "IndentSize", CStr(2))
                    _XMLIndentStyle = getTextEditorProperty("XML", "IndentStyle", CStr(2))

                Catch ex As Exception

                    ' Easy come , easy go :)

                    ShowError(ex, szProcName)

                End Try

                ' Reached only after every group has loaded; the IDE block above cannot prevent
                ' it.
                LoadOptions = True

            Else

                ' This should NEVER EVER happen....VSnet distributions consists of several files all that belongs with each other
                ' Option file modificatiosn are manual and best left for users wihout serious problems to do so and ONLY AFTER READING AND
                ' UNDERSTANDING which option can be messed with 
                MsgBox("Options file '" & Filename & " ' does not exist. Re-install VSNETcodePrint to restore the file")

                ' The in-memory options stay as they were, apart from the resized Dividers array.
                LoadOptions = False

            End If

        Catch ex As Exception

            ShowError(ex, szProcName)

            LoadOptions = False

        End Try

    End Function

#Region "Text Editor Properties "

    ''' <summary>
    ''' Getters return the value cached by LoadOptions. Setters write to the IDE and to the cache.
    ''' </summary>
    Friend Property BasicIndentStyle() As vsIndentStyle

        Get

            ' When the language is not installed, the getter returns smart indenting instead of
            ' the cache; the setter writes to the IDE first, so a failed IDE write leaves the
            ' cache unchanged.
            If g_InstalledLanguages.Basic Then

                Return CType(_BasicIndentStyle, vsIndentStyle)

            Else

                Return vsIndentStyle.vsIndentStyleSmart

            End If

        End Get

        Set(ByVal value As vsIndentStyle)

            g_objDTE.Properties("TextEditor", "Basic").Item("IndentStyle").Value = value
            _BasicIndentStyle = value

        End Set

    End Property

    Friend Property BasicTabSize() As Integer

        Get

            If g_InstalledLanguages.Basic Then

                Return _BasicTabSize

            Else

                ' Two is the same fallback that LoadOptions caches when the IDE read fails.
                Return 2

            End If

        End Get

        Set(ByVal value As Integer)

            ' Writing goes through the IDE first so that the IDE stays the source of the value and
            ' the cache follows it.
            g_objDTE.Properties("TextEditor", "Basic").Item("TabSize").Value = value
            _BasicTabSize = value

        End Set

    End Property

    Friend Property CSharpTabSize() As Integer

        Get

            If g_InstalledLanguages.CSharp Then

                Return _CSharpTabSize

            Else

                Return 2

            End If

        End Get

        Set(ByVal value As Integer)

            g_objDTE.Properties("TextEditor", "CSharp").Item("TabSize").Value = value
            _CSharpTabSize = value

        End Set

    End Property

    Friend Property JSharpTabSize() As Integer

        Get

            If g_InstalledLanguages.JSharp Then

                Return _JSharpTabSize

            Else

                Return 2

            End If

        End Get

        Set(ByVal value As Integer)

            g_objDTE.Properties("TextEditor", "Visual JSharp").Item("TabSize").Value = value
            _JSharpTabSize = value

        End Set

    End Property

    Friend Property HTMLTabSize() As Integer

        Get

            If g_InstalledLanguages.HTML Then

                Return _HTMLTabSize

            Else

                Return 2

            End If

        End Get

        Set(ByVal value As Integer)

            g_objDTE.Properties("TextEditor", "HTML").Item("TabSize").Value = value
            _HTMLTabSize = value

        End Set

    End Property

    Friend Property XMLTabSize() As Integer

        Get

            If g_InstalledLanguages.XML Then

                Return _XMLTabSize

            Else

                Return 2

            End If

        End Get

        Set(ByVal value As Integer)

            g_objDTE.Properties("TextEditor", "XML").Item("TabSize").Value = value
            _XMLTabSize = value

        End Set

    End Property

    Friend Property CSSTabSize() As Integer

        Get

            ' The CSS getters check the HTML installation flag rather than a separate CSS flag.
            If g_InstalledLanguages.HTML Then

                Return _CSSTabSize

            Else

                Return 2

            End If

        End Get

        Set(ByVal value As Integer)

            g_objDTE.Properties("TextEditor", "CSS").Item("TabSize").Value = value
            _CSSTabSize = value

        End Set

    End Property

    Friend Property HTMLIndentSize() As Integer

        Get

            If g_InstalledLanguages.HTML Then

                Return _HTMLIndentSize

            Else

                Return 2

            End If

        End Get

        Set(ByVal value As Integer)

            g_objDTE.Properties("TextEditor", "HTML").Item("IndentSize").Value = value
            _HTMLIndentSize = value

        End Set

    End Property

    Friend Property XMLIndentSize() As Integer

        Get

            If g_InstalledLanguages.XML Then

                Return _XMLIndentSize

            Else

                Return 2

            End If

        End Get

        Set(ByVal value As Integer)

            g_objDTE.Properties("TextEditor", "XML").Item("IndentSize").Value = value
            _XMLIndentSize = value

        End Set

    End Property

    Friend Property BasicIndentSize() As Integer

        Get

            If g_InstalledLanguages.Basic Then

                Return _BasicIndentSize

            Else

                Return 2

            End If

        End Get

        Set(ByVal value As Integer)

            g_objDTE.Properties("TextEditor", "Basic").Item("IndentSize").Value = value
            _BasicIndentSize = value

        End Set

    End Property

    Friend Property CSharpIndentSize() As Integer

        Get

            If g_InstalledLanguages.CSharp Then

                Return _CSharpIndentSize

            Else

                Return 2

            End If

        End Get

        Set(ByVal value As Integer)

            g_objDTE.Properties("TextEditor", "CSharp").Item("IndentSize").Value = value
            _CSharpIndentSize = value

        End Set

    End Property

    Friend Property CSharpIndentStyle() As vsIndentStyle

        Get

            If g_InstalledLanguages.CSharp Then

                Return CType(_CSharpIndentStyle, vsIndentStyle)

            Else

                Return vsIndentStyle.vsIndentStyleSmart

            End If

        End Get

        Set(ByVal value As vsIndentStyle)

            g_objDTE.Properties("TextEditor", "CSharp").Item("IndentStyle").Value = value
            _CSharpIndentStyle = value

        End Set

    End Property

    Friend Property JSharpIndentSize() As Integer

        Get

            If g_InstalledLanguages.JSharp Then

                Return _JSharpIndentSize

            Else

                Return 2

            End If

        End Get

        Set(ByVal value As Integer)

            g_objDTE.Properties("TextEditor", "Visual JSharp").Item("IndentSize").Value = value
            _JSharpIndentSize = value

        End Set

    End Property

    Friend Property JSharpIndentStyle() As vsIndentStyle

        Get

            If g_InstalledLanguages.JSharp Then

                Return CType(_JSharpIndentStyle, vsIndentStyle)

            Else

                Return vsIndentStyle.vsIndentStyleSmart

            End If

        End Get

        Set(ByVal value As vsIndentStyle)

            g_objDTE.Properties("TextEditor", "Visual JSharp").Item("IndentStyle").Value = value
            _JSharpIndentStyle = value

        End Set

    End Property

    Friend Property HTMLIndentStyle() As vsIndentStyle

        Get

            If g_InstalledLanguages.HTML Then

                Return CType(_HTMLIndentStyle, vsIndentStyle)

            Else

                Return vsIndentStyle.vsIndentStyleSmart

            End If

        End Get

        Set(ByVal value As vsIndentStyle)

            g_objDTE.Properties("TextEditor", "HTML").Item("IndentStyle").Value = value
            _HTMLIndentStyle = value

        End Set

    End Property

    Friend Property XMLIndentStyle() As vsIndentStyle

        Get

            If g_InstalledLanguages.XML Then

                Return CType(_XMLIndentStyle, vsIndentStyle)

            Else

                Return vsIndentStyle.vsIndentStyleSmart

            End If

        End Get

        Set(ByVal value As vsIndentStyle)

            g_objDTE.Properties("TextEditor", "XML").Item("IndentStyle").Value = value
            _XMLIndentStyle = value

        End Set

    End Property

    Friend Property CSSIndentSize() As Integer

        Get

            If g_InstalledLanguages.HTML Then

                Return _CSSIndentSize

            Else

                Return 2

            End If

        End Get

        Set(ByVal value As Integer)

            g_objDTE.Properties("TextEditor", "CSS").Item("IndentSize").Value = value
            _CSSIndentSize = value

        End Set

    End Property

    Friend Property CSSIndentStyle() As vsIndentStyle

        Get

            If g_InstalledLanguages.HTML Then

                Return CType(_CSSIndentStyle, vsIndentStyle)

            Else

                Return vsIndentStyle.vsIndentStyleSmart

            End If

        End Get

        Set(ByVal value As vsIndentStyle)

            g_objDTE.Properties("TextEditor", "CSS").Item("IndentStyle").Value = value
            _CSSIndentStyle = value

        End Set

    End Property

    ''' <summary>
    ''' Unlike the cached settings, line-number visibility is read from the IDE on each call; it is
    ''' True when the language is not installed.
    ''' </summary>
    Friend ReadOnly Property ShowBasicLineNumbers() As Boolean

        Get

            If g_InstalledLanguages.Basic Then

                Return CBool(g_objDTE.Properties("TextEditor", "Basic").Item("ShowLineNumbers").Value)

            Else

                Return True

            End If

        End Get

    End Property

    Friend ReadOnly Property ShowCSharpLineNumbers() As Boolean

        Get

            If g_InstalledLanguages.CSharp Then

                Return CBool(g_objDTE.Properties("TextEditor", "CSharp").Item("ShowLineNumbers").Value)

            Else

                Return True

            End If

        End Get

    End Property

    Friend ReadOnly Property ShowJSharpLineNumbers() As Boolean

        Get

            If g_InstalledLanguages.JSharp Then

                Return CBool(g_objDTE.Properties("TextEditor", "Visual JSharp").Item("ShowLineNumbers").Value)

            Else

                Return True

            End If

        End Get

    End Property
#End Region

    ''' <summary>
    ''' Copies the IDE text editor's fonts and colors onto matching entries in Fonts. The font
    ''' family and size are editor-wide and go to every matched entry, while foreground and bold
    ''' come from each colorable item; italic and underline are always set off. IDE items with no
    ''' matching font key are skipped.
    ''' </summary>
    Friend Sub LoadEditorFontsAndColors()

        Dim ProcName As String = ""

        Dim FontsAndColorsItemsProperty As EnvDTE.Property
        Dim FontsAndColorsItems As EnvDTE.FontsAndColorsItems
        Dim FontsAndColorsItem As EnvDTE.ColorableItems

        Dim FontSizeProperty As EnvDTE.Property
        Dim FontFamilyProperty As EnvDTE.Property

        Dim FontName As String
        Dim VisualStudioFont As clsFont

        Dim Properties As EnvDTE.Properties

        ' With no IDE object there is nothing to read, so the fonts loaded from the file stay as
        ' they are.
        If g_objDTE Is Nothing Then Exit Sub

        Properties = g_objDTE.Properties("FontsAndColors", "TextEditor")

        If Properties Is Nothing Then

            MsgBox("Failure to determine Fonts and colors for the IDE Text Editor", MsgBoxStyle.Exclamation)
            Exit Sub

        End If

        FontFamilyProperty = Properties.Item("FontFamily")

        If FontFamilyProperty Is Nothing Then

            MsgBox("Failure to determine FontFamily for the IDE Text Editor", MsgBoxStyle.Exclamation)
            Exit Sub

        End If

        FontSizeProperty = Properties.Item("FontSize")

        If FontSizeProperty Is Nothing Then

            MsgBox("Failure to determine FontSize for the IDE Text Editor", MsgBoxStyle.Exclamation)
            Exit Sub

        End If

        Try

            g_objTrace.SetContext(COMPONENT_NAME, "LoadEditorFontsAndColors", "")

            '----------------- FontItem ----------------------

            g_objTrace.Context = "Get Property for item 'FontsAndColorsItems'"

            FontsAndColorsItemsProperty = Properties.Item("FontsAndColorsItems")
            If Properties Is Nothing Then

                MsgBox("Failure to determine Fonts and colors for the IDE Text Editor", MsgBoxStyle.Exclamation)
                Exit Sub

            End If

            g_objTrace.Context = "Get clrItems Object from the property"

            ' The property's Object holds the collection of colorable items that the loop walks.
            FontsAndColorsItems = CType(FontsAndColorsItemsProperty.Object, FontsAndColorsItems)
            If FontsAndColorsItems Is Nothing Then

                MsgBox("Failure to determine items of Fonts and colors for the IDE Text Editor", MsgBoxStyle.Exclamation)
                Exit Sub

            End If

            For Each FontsAndColorsItem In FontsAndColorsItems

                If FontsAndColorsItem IsNot Nothing Then

                    ' NEED to handle the 'Plain Text' Item specially.
                    ' For some reason the Interop layer can't enumerate if there
                    ' is this item in its editor
                    ' Luckily we know that the "Text" item is same (it is the same WPF object
                    ' behind the scenes - and we know when this issues (dealing with "Plain text"
                    ' we simply subsitute the "Text" name instead.
                    ' Do it here just once

                    FontName = FontsAndColorsItem.Name

                    ' Example: the IDE item "Plain Text" is looked up as "Text", and after the
                    ' space replacement below "XML Attribute" becomes "XML_Attribute".
                    If FontName = "Plain Text" Then

                        FontName = "Text"

                    End If

                    ' LoadFonts keys each font by its name with spaces as underscores.
                    FontName = FontName.Replace(" ", "_")

                    g_objTrace.Context = "Get the Font Object for font name '" & FontName & "'"
                    VisualStudioFont = g_objOptions.Fonts.Font(FontName)

                    If VisualStudioFont IsNot Nothing Then

                        ' String.Equals is an ordinal, case-sensitive comparison, unlike = under
                        ' Option Compare Text, so the entry is updated only when its FontFor
                        ' matches the mapped name exactly.
                        If FontName.Equals(VisualStudioFont.FontFor) Then  ' sanity check
                            g_objTrace.Context = "  >> Set Font object for font '" & FontName & "'"

                            With VisualStudioFont

                                'SF1510393 SF1546907
                                .Name = CStr(FontFamilyProperty.Value)
                                ' Every matched font gets the same editor-wide family and size.
                                .Size = CInt(FontSizeProperty.Value)
                                g_objTrace.Context = "  >> Set Font foreground color"
                                ' The IDE gives the foreground as a number, and CStr stores its
                                ' decimal text in Foreground, which LoadStyles later passes to
                                ' TranslateColor.
                                .Foreground = CStr(FontsAndColorsItem.Foreground)

                                .Bold = FontsAndColorsItem.Bold

                                ' BUG 5QZDHE visual basic not marked as italic or underline currently

                                .Italic = False
                                ' bug PRBAKTC-5RWDB postponed
                                .Underline = False

                            End With

                        End If

                    End If

                End If

            Next

        Catch ex As Exception

            ShowError(ex, ProcName)

        End Try

    End Sub

    ''' <summary>
    ''' Converts a Color to its OLE value as an unsigned integer. GetBytes and ToUInt32 use the same
    ''' byte order on the same machine, so the result keeps iColor's bits; for example Color.Red
    ''' gives 255.
    ''' </summary>
    Public Function ColorToUint32(ByVal C As System.Drawing.Color) As UInt32

        ' Need to represent the color in the little- or big-endianness of the current
        ' machine--whichever hardware the code happens to be running on.

        Dim iColor As Int32 = System.Drawing.ColorTranslator.ToOle(C)
        Dim bytes() As Byte = System.BitConverter.GetBytes(iColor) ' produces little-endian on Intel

        Return System.BitConverter.ToUInt32(bytes, 0) ' 0 is the byte address to start at, not an endianness indicator

    End Function

    ''' <summary>
    ''' Writes one debug line for each IDE colorable item, shaped like a Font node, using the
    ''' editor-wide font family, size and character set. Name, DisplayName and InternalName all show
    ''' the item's name, and Italic and Underline are always "0".
    ''' </summary>
    Sub DumpFontsAndColors()

        Dim _envProps As EnvDTE.Properties
        Dim prop As EnvDTE.Property

        Dim clrItems As EnvDTE.FontsAndColorsItems
        Dim clrItem As EnvDTE.ColorableItems

        Dim propFont As EnvDTE.Property
        Dim propSize As EnvDTE.Property
        Dim propCharSet As EnvDTE.Property

        Dim szHTML As String

        _envProps = g_objDTE.Properties("FontsAndColors", "TextEditor")
        prop = _envProps.Item("FontsAndColorsItems")

        propFont = _envProps.Item("FontFamily")
        propSize = _envProps.Item("FontSize")
        propCharSet = _envProps.Item("FontCharacterSet")

        clrItems = _
            CType(prop.Object, EnvDTE.FontsAndColorsItems)

        szHTML = ""

        Dim v As System.Drawing.Color
        Dim cc As System.Drawing.ColorConverter
        Dim ss As String

        For Each clrItem In clrItems

            cc = New System.Drawing.ColorConverter()

            ' The IDE foreground text is parsed by ColorConverter and then turned into a Win32
            ' color value with ToWin32 before it is printed.
            v = CType(cc.ConvertFromString(clrItem.Foreground.ToString()), System.Drawing.Color)

            ss = System.Drawing.ColorTranslator.ToWin32(v)

            Debug.WriteLine(" <font " & _
                 " Name = """ & clrItem.Name & """" & _
                 " DisplayName  = """ & clrItem.Name & """" & _
                 " InternalName = """ & clrItem.Name & """" & _
                 " FontName = """ & propFont.Value & """" & _
                 " FontSize = """ & propSize.Value & """" & _
                 " CharacterSet= """ & propCharSet.Value & """" & _
                 " Foreground   = """ & ss & """" & _
                 " Background   = """ & clrItem.Background.ToString() & """" & _
                 " Bold = """ & clrItem.Bold & """" & _
                 " Italic = """ & "0" & """" & _
                 " Underline =""" & "0" & """" & _
                 " />")

            szHTML &= System.Environment.NewLine

        Next
        System.Diagnostics.Debug.WriteLine(szHTML)

    End Sub

    ''' <summary>
    ''' Rebuilds Fonts from every Options/Fonts/Font node in g_xmlOptions, keying each entry by its
    ''' Name attribute with spaces replaced by underscores. The IDE calls come before RemoveAll, so
    ''' a failure there leaves the previous fonts in place.
    ''' </summary>
    Friend Sub LoadFonts()

        Dim ProcName As String = ""

        Dim FontNode As Xml.XmlNode
        Dim FontNodes As Xml.XmlNodeList ' The fonts and colors from options.xml
        Dim VSNETcodePrintFontCategory As String
        Dim ASPNETfont As Boolean

        Dim FontsAndColorsItemsProperty As EnvDTE.Property

        Dim Bold As String
        Dim Italic As String
        Dim FontId As Integer
        Dim DisplayName As String
        Dim FontName As String
        Dim FontSize As String
        Dim Foreground As String
        Dim Background As String
        Dim Underline As String
        Dim IndividuallySet As String

        Dim Properties As EnvDTE.Properties

        Try

            g_objTrace.SetContext(COMPONENT_NAME, "LoadFonts", "")

            Properties = g_objDTE.Properties("FontsAndColors", "TextEditor")

            FontsAndColorsItemsProperty = Properties.Item("FontsAndColorsItems")

            FontNodes = g_xmlOptions.SelectNodes("Options/Fonts/Font")

            ' Once cleared, an exception on any later node leaves Fonts holding only the nodes
            ' read before it.
            g_objOptions.Fonts.RemoveAll()

            For Each FontNode In FontNodes

                ' Each of these attributes must be present: GetNamedItem returns Nothing for a
                ' missing one, and reading .Value then raises into the catch below.
                VSNETcodePrintFontCategory = FontNode.Attributes.GetNamedItem("Name").Value
                FontId = CInt(FontNode.Attributes.GetNamedItem("Id").Value)
                DisplayName = FontNode.Attributes.GetNamedItem("DisplayName").Value
                FontName = FontNode.Attributes.GetNamedItem("FontName").Value
                FontSize = FontNode.Attributes.GetNamedItem("FontSize").Value
                Foreground = FontNode.Attributes.GetNamedItem("Foreground").Value
                Background = FontNode.Attributes.GetNamedItem("Background").Value
                Bold = FontNode.Attributes.GetNamedItem("Bold").Value
                Italic = FontNode.Attributes.GetNamedItem("Italic").Value
                Underline = FontNode.Attributes.GetNamedItem("Underline").Value
                IndividuallySet = FontNode.Attributes.GetNamedItem("IndividuallySet").Value
                ' The attribute text is converted to Boolean on assignment, so "True" or "1" read
                ' as True.
                ASPNETfont = FontNode.Attributes.GetNamedItem("ASPNETFont").Value

                ' Bold, Italic and Underline are on for any value except "0", while
                ' IndividuallySet is on only for "1". FontSize must be an integer, or
                ' Integer.Parse raises.
                g_objOptions.Fonts.Add(VSNETcodePrintFontCategory.Replace(" ", "_"), _
                 FontId, DisplayName, FontName, Integer.Parse(FontSize), Foreground, Background, _
                  Bold <> "0", Italic <> "0", Underline <> "0", IndividuallySet = "1", ASPNETfont)

            Next

        Catch ex As Exception

            ShowError(ex, ProcName)

        End Try

    End Sub

End Class
