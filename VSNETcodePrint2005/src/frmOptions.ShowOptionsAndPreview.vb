Option Compare Text
Option Explicit On

Imports System.IO

Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports Belvenex.RegistrationCodeTextBox

Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

#Region "Private Sub Calculate/Show Font/Measurement Values..."
    ''' <summary>
    ''' Copies every setting from g_objOptions into the controls. This is not read-only: margins may
    ''' be reset and some unguarded TextChanged handlers write the loaded text back. Any exception
    ''' is passed to ShowError with an empty message.
    ''' </summary>
    Private Sub ShowOptions()

        Dim l_strMsg As String = ""

        Try

            ' Handlers that write back to g_objOptions check this flag and skip while it is set,
            ' so filling the controls below does not count as a user edit. It is cleared at the
            ' end of the Try block, or when filling them fails.
            g_LoadingOptions = True

            'Select the required "print procedure index" option...
            If g_objOptions.General.PrintProcedureIndex = enPrintProcedureIndex.pxa_NEVER Then
                optIndexNone.Checked = True
            ElseIf g_objOptions.General.PrintProcedureIndex = enPrintProcedureIndex.pxa_END_OF_PROJECT_ITEM Then
                optIndexEndOfProjectItem.Checked = True
            ElseIf g_objOptions.General.PrintProcedureIndex = enPrintProcedureIndex.pxa_END_OF_PROJECT Then
                optIndexEndOfProject.Checked = True
            ElseIf g_objOptions.General.PrintProcedureIndex = enPrintProcedureIndex.pxa_END_OF_SOLUTION Then
                optIndexEndOfSolution.Checked = True
            ElseIf g_objOptions.General.PrintProcedureIndex = enPrintProcedureIndex.pxa_END_OF_PRINTOUT Then
                optIndexEndofPrintout.Checked = True
            Else
                ' An unrecognised index setting falls back to End of project on screen, but
                ' g_objOptions keeps the stored value until the user picks one.
                optIndexEndOfProject.Checked = True
            End If

            'Select the required "reset line number" option...
            If g_objOptions.LineNumbers.ResetOn = enResetLineNumber.RESET_LINE_NUMBER__NEVER Then
                optResetLineNumbersNever.Checked = True
            ElseIf g_objOptions.LineNumbers.ResetOn = enResetLineNumber.RESET_LINE_NUMBER_START_OF_PROCEDURE Then
                optResetLineNumbersStartOfProcedure.Checked = True
            ElseIf g_objOptions.LineNumbers.ResetOn = enResetLineNumber.RESET_LINE_NUMBER_START_OF_PROJECT_ITEM Then
                optResetLineNumbersStartOfProjectItem.Checked = True
            Else
                ' An unrecognised reset value shows as Never, with the stored value unchanged.
                optResetLineNumbersNever.Checked = True
            End If


            'Run through all the margin options.

            SetMeasuringSystem(g_objOptions.PageLayout.Margins.MeasuringSystem)

            'If the value received in the file is out-of-bounds,
            'sort out the value...
            If g_objOptions.PageLayout.Margins.Top < txtTopMargin.Minimum Or _
                g_objOptions.PageLayout.Margins.Top > txtTopMargin.Maximum Then
                ' An out-of-range margin is replaced by the control's Minimum, not clamped to the
                ' nearer limit, and the corrected value is stored back into g_objOptions. Just
                ' opening the dialog can therefore change the saved settings. For example, with
                ' limits 0.5 to 5 a stored Top of 12 becomes 0.5. The limits are read after
                ' SetMeasuringSystem has run above.
                g_objOptions.PageLayout.Margins.Top = txtTopMargin.Minimum
                txtTopMargin.Value = g_objOptions.PageLayout.Margins.Top
            Else
                txtTopMargin.Value = g_objOptions.PageLayout.Margins.Top
            End If

            If g_objOptions.PageLayout.Margins.Bottom < txtBottomMargin.Minimum Or _
                g_objOptions.PageLayout.Margins.Bottom > txtBottomMargin.Maximum Then
                g_objOptions.PageLayout.Margins.Bottom = txtBottomMargin.Minimum
                txtBottomMargin.Value = g_objOptions.PageLayout.Margins.Bottom
            Else
                txtBottomMargin.Value = g_objOptions.PageLayout.Margins.Bottom
            End If

            If g_objOptions.PageLayout.Margins.Left < txtLeftMargin.Minimum Or _
                g_objOptions.PageLayout.Margins.Left > txtLeftMargin.Maximum Then
                g_objOptions.PageLayout.Margins.Left = txtLeftMargin.Minimum
                txtLeftMargin.Value = g_objOptions.PageLayout.Margins.Left
            Else
                txtLeftMargin.Value = g_objOptions.PageLayout.Margins.Left
            End If

            If g_objOptions.PageLayout.Margins.Right < txtRightMargin.Minimum Or _
                g_objOptions.PageLayout.Margins.Right > txtRightMargin.Maximum Then
                g_objOptions.PageLayout.Margins.Right = txtRightMargin.Minimum
                txtRightMargin.Value = g_objOptions.PageLayout.Margins.Right
            Else
                txtRightMargin.Value = g_objOptions.PageLayout.Margins.Right
            End If

            'set the printer options.
            SetDevice(Trim(g_objOptions.Printer.Device))
            SetPaperKind(g_objOptions.Printer.PaperSize)

            'Select the required "orientation" option...
            Select Case g_objOptions.PageLayout.Orientation
                Case PageOrientationSettings.orPortrait
                    optPortraitOrientation.Checked = True
                Case PageOrientationSettings.orLandscape
                    optLandscapeOrientation.Checked = True
                ' Any orientation other than the two known ones shows as Portrait.
                Case Else
                    optPortraitOrientation.Checked = True
            End Select

            'Select the required "print quality" option...
            optPrintQualityDraft.Checked = g_objOptions.Printer.PrintQuality = PrinterResolutionKind.Draft
            optPrintQualityLow.Checked = g_objOptions.Printer.PrintQuality = PrinterResolutionKind.Low
            optPrintQualityMedium.Checked = g_objOptions.Printer.PrintQuality = PrinterResolutionKind.Medium
            optPrintQualityHigh.Checked = g_objOptions.Printer.PrintQuality = PrinterResolutionKind.High

            'Select the required "line spacing" option...
            optLineSpacingSingle.Checked = g_objOptions.Printer.LineSpacing = 100
            optLineSpacing1Point5.Checked = g_objOptions.Printer.LineSpacing = 150
            optLineSpacingDouble.Checked = g_objOptions.Printer.LineSpacing = 200
            optLineSpacingPoint5.Checked = g_objOptions.Printer.LineSpacing = 50

            'show the line-number options.
            chkPrintLineNumbers.Checked = g_objOptions.LineNumbers.Required
            txtLineNumberStep.Value = CDec(g_objOptions.LineNumbers.LineStep)
            ' The line-step box and the reset-on group are usable only while line numbering is on.
            txtLineNumberStep.Enabled = chkPrintLineNumbers.Checked
            grpResetLineNumbers.Enabled = chkPrintLineNumbers.Checked

            'Show the coversheet options.
            chkRenderCoversheet.Checked = g_objOptions.General.PrintCoversheet
            chkRenderWatermark.Checked = g_objOptions.General.PrintWatermark
            txtWatermarkBitmapFile.Text = g_objOptions.General.WatermarkBitmapFile
            txtCoversheetFileName.Text = g_objOptions.General.CoverSheetFileName

            'Show the preview language,
            For Each objLanguage As clsMultipleValues In cboPreviewLanguage.Items
                If objLanguage.getID = g_objOptions.General.PreviewLanguage Then cboPreviewLanguage.SelectedItem = objLanguage
            Next

            'Show the other miscelaneous options,
            chkPrintConnections.Checked = g_objOptions.General.PrintConnections
            chkPrintTOC.Checked = g_objOptions.General.PrintTOC
            chkPrintGeneratedCode.Checked = g_objOptions.General.PrintGeneratedCode
            chkOutputCodeInClosedOutlines.Checked = g_objOptions.General.OutputCodeInClosedOutlines
            chkHideASPNETFontItems.Checked = g_objOptions.General.HideASPNETFontItems

            ' txtExcludeFiles_TextChanged has no g_LoadingOptions check, so this assignment stores
            ' the trimmed text back into ExcludeFiles.
            txtExcludeFiles.Text = g_objOptions.General.ExcludeFiles

            'Show the format source options.
            chkBasicFormatSourceCode.Checked = g_objOptions.Indenting.Basic.FormatSourceCode
            chkCSharpFormatSourceCode.Checked = g_objOptions.Indenting.CSharp.FormatSourceCode
            chkJSharpFormatSourceCode.Checked = g_objOptions.Indenting.JSharp.FormatSourceCode
            chkHTMLFormatSourceCode.Checked = g_objOptions.Indenting.HTML.FormatSourceCode
            chkCSSFormatSourceCode.Checked = g_objOptions.Indenting.CSS.FormatSourceCode

            ' The checkbox is the inverse of ColorMode: checked means colour printing is off.
            chkMonochromePrinting.Checked = Not g_objOptions.Printer.ColorMode
            chkUseEditorFonts.Checked = g_objOptions.General.UseEditorFonts

            'Show the header options,
            'and the footer options,
            With g_objOptions.PageLayout.HeaderCodes
                cmbHeaderLeft.Text = .Left
                cmbHeaderCentre.Text = .Center
                cmbHeaderRight.Text = .Right
            End With
            With g_objOptions.PageLayout.FooterCodes
                cmbFooterLeft.Text = .Left
                cmbFooterCentre.Text = .Center
                cmbFooterRight.Text = .Right
            End With

            'Show the form-bitmap options,
            chkbmIncludeFormBitmaps.Checked = g_objOptions.Bitmaps.IncludeBitmaps
            cboBmFileExtensions.SelectedItem = g_objOptions.Bitmaps.FileExtension
            ' txtbmformbitmapsdirectory_TextChanged is not guarded by g_LoadingOptions, so this
            ' writes the same value straight back to Bitmaps.Directory.
            txtbmformbitmapsdirectory.Text = g_objOptions.Bitmaps.Directory

            'Other options,
            '...can go here...
            chkKeepProcLinesTogether.Checked = g_objOptions.General.KeepProcLinesTogether

            'Show the form-bitmap alignment option,
            tbAlignment.Buttons.Item(0).Pushed = (g_objOptions.Bitmaps.Alignment = enFormBitmapsAlignments.ALIGN_LEFT)
            tbAlignment.Buttons.Item(1).Pushed = (g_objOptions.Bitmaps.Alignment = enFormBitmapsAlignments.ALIGN_CENTER)
            tbAlignment.Buttons.Item(2).Pushed = (g_objOptions.Bitmaps.Alignment = enFormBitmapsAlignments.ALIGN_RIGHT)

            'Show the application's divider options.
            ShowDividerFor(CType(lstDividerFor.Items.Item(0), clsMultipleValues).getID)
            clrLines.Color = g_objOptions.Lines.Color
            ' The thickness is shown through the combo's text, so a value missing from its list
            ' still appears.
            cboLines.Text = CStr(g_objOptions.Lines.Thickness)

            ' Unlike orientation, there is no Case Else here or in the blocks below. An unknown
            ' indent style leaves the three buttons as they were.
            Select Case g_objOptions.BasicIndentStyle
                Case enIndentStyle.NONE
                    optBasicIndentStyleNone.Checked = True
                    optBasicIndentStyleBlock.Checked = False
                    optBasicIndentStyleSmart.Checked = False
                Case enIndentStyle.BLOCK
                    optBasicIndentStyleNone.Checked = False
                    optBasicIndentStyleBlock.Checked = True
                    optBasicIndentStyleSmart.Checked = False
                Case enIndentStyle.SMART
                    optBasicIndentStyleNone.Checked = False
                    optBasicIndentStyleBlock.Checked = False
                    optBasicIndentStyleSmart.Checked = True
            End Select

            'Select the required indent style option for C#...

            Select Case g_objOptions.CSharpIndentStyle
                Case enIndentStyle.NONE
                    optCSharpIndentStyleNone.Checked = True
                    optCSharpIndentStyleBlock.Checked = False
                    optCSharpIndentStyleSmart.Checked = False
                Case enIndentStyle.BLOCK
                    optCSharpIndentStyleNone.Checked = False
                    optCSharpIndentStyleBlock.Checked = True
                    optCSharpIndentStyleSmart.Checked = False
                Case enIndentStyle.SMART
                    optCSharpIndentStyleNone.Checked = False
                    optCSharpIndentStyleBlock.Checked = False
                    optCSharpIndentStyleSmart.Checked = True
            End Select

            'Select the required indent style option for J#...

            Select Case g_objOptions.JSharpIndentStyle
                Case enIndentStyle.NONE
                    optJSharpIndentStyleNone.Checked = True
                    optJSharpIndentStyleBlock.Checked = False
                    optJSharpIndentStyleSmart.Checked = False
                Case enIndentStyle.BLOCK
                    optJSharpIndentStyleNone.Checked = False
                    optJSharpIndentStyleBlock.Checked = True
                    optJSharpIndentStyleSmart.Checked = False
                Case enIndentStyle.SMART
                    optJSharpIndentStyleNone.Checked = False
                    optJSharpIndentStyleBlock.Checked = False
                    optJSharpIndentStyleSmart.Checked = True
            End Select

            'Select the required indent style option for HTML...
            Select Case g_objOptions.HTMLIndentStyle
                Case enIndentStyle.NONE
                    optHTMLIndentStyleNone.Checked = True
                    optHTMLIndentStyleBlock.Checked = False
                    optHTMLIndentStyleSmart.Checked = False
                Case enIndentStyle.BLOCK
                    optHTMLIndentStyleNone.Checked = False
                    optHTMLIndentStyleBlock.Checked = True
                    optHTMLIndentStyleSmart.Checked = False
                Case enIndentStyle.SMART
                    optHTMLIndentStyleNone.Checked = False
                    optHTMLIndentStyleBlock.Checked = False
                    optHTMLIndentStyleSmart.Checked = True
            End Select

            'Select the required indent style option for XML...
            Select Case g_objOptions.XMLIndentStyle
                Case enIndentStyle.NONE
                    optXMLIndentStyleNone.Checked = True
                    optXMLIndentStyleBlock.Checked = False
                    optXMLIndentStyleSmart.Checked = False
                Case enIndentStyle.BLOCK
                    optXMLIndentStyleNone.Checked = False
                    optXMLIndentStyleBlock.Checked = True
                    optXMLIndentStyleSmart.Checked = False
                Case enIndentStyle.SMART
                    optXMLIndentStyleNone.Checked = False
                    optXMLIndentStyleBlock.Checked = False
                    optXMLIndentStyleSmart.Checked = True
            End Select

            'Select the required indent style option for CSS...
            Select Case g_objOptions.CSSIndentStyle
                Case enIndentStyle.NONE
                    optCSSIndentStyleNone.Checked = True
                    optCSSIndentStyleBlock.Checked = False
                    optCSSIndentStyleSmart.Checked = False
                Case enIndentStyle.BLOCK
                    optCSSIndentStyleNone.Checked = False
                    optCSSIndentStyleBlock.Checked = True
                    optCSSIndentStyleSmart.Checked = False
                Case enIndentStyle.SMART
                    optCSSIndentStyleNone.Checked = False
                    optCSSIndentStyleBlock.Checked = False
                    optCSSIndentStyleSmart.Checked = True
            End Select

            ' This only ever disables the button. Nothing here re-enables it when UseEditorFonts
            ' is False.
            If g_objOptions.General.UseEditorFonts = True Then
                cmdCopyIDEEditorFonts.Enabled = False
            End If

            g_LoadingOptions = False

            'Show the font options of the selected font (ShowFontsFor does nothing while loading).
            If lstFontFor.SelectedItems.Count = 1 Then
                ShowFontsFor(CType(lstFontFor.SelectedItem, clsMultipleValues).getID, False)
            End If

        Catch ex As Exception
            g_LoadingOptions = False
            ShowError(ex, l_strMsg)
        End Try

    End Sub

    ''' <summary>
    ''' There is no Handles clause, so this runs only for controls attached to it at run time. Each
    ''' sender is matched by reference. CInt rounds halves to even, so 2.5 gives 2 and 3.5 gives 4.
    ''' </summary>
    Private Sub TabSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        'Run through all the numerical tabsize options
        'and set the relevent values if not busy 
        'showing the latest saved option...
        If Not g_LoadingOptions Then
            If sender Is txtCSSTabSize Then
                g_objOptions.CSSTabSize = CInt(Val(txtCSSTabSize.Value))
            ElseIf sender Is txtHTMLTabSize Then
                g_objOptions.HTMLTabSize = CInt(Val(txtHTMLTabSize.Value))
            ElseIf sender Is txtBasicTabSize Then
                g_objOptions.BasicTabSize = CInt(Val(txtBasicTabSize.Value))
            ElseIf sender Is txtCSharpTabSize Then
                g_objOptions.CSharpTabSize = CInt(Val(txtCSharpTabSize.Value))
            ElseIf sender Is txtJSharpTabSize Then
                g_objOptions.JSharpTabSize = CInt(Val(txtJSharpTabSize.Value))
            ElseIf sender Is txtXMLTabSize Then
                g_objOptions.XMLTabSize = CInt(Val(txtXMLTabSize.Value))
            End If
        End If

    End Sub

    ''' <summary>
    ''' The three buttons act as one exclusive group. The stored alignment and the pushed states are
    ''' set together. A Tag matching none of the three changes nothing.
    ''' </summary>
    Private Sub tbAlignment_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbAlignment.ButtonClick

        Dim l_strMsg As String = ""

        Try

            If Not g_LoadingOptions Then

                ' Under Option Compare Text these Tag matches ignore case.
                If e.Button.Tag = "Left" Then

                    'User wishes to set the alignment to "Left".

                    g_objOptions.Bitmaps.Alignment = enFormBitmapsAlignments.ALIGN_LEFT
                    tbAlignment.Buttons.Item(0).Pushed = True
                    tbAlignment.Buttons.Item(1).Pushed = False
                    tbAlignment.Buttons.Item(2).Pushed = False

                ElseIf e.Button.Tag = "Center" Then

                    'User wishes to set the alignment to "Center".

                    g_objOptions.Bitmaps.Alignment = enFormBitmapsAlignments.ALIGN_CENTER
                    tbAlignment.Buttons.Item(0).Pushed = False
                    tbAlignment.Buttons.Item(1).Pushed = True
                    tbAlignment.Buttons.Item(2).Pushed = False

                ElseIf e.Button.Tag = "Right" Then

                    'User wishes to set the alignment to "Right".

                    g_objOptions.Bitmaps.Alignment = enFormBitmapsAlignments.ALIGN_RIGHT
                    tbAlignment.Buttons.Item(0).Pushed = False
                    tbAlignment.Buttons.Item(1).Pushed = False
                    tbAlignment.Buttons.Item(2).Pushed = True

                End If
            End If

        Catch ex As Exception
            ShowError(ex, l_strMsg)
        End Try

    End Sub

    ''' <summary>
    ''' There is no Handles clause, so this runs only for a toolbar attached to it at run time. The
    ''' toggle's new Pushed state is applied to every selected font entry. With nothing selected the
    ''' loop does nothing, but the preview is still refreshed.
    ''' </summary>
    Private Sub tbFontAttributes_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)

        Dim l_strMsg As String = ""

        Try

            If Not g_LoadingOptions Then

                Dim l_objMultipleValues As clsMultipleValues
                Dim l_objFont As clsFont

                ' Each selected entry's getID keys into g_objOptions.Fonts, so the list items and
                ' the font collection must share the same IDs.
                For Each l_objMultipleValues In lstFontFor.SelectedItems

                    l_objFont = g_objOptions.Fonts.Item(l_objMultipleValues.getID)

                    If e.Button.Tag = "Bold" Then

                        'User wishes to make this font-thing bold.
                        l_objFont.Bold = e.Button.Pushed

                    ElseIf e.Button.Tag = "Italic" Then

                        'User wishes to make this font-thing italic.
                        l_objFont.Italic = e.Button.Pushed

                    ElseIf e.Button.Tag = "Underline" Then

                        'User wishes to make this font-thing underlined.
                        l_objFont.Underline = e.Button.Pushed

                    End If

                Next

                'Update the sample output...
                UpdatePreview(False, enSupportedLanguages.BASIC)

            End If

        Catch ex As Exception
            ShowError(ex, l_strMsg)
        End Try

    End Sub

    ''' <summary>
    ''' Sets Bold on every selected font, as the Bold button of tbFontAttributes does, and redraws
    ''' the sample. Ticking the box while ShowFontsFor shows a font changes nothing.
    ''' </summary>
    Private Sub chkFontBold_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFontBold.CheckedChanged

        Dim l_strMsg As String = ""

        Try

            If Not g_LoadingOptions And Not g_LoadingFonts Then

                Dim l_objMultipleValues As clsMultipleValues

                For Each l_objMultipleValues In lstFontFor.SelectedItems
                    g_objOptions.Fonts.Item(l_objMultipleValues.getID).Bold = chkFontBold.Checked
                Next

                'Update the sample output...
                UpdatePreview(False, enSupportedLanguages.BASIC)

            End If

        Catch ex As Exception
            ShowError(ex, l_strMsg)
        End Try

    End Sub

    ''' <summary>
    ''' Draws the short sample of a language (config\samples, shipped with the add-in) through the
    ''' code processor into the preview with the current options, so a change shows at once. Every
    ''' page passes False for UseLanguage: the sample is then drawn in the language chosen under
    ''' "Show Preview In" (General.PreviewLanguage), and Language only stands in when none is
    ''' chosen. True draws Language itself. Nothing is drawn while the options load or while a
    ''' drawing is under way.
    ''' </summary>
    Friend Sub UpdatePreview(ByVal UseLanguage As Boolean, ByVal Language As enSupportedLanguages)

        Dim l_strSamplePath As String = ""
        Dim l_strFileName As String
        Dim l_objDocument As Global.S1PrintPreviewControl.S1PrintDocument

        If g_LoadingOptions Or m_UpdatingPreview Then
            Exit Sub
        End If

        Try

            m_UpdatingPreview = True

            If Not UseLanguage And g_objOptions.General.PreviewLanguage <> enSupportedLanguages.NONE Then
                Language = g_objOptions.General.PreviewLanguage
            End If

            Select Case Language
                Case enSupportedLanguages.CSHARP
                    l_strFileName = "Sample.cs"
                Case enSupportedLanguages.JSHARP
                    l_strFileName = "Sample.jsl"
                Case enSupportedLanguages.HTML
                    l_strFileName = "Sample.htm"
                Case enSupportedLanguages.CSS
                    l_strFileName = "Sample.css"
                Case enSupportedLanguages.XML
                    l_strFileName = "Sample.xml"
                Case Else
                    'Not .vb, which the project would compile.
                    Language = enSupportedLanguages.BASIC
                    l_strFileName = "Sample.bas"
            End Select
            l_strSamplePath = Path.Combine(Path.Combine(Path.Combine(getAddinPath(), "config"), "samples"), l_strFileName)

            Me.Cursor = Cursors.WaitCursor

            'A new document each time, laid out and generated by the code processor.
            l_objDocument = New Global.S1PrintPreviewControl.S1PrintDocument
            g_objCodeProcessor.RenderFile(l_strSamplePath, Language, l_objDocument)
            S1PrintPreviewControl.Document = l_objDocument

        Catch ex As Exception
            ShowError(ex, l_strSamplePath)
        Finally
            Me.Cursor = Cursors.Default
            m_UpdatingPreview = False
        End Try

    End Sub

    ''' <summary>The sample's Print button prints after the evaluation notice, as Print does.</summary>
    Private Sub S1PrintPreviewControl_PrintClicked(ByVal sender As Object, ByVal e As EventArgs) Handles S1PrintPreviewControl.PrintClicked
        g_objCodeProcessor.ShowEvaluationNotice(New List(Of enSupportedLanguages))
    End Sub

    ''' <summary>
    ''' Sets the four margin boxes' limits for the unit in Margins.MeasuringSystem: up to 5 in or
    ''' 12.7 cm, the limits RecalculateMargins sets when the unit changes. The minimum is left as
    ''' it is. A box holding more than the new maximum is clipped to it.
    ''' </summary>
    Private Sub ValidateMargins()

        Dim l_decMaximum As Decimal

        If g_objOptions.PageLayout.Margins.MeasuringSystem = "cm" Then
            l_decMaximum = 12.7D
        Else
            l_decMaximum = 5D
        End If

        txtTopMargin.Maximum = l_decMaximum
        txtBottomMargin.Maximum = l_decMaximum
        txtLeftMargin.Maximum = l_decMaximum
        txtRightMargin.Maximum = l_decMaximum

    End Sub
