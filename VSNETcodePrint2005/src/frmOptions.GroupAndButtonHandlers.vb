' Option handlers for a print options dialog. Each control event writes its new value straight
' into the shared g_objOptions object, and most then call UpdatePreview(False,
' enSupportedLanguages.BASIC) to redraw the sample. Most handlers do nothing while
' g_LoadingOptions is set, so the form can fill its controls from g_objOptions without those
' values being written back. The divider handlers also check m_LoadingDivider, and the font colour
' handler checks g_LoadingFonts. Command handlers pick files and folders, save or reset the
' options, and DeviceChanged fills the printer and paper lists from the preview document. Option
' Compare Text makes string comparisons here case-insensitive.
Option Compare Text

Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form


#Region " Settings & Indexing "

    ''' <summary>
    ''' Turns the index radio buttons into one PrintProcedureIndex value. It runs for buttons that
    ''' become checked and for ones that become unchecked, and unlike most handlers here it has no
    ''' g_LoadingOptions guard.
    ''' </summary>
    Private Sub IndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rbt As System.Windows.Forms.RadioButton

        ' With late binding, sender is assigned without a cast, so a sender that is not a
        ' RadioButton throws here.
        rbt = sender
        If rbt.Checked Then
            ' For a checked sender, the first checked option in the order None, EndOfProjectItem,
            ' EndOfProject, EndOfSolution decides the stored value.
            If Me.optIndexNone.Checked Then
                g_objOptions.General.PrintProcedureIndex = enPrintProcedureIndex.pxa_NEVER
            ElseIf Me.optIndexEndOfProjectItem.Checked Then
                g_objOptions.General.PrintProcedureIndex = enPrintProcedureIndex.pxa_END_OF_PROJECT_ITEM
            ElseIf Me.optIndexEndOfProject.Checked Then
                g_objOptions.General.PrintProcedureIndex = enPrintProcedureIndex.pxa_END_OF_PROJECT
            ElseIf Me.optIndexEndOfSolution.Checked Then
                g_objOptions.General.PrintProcedureIndex = enPrintProcedureIndex.pxa_END_OF_SOLUTION
            End If
        Else
            ' END_OF_PRINTOUT is stored only from this branch, that is, when an index button
            ' reports being unchecked while optIndexEndofPrintout is checked.
            If optIndexEndofPrintout.Checked Then
                g_objOptions.General.PrintProcedureIndex = enPrintProcedureIndex.pxa_END_OF_PRINTOUT
            End If
        End If
    End Sub

    ''' <summary>
    ''' Matches the sender by reference against fifteen radio buttons, three for each of CSS, HTML,
    ''' Basic, C# and J#. "Block" is stored as vsIndentStyleDefault. The sender's Checked state is
    ''' not read, so each call stores the style tied to the button that raised it.
    ''' </summary>
    Private Sub IndentStyleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not g_LoadingOptions Then

            If sender Is Me.optCSSIndentStyleNone Then
                g_objOptions.CSSIndentStyle = EnvDTE.vsIndentStyle.vsIndentStyleNone
            ElseIf sender Is Me.optCSSIndentStyleBlock Then
                g_objOptions.CSSIndentStyle = EnvDTE.vsIndentStyle.vsIndentStyleDefault
            ElseIf sender Is Me.optCSSIndentStyleSmart Then
                g_objOptions.CSSIndentStyle = EnvDTE.vsIndentStyle.vsIndentStyleSmart

            ElseIf sender Is Me.optHTMLIndentStyleNone Then
                g_objOptions.HTMLIndentStyle = EnvDTE.vsIndentStyle.vsIndentStyleNone
            ElseIf sender Is Me.optHTMLIndentStyleBlock Then
                g_objOptions.HTMLIndentStyle = EnvDTE.vsIndentStyle.vsIndentStyleDefault
            ElseIf sender Is Me.optHTMLIndentStyleSmart Then
                g_objOptions.HTMLIndentStyle = EnvDTE.vsIndentStyle.vsIndentStyleSmart

            ElseIf sender Is Me.optBasicIndentStyleNone Then
                g_objOptions.BasicIndentStyle = EnvDTE.vsIndentStyle.vsIndentStyleNone
            ElseIf sender Is Me.optBasicIndentStyleBlock Then
                g_objOptions.BasicIndentStyle = EnvDTE.vsIndentStyle.vsIndentStyleDefault
            ElseIf sender Is Me.optBasicIndentStyleSmart Then
                g_objOptions.BasicIndentStyle = EnvDTE.vsIndentStyle.vsIndentStyleSmart

            ElseIf sender Is Me.optCSharpIndentStyleNone Then
                g_objOptions.CSharpIndentStyle = EnvDTE.vsIndentStyle.vsIndentStyleNone
            ElseIf sender Is Me.optCSharpIndentStyleBlock Then
                g_objOptions.CSharpIndentStyle = EnvDTE.vsIndentStyle.vsIndentStyleDefault
            ElseIf sender Is Me.optCSharpIndentStyleSmart Then
                g_objOptions.CSharpIndentStyle = EnvDTE.vsIndentStyle.vsIndentStyleSmart

            ElseIf sender Is Me.optJSharpIndentStyleNone Then
                g_objOptions.JSharpIndentStyle = EnvDTE.vsIndentStyle.vsIndentStyleNone
            ElseIf sender Is Me.optJSharpIndentStyleBlock Then
                g_objOptions.JSharpIndentStyle = EnvDTE.vsIndentStyle.vsIndentStyleDefault
            ElseIf sender Is Me.optJSharpIndentStyleSmart Then
                g_objOptions.JSharpIndentStyle = EnvDTE.vsIndentStyle.vsIndentStyleSmart

            End If
        End If
    End Sub

    ''' <summary>
    ''' Matches the sender by reference against six indent size boxes, including XML. Val turns the
    ''' box's Value into a Double, so a box showing 4 stores 4.
    ''' </summary>
    Private Sub IndentSizeChanged(ByVal sender As System.Object, _
                                  ByVal e As System.EventArgs)

        If Not g_LoadingOptions Then
            If sender Is Me.txtCSSIndentSize Then
                g_objOptions.CSSIndentSize = Val(Me.txtCSSIndentSize.Value)
            ElseIf sender Is Me.txtHTMLIndentSize Then
                g_objOptions.HTMLIndentSize = Val(Me.txtHTMLIndentSize.Value)
            ElseIf sender Is Me.txtXMLIndentSize Then
                g_objOptions.XMLIndentSize = Val(Me.txtXMLIndentSize.Value)
            ElseIf sender Is Me.txtBasicIndentSize Then
                g_objOptions.BasicIndentSize = Val(Me.txtBasicIndentSize.Value)
            ElseIf sender Is Me.txtCSharpIndentSize Then
                g_objOptions.CSharpIndentSize = Val(Me.txtCSharpIndentSize.Value)
            ElseIf sender Is Me.txtJSharpIndentSize Then
                g_objOptions.JSharpIndentSize = Val(Me.txtJSharpIndentSize.Value)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the connections flag, then warns about indenting, and refreshes the preview whether
    ''' the box was turned on or off.
    ''' </summary>
    Private Sub chkPrintConnections_CheckedChanged( _
            ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles chkPrintConnections.CheckedChanged

        If Not g_LoadingOptions Then
            g_objOptions.General.PrintConnections = Me.chkPrintConnections.Checked
            ' The warnings appear only when connections are switched on. Each language whose
            ' stored indent style is None gets its own message box, so up to five boxes can appear
            ' one after another.
            If g_objOptions.General.PrintConnections Then
                If g_objOptions.BasicIndentStyle = EnvDTE.vsIndentStyle.vsIndentStyleNone Then
                    MsgBox("Your current indenting settings for the Visual Basic Editor are set to 'None'." & vbCrLf & vbCrLf _
                        & "As a result the connecting lines may not be drawn as expected. " & vbCrLf & vbCrLf _
                        & "If this happens then set the indenting settings to SMART using the following menu commands: " & vbCrLf & vbCrLf _
                        & "Tools|Options|Text Editor|Basic|Tab", MsgBoxStyle.Exclamation)

                End If
                If g_objOptions.CSharpIndentStyle = EnvDTE.vsIndentStyle.vsIndentStyleNone Then
                    MsgBox("Your current indenting settings for the C# Editor are set to 'None'. " & vbCrLf & vbCrLf _
                    & "As a result the connecting lines may not be drawn as expected. " & vbCrLf _
                    & "If this happens then set the indenting settings to SMART " & vbCrLf _
                    & "using the following menu commands: " & vbCrLf & vbCrLf _
                    & "Tools|Options|Text Editor|C#|Tab", MsgBoxStyle.Exclamation)
                End If
                If g_objOptions.JSharpIndentStyle = EnvDTE.vsIndentStyle.vsIndentStyleNone Then
                    MsgBox("Your current indenting settings for the Visual J# Editor are set to 'None'. " & vbCrLf & vbCrLf _
                    & "As a result the connecting lines may not be drawn as expected. " & vbCrLf _
                    & "If this happens then set the indenting settings to SMART " & vbCrLf _
                    & "using the following menu commands: " & vbCrLf & vbCrLf _
                    & "Tools|Options|Text Editor|Visual J#|Tab", MsgBoxStyle.Exclamation)
                End If
                If g_objOptions.HTMLIndentStyle = EnvDTE.vsIndentStyle.vsIndentStyleNone Then
                    MsgBox("Your current indenting settings for the HTML Editor are set to 'None'. " & vbCrLf & vbCrLf _
                    & "As a result the connecting lines may not be drawn as expected. " & vbCrLf _
                    & "If this happens then set the indenting settings to SMART " & vbCrLf _
                    & "using the following menu commands: " & vbCrLf & vbCrLf _
                    & "Tools|Options|Text Editor|Visual J#|Tab", MsgBoxStyle.Exclamation)
                End If
                If g_objOptions.XMLIndentStyle = EnvDTE.vsIndentStyle.vsIndentStyleNone Then
                    MsgBox("Your current indenting settings for the XML Editor are set to 'None'. " & vbCrLf & vbCrLf _
                    & "As a result the connecting lines may not be drawn as expected. " & vbCrLf _
                    & "If this happens then set the indenting settings to SMART " & vbCrLf _
                    & "using the following menu commands: " & vbCrLf & vbCrLf _
                    & "Tools|Options|Text Editor|Visual J#|Tab", MsgBoxStyle.Exclamation)
                End If
            End If
            UpdatePreview(False, enSupportedLanguages.BASIC)
        End If
    End Sub

    Private Sub chkPrintGeneratedCode_CheckedChanged( _
                ByVal sender As Object, _
                ByVal e As System.EventArgs) Handles chkPrintGeneratedCode.CheckedChanged

        If Not g_LoadingOptions Then
            g_objOptions.General.PrintGeneratedCode = Me.chkPrintGeneratedCode.Checked
        End If
    End Sub

    ''' <summary>
    ''' Keeps the line-number step box and the reset group enabled only while line numbering is on.
    ''' Because of the loading guard, this sync happens only on user changes.
    ''' </summary>
    Private Sub chkPrintLineNumbers_CheckedChanged(ByVal sender As Object, _
                                                   ByVal e As System.EventArgs) Handles chkPrintLineNumbers.CheckedChanged

        If Not g_LoadingOptions Then
            g_objOptions.LineNumbers.Required = Me.chkPrintLineNumbers.Checked
            Me.txtLineNumberStep.Enabled = g_objOptions.LineNumbers.Required
            grpResetLineNumbers.Enabled = g_objOptions.LineNumbers.Required
            UpdatePreview(False, enSupportedLanguages.BASIC)
        End If
    End Sub

    Private Sub chkPrintTOC_CheckedChanged(ByVal sender As Object, _
                                           ByVal e As System.EventArgs) Handles chkPrintTOC.CheckedChanged
        If Not g_LoadingOptions Then
            g_objOptions.General.PrintTOC = Me.chkPrintTOC.Checked
        End If
    End Sub

#End Region

#Region " Headers & Footers "

    ''' <summary>
    ''' Stores the combo's Text, not its SelectedItem, so typed codes and picked entries are both
    ''' kept. The sender must be a ComboBox, or CType throws.
    ''' </summary>
    Private Sub FooterTextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not g_LoadingOptions Then
            Dim cbo As System.Windows.Forms.ComboBox = CType(sender, System.Windows.Forms.ComboBox)
            If cbo Is Me.cmbFooterLeft Then
                g_objOptions.PageLayout.FooterCodes.Left = cbo.Text
            ElseIf cbo Is Me.cmbFooterCentre Then
                g_objOptions.PageLayout.FooterCodes.Center = cbo.Text
            ElseIf cbo Is Me.cmbFooterRight Then
                g_objOptions.PageLayout.FooterCodes.Right = cbo.Text
            End If
            UpdatePreview(False, enSupportedLanguages.BASIC)
        End If
    End Sub

    ''' <summary>
    ''' Stores the picked header entry but does not refresh the preview. Because sender is late
    ''' bound, its SelectedItem must not be Nothing when ToString is called.
    ''' </summary>
    Private Sub HeaderSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not g_LoadingOptions Then
            If sender Is Me.cmbHeaderLeft Then
                g_objOptions.PageLayout.HeaderCodes.Left = sender.SelectedItem.ToString
            ElseIf sender Is Me.cmbHeaderCentre Then
                g_objOptions.PageLayout.HeaderCodes.Center = sender.SelectedItem.ToString
            ElseIf sender Is Me.cmbHeaderRight Then
                g_objOptions.PageLayout.HeaderCodes.Right = sender.SelectedItem.ToString
            End If
        End If
    End Sub

    ''' <summary>
    ''' Text-based counterpart of HeaderSelectionChanged. It stores whatever the header combo shows
    ''' and then refreshes the preview.
    ''' </summary>
    Private Sub HeaderTextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not g_LoadingOptions Then
            Dim cbo As System.Windows.Forms.ComboBox = CType(sender, System.Windows.Forms.ComboBox)
            If cbo Is Me.cmbHeaderLeft Then
                g_objOptions.PageLayout.HeaderCodes.Left = cbo.Text
            ElseIf cbo Is Me.cmbHeaderCentre Then
                g_objOptions.PageLayout.HeaderCodes.Center = cbo.Text
            ElseIf cbo Is Me.cmbHeaderRight Then
                g_objOptions.PageLayout.HeaderCodes.Right = cbo.Text
            End If
            UpdatePreview(False, enSupportedLanguages.BASIC)
        End If
    End Sub

#End Region

#Region " Colours "

    ''' <summary>
    ''' Applies the picked colour to every entry selected in lstFontFor, so one pick can recolour
    ''' several fonts. Each colour is stored as an HTML string from ColorTranslator.ToHtml; for
    ''' example, a known colour gives "Red" and FromArgb(255,0,0) gives "#FF0000".
    ''' </summary>
    Private Sub clrFonts_ColorChanged(ByVal sender As Object, ByVal e As Belvenex.ColorPicker.ColorEventArgs) Handles clrFonts.ColorChanged
        ' strFunctionName stays empty, so ShowError is given an empty name for failures here.
        Dim strFunctionName As String = ""

        Try
            Dim itmMult As clsMultipleValues
            Dim fnt As clsFont
            If Not g_LoadingOptions Then
                For Each itmMult In Me.lstFontFor.SelectedItems
                    fnt = g_objOptions.Fonts.Font(itmMult.getID)
                    fnt.Foreground = ColorTranslator.ToHtml(e.color)
                Next
                ' The preview is skipped while g_LoadingFonts is set, so the colours are still
                ' stored but no redraw happens mid-load.
                If Not g_LoadingFonts Then
                    UpdatePreview(False, enSupportedLanguages.BASIC)
                End If
            End If

        Catch ex As System.Exception
            ShowError(ex, strFunctionName)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike font colours, the line colour is stored as a Color value, not an HTML string. Refresh
    ''' then repaints cboLines.
    ''' </summary>
    Private Sub clrLines_ColorChanged(ByVal sender As Object, ByVal e As Belvenex.ColorPicker.ColorEventArgs) Handles clrLines.ColorChanged
        If Not g_LoadingOptions Then
            g_objOptions.Lines.Color = e.color
            Me.cboLines.Refresh()
            UpdatePreview(False, enSupportedLanguages.BASIC)
        End If
    End Sub
    ''' <summary>
    ''' Sets the line colour of every divider selected in lstDividerFor. The combo is repainted
    ''' before the loop, and the preview is skipped while m_LoadingDivider is set.
    ''' </summary>
    Private Sub clrDividerLine_ColorChanged(ByVal sender As Object, ByVal e As Belvenex.ColorPicker.ColorEventArgs) Handles clrDividerLine.ColorChanged
        Dim strFunctionName As String = ""

        Try
            Dim itmMult As clsMultipleValues
            If Not g_LoadingOptions Then
                Me.cboDividerLines.Refresh()
                For Each itmMult In Me.lstDividerFor.SelectedItems
                    g_objOptions.Dividers(itmMult.getID).Line.Color = e.color
                Next
                If Not m_LoadingDivider Then
                    UpdatePreview(False, enSupportedLanguages.BASIC)
                End If
            End If
        Catch ex As System.Exception
            ShowError(ex, strFunctionName)
        End Try
    End Sub

#End Region

#Region " Command Buttons "

    ''' <summary>
    ''' Both the stored coversheet path and the text box change only when the dialog returns OK.
    ''' Cancelling leaves both as they were.
    ''' </summary>
    Private Sub cmdCoversheetFileNameClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' show a dialog to allow the user to select the FileName for the  Coversheet
        With Me.dlgOpenFile
            .ReadOnlyChecked = True
            ' The filter lets the user choose only .rtf or .txt files.
            .Filter = "Coversheet Files (*.rtf, *.txt)|*.rtf;*.txt"
            .Title = "Please select a file to use for the coversheet"
            .FilterIndex = 2
            .RestoreDirectory = True
            .FileName = ""
            If .ShowDialog = DialogResult.OK Then
                g_objOptions.General.CoverSheetFileName = .FileName
                Me.txtCoversheetFileName.Text = .FileName
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same pattern as the coversheet picker, but limited to bmp, gif, jpg and jpeg image files.
    ''' </summary>
    Private Sub cmdWatermarkBitmapFileClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' show a dialog to allow the user to select the FileName for the Watermark
        With Me.dlgOpenFile
            .ReadOnlyChecked = True
            .Filter = "Image Files (*.bmp, *.gif, *.jpg, *.jpeg)|*.bmp;*.gif;*.jpg;*.jpeg"
            .FilterIndex = 2
            .Title = "Please select a bitmap file to use for the watermark"
            .FileName = ""
            .RestoreDirectory = True
            If .ShowDialog = DialogResult.OK Then
                g_objOptions.General.WatermarkBitmapFile = .FileName
                Me.txtWatermarkBitmapFile.Text = .FileName
            End If
        End With
    End Sub

    ''' <summary>
    ''' Saves the options before closing the dialog.
    ''' </summary>
    Private Sub cmdOKClick(ByVal sender As Object, ByVal e As System.EventArgs)
        '------------------------------------------------------------
        ' Purpose : Save all the options & close the dialog
        ''------------------------------------------------------------
        Dim strFunctionName As String = ""

        Try

            ' Sets the trace context before saving, so any trace output is tagged with this
            ' handler.
            g_objTrace.SetContext(COMPONENT_NAME, "cmdOK_Click", "")

            ' The name is set just before the save, so if SaveOptions throws, ShowError reports
            ' "Save options".
            strFunctionName = "Save options"
            g_objOptions.SaveOptions()

            ' Ends ShowDialog, which hides the form rather than disposing it, so the instance
            ' remains for reuse (hiding it alone leaves the owner window disabled under Mono).
            Me.DialogResult = DialogResult.OK

        Catch ex As System.Exception
            ' DialogResult is set only after SaveOptions returns, so a failed save shows the error
            ' and keeps the dialog open.
            ShowError(ex, strFunctionName)

        End Try

    End Sub

    ''' <summary>
    ''' Resets every option to the defaults file after a Yes/No confirmation.
    ''' </summary>
    Private Sub cmdResetDefaultsClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim resp As Long

        resp = MsgBox("Would you like to reset ALL the options on every tab to their defaults values?", MsgBoxStyle.YesNo + MsgBoxStyle.Question)
        If resp = MsgBoxResult.Yes Then
            ' Loads DefaultOptions.xml from the data files folder. ShowOptions and the preview run
            ' only when LoadOptions returns True; on False, nothing on the form is refreshed.
            If g_objOptions.LoadOptions(getDataFilesPath() & "\DefaultOptions.xml", False) Then
                ShowOptions()
                UpdatePreview(False, enSupportedLanguages.BASIC)
            End If
        End If

    End Sub

#End Region

#Region " Device / Printer "

    ''' <summary>
    ''' Stores the chosen printer by name. This handler does not rebuild the paper size list.
    ''' </summary>
    Private Sub cmbDevice_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDevice.SelectedIndexChanged
        If Not g_LoadingOptions Then
            g_objOptions.Printer.Device = Me.cmbDevice.SelectedItem.ToString
        End If

    End Sub

    ''' <summary>
    ''' Fills the printer list once and rebuilds the paper size list from
    ''' S1PrintPreviewControl.Document. It then selects the paper size that matches the document's
    ''' current kind.
    ''' </summary>
    Private Sub DeviceChanged()
        Dim strFunctionName As String = ""

        Dim colPrinters As Collection
        Dim i As Integer
        Dim prtSize As System.Drawing.Printing.PaperSize
        Dim objSize As clsMultipleValues
        Dim ConfiguredKind As System.Drawing.Printing.PaperKind

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "DeviceChanged", "")


            With Me.S1PrintPreviewControl.Document
                ' load the printer devices
                If Me.cmbDevice.Items.Count = 0 Then
                    colPrinters = .Printers
                    ' The Collection is 1-based, so the loop runs from 1 to Count.
                    For i = 1 To colPrinters.Count
                        Me.cmbDevice.Items.Add(colPrinters(i))
                    Next
                End If

                ' Paper sizes are listed when a device is present; with none the paper list is
                ' left as it was.
                If Me.cmbDevice.Items.Count > 0 Then

                    ' get the available paper sizes
                    Me.cmbPaperSizes.Items.Clear()
                    ' Assigning each Kind to the document tests it. A size whose assignment throws
                    ' is reported and left out of the list. The document's own kind is put back
                    ' after the loop, and that is the entry the following loop selects.
                    ConfiguredKind = .PaperKind
                    For Each prtSize In .PaperSizes
                        Try
                            .PaperKind = prtSize.Kind
                            Me.cmbPaperSizes.Items.Add(New clsMultipleValues(prtSize.PaperName, prtSize.Kind))
                        Catch exErr As Exception
                            ' Each failing size shows its own message box with the full exception
                            ' text, so several bad sizes give several boxes.
                            MsgBox(exErr.ToString)
                        End Try
                    Next
                    .PaperKind = ConfiguredKind
                    ' Picks the first list entry whose ID equals the restored kind. For example,
                    ' with Letter and A4 listed and A4 configured, index 1 is selected. If no
                    ' entry matches, the list stays with nothing selected after the earlier Clear.
                    For i = 0 To Me.cmbPaperSizes.Items.Count - 1
                        objSize = Me.cmbPaperSizes.Items(i)
                        If .PaperKind = objSize.getID Then
                            Me.cmbPaperSizes.SelectedIndex = i
                            Exit For
                        End If

                    Next
                End If
            End With
        Catch ex As Exception
            ShowError(ex, strFunctionName)
        End Try
    End Sub


