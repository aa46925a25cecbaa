' Keeps the options form's controls and the shared g_objOptions settings in step.
' RecalculateMargins converts the four margin boxes between inches and centimetres and copies the
' results into the settings. The Refresh…EditorData routines, ShowDividerFor and ShowFontsFor go
' the other way: they fill controls from g_objOptions while a loading flag (g_LoadingOptions,
' m_LoadingDivider or g_LoadingFonts) is up. ResetLineNumbersChanged writes a user's choice back
' into the settings and redraws the preview, and the Set… routines select combo entries by value.
' Option Compare Text makes string comparisons case-insensitive, so a measuring system of "IN"
' still matches the "in" case.
Option Compare Text

Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs after MeasuringSystem already holds the new unit, so "in" means the boxes still show
    ''' centimetres and are scaled down, and "cm" means they still show inches and are scaled up.
    ''' Any other value leaves the boxes unconverted, but their values are still copied into the
    ''' settings.
    ''' </summary>
    Private Sub RecalculateMargins()
        Const PROCEDURE_NAME As String = "RecalculateMargins"
        Dim DEFAULT_CONTEXT As String = ""
        Try
            Dim objException As Exception

            g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME, "")

            With g_objOptions.PageLayout.Margins
                Select Case .MeasuringSystem
                    Case "in"
                        ' The Maximum is lowered only after the values are converted: lowered
                        ' first, it would clip a value such as 10 cm to 5 before the conversion.
                        ' 5 in and 12.7 cm are the same limit (5 × 2.54 = 12.7).
                        Try
                            ' 0.394 is a rounded 1/2.54, so a round trip drifts upward: 1 in →
                            ' 2.54 cm → 1.00076 in. Likewise 12.7 cm becomes 5.0038 in, which the
                            ' new maximum of 5 then clips to 5.
                            txtTopMargin.Value = txtTopMargin.Value * 0.394
                        Catch objException
                            ' A failed assignment, such as a result outside the box's range, drops
                            ' only this box to its Minimum, so the other three are still
                            ' converted.
                            txtTopMargin.Value = txtTopMargin.Minimum
                        End Try
                        Try
                            txtBottomMargin.Value = txtBottomMargin.Value * 0.394
                        Catch objException
                            txtBottomMargin.Value = txtBottomMargin.Minimum
                        End Try
                        Try
                            txtLeftMargin.Value = txtLeftMargin.Value * 0.394
                        Catch objException
                            txtLeftMargin.Value = txtLeftMargin.Minimum
                        End Try
                        Try
                            txtRightMargin.Value = txtRightMargin.Value * 0.394
                        Catch objException
                            txtRightMargin.Value = txtRightMargin.Minimum
                        End Try
                        txtTopMargin.Maximum = 5
                        txtBottomMargin.Maximum = 5
                        txtLeftMargin.Maximum = 5
                        txtRightMargin.Maximum = 5
                    ' Here the Maximum is raised before converting. Otherwise 2 in would become
                    ' 5.08 cm, exceed the old limit of 5, fail, and fall back to the Minimum.
                    Case "cm"
                        txtTopMargin.Maximum = 12.7
                        txtBottomMargin.Maximum = 12.7
                        txtLeftMargin.Maximum = 12.7
                        txtRightMargin.Maximum = 12.7
                        Try
                            txtTopMargin.Value = txtTopMargin.Value * 2.54
                        Catch objException
                            txtTopMargin.Value = txtTopMargin.Minimum
                        End Try
                        Try
                            txtBottomMargin.Value = txtBottomMargin.Value * 2.54
                        Catch objException
                            txtBottomMargin.Value = txtBottomMargin.Minimum
                        End Try
                        Try
                            txtLeftMargin.Value = txtLeftMargin.Value * 2.54
                        Catch objException
                            txtLeftMargin.Value = txtLeftMargin.Minimum
                        End Try
                        Try
                            txtRightMargin.Value = txtRightMargin.Value * 2.54
                        Catch objException
                            txtRightMargin.Value = txtRightMargin.Minimum
                        End Try

                End Select
            End With

            ' The settings take the boxes' final values, after conversion, clipping or fallback,
            ' so the stored margins are in the newly chosen unit.
            With g_objOptions
                .PageLayout.Margins.Top = txtTopMargin.Value
                .PageLayout.Margins.Bottom = txtBottomMargin.Value
                .PageLayout.Margins.Left = txtLeftMargin.Value
                .PageLayout.Margins.Right = txtRightMargin.Value
            End With
        Catch objException As Exception
            ShowError(objException, DEFAULT_CONTEXT)
        End Try
    End Sub 'RecalculateMargins

    Private Sub RefreshBasicEditorData()
        Const PROCEDURE_NAME As String = "RefreshBasicEditorData"
        Dim DEFAULT_CONTEXT As String = ""
        ' The caller's flag is kept so that Finally restores it rather than forcing it to False. A
        ' caller that is itself loading therefore keeps its flag up after this returns.
        Dim blnLoading As Boolean = g_LoadingOptions

        Try
            g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME)
            ' Shown with the loading flag up, so the handlers do not write the shown (cached)
            ' values back into the IDE's settings when the page is shown again.
            g_LoadingOptions = True

            ' A style outside the three listed cases leaves all three buttons as they were.
            Select Case g_objOptions.BasicIndentStyle
                Case Main.enIndentStyle.NONE
                    optBasicIndentStyleNone.Checked = True
                    optBasicIndentStyleBlock.Checked = False
                    optBasicIndentStyleSmart.Checked = False
                Case Main.enIndentStyle.BLOCK
                    optBasicIndentStyleNone.Checked = False
                    optBasicIndentStyleBlock.Checked = True
                    optBasicIndentStyleSmart.Checked = False
                Case Main.enIndentStyle.SMART
                    optBasicIndentStyleNone.Checked = False
                    optBasicIndentStyleBlock.Checked = False
                    optBasicIndentStyleSmart.Checked = True
            End Select

            ' The sizes go in through Value: text put in a box would only be taken up when the box
            ' is left, after the flag is down again, and then be written back into the IDE.
            txtBasicIndentSize.Value = g_objOptions.BasicIndentSize
            txtBasicTabSize.Value = g_objOptions.BasicTabSize

        Catch objException As Exception
            ShowError(objException, DEFAULT_CONTEXT)
        Finally
            g_LoadingOptions = blnLoading
        End Try
    End Sub 'RefreshBasicEditorData

    ''' <summary>
    ''' Follows the same steps as RefreshBasicEditorData, including the flag handling and the use of
    ''' Value, but for the C# style and size settings.
    ''' </summary>
    Private Sub RefreshCSharpEditorData()
        Const PROCEDURE_NAME As String = "RefreshCSharpEditorData"
        Dim DEFAULT_CONTEXT As String = ""
        Dim blnLoading As Boolean = g_LoadingOptions

        Try
            g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME)
            g_LoadingOptions = True

            ' As in the Basic routine, a style that matches none of the cases leaves the C#
            ' buttons unchanged.
            Select Case g_objOptions.CSharpIndentStyle
                Case Main.enIndentStyle.NONE
                    optCSharpIndentStyleNone.Checked = True
                    optCSharpIndentStyleBlock.Checked = False
                    optCSharpIndentStyleSmart.Checked = False
                Case Main.enIndentStyle.BLOCK
                    optCSharpIndentStyleNone.Checked = False
                    optCSharpIndentStyleBlock.Checked = True
                    optCSharpIndentStyleSmart.Checked = False
                Case Main.enIndentStyle.SMART
                    optCSharpIndentStyleNone.Checked = False
                    optCSharpIndentStyleBlock.Checked = False
                    optCSharpIndentStyleSmart.Checked = True
            End Select

            txtCSharpIndentSize.Value = g_objOptions.CSharpIndentSize
            txtCSharpTabSize.Value = g_objOptions.CSharpTabSize

        Catch objException As Exception
            ShowError(objException, DEFAULT_CONTEXT)
        Finally
            g_LoadingOptions = blnLoading
        End Try
    End Sub 'RefreshCSharpEditorData

    ''' <summary>
    ''' Same pattern for the CSS settings; the flag is restored in Finally even if ShowError has
    ''' been called.
    ''' </summary>
    Private Sub RefreshCSSEditorData()
        Const PROCEDURE_NAME As String = "RefreshCSSEditorData"
        Dim DEFAULT_CONTEXT As String = ""
        Dim blnLoading As Boolean = g_LoadingOptions

        Try
            g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME)
            g_LoadingOptions = True

            Select Case g_objOptions.CSSIndentStyle
                Case Main.enIndentStyle.NONE
                    optCSSIndentStyleNone.Checked = True
                    optCSSIndentStyleBlock.Checked = False
                    optCSSIndentStyleSmart.Checked = False
                Case Main.enIndentStyle.BLOCK
                    optCSSIndentStyleNone.Checked = False
                    optCSSIndentStyleBlock.Checked = True
                    optCSSIndentStyleSmart.Checked = False
                Case Main.enIndentStyle.SMART
                    optCSSIndentStyleNone.Checked = False
                    optCSSIndentStyleBlock.Checked = False
                    optCSSIndentStyleSmart.Checked = True
            End Select

            txtCSSIndentSize.Value = g_objOptions.CSSIndentSize
            txtCSSTabSize.Value = g_objOptions.CSSTabSize

        Catch objException As Exception
            ShowError(objException, DEFAULT_CONTEXT)
        Finally
            g_LoadingOptions = blnLoading
        End Try
    End Sub 'RefreshCSSEditorData

    ''' <summary>
    ''' Same pattern for the HTML settings and controls.
    ''' </summary>
    Private Sub RefreshHTMLEditorData()
        Const PROCEDURE_NAME As String = "RefreshHTMLEditorData"
        Dim DEFAULT_CONTEXT As String = ""
        Dim blnLoading As Boolean = g_LoadingOptions

        Try
            g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME)
            g_LoadingOptions = True

            Select Case g_objOptions.HTMLIndentStyle
                Case Main.enIndentStyle.NONE
                    optHTMLIndentStyleNone.Checked = True
                    optHTMLIndentStyleBlock.Checked = False
                    optHTMLIndentStyleSmart.Checked = False
                Case Main.enIndentStyle.BLOCK
                    optHTMLIndentStyleNone.Checked = False
                    optHTMLIndentStyleBlock.Checked = True
                    optHTMLIndentStyleSmart.Checked = False
                Case Main.enIndentStyle.SMART
                    optHTMLIndentStyleNone.Checked = False
                    optHTMLIndentStyleBlock.Checked = False
                    optHTMLIndentStyleSmart.Checked = True
            End Select

            txtHTMLIndentSize.Value = g_objOptions.HTMLIndentSize
            txtHTMLTabSize.Value = g_objOptions.HTMLTabSize

        Catch objException As Exception
            ShowError(objException, DEFAULT_CONTEXT)
        Finally
            g_LoadingOptions = blnLoading
        End Try
    End Sub 'RefreshHTMLEditorData

    ''' <summary>
    ''' Same pattern for the J# settings and controls.
    ''' </summary>
    Private Sub RefreshJSharpEditorData()
        Const PROCEDURE_NAME As String = "RefreshJSharpEditorData"
        Dim DEFAULT_CONTEXT As String = ""
        Dim blnLoading As Boolean = g_LoadingOptions

        Try
            g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME)
            g_LoadingOptions = True

            Select Case g_objOptions.JSharpIndentStyle
                Case Main.enIndentStyle.NONE
                    optJSharpIndentStyleNone.Checked = True
                    optJSharpIndentStyleBlock.Checked = False
                    optJSharpIndentStyleSmart.Checked = False
                Case Main.enIndentStyle.BLOCK
                    optJSharpIndentStyleNone.Checked = False
                    optJSharpIndentStyleBlock.Checked = True
                    optJSharpIndentStyleSmart.Checked = False
                Case Main.enIndentStyle.SMART
                    optJSharpIndentStyleNone.Checked = False
                    optJSharpIndentStyleBlock.Checked = False
                    optJSharpIndentStyleSmart.Checked = True
            End Select

            txtJSharpIndentSize.Value = g_objOptions.JSharpIndentSize
            txtJSharpTabSize.Value = g_objOptions.JSharpTabSize

        Catch objException As Exception
            ShowError(objException, DEFAULT_CONTEXT)
        Finally
            g_LoadingOptions = blnLoading
        End Try
    End Sub 'RefreshJSharpEditorData

    ''' <summary>
    ''' Same pattern for the XML settings and controls.
    ''' </summary>
    Private Sub RefreshXMLEditorData()
        Const PROCEDURE_NAME As String = "RefreshXMLEditorData"
        Dim DEFAULT_CONTEXT As String = ""
        Dim blnLoading As Boolean = g_LoadingOptions

        Try
            g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME)
            g_LoadingOptions = True

            Select Case g_objOptions.XMLIndentStyle
                Case Main.enIndentStyle.NONE
                    optXMLIndentStyleNone.Checked = True
                    optXMLIndentStyleBlock.Checked = False
                    optXMLIndentStyleSmart.Checked = False
                Case Main.enIndentStyle.BLOCK
                    optXMLIndentStyleNone.Checked = False
                    optXMLIndentStyleBlock.Checked = True
                    optXMLIndentStyleSmart.Checked = False
                Case Main.enIndentStyle.SMART
                    optXMLIndentStyleNone.Checked = False
                    optXMLIndentStyleBlock.Checked = False
                    optXMLIndentStyleSmart.Checked = True
            End Select

            txtXMLIndentSize.Value = g_objOptions.XMLIndentSize
            txtXMLTabSize.Value = g_objOptions.XMLTabSize

        Catch objException As Exception
            ShowError(objException, DEFAULT_CONTEXT)
        Finally
            g_LoadingOptions = blnLoading
        End Try
    End Sub 'RefreshXMLEditorData

    ''' <summary>
    ''' Shared handler for the three reset-line-number buttons. It acts only outside loading and
    ''' only when the sender is checked, so a button being unchecked during a switch neither writes
    ''' the setting nor redraws the preview.
    ''' </summary>
    Private Sub ResetLineNumbersChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim RadioButton As System.Windows.Forms.RadioButton
        RadioButton = sender

        If Not g_LoadingOptions Then
            If RadioButton.Checked Then
                ' The value is taken from whichever button is checked, not from the sender. The
                ' result is therefore the same no matter which checked button raised the event,
                ' and if none is checked the setting stays unchanged.
                If optResetLineNumbersNever.Checked Then
                    g_objOptions.LineNumbers.ResetOn = Main.enResetLineNumber.RESET_LINE_NUMBER__NEVER
                ElseIf optResetLineNumbersStartOfProcedure.Checked Then
                    g_objOptions.LineNumbers.ResetOn = Main.enResetLineNumber.RESET_LINE_NUMBER_START_OF_PROCEDURE
                ElseIf optResetLineNumbersStartOfProjectItem.Checked Then
                    g_objOptions.LineNumbers.ResetOn = Main.enResetLineNumber.RESET_LINE_NUMBER_START_OF_PROJECT_ITEM
                End If
                ' The preview is redrawn after the new setting is stored, so it can show the new
                ' numbering.
                UpdatePreview(False, Main.enSupportedLanguages.BASIC)
            End If
        End If 'Not g_LoadingOptions Then 
    End Sub 'ResetLineNumbersChanged

    ''' <summary>
    ''' Selects the entry equal to v. The string must match an item as it is stored in cmbDevice's
    ''' list.
    ''' </summary>
    Private Sub SetDevice(ByVal v As String)
        cmbDevice.SelectedItem = v
    End Sub 'SetDevice

    ''' <summary>
    ''' Linear search by getID. After Exit For, idx is the matching index. If the loop runs to the
    ''' end, idx equals Count: with items "in" and "cm" and v of "mm", idx ends at 2, so it is reset
    ''' to 0 and the first entry is chosen.
    ''' </summary>
    Private Sub SetMeasuringSystem(ByVal v As String)
        Dim idx As Integer
        For idx = 0 To cboMeasuringSystem.Items.Count - 1
            Dim o As clsMultipleValues
            o = cboMeasuringSystem.Items.Item(idx)
            If o.getID = v Then
                Exit For
            End If
        Next

        If idx = cboMeasuringSystem.Items.Count Then
            idx = 0
        End If
        ' On an empty list idx is 0, and setting SelectedIndex to 0 would be out of range, so
        ' nothing is selected instead.
        If cboMeasuringSystem.Items.Count > 0 Then
            cboMeasuringSystem.SelectedIndex = idx
        End If
    End Sub 'SetMeasuringSystem

    ''' <summary>
    ''' Same search as SetMeasuringSystem, but getID is compared with the PaperKind value. An
    ''' unknown kind selects the first paper size, and an empty list selects nothing.
    ''' </summary>
    Private Sub SetPaperKind(ByVal v As System.Drawing.Printing.PaperKind)
        Dim idx As Integer
        For idx = 0 To cmbPaperSizes.Items.Count - 1
            Dim o As clsMultipleValues
            o = cmbPaperSizes.Items.Item(idx)
            If o.getID = v Then
                Exit For
            End If
        Next

        If idx = cmbPaperSizes.Items.Count Then
            idx = 0
        End If
        If cmbPaperSizes.Items.Count > 0 Then
            cmbPaperSizes.SelectedIndex = idx
        End If
    End Sub 'SetPaperKind

    ''' <summary>
    ''' Loads one divider's settings from g_objOptions.Dividers into the divider controls.
    ''' m_LoadingDivider is raised for the duration so that code reading it can tell this load apart
    ''' from a user's edit.
    ''' </summary>
    Private Sub ShowDividerFor(ByVal DividerFor As enDividers)
        Const PROCEDURE_NAME As String = "ShowDividerFor"
        Dim DEFAULT_CONTEXT As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME, "")

            Dim Divider As stDivider

            m_LoadingDivider = True

            Divider = g_objOptions.Dividers(DividerFor)
            With Divider
                ' Only DIVIDER_LINE counts as a line; every other kind is shown as None. In that
                ' branch thickness and colour are not loaded, so the hidden attribute controls
                ' keep the values of the divider shown before.
                If .Kind = enDividerKind.DIVIDER_LINE Then
                    rbtnDividerLine.Checked = True
                    rbtnDividerNone.Checked = False
                    grpDividerLineAttributes.Visible = True
                    ' The thickness is put in through Text rather than a list index, and the combo
                    ' is then redrawn so it shows the new thickness at once.
                    cboDividerLines.Text = .Line.Thickness
                    clrDividerLine.Color = .Line.Color
                    cboDividerLines.Refresh()
                Else
                    rbtnDividerLine.Checked = False
                    rbtnDividerNone.Checked = True
                    grpDividerLineAttributes.Visible = False
                End If
            End With

            m_LoadingDivider = False
        Catch objException As Exception
            ShowError(objException, DEFAULT_CONTEXT)
        End Try
    End Sub 'ShowDividerFor

    ''' <summary>
    ''' Shows one font entry's name, size, colour and boldness in the font controls, optionally
    ''' followed by a preview refresh. It does nothing while g_LoadingOptions is up.
    ''' </summary>
    Private Sub ShowFontsFor(ByVal FontFor As String, Optional ByVal RefreshPreview As Boolean = True)
        Const PROCEDURE_NAME As String = "ShowFontsFor"
        Dim DEFAULT_CONTEXT As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, PROCEDURE_NAME, "")

            If Not g_LoadingOptions Then
                Dim Font As clsFont
                Dim Index As Integer
                Dim sFind As String

                g_LoadingFonts = True 'load fonts without raising .SelectedValueChanged events

                Font = g_objOptions.Fonts.Font(FontFor)

                sFind = Trim(Font.Name)
                ' FindString returns the first item that begins with the text, ignoring case, or
                ' -1 when none does. A name such as "Courier" can therefore select "Courier New"
                ' if that comes first, and a missing name clears the selection.
                Index = cboFontName.FindString(sFind)
                cboFontName.SelectedIndex = Index

                ' The size is turned into text and looked up the same way, so a size absent from
                ' the list also leaves cboFontSize with nothing selected.
                sFind = Font.Size
                Index = cboFontSize.FindString(sFind)
                cboFontSize.SelectedIndex = Index

                ' The stored foreground passes through TranslateColor before it is given to the
                ' colour control.
                clrFonts.Color = TranslateColor(Font.Foreground)

                chkFontBold.Checked = Font.Bold

                ' With editor fonts in use, the controls still show the stored font but are
                ' disabled, so they cannot be changed here.
                If g_objOptions.General.UseEditorFonts Then
                    clrFonts.Enabled = False
                    cboFontSize.Enabled = False
                    cboFontName.Enabled = False
                    chkFontBold.Enabled = False
                Else
                    clrFonts.Enabled = True
                    cboFontSize.Enabled = True
                    cboFontName.Enabled = True
                    chkFontBold.Enabled = True
                End If

                ' The flag goes down before the preview is drawn, so later user changes to the
                ' font controls are handled normally.
                g_LoadingFonts = False

                ' Callers that pass False get the controls filled without a preview redraw, which
                ' suits a caller that redraws the preview later itself.
                If RefreshPreview Then
                    UpdatePreview(False, Main.enSupportedLanguages.BASIC)
                End If
            End If
        Catch objException As Exception
            ShowError(objException, DEFAULT_CONTEXT)
        End Try
    End Sub 'ShowFontsFor

End Class 'frmOptions