#End Region

#Region " Treeview Handlers "

    ''' <summary>
    ''' Walks down through first children to the first leaf under the expanded node and selects it.
    ''' The previous selection is reselected instead when it is a sibling of that leaf. The walk
    ''' always ends because it stops at the first node with no children.
    ''' </summary>
    Private Sub trwOptions_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trwOptions.AfterExpand
        Dim Root As TreeNode = e.Node

        Do
            ' GetNodeCount(True) counts the whole subtree, so zero means a leaf.
            If Root.GetNodeCount(True) = 0 Then
                If LastSelectedNode Is Nothing Then
                    trwOptions.SelectedNode = Root
                    Exit Do
                ElseIf Root.Parent Is LastSelectedNode.Parent Then
                    trwOptions.SelectedNode = LastSelectedNode
                    Exit Do
                Else
                    trwOptions.SelectedNode = Root
                    Exit Do
                End If
            End If
            Root = Root.FirstNode
        Loop
    End Sub

    ''' <summary>
    ''' Keeps only one top-level branch open. The branch holding the previous selection is collapsed
    ''' when the new selection lies in a different top-level branch.
    ''' </summary>
    Private Sub trwOptions_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trwOptions.AfterSelect
        Dim SelNode As TreeNode = e.Node()

        Dim SelRoot As TreeNode = SelNode
        Do While Not (SelRoot.Parent Is Nothing)
            SelRoot = SelRoot.Parent
        Loop

        ' Both loops climb to the top-level node, because branches are compared and collapsed only
        ' at that level.
        If Not LastSelectedNode Is Nothing Then
            ' find the top-level node of the previous selection
            Dim LastRoot As TreeNode = LastSelectedNode
            Do While Not LastRoot.Parent Is Nothing
                LastRoot = LastRoot.Parent
            Loop
            ' ensures that we dont collapse the branch
            ' the the newly selected node will expand
            If Not LastRoot Is SelRoot Then
                ' collapse the tree only if it has children
                If LastRoot.GetNodeCount(True) > 0 Then
                    ' A branch with no children is never collapsed, so its image is left alone.
                    LastRoot.Collapse()
                    LastRoot.ImageIndex = 1
                End If
            End If
        End If

        ' ensure that we always expand the currently selected node
        If Not SelNode.IsExpanded Then
            ' the currently selected node wasn't indicated as expanded,
            ' so expand it
            SelNode.Expand()
        End If
        ' By now SelNode.Expand above may have raised AfterExpand. That can move the selection to
        ' a leaf, running this handler again nested inside this call.
        NodeSelect(SelNode)
        ' Only nodes showing the plus or minus image are toggled. Image 0 marks expanded and 1
        ' collapsed, matching the collapse above.
        Select Case SelNode.ImageIndex
            Case enImages.PlusSign, enImages.MinusSign
                If SelNode.IsExpanded Then
                    SelNode.ImageIndex = 0
                Else
                    SelNode.ImageIndex = 1
                End If
        End Select
        LastSelectedNode = SelNode
        If Not SelNode.Parent Is Nothing Then
            OpenParent(SelNode.Parent)
        End If

    End Sub

#End Region

#Region " Event Handlers... "

    ''' <summary>
    ''' Keeps the language chosen under "Show Preview In" (saved with the options) and redraws the
    ''' sample in it.
    ''' </summary>
    Private Sub cboPreviewLanguage_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboPreviewLanguage.SelectedIndexChanged

        Dim objItem As clsMultipleValues

        If Not g_LoadingOptions And cboPreviewLanguage.SelectedIndex >= 0 Then
            objItem = cboPreviewLanguage.SelectedItem
            g_objOptions.General.PreviewLanguage = objItem.getID
            UpdatePreview(True, objItem.getID)
        End If

    End Sub

    ''' <summary>
    ''' This runs even while options are loading, so every change, including the initial fill, is
    ''' stored at once.
    ''' </summary>
    Private Sub txtbmformbitmapsdirectory_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtbmformbitmapsdirectory.TextChanged

        'Set the private interface to point to the new directory...
        g_objOptions.Bitmaps.Directory = txtbmformbitmapsdirectory.Text

    End Sub

    ''' <summary>
    ''' The equality test means only a real change is stored and rebuilds the preview. During
    ''' loading nothing is written, so values set in ShowOptions are not echoed back.
    ''' </summary>
    Private Sub txtBottomMargin_ValueChanged(ByVal value As Decimal) Handles txtBottomMargin.ValueChanged

        If Not g_LoadingOptions Then

            ' Same rule as the other margins: store and refresh only when the value differs.
            If Not g_objOptions.PageLayout.Margins.Bottom = value Then
                g_objOptions.PageLayout.Margins.Bottom = value
                UpdatePreview(False, enSupportedLanguages.BASIC)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Committed when focus leaves the box, so the preview is rebuilt once per edit rather than
    ''' once per keystroke.
    ''' </summary>
    Private Sub txtCoversheetFileName_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCoversheetFileName.Leave

        If Not g_LoadingOptions Then
            g_objOptions.General.CoverSheetFileName = txtCoversheetFileName.Text
            UpdatePreview(False, enSupportedLanguages.BASIC)
        End If

    End Sub

    Private Sub txtExcludeFiles_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtExcludeFiles.TextChanged
        ' Leading and trailing spaces are dropped before storing. This handler is not guarded by
        ' g_LoadingOptions.
        g_objOptions.General.ExcludeFiles = txtExcludeFiles.Text.Trim
    End Sub

    Private Sub txtLeftMargin_ValueChanged(ByVal value As Decimal) Handles txtLeftMargin.ValueChanged

        If Not g_LoadingOptions Then

            If Not g_objOptions.PageLayout.Margins.Left = value Then
                g_objOptions.PageLayout.Margins.Left = value
                UpdatePreview(False, enSupportedLanguages.BASIC)
            End If

        End If

    End Sub

    ''' <summary>
    ''' There is no equality test here, so every change outside loading rebuilds the preview.
    ''' </summary>
    Private Sub txtLineNumberStep_ValueChanged(ByVal value As Decimal) Handles txtLineNumberStep.ValueChanged

        If Not g_LoadingOptions Then
            ' Convert.ToInt32 rounds halves to even, so 2.5 is stored as 2 and 3.5 as 4.
            g_objOptions.LineNumbers.LineStep = Convert.ToInt32(value)
            UpdatePreview(False, enSupportedLanguages.BASIC)
        End If

    End Sub

    Private Sub txtRightMargin_ValueChanged(ByVal value As Decimal) Handles txtRightMargin.ValueChanged

        If Not g_LoadingOptions Then

            If Not g_objOptions.PageLayout.Margins.Right = value Then
                g_objOptions.PageLayout.Margins.Right = value
                UpdatePreview(False, enSupportedLanguages.BASIC)
            End If

        End If

    End Sub

    Private Sub txtTopMargin_ValueChanged(ByVal value As Decimal) Handles txtTopMargin.ValueChanged

        If Not g_LoadingOptions Then

            If Not g_objOptions.PageLayout.Margins.Top = value Then
                g_objOptions.PageLayout.Margins.Top = value
                UpdatePreview(False, enSupportedLanguages.BASIC)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Like the coversheet name, the watermark path is stored only when focus leaves the box.
    ''' </summary>
    Private Sub txtWatermarkBitmapFile_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWatermarkBitmapFile.Leave

        If Not g_LoadingOptions Then
            g_objOptions.General.WatermarkBitmapFile = txtWatermarkBitmapFile.Text
            UpdatePreview(False, enSupportedLanguages.BASIC)
        End If

    End Sub

#End Region

End Class