#End Region

#Region " Paper Size "
    ''' <summary>
    ''' Stores the selected entry's ID, which DeviceChanged set to its PaperKind, not the paper
    ''' name. It then refreshes the preview.
    ''' </summary>
    Private Sub cmbPaperSizesSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim objSelected As clsMultipleValues

        ' get the selected paper size name
        If Not g_LoadingOptions Then

            objSelected = CType(Me.cmbPaperSizes.SelectedItem, clsMultipleValues)

            g_objOptions.Printer.PaperSize = objSelected.getID
            UpdatePreview(False, enSupportedLanguages.BASIC)
        End If

    End Sub


#End Region

#Region " Bitmaps "


    ''' <summary>
    ''' The folder dialog opens at the stored bitmap directory and offers no New Folder button.
    ''' </summary>
    Private Sub cmdbmFormBitmapDirectoryClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim strFolder As String = ""

        With Me.dlgBrowseFolder
            .Description = "Please select a folder that contains the bitmaps"
            .ShowNewFolderButton = False
            .SelectedPath = g_objOptions.Bitmaps.Directory
            If .ShowDialog = DialogResult.OK Then
                strFolder = .SelectedPath
            End If
        End With
        ' A cancelled dialog leaves strFolder empty, so the stored directory and text box change
        ' only on OK.
        If Not (strFolder = "") Then
            ' The text box and the stored directory are updated together, so they stay in step.
            Me.txtbmformbitmapsdirectory.Text = strFolder
            g_objOptions.Bitmaps.Directory = strFolder
        End If

    End Sub

#End Region


#Region " Form level "
    ''' <summary>
    ''' On a form shown with ShowDialog, Close ends the dialog with DialogResult.Cancel unless a
    ''' result was already set.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' simply close the form
        Me.Close()
    End Sub
