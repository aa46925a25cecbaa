Imports System.Reflection

Friend Module DialogDriver

    ''' <summary>Runs Open, a command that shows a T with ShowDialog, and Act on the T once it is up
    ''' (Act closes it). Other modal boxes get the next of Answers (the last repeats); their texts are returned.</summary>
    Friend Function RunDialog(Of T As Form)(Open As Action, Act As Action(Of T), ParamArray Answers() As String) As List(Of String)
        ' Open blocks inside ShowDialog, so all the work happens in the timers' Ticks, which still
        ' run in the dialog's modal message loop; the Using disposes both timers only after
        ' ShowDialog has returned.
        Dim boxes As New List(Of String)
        Dim failure As Exception = Nothing
        Dim acted As Boolean
        ' Two timers: a Tick does not run again while it runs, and Act's boxes open within it.
        Using actTimer As New Timer With {.Interval = 50}, boxTimer As New Timer With {.Interval = 50}
            AddHandler actTimer.Tick,
                Sub()
                    ' Waits for a visible T; the timer is stopped before Act, so Act runs only
                    ' once even while the form stays up.
                    Dim frm As T = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(f) f.Visible)
                    If frm Is Nothing Then Return
                    actTimer.Stop()
                    acted = True
                    Try
                        Act(frm)
                    Catch ex As Exception
                        ' A failure in Act is kept and the dialog closed, so that Open can return
                        ' and the exception is rethrown after the timers are gone instead of
                        ' leaving ShowDialog waiting.
                        failure = ex
                        frm.Close()
                    End Try
                End Sub
            AddHandler boxTimer.Tick,
                Sub()
                    ' Each visible modal form other than T counts as a box; ToList takes a copy
                    ' because clicking a button closes the box and changes OpenForms during the
                    ' loop.
                    For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal AndAlso f.Visible AndAlso Not TypeOf f Is T).ToList
                        ' The recorded text is the values of all private instance String fields of
                        ' the box's class, joined with spaces.
                        boxes.Add(String.Join(" ", box.GetType.GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(fi) fi.FieldType Is GetType(String)).Select(Function(fi) fi.GetValue(box))))
                        ' boxes.Count is already 1 for the first box, so that box gets Answers(0);
                        ' Math.Min holds the index at the last answer, e.g. with No, Yes the boxes
                        ' get No, Yes, Yes, and so on; with no Answers each box gets OK.
                        Dim sAnswer As String = If(Answers.Length = 0, "OK", Answers(Math.Min(boxes.Count, Answers.Length) - 1))
                        ' Buttons are matched by text with the mnemonic ampersand removed, so &Yes
                        ' matches Yes; when no button matches, the box is closed directly.
                        Dim btn As Button = box.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text.Replace("&", "") = sAnswer)
                        If btn Is Nothing Then box.Close() Else btn.PerformClick()
                    Next
                End Sub
            actTimer.Start()
            boxTimer.Start()
            Open()
        End Using
        ' ExceptionDispatchInfo rethrows Act's exception with its original stack trace.
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
        ' acted stays False when no visible T appeared before Open returned; the message then
        ' lists the boxes that were answered instead.
        Assert.True(acted, GetType(T).Name & " did not open; boxes: " & String.Join(" | ", boxes))
        Return boxes
    End Function

End Module

