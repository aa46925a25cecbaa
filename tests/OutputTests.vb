Imports System.Reflection
Imports System.Text.RegularExpressions
Imports C1.C1Preview

''' <summary>Reads back what reached the last output's document: lines, styles, pages, tables.</summary>
Public MustInherit Class OutputCheck

    ''' <summary>
    ''' Resolves a path under SampleFolder; the tests compare output against these files on disk.
    ''' </summary>
    Friend Shared Function Sample(ByVal Name As String) As String
        Return Path.Combine(SampleFolder, Name)
    End Function

    ''' <summary>
    ''' Turns off the table of contents and procedure index, so the body holds only what the helpers
    ''' read. More runs afterwards, so a test can still override these two.
    ''' </summary>
    Friend Shared Function StartPlain(Optional ByVal More As Action(Of XmlDocument) = Nothing) As devenv.IDE
        PreviewsShown() ' a failed test may leave its windows open
        Return StartIDE(Sub(xml)
                            SetOption(xml, "Options/General", "PrintTOC", "0")
                            SetOption(xml, "Options/General", "PrintProcedureIndex", "0")
                            If More IsNot Nothing Then More(xml)
                        End Sub)
    End Function

    ''' <summary>
    ''' Gives keyword, comment and string visibly different fonts, so a run's look shows which style
    ''' it got. Each entry is element|attribute|value: Comment|FontName|Times New Roman sets
    ''' FontName on the Font node named Comment.
    ''' </summary>
    Friend Shared Sub DistinctFonts(ByVal xml As XmlDocument)
        For Each s As String In {"Keyword|Bold|1", "Comment|Italic|1", "Comment|FontName|Times New Roman", "String|Underline|1", "String|FontSize|12"}
            Dim a() As String = s.Split("|"c)
            SetOption(xml, "Options/Fonts/Font[@Name='" & a(0) & "']", a(1), a(2))
        Next
    End Sub

    ''' <summary>Runs a command of the add-in (VSNETcodePrint2005_Command) through Connect.Exec.</summary>
    Friend Shared Sub Exec(ByVal ide As devenv.IDE, ByVal Command As String)
        ' Callers pass only the part after the add-in prefix; the test fails if the IDE reports
        ' the command did not run.
        Assert.True(ide.ExecuteCommand("VSNETcodePrint2005_" & Command))
    End Sub

    ''' <summary>
    ''' Walks the tree depth-first from ro, or from the current document body when ro is Nothing. It
    ''' returns matches in document order, a parent before its children, and also searches inside
    ''' matches, so nested objects of type T are included.
    ''' </summary>
    Friend Shared Function Found(Of T As RenderObject)(Optional ByVal ro As RenderObject = Nothing) As List(Of T)
        Dim list As New List(Of T)
        For Each child As RenderObject In If(ro, g_objCodeProcessor.Document.Body).Children
            If TypeOf child Is T Then list.Add(DirectCast(child, T))
            list.AddRange(Found(Of T)(child))
        Next
        Return list
    End Function

    ''' <summary>The styled runs of a paragraph (the print library keeps them to itself).</summary>
    Friend Shared Function Runs(ByVal p As RenderParagraph) As List(Of Tuple(Of String, Style))
        ' Reads the private Runs list of the paragraph content and each run's private Text and
        ' Style by reflection. If a field is missing, GetField returns Nothing and the call
        ' throws.
        Const ANY As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim list As New List(Of Tuple(Of String, Style))
        For Each r As Object In DirectCast(GetType(ParagraphContent).GetField("Runs", ANY).GetValue(p.Content), IEnumerable)
            list.Add(Tuple.Create(CStr(r.GetType.GetField("Text", ANY).GetValue(r)), DirectCast(r.GetType.GetField("Style", ANY).GetValue(r), Style)))
        Next
        Return list
    End Function

    Friend Shared Function Lines() As List(Of String)
        ' One string per paragraph: its run texts concatenated in order, with the styles dropped.
        Return Found(Of RenderParagraph)().Select(Function(p) String.Concat(Runs(p).Select(Function(r) r.Item1))).ToList
    End Function

    ''' <summary>Font, size, colour and style of the run Text of source line Line.</summary>
    Friend Shared Function LookOf(ByVal Line As Integer, ByVal Text As String) As String
        ' Line is 1-based and counts paragraphs, so it equals a source line only while each line
        ' is one paragraph. First throws unless some run's text equals Text exactly.
        Dim s As Style = Runs(Found(Of RenderParagraph)()(Line - 1)).First(Function(r) r.Item1 = Text).Item2
        ' And &HFFFFFF drops the alpha byte, leaving RGB in six hex digits, e.g. pure blue gives
        ' #0000FF. Flags follow in the order bold, italic, underline.
        Return s.FontName & " " & s.FontSize & " #" & (s.TextColor.ToArgb And &HFFFFFF).ToString("X6") & If(s.FontBold, " bold", "") & If(s.FontItalic, " italic", "") & If(s.FontUnderline, " underline", "")
    End Function

    ''' <summary>Lines From to To (0: the last) of a file, tabs expanded to 4 columns.</summary>
    Friend Shared Function SourceLines(ByVal File As String, Optional ByVal FromLine As Integer = 1, Optional ByVal ToLine As Integer = 0) As IEnumerable(Of String)
        Dim all() As String = IO.File.ReadAllLines(File)
        ' Takes FromLine through ToLine inclusive: 8 to 12 skips 7 lines and takes 5. ToLine 0
        ' becomes all.Length, which reaches the end. Each tab becomes four spaces, not the next
        ' tab stop.
        Return all.Skip(FromLine - 1).Take(If(ToLine = 0, all.Length, ToLine) - FromLine + 1).Select(Function(s) s.Replace(vbTab, "    "))
    End Function

    ''' <summary>Lines as laid out: the number in 5 columns, a space, the code.</summary>
    Friend Shared Function Numbered(ByVal Source As IEnumerable(Of String)) As List(Of String)
        Return Source.Select(Function(s, i) (i + 1).ToString.PadLeft(5) & " " & If(s = "", " ", s)).ToList
    End Function

    Friend Shared Function Headers() As List(Of String)
        Dim pages As PageCollection = g_objCodeProcessor.Document.Pages
        ' Joins the first three lines of each page's text with "|"; under these tests' options
        ' these are the header's parts, e.g. Sample|VbApp|Module1.vb.
        Return Enumerable.Range(0, pages.Count).Select(Function(i) String.Join("|", pages(i).Text.Split(ControlChars.Lf).Take(3))).ToList
    End Function

    Friend Shared Function Items() As List(Of String)
        ' The last header part, which here is the item's file name; there is one entry per page.
        Return Headers().Select(Function(h) h.Split("|"c).Last).ToList
    End Function

    ''' <summary>The documents of the open preview windows, closed.</summary>
    Friend Shared Function PreviewsShown() As List(Of C1PrintDocument)
        ' ToList copies the forms before any is closed, so closing does not change the collection
        ' while it is being enumerated.
        Dim forms As List(Of frmPreview) = Application.OpenForms.OfType(Of frmPreview).ToList
        forms.ForEach(Sub(f) f.Close())
        ' The documents are still returned after the close, so callers can count previews or
        ' compare them.
        Return forms.Select(Function(f) CType(f.Document, C1PrintDocument)).ToList
    End Function