#End Region

#Region " Fonts "
    ''' <summary>
    ''' Switches between the IDE editor's fonts and the program's own fonts. The form is disabled
    ''' and shows a wait cursor while the fonts reload, which blocks input during the work.
    ''' </summary>
    Private Sub chkUseEditorFonts_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUseEditorFonts.CheckedChanged
        If Not g_LoadingOptions Then
            g_objOptions.General.UseEditorFonts = Me.chkUseEditorFonts.Checked
            Me.Cursor = Cursors.WaitCursor
            Me.Enabled = False
            ' When editor fonts are used, the copy button is disabled because the editor fonts are
            ' already loaded. Turning the option off reloads the program's fonts and saves the
            ' options at once.
            If Me.chkUseEditorFonts.Checked Then
                g_objOptions.LoadEditorFontsAndColors()
                Me.cmdCopyIDEEditorFonts.Enabled = False
            Else
                Me.cmdCopyIDEEditorFonts.Enabled = True
                g_objOptions.LoadFonts()
                g_objOptions.SaveOptions()
            End If
            ' Item(0) requires lstFontFor to have at least one entry. The font boxes are refreshed
            ' only when exactly one entry is selected.
            Dim SelectedItem As clsMultipleValues = Me.lstFontFor.Items.Item(0)
            If Me.lstFontFor.SelectedItems.Count = 1 Then
                SelectedItem = Me.lstFontFor.SelectedItem
                ShowFontsFor(SelectedItem.getID, True)
            End If
            Me.Enabled = True
            Me.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Copies the IDE editor's fonts and colours into the options and shows them: the selected
    ''' font in the font boxes, and the sample.
    ''' </summary>
    Private Sub cmdCopyIDEEditorFonts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCopyIDEEditorFonts.Click
        Dim SelectedItem As clsMultipleValues

        Me.Cursor = Cursors.WaitCursor
        g_objOptions.LoadEditorFontsAndColors()
        Me.Cursor = Cursors.Default
        ' With exactly one font entry selected, ShowFontsFor shows it; with none or several, only
        ' the preview is redrawn.
        If Me.lstFontFor.SelectedItems.Count = 1 Then
            SelectedItem = Me.lstFontFor.SelectedItem
            ShowFontsFor(SelectedItem.getID, True)
        Else
            UpdatePreview(False, enSupportedLanguages.BASIC)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Stores the divider kind for the single selected divider and shows or hides the line settings
    ''' to match. It does nothing when zero or several dividers are selected, or while either
    ''' loading flag is set.
    ''' </summary>
    Private Sub DividerCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not g_LoadingOptions And Not m_LoadingDivider Then
            Dim DividerNo As enDividers
            Dim objSelected As clsMultipleValues = Me.lstDividerFor.SelectedItem
            If (Me.lstDividerFor.SelectedItems.Count = 1) Then
                DividerNo = objSelected.getID
                ' Only the button that became checked acts. The event from the button being
                ' unchecked falls through with no change.
                If sender Is Me.rbtnDividerNone Then
                    If Me.rbtnDividerNone.Checked Then
                        g_objOptions.Dividers(DividerNo).Kind = enDividerKind.DIVIDER_NONE
                        Me.grpDividerLineAttributes.Visible = False
                        If Not m_LoadingDivider Then
                            UpdatePreview(False, enSupportedLanguages.BASIC)
                        End If
                    End If
                ElseIf sender Is Me.rbtnDividerLine Then
                    If Me.rbtnDividerLine.Checked Then
                        g_objOptions.Dividers(DividerNo).Kind = enDividerKind.DIVIDER_LINE
                        Me.grpDividerLineAttributes.Visible = True
                        ' Switching to a line divider loads that divider's stored thickness and
                        ' colour into the line controls before the preview is redrawn.
                        With g_objOptions.Dividers(DividerNo)
                            Me.cboDividerLines.Text = CStr(.Line.Thickness)
                            Me.clrDividerLine.Color = .Line.Color
                            cboDividerLines.Refresh()
                            If Not m_LoadingDivider Then
                                UpdatePreview(False, enSupportedLanguages.BASIC)
                            End If
                        End With
                    End If
                End If

            End If
        End If
    End Sub

#Region " Resizing "
    ''' <summary>
    ''' On every resize, shrinks tbMain's tab headers to 1×1 and adds 10 to its current height. For
    ''' example, a height of 400 becomes 410 unless layout resets it.
    ''' </summary>
    Private Sub frmOptions_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Me.tbMain.ItemSize = New Size(1, 1)
        Me.tbMain.Height = Me.tbMain.Height + 10
    End Sub
#End Region

End Class