Public Class OptionsDialogTests

    Private Shared Function Options(ide As devenv.IDE, Act As Action(Of frmOptions), ParamArray Answers() As String) As List(Of String)
        ' The dialog is opened as a user would open it, through the add-in's menu item.
        Return RunDialog(Of frmOptions)(Sub() ide.Click(ide.MenuItem("VS.NETcodePrint", "Customize Options")), Act, Answers)
    End Function

    ''' <summary>Selects a node of the tree and checks it shows its page.</summary>
    Private Shared Sub ShowPage(frm As frmOptions, Node As String, Page As TabPage)
        ' Only the root nodes and their direct children are searched, so a page deeper in the tree
        ' can't be selected here; First throws if no node has the text.
        Dim nodes As New List(Of TreeNode)(frm.trwOptions.Nodes.Cast(Of TreeNode))
        For Each n As TreeNode In frm.trwOptions.Nodes
            nodes.AddRange(n.Nodes.Cast(Of TreeNode))
        Next
        frm.trwOptions.SelectedNode = nodes.First(Function(n) n.Text = Node)
        ' Selecting the node must switch tbMain to the given page by itself.
        Assert.Same(Page, frm.tbMain.SelectedTab)
    End Sub

    Private Shared Sub SelectFont(frm As frmOptions, DisplayName As String)
        ' Clearing first leaves only DisplayName selected even where the list allows several
        ' selections; FindStringExact gives -1 for an unknown name, which selects nothing.
        frm.lstFontFor.ClearSelected()
        frm.lstFontFor.SelectedIndex = frm.lstFontFor.FindStringExact(DisplayName)
    End Sub

    ''' <summary>A value typed into a margin or step box, taken up when the user leaves the box.</summary>
    Private Shared Sub Enter(box As ctrlDecimal.ctrlDecimal, Value As Decimal)
        box.Value = Value
        ' OnLeave is protected, so it is invoked by reflection on the inner NumericUpDown; this
        ' raises its Leave event as if focus had moved away, without any real focus change.
        GetType(Control).GetMethod("OnLeave", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box.NumericUpDown, {EventArgs.Empty})
    End Sub

    Private Shared Function Redraws(frm As frmOptions, Change As Action) As Boolean
        Dim before As Object = frm.S1PrintPreviewControl.Document
        Change()
        ' True only when a different Document object was put into the preview control; a change
        ' that leaves the same document object in place counts as no redraw.
        Return frm.S1PrintPreviewControl.Document IsNot before
    End Function

    Private Shared Function Sample(frm As frmOptions) As String
        ' The text of the sample's first page.
        Return frm.S1PrintPreviewControl.Document.Pages(0).Text
    End Function

    <Fact>
    Public Sub ChangesOnEachKindOfPageAreKeptShownInTheSampleAndSavedByOK()
        Dim ide = StartIDE()
        Dim basic As EnvDTE.Properties = ide.DTE.Properties("TextEditor", "Basic")
        ' A visible form standing in for the IDE; after the dialog closes it must be enabled
        ' again, since ShowDialog disables the thread's other windows while it is up.
        Dim owner As New Form With {.Text = "IDE"}
        owner.Show()
        Try
            Dim boxes = Options(ide, Sub(frm)
                ShowPage(frm, "Fonts", frm.tbMain_Fonts)
                SelectFont(frm, "Keyword")
                ' Setting the size for the selected Keyword entry must update the options at once
                ' and also rebuild the sample document.
                Assert.True(Redraws(frm, Sub() frm.cboFontSize.SelectedItem = "12"))
                Assert.Equal(12, g_objOptions.Fonts.Font("Keyword").Size)
                ShowPage(frm, "Page Layout", frm.tbMain_PageMargins)
                frm.optLandscapeOrientation.Checked = True
                Assert.Equal(PageOrientationSettings.orLandscape, g_objOptions.PageLayout.Orientation)
                Assert.True(frm.S1PrintPreviewControl.Document.PageLayout.PageSettings.Landscape)
                ' The left margin goes through Enter, so the value reaches the options only when
                ' the box is left.
                Enter(frm.txtLeftMargin, 1.5D)
                Assert.Equal(1.5D, g_objOptions.PageLayout.Margins.Left)
                ShowPage(frm, "Header and Footer", frm.tbMain_HeaderFooter)
                frm.cmbHeaderLeft.Text = "{Date}"
                Assert.Equal("{Date}", g_objOptions.PageLayout.HeaderCodes.Left)
                ' {Date} in the left header must be expanded in the sample, so the sample's first
                ' line carries the current year rather than the code itself.
                Assert.Contains(CStr(Today.Year), Sample(frm).Split(CChar(vbLf))(0))
                ' Indenting: the Basic page writes the editor's settings; HTML's box is an option.
                ShowPage(frm, "Basic", frm.tbMain_Basic_Indenting)
                ' The Basic page is filled from the editor's IndentSize, not from the add-in's
                ' options.
                Assert.Equal(CDec(basic.Item("IndentSize").Value), frm.txtBasicIndentSize.Value)
                frm.txtBasicIndentSize.Value = 8
                frm.optBasicIndentStyleBlock.Checked = True
                ShowPage(frm, "HTML", frm.tbMain_HTML_Indenting)
                Assert.True(frm.chkHTMLFormatSourceCode.Checked)
                frm.chkHTMLFormatSourceCode.Checked = False
                Assert.False(g_objOptions.Indenting.HTML.FormatSourceCode)
                ShowPage(frm, "Line Numbers", frm.tbMain_Line_Numbers)
                Enter(frm.txtLineNumberStep, 5D)
                Assert.Equal(5, g_objOptions.LineNumbers.LineStep)
                Assert.DoesNotContain("1 Namespace Sample", Sample(frm))
                Assert.Contains("   10 ", Sample(frm))
                ShowPage(frm, "Dividers", frm.tbMain_Dividers)
                ' Index 1 of the divider list is the class modules entry, as the next assertions
                ' show: only that kind becomes DIVIDER_NONE, while namespaces keep DIVIDER_LINE.
                frm.lstDividerFor.SelectedIndex = 1
                Assert.True(Redraws(frm, Sub() frm.rbtnDividerNone.Checked = True))
                Assert.Equal(enDividerKind.DIVIDER_NONE, g_objOptions.Dividers(enDividers.CLASS_MODULES).Kind)
                Assert.Equal(enDividerKind.DIVIDER_LINE, g_objOptions.Dividers(enDividers.NAMESPACES).Kind)
                ShowPage(frm, "Misc", frm.tbMain_Misc)
                frm.chkPrintTOC.Checked = False
                Assert.False(g_objOptions.General.PrintTOC)
                ' The Basic page shown again shows what was set and leaves it in the editor.
                ShowPage(frm, "Basic", frm.tbMain_Basic_Indenting)
                frm.txtBasicIndentSize.Focus()
                frm.trwOptions.Focus()
                Assert.Equal(8D, frm.txtBasicIndentSize.Value)
                Assert.True(frm.optBasicIndentStyleBlock.Checked)
                Assert.Equal(8, CInt(basic.Item("IndentSize").Value))
                Assert.Equal(EnvDTE.vsIndentStyle.vsIndentStyleDefault, CType(basic.Item("IndentStyle").Value, EnvDTE.vsIndentStyle))
                ' OK closes the dialog, and the saved options are checked once RunDialog has
                ' returned.
                frm.cmdOK.PerformClick()
            End Sub)

            ' No box may appear during all these changes; the reads that follow check the saved
            ' options, with booleans stored as 0 or 1, landscape as 1 and the line step under the
            ' attribute Step.
            Assert.Empty(boxes)
            Assert.True(owner.Enabled)
            Assert.Equal("12", ReadOption("Options/Fonts/Font[@Name='Keyword']", "FontSize"))
            Assert.Equal("1", ReadOption("Options/PageLayout", "Orientation"))
            Assert.Equal("1.5", ReadOption("Options/PageLayout/Margins", "Left"))
            Assert.Equal("{Date}", ReadOption("Options/PageLayout/HeaderCodes", "Left"))
            Assert.Equal("0", ReadOption("Options/Indenting/HTML", "FormatSourceCode"))
            Assert.Equal("5", ReadOption("Options/LineNumbers", "Step"))
            Assert.Equal("0", ReadOption("Options/Dividers/ClassModules", "Kind"))
            Assert.Equal("0", ReadOption("Options/General", "PrintTOC"))
        Finally
            owner.Dispose()
            ide.DisconnectAddIn()
        End Try
    End Sub

    <Fact>
    Public Sub ResetDefaultSettingsAsksThenLoadsTheDefaultsKeepsTheRegistrationAndShowsThem()
        ' The options are preset before the add-in starts: a bold Keyword, landscape orientation
        ' and a registered user name, so the reset has values to undo and one to keep.
        Dim ide = StartIDE(Sub(xml)
            SetOption(xml, "Options/Fonts/Font[@Name='Keyword']", "Bold", "1")
            SetOption(xml, "Options/PageLayout", "Orientation", "1")
            SetOption(xml, "Options/Registration", "UserName", "Jane Tester")
        End Sub)
        Try
            Dim boxes = Options(ide, Sub(frm)
                SelectFont(frm, "Keyword")
                ' The answers are No then Yes: this first click's confirmation gets No, so nothing
                ' is reset and Keyword is still bold.
                frm.cmdResetDefaults.PerformClick()
                Assert.True(g_objOptions.Fonts.Font("Keyword").Bold)
                ' The second click's confirmation gets Yes, so the defaults are loaded, the sample
                ' is redrawn and the controls are refreshed, while the registration user name is
                ' kept.
                Assert.True(Redraws(frm, Sub() frm.cmdResetDefaults.PerformClick()))
                Assert.False(g_objOptions.Fonts.Font("Keyword").Bold)
                Assert.False(frm.chkFontBold.Checked)
                Assert.Equal(PageOrientationSettings.orPortrait, g_objOptions.PageLayout.Orientation)
                Assert.True(frm.optPortraitOrientation.Checked)
                Assert.Equal("Jane Tester", g_objOptions.Registeration.UserName)
                frm.cmdOK.PerformClick()
            End Sub, "No", "Yes")

            ' Exactly the two confirmations appeared, and the second one's recorded text holds the
            ' reset warning.
            Assert.Equal(2, boxes.Count)
            Assert.Contains("reset ALL the options", boxes(1))
            Assert.Equal("0", ReadOption("Options/Fonts/Font[@Name='Keyword']", "Bold"))
            Assert.Equal("Jane Tester", ReadOption("Options/Registration", "UserName"))
        Finally
            ide.DisconnectAddIn()
        End Try
    End Sub

    <Fact>
    Public Sub MarginsConvertBetweenInchesAndCentimetresWithinEachUnitsLimit()
        Dim ide = StartIDE(Sub(xml)
            SetOption(xml, "Options/PageLayout/Margins", "MeasuringSystem", "cm")
            ' The top margin starts at 10 in centimetres.
            SetOption(xml, "Options/PageLayout/Margins", "Top", "10")
        End Sub)
        Try
            Options(ide, Sub(frm)
                ShowPage(frm, "Page Layout", frm.tbMain_PageMargins)
                ' In centimetres the margin limit is 12.7, which is 5 inches times 2.54.
                Assert.Equal(12.7D, frm.txtTopMargin.Maximum)
                Assert.Equal(10D, frm.txtTopMargin.Value)
                frm.cboMeasuringSystem.SelectedIndex = frm.cboMeasuringSystem.FindStringExact("Inches")
                Assert.Equal("in", g_objOptions.PageLayout.Margins.MeasuringSystem)
                ' The stored margin is converted with the unit: 10 cm / 2.54 = 3.937 in, compared
                ' as 3.94 after rounding, and the limit becomes 5.
                Assert.Equal(5D, frm.txtTopMargin.Maximum)
                Assert.Equal(3.94D, Math.Round(g_objOptions.PageLayout.Margins.Top, 2))
                frm.cboMeasuringSystem.SelectedIndex = frm.cboMeasuringSystem.FindStringExact("Centimeters")
                Assert.Equal(12.7D, frm.txtTopMargin.Maximum)
                ' Converting back gives 3.937 × 2.54 ≈ 10.0 cm; it is compared after rounding to
                ' one decimal because the round trip need not be exact.
                Assert.Equal(10D, Math.Round(g_objOptions.PageLayout.Margins.Top, 1))
                frm.cmdOK.PerformClick()
            End Sub)
        Finally
            ide.DisconnectAddIn()
        End Try
    End Sub

    <Fact>
    Public Sub PreviewLanguageBoldAndCopyIdeEditorFontsChangeTheOptionsAndRedrawTheSample()
        ' Keyword's foreground is preset to red, so copying the IDE editor fonts visibly replaces
        ' it with the editor's blue.
        Dim ide = StartIDE(Sub(xml) SetOption(xml, "Options/Fonts/Font[@Name='Keyword']", "Foreground", "#FF0000"))
        Try
            Options(ide, Sub(frm)
                ' Index 1 of the preview languages is C#, and the sample switches to C# code.
                frm.cboPreviewLanguage.SelectedIndex = 1
                Assert.Equal(enSupportedLanguages.CSHARP, g_objOptions.General.PreviewLanguage)
                Assert.Contains("public class Greeter", Sample(frm))
                SelectFont(frm, "Keyword")
                ' Bold is set for the selected Keyword entry only; Text stays unbold and the
                ' sample stays in C#.
                Assert.True(Redraws(frm, Sub() frm.chkFontBold.Checked = True))
                Assert.True(g_objOptions.Fonts.Font("Keyword").Bold)
                Assert.False(g_objOptions.Fonts.Font("Text").Bold)
                Assert.Contains("public class Greeter", Sample(frm))
                ' Copying the IDE editor fonts overwrites the Keyword settings (bold off, blue
                ' foreground) and refreshes both the sample and the font controls.
                Assert.True(Redraws(frm, Sub() frm.cmdCopyIDEEditorFonts.PerformClick()))
                Assert.False(g_objOptions.Fonts.Font("Keyword").Bold)
                Assert.Equal(Color.Blue.ToArgb, TranslateColor(g_objOptions.Fonts.Font("Keyword").Foreground).ToArgb)
                Assert.False(frm.chkFontBold.Checked)
                Assert.Equal(Color.Blue.ToArgb, frm.clrFonts.Color.ToArgb)
                frm.cmdOK.PerformClick()
            End Sub)
            ' The preview language is saved as the enum's integer value, written as text.
            Assert.Equal(CStr(CInt(enSupportedLanguages.CSHARP)), ReadOption("Options/General", "PreviewLanguage"))
        Finally
            ide.DisconnectAddIn()
        End Try
    End Sub

End Class