End Class

''' <summary>The menu's commands through Connect.Exec (the selection scope: OutputRuleTests).</summary>
Public Class OutputTests
    Inherits OutputCheck

    <Fact>
    Public Sub PreviewOfSolutionShowsEachCodeFileOnItsOwnPages()
        Using boxes As New ModalCloser
            Dim ide As devenv.IDE = StartPlain()
            Exec(ide, "Preview_CurrentSolution")
            ' Exactly one preview opened, and it shows the code processor's current document.
            Assert.Equal({g_objCodeProcessor.Document}, PreviewsShown())
            ' The expected files in page order: Site.css shows that non-code items print too, and
            ' Form1.Designer.vb is not among them.
            Dim files() As String = {"VbApp/Module1.vb", "VbApp/Form1.vb", "VbApp/Helpers/Util.vb", "VbApp/My Project/AssemblyInfo.vb", "CsLib/Class1.cs", "CsLib/Site.css"}
            Assert.Equal(Numbered(files.SelectMany(Function(f) SourceLines(Sample(f)))), Lines())
            ' Each header is solution|project|file, e.g. Sample|CsLib|Class1.cs.
            Assert.Equal(files.Select(Function(f) "Sample|" & f.Split("/"c)(0) & "|" & Path.GetFileName(f)), Headers())
            Assert.Empty(boxes.Shown)
            ide.DisconnectAddIn()
        End Using
    End Sub

    <Fact>
    Public Sub PreviewOfProjectItemShowsItsLinesNumberedInTheirFonts()
        Using boxes As New ModalCloser
            Dim ide As devenv.IDE = StartPlain(AddressOf DistinctFonts)
            ide.OpenDocument(Sample("VbApp/Module1.vb"), 6)
            Exec(ide, "Preview_CurrentProjectItem")
            Assert.Single(PreviewsShown())
            Assert.Equal(Numbered(SourceLines(Sample("VbApp/Module1.vb"))), Lines())
            ' The line-number run has its own colour, separate from the code text.
            Assert.Equal("Courier New 10 #2B91AF", LookOf(5, "    5 "))
            Assert.Equal("Courier New 10 #0000FF bold", LookOf(5, "Dim"))
            ' Plain text keeps the default font and size, in black.
            Assert.Equal("Courier New 10 #000000", LookOf(5, " s "))
            Assert.Equal("Courier New 12 #A31515 underline", LookOf(5, """Hello"""))
            Assert.Equal("Times New Roman 10 #008000 italic", LookOf(2, "' Entry point of the sample."))
            Dim page() As String = g_objCodeProcessor.Document.Pages(0).Text.Split(ControlChars.Lf)
            ' The first three page lines are the header; the last is the page number.
            Assert.Equal({"Sample", "VbApp", "Module1.vb", "1"}, page.Take(3).Concat(page.Skip(page.Length - 1)))
            Assert.Empty(boxes.Shown)
            ide.DisconnectAddIn()
        End Using
    End Sub

    <Fact>
    Public Sub PreviewOfElementAtCaretShowsItsLinesOrSaysThereIsNone()
        Dim cs As String = Sample("CsLib/Class1.cs"), shown As New List(Of String)
        ' A 50 ms timer polls for modal forms because a message box blocks the command until it
        ' closes. The ?. yields Nothing for a modal form that has no msgbox_text field.
        Using closer As New Timer With {.Interval = 50, .Enabled = True}
            ' Closes the message box, keeping its text (Mono draws the text; the form keeps it in msgbox_text).
            AddHandler closer.Tick, Sub()
                                        For Each frm As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList
                                            shown.Add(CStr(frm.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(frm)))
                                            frm.Close()
                                        Next
                                    End Sub
            Dim ide As devenv.IDE = StartPlain()
            ide.OpenDocument(cs, 11)
            Exec(ide, "Preview_CurrentProcedure")
            Assert.Equal(Numbered(SourceLines(cs, 8, 12)), Lines())
            ide.OpenDocument(cs, 6)
            Exec(ide, "Preview_CurrentProcedure")
            Assert.Equal(Numbered(SourceLines(cs, 6, 6)), Lines())
            Assert.Equal(2, PreviewsShown().Count)

            ide.OpenDocument(cs, 1)
            Exec(ide, "Preview_CurrentProcedure")
            Assert.Empty(PreviewsShown())
            Assert.Equal({"There is no procedure at the caret."}, shown)
            ide.DisconnectAddIn()
        End Using
    End Sub

    <Fact>
    Public Sub PreviewOfSelectedItemsAndProjectsShowsTheirFiles()
        Dim class1 As IEnumerable(Of String) = SourceLines(Sample("CsLib/Class1.cs"))
        Using boxes As New ModalCloser
            Dim ide As devenv.IDE = StartPlain()
            ' Selecting the Helpers folder prints the files inside it. Items from two projects
            ' print in this order, each with its own project in its header.
            ide.SelectItems("Helpers", "Class1.cs")
            Exec(ide, "Preview_SelectedProjectItems")
            Assert.Equal(Numbered(SourceLines(Sample("VbApp/Helpers/Util.vb")).Concat(class1)), Lines())
            Assert.Equal({"Sample|VbApp|Util.vb", "Sample|CsLib|Class1.cs"}, Headers())

            ide.SelectItems("CsLib")
            Exec(ide, "Preview_SelectedProjects")
            ' A selected project prints all its items, the css file included.
            Assert.Equal(Numbered(class1.Concat(SourceLines(Sample("CsLib/Site.css")))), Lines())
            Assert.Equal(2, PreviewsShown().Count)
            Assert.Empty(boxes.Shown)
            ide.DisconnectAddIn()
        End Using
    End Sub

    <Fact>
    Public Sub ExportToHtmlAndRtfKeepsCodeAndFontsAfterTheNotice()
        ' A fresh GUID name in the temp folder keeps runs apart; both exports share this base and
        ' differ only by extension.
        Dim sBase As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N"))
        Dim module1 As String = Sample("VbApp/Module1.vb")
        Using boxes As New ModalCloser
            Dim ide As devenv.IDE = StartPlain(AddressOf DistinctFonts)
            ide.OpenDocument(module1)
            Try
                For Each sExt As String In {".html", ".rtf"}
                    g_objCodeProcessor.ExportFileName = sBase & sExt
                    Exec(ide, "Export_CurrentProjectItem")
                Next
            Finally
                ' Cleared in Finally, so a later test never inherits this export target.
                g_objCodeProcessor.ExportFileName = ""
            End Try
            ' One notice per export, each recorded as "frmNag: " followed by its text.
            Assert.Equal(2, boxes.Shown.Count)
            Assert.All(boxes.Shown, Sub(s) Assert.Matches("^frmNag: .*This is an evaluation copy\.", s))
            ide.DisconnectAddIn()
        End Using
        Dim html As String = File.ReadAllText(sBase & ".html"), rtf As String = File.ReadAllText(sBase & ".rtf")
        File.Delete(sBase & ".html")
        File.Delete(sBase & ".rtf")

        ' Tags are stripped and entities decoded, so the HTML compares as plain numbered lines.
        Dim htmlText As String = Net.WebUtility.HtmlDecode(Regex.Replace(html, "<[^>]*>", ""))
        Dim rtfText As String = Regex.Replace(rtf, "\{\\f\d+\\fs\d+\\cf\d+(\\b)?(\\i)?(\\ul)? |\}", "")
        For Each sLine As String In Numbered(SourceLines(module1))
            Assert.Contains(sLine, htmlText)
            Assert.Contains(sLine.TrimEnd, rtfText)
        Next
        ' These match the inline CSS of DistinctFonts' bold keyword, italic Times comment and 12
        ' pt underlined string; colours are lowercase hex.
        Assert.Matches("'Courier New';font-size:10pt;color:#0000ff;font-weight:bold;[^>]*>Dim<", html)
        Assert.Matches("'Times New Roman';font-size:10pt;color:#008000;[^>]*italic;[^>]*>' Entry", html)
        Assert.Matches("'Courier New';font-size:12pt;color:#a31515;[^>]*underline;"">&quot;Hello", html)
        ' RTF sizes are half-points, so \fs20 is 10 pt and \fs24 is 12 pt. The colour index is
        ' captured with (\d+) because it is not fixed.
        For Each sRun As String In {"\\fs20\\cf(\d+)\\b Dim\}", "\\fs20\\cf(\d+)\\i ' Entry point of the sample\.\}", "\\fs24\\cf(\d+)\\ul ""Hello""\}"}
            Assert.Matches(sRun, rtf)
        Next
        ' The colour table must list blue, green and dark red in that order; 163,21,21 is the
        ' A31515 seen in the preview test.
        Assert.Matches("\\colortbl;.*\\red0\\green0\\blue255;.*\\red0\\green128\\blue0;.*\\red163\\green21\\blue21;", rtf)
        Assert.Contains("\fnil Times New Roman;", rtf)
    End Sub

    <Fact>
    Public Sub EachPrintAndExportOfAnEvaluationCopyComesAfterTheNotice()
        Dim sFile As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N") & ".html")
        Using boxes As New ModalCloser
            Dim ide As devenv.IDE = StartPlain()
            ide.OpenDocument(Sample("VbApp/Module1.vb"))
            Exec(ide, "Preview_CurrentProjectItem")
            Dim preview As frmPreview = Application.OpenForms.OfType(Of frmPreview).Single
            ' Clicks the preview's own Print toolbar button, found by its text.
            preview.ppcPreview.Controls.OfType(Of ToolStrip).Single.Items.Cast(Of ToolStripItem).Single(Function(i) i.Text = "Print").PerformClick()
            PreviewsShown()
            ' The notice comes first, before the print dialog.
            Assert.StartsWith("frmNag", boxes.Shown(0))
            Assert.Equal(2, boxes.Shown.Count) ' then the print dialog
            Try
                For Each sCommand As String In {"Export_CurrentSolutionDetails", "Export_CurrentProjectDetails", "Export_SelectedProjectItems"}
                    ' notes.txt is selected before each command, so Export_SelectedProjectItems
                    ' has an item to export.
                    ide.SelectItems("notes.txt")
                    g_objCodeProcessor.ExportFileName = sFile
                    Exec(ide, sCommand)
                    ' The command name is the failure message, naming which export wrote no file.
                    Assert.True(File.Exists(sFile), sCommand)
                    File.Delete(sFile)
                Next
            Finally
                g_objCodeProcessor.ExportFileName = ""
            End Try
            ' Two boxes came from printing and one notice from each of the three exports: 2 + 3 =
            ' 5.
            Assert.Equal(5, boxes.Shown.Count)
            Assert.All(boxes.Shown.Skip(2), Sub(s) Assert.StartsWith("frmNag", s))
            ide.DisconnectAddIn()
        End Using
    End Sub

    ''' <summary>The PDFs in PDF under HOME or under the account's home (where the PDF printer writes).</summary>
    Private Shared Function PdfFiles() As IEnumerable(Of String)
        ' Takes the home directory from the sixth colon-separated field of the user's /etc/passwd
        ' entry, since HOME may point elsewhere. First throws if the user has no entry.
        Dim account As String = File.ReadAllLines("/etc/passwd").First(Function(l) l.StartsWith(Environment.UserName & ":")).Split(":"c)(5)
        ' Only PDF folders that exist are searched.
        Return {Environment.GetEnvironmentVariable("HOME"), account}.Select(Function(d) Path.Combine(d, "PDF")).Where(AddressOf Directory.Exists).SelectMany(Function(d) Directory.GetFiles(d, "*.pdf"))
    End Function

    <Fact>
    Public Sub PrintWritesTheNumberedCodeToThePdfPrinterAfterTheNotice()
        Dim sMark As String = "Run" & Now.Ticks ' digits: letters may print as ligatures (ff)
        Dim module1 As String = Sample("VbApp/Module1.vb")
        ' PDFs present before printing are ignored later, so only files created by this print are
        ' read.
        Dim before As New HashSet(Of String)(PdfFiles)
        Using boxes As New ModalCloser
            Dim ide As devenv.IDE = StartPlain(Sub(xml) SetOption(xml, "Options/PageLayout/HeaderCodes", "Left", sMark))
            ide.OpenDocument(module1)
            Exec(ide, "Print_CurrentProjectItem")
            Assert.Single(boxes.Shown)
            Assert.StartsWith("frmNag", boxes.Shown(0))
            ide.DisconnectAddIn()
        End Using

        ' Others may print too: this run's PDF is the new one with its mark in the header.
        Dim printed As List(Of String) = Nothing
        Dim watch As Stopwatch = Stopwatch.StartNew
        ' Polls every half second for up to 60 s, since the PDF may appear after the command
        ' returns.
        While printed Is Nothing AndAlso watch.Elapsed.TotalSeconds < 60
            Threading.Thread.Sleep(500)
            For Each sPdf As String In PdfFiles.Where(Function(f) Not before.Contains(f))
                ' -layout keeps columns, and the final "-" sends the text to standard output; the
                ' path is quoted in case it has spaces.
                Using p As Process = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & sPdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                    Dim sText As String = p.StandardOutput.ReadToEnd
                    ' Runs of whitespace collapse to one space on both sides of the comparison, so
                    ' column widths from -layout do not matter.
                    If sText.Contains(sMark) Then printed = sText.Split(ControlChars.Lf).Select(Function(l) Regex.Replace(l, "\s+", " ").Trim).ToList
                End Using
            Next
        End While
        Assert.NotNull(printed)
        For Each sLine As String In Numbered(SourceLines(module1))
            Assert.Contains(Regex.Replace(sLine, "\s+", " ").Trim, printed)
        Next
    End Sub

    ''' <summary>The texts above the details table, then its rows.</summary>
    Private Shared Function Details() As List(Of String)
        ' Single fails unless the document has exactly one table.
        Dim table As RenderTable = Found(Of RenderTable)().Single
        ' RenderTexts holding a single space are dropped. Table rows follow the texts, with the
        ' cells of each row joined by "|".
        Return Found(Of RenderText)().Select(Function(t) t.Text).Where(Function(s) s <> " ").Concat(
            Enumerable.Range(0, table.Rows.Count).Select(Function(r) String.Join("|", Enumerable.Range(0, table.Cols.Count).Select(Function(c) table.Cells(r, c).Text)))).ToList
    End Function

    <Fact>
    Public Sub SolutionDetailsListEachProjectWithItsFileAndDate()
        Using boxes As New ModalCloser
            Dim ide As devenv.IDE = StartPlain()
            Exec(ide, "Preview_CurrentSolutionDetails")
            Assert.Single(PreviewsShown())
            ' The expected rows are the solution name and file, the column headings, then per
            ' project its name, path and last write time.
            Dim expected As New List(Of String) From {"Solution: Sample", "File: " & Sample("Sample.sln"), "Project|File|Last Modified"}
            For Each sProject As String In {Sample("VbApp/VbApp.vbproj"), Sample("CsLib/CsLib.csproj")}
                expected.Add(Path.GetFileNameWithoutExtension(sProject) & "|" & sProject & "|" & File.GetLastWriteTime(sProject).ToString)
            Next
            Assert.Equal(expected, Details())
            Assert.Empty(boxes.Shown)
            ide.DisconnectAddIn()
        End Using
    End Sub

    <Fact>
    Public Sub ProjectDetailsListEachItemWithKindFileSizeAndDate()
        Dim module1 As String = Sample("VbApp/Module1.vb"), project As String = Sample("VbApp/VbApp.vbproj")
        ' Kept so Finally can restore the sample file's real date even if an assertion fails.
        Dim original As Date = File.GetLastWriteTime(module1)
        Using boxes As New ModalCloser
            Dim ide As devenv.IDE = StartPlain()
            ide.OpenDocument(module1)
            Try
                ' The date changes just before the command, so the row must show the date read at
                ' preview time.
                File.SetLastWriteTime(module1, New Date(2001, 2, 3, 4, 5, 6))
                Exec(ide, "Preview_CurrentProjectDetails")
                Assert.Single(PreviewsShown())
                Dim expected As New List(Of String) From {"Project: VbApp", "File: " & project, "Last Modified: " & File.GetLastWriteTime(project).ToString,
                                                          "Root Namespace: VbApp", "Name|Kind|File|Size|Last Modified"}
                ' Entries ending in "/" are folders: kind Folder with empty size and date, e.g.
                ' "Helpers|Folder|<path>||". Files show their size with group separators, e.g.
                ' 1234 as 1,234. Form1.Designer.vb appears here although prints leave it out.
                For Each sItem As String In {"Module1.vb", "Form1.vb", "Form1.Designer.vb", "Helpers/", "Helpers/Util.vb", "My Project/", "My Project/AssemblyInfo.vb"}
                    Dim sFile As String = Sample("VbApp/" & sItem)
                    expected.Add(If(sItem.EndsWith("/"), sItem.TrimEnd("/"c) & "|Folder|" & sFile & "||",
                                    Path.GetFileName(sFile) & "|File|" & sFile & "|" & New FileInfo(sFile).Length.ToString("#,##0") & "|" & File.GetLastWriteTime(sFile).ToString))
                Next
                Assert.Equal(expected, Details())
            Finally
                File.SetLastWriteTime(module1, original)
            End Try
            Assert.Empty(boxes.Shown)
            ide.DisconnectAddIn()
        End Using
    End Sub

End Class
