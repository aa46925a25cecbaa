' Event handlers for the options form that copy combo box and check box choices into the shared
' options object g_objOptions, and for some choices refresh the sample through UpdatePreview.
' Every handler that writes a value first checks g_LoadingOptions, so filling the controls from
' saved options does not write back or trigger previews. The font handlers also check
' g_LoadingFonts, and the divider handler checks m_LoadingDivider. The multi-select lists
' lstFontFor and lstDividerFor decide which entries a change applies to, through the getID of each
' selected clsMultipleValues. Two owner-drawn handlers paint each thickness item as a sample line
' in the colour from its matching colour picker.
Option Compare Text

Imports Belvenex.ColorPicker
Imports System.Drawing.Printing
Imports Microsoft.Win32
Imports VBGeneral
Imports System.Runtime.InteropServices

Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents so that Handles clauses elsewhere in the partial class can subscribe to
    ''' its events.
    ''' </summary>
    Public WithEvents chkPrintLineNumbers As System.Windows.Forms.CheckBox

    ' =============================================================================================================
    '                                           Private Methods
    ' =============================================================================================================

#Region "Private Methods - cboBmFileExtensions_SelectedIndexChanged"
    ''' <summary>
    ''' Stores the chosen bitmap file extension. It takes no action while options are being loaded,
    ''' so the value set during loading is not written back.
    ''' </summary>
    Private Sub cboBmFileExtensions_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboBmFileExtensions.SelectedIndexChanged
        '-----------------------------------------------------------------------------------------------------------
        ' PURPOSE: Sets the default value whenever the combobox selection changes
        '-----------------------------------------------------------------------------------------------------------

        If Not g_LoadingOptions Then

            ' The item's own text is stored, so the combo items must be exactly the extension
            ' strings the options expect.
            g_objOptions.Bitmaps.FileExtension = cboBmFileExtensions.SelectedItem.ToString()
        End If
    End Sub
#End Region

#Region "Private Methods - cboDividerLines_DrawItem"
    ''' <summary>
    ''' Paints each thickness item of the divider combo as a framed horizontal line in the current
    ''' divider colour, so the user sees the thickness rather than a number.
    ''' </summary>
    Private Sub cboDividerLines_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cboDividerLines.DrawItem
        '-----------------------------------------------------------------------------------------------------------
        ' PURPOSE: Drawing code to produce images for the divider line combo boxes
        '-----------------------------------------------------------------------------------------------------------

        If e.Index = -1 Then
            ' An index of -1 means there is no item to paint, for example an empty selection area,
            ' so nothing is drawn.
            Exit Sub
        End If

        Dim rect As Rectangle = e.Bounds
        ' The item value is converted implicitly and halved, so a divider item of 4 is drawn with
        ' a 2-pixel pen and an item of 3 with a 1.5-pixel pen. The line lists on cboLines use the
        ' value without halving.
        Dim width As Single = cboDividerLines.Items.Item(e.Index) / 2
        Dim sysPen As Drawing.Pen = New Drawing.Pen(Color.Gray)
        ' The pen takes its colour from clrDividerLine, so the samples always show the colour
        ' currently picked for dividers.
        Dim objPen As Drawing.Pen = New Drawing.Pen(clrDividerLine.Color, width)
        Dim X1, X2, Y1, Y2 As Single

        ' Shrinks the item bounds by 2 on each side for the frame. For example, bounds
        ' (0,0,100,20) become (2,2,96,16).
        rect.Inflate(-2, -2)

        ' A selected item gets a gray frame. An unselected item gets a white frame, which paints
        ' over any gray frame left from an earlier selection.
        If (e.State And DrawItemState.Selected) <> 0 Then
            e.Graphics.DrawRectangle(sysPen, rect)
        Else
            e.Graphics.DrawRectangle(Pens.White, rect)
        End If

        ' Shrinks by another 4 on each side so the line sits inside the frame. Continuing the
        ' example, (2,2,96,16) becomes (6,6,88,8).
        rect.Inflate(-4, -4)

        X1 = rect.X
        X2 = rect.X + rect.Width
        ' The line runs across the full inner width at its vertical middle. In the example it runs
        ' from x 6 to x 94 at y 10.
        Y1 = rect.Y + (rect.Height / 2)
        Y2 = Y1

        e.Graphics.DrawLine(objPen, X1, Y1, X2, Y2)
        ' Both pens are created on every draw call, so both are disposed here. Pens.White is a
        ' shared system pen and is not disposed.
        sysPen.Dispose()
        objPen.Dispose()

        ' The focus rectangle is drawn last so it lies on top of the frame and the line.
        e.DrawFocusRectangle()
    End Sub
#End Region

#Region "Private Methods - cboDividerLines_SelectedIndexChanged"

    ''' <summary>
    ''' Applies the chosen thickness to every divider selected in lstDividerFor, then refreshes the
    ''' preview unless a divider is still being loaded.
    ''' </summary>
    Private Sub cboDividerLines_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDividerLines.SelectedIndexChanged
        '-----------------------------------------------------------------------------------------------------------
        ' PURPOSE: Sets the default value whenever the divider line thickness changes
        '-----------------------------------------------------------------------------------------------------------

        Dim objItem As clsMultipleValues
        Dim strProcName As String = ""

        Try

            If Not g_LoadingOptions Then

                'When multiple entries are selected in the list, update them all
                For Each objItem In lstDividerFor.SelectedItems
                    ' The thickness is passed as the item's text, and each selected divider, found
                    ' by its ID, gets the same value.
                    g_objOptions.Dividers(objItem.getID).Line.Thickness = cboDividerLines.SelectedItem.ToString
                Next

                'Only do this on the last line!  should be only one entry per call
                If m_LoadingDivider = False Then
                    ' While m_LoadingDivider is True the preview is not refreshed, which avoids a
                    ' redraw for every control set while a divider is loaded. The BASIC language
                    ' is passed for the sample.
                    Call UpdatePreview(False, enSupportedLanguages.BASIC)
                End If
            End If

        Catch ex As Exception
            ' strProcName stays empty, so ShowError receives the exception without a procedure
            ' name.
            Call ShowError(ex, strProcName)
        End Try

    End Sub
#End Region

#Region "Private Methods - cboFontName_MouseMove"

    ''' <summary>
    ''' The handler has no body, so mouse movement over the font combo does nothing.
    ''' </summary>
    Private Sub cboFontName_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cboFontName.MouseMove
    End Sub

#End Region

#Region "Private Methods - cboFontName_SelectedIndexChanged"

    ''' <summary>
    ''' Sets the font name on each font selected in lstFontFor, then on every font that is not
    ''' individually set, then refreshes the preview. Unlike the size handler, the name always flows
    ''' down to fonts that are not individually set.
    ''' </summary>
    Private Sub cboFontName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboFontName.SelectedIndexChanged
        '-----------------------------------------------------------------------------------------------------------
        ' PURPOSE: Sets the default values whenever the font name changes
        '-----------------------------------------------------------------------------------------------------------

        Dim objItem As clsMultipleValues
        Dim objFont As clsFont
        Dim objOtherFont As clsFont
        Dim i As Integer

        If Not g_LoadingOptions Then
            If Not g_LoadingFonts Then
                ' Each selected entry's ID looks up its clsFont, and that font's Name is
                ' overwritten, whether or not it is individually set.
                For Each objItem In lstFontFor.SelectedItems()
                    objFont = g_objOptions.Fonts.Font(objItem.getID)

                    objFont.Name = cboFontName.Text
                Next

                'Flown down to fonts that are not individually set
                For i = 1 To m_FontKeys.Count
                    ' m_FontKeys is read with 1-based indexes from 1 to Count. Every key is
                    ' visited, and only fonts with IndividuallySet False take the new name.
                    objOtherFont = g_objOptions.Fonts.Font(m_FontKeys.Item(i))

                    If Not objOtherFont.IndividuallySet Then
                        objOtherFont.Name = cboFontName.Text
                    End If
                Next

                If Not g_LoadingFonts Then
                    ' By this point g_LoadingFonts is already known to be False, so the preview
                    ' refreshes once after all fonts have been updated.
                    Call UpdatePreview(False, enSupportedLanguages.BASIC)
                End If
            End If
        End If
    End Sub

#End Region

#Region "Private Methods - cboFontSize_SelectedIndexChanged"
    ''' <summary>
    ''' Sets the font size on the selected fonts, and in some cases on every font that is not
    ''' individually set, then refreshes the preview. Errors are reported through ShowError.
    ''' </summary>
    Private Sub cboFontSize_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboFontSize.SelectedIndexChanged
        '-----------------------------------------------------------------------------------------------------------
        ' PURPOSE: Sets the default values whenever the font size changes
        '-----------------------------------------------------------------------------------------------------------

        Dim objItem As clsMultipleValues
        Dim objFont As clsFont
        Dim objOtherFont As clsFont
        Dim i As Integer

        Dim strProcName As String = ""

        Try
            ' Records the component and method name with the trace object before any work, so
            ' trace output from later calls is tagged with this handler.
            g_objTrace.SetContext(COMPONENT_NAME, "cboFontSize_SelectedIndexChanged", "")

            If Not g_LoadingOptions Then
                If Not g_LoadingFonts Then

                    ' When no font is selected the loop never runs and objFont stays Nothing. The
                    ' size then flows down to every font that is not individually set.
                    objFont = Nothing

                    ' Loop through each item in the Items Selected Collection in the Fonts listbox
                    For Each objItem In lstFontFor.SelectedItems()
                        ' After the loop, objFont holds the last selected font, and only that font
                        ' decides whether the size flows down.
                        objFont = g_objOptions.Fonts.Font(objItem.getID)

                        'Set the selected font size property
                        objFont.Size = cboFontSize.Text
                    Next
                    'flow down to fonts that are not individually set
                    If objFont Is Nothing OrElse Not objFont.IndividuallySet Then
                        ' The flow-down runs only when no font is selected or the last selected
                        ' font is not individually set. For example, if that font is individually
                        ' set, only the selected fonts change, and the other fonts keep their
                        ' sizes.
                        For i = 1 To m_FontKeys.Count
                            objOtherFont = g_objOptions.Fonts.Font(m_FontKeys.Item(i))

                            If Not objOtherFont.IndividuallySet Then
                                objOtherFont.Size = cboFontSize.Text
                            End If
                        Next
                    End If

                End If

                ' This refresh sits outside the flow-down branch, so the preview refreshes whether
                ' or not the size flowed down.
                If Not g_LoadingFonts Then
                    Call UpdatePreview(False, enSupportedLanguages.BASIC)
                End If
            End If

        Catch ex As Exception

            ' strProcName is never filled in, so the error is reported without a procedure name.
            Call ShowError(ex, strProcName)
        End Try
    End Sub
#End Region

#Region "Private Methods - cboLines_DrawItem"

    ''' <summary>
    ''' Paints each item of the line-thickness combo the same way as the divider combo, using the
    ''' colour from clrLines.
    ''' </summary>
    Private Sub cboLines_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cboLines.DrawItem
        '-----------------------------------------------------------------------------------------------------------
        ' PURPOSE: Drawing code to produce images for the line combo boxes
        '-----------------------------------------------------------------------------------------------------------

        If e.Index = -1 Then
            Exit Sub
        End If

        Dim rect As Rectangle = e.Bounds
        ' The item value is used as the pen width without halving, so an item of 2 draws a 2-pixel
        ' line.
        Dim width As Single = cboLines.Items.Item(e.Index)
        Dim sysPen As Drawing.Pen = New Drawing.Pen(Color.Gray)
        ' The sample colour follows clrLines, the picker for general lines, not the divider
        ' colour.
        Dim objPen As Drawing.Pen = New Drawing.Pen(clrLines.Color, width)
        Dim X1, X2, Y1, Y2 As Single

        rect.Inflate(-2, -2)

        If (e.State And DrawItemState.Selected) <> 0 Then
            e.Graphics.DrawRectangle(sysPen, rect)
        Else
            e.Graphics.DrawRectangle(Pens.White, rect)
        End If

        rect.Inflate(-4, -4)

        X1 = rect.X
        X2 = rect.X + rect.Width
        Y1 = rect.Y + (rect.Height / 2)
        Y2 = Y1

        e.Graphics.DrawLine(objPen, X1, Y1, X2, Y2)
        sysPen.Dispose()
        objPen.Dispose()

        e.DrawFocusRectangle()
    End Sub
#End Region

#Region "Private Methods - cboLines_SelectedIndexChanged"

    Private Sub cboLines_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLines.SelectedIndexChanged
        '-----------------------------------------------------------------------------------------------------------
        ' PURPOSE: Sets the default value whenever the line thickness changes
        '-----------------------------------------------------------------------------------------------------------

        If Not g_LoadingOptions Then
            ' There is a single line setting, so no list selection is involved: the item's text is
            ' stored as the thickness.
            g_objOptions.Lines.Thickness = cboLines.SelectedItem.ToString
            ' Refreshes the preview at once so the new thickness can be seen.
            Call UpdatePreview(False, enSupportedLanguages.BASIC)
        End If

    End Sub
#End Region

#Region "Private Methods - cboMeasuringSystem_SelectedIndexChanged"
    ''' <summary>
    ''' Stores the measuring system chosen in the combo, then converts the margins and refreshes the
    ''' preview.
    ''' </summary>
    Private Sub cboMeasuringSystem_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboMeasuringSystem.SelectedIndexChanged
        '-----------------------------------------------------------------------------------------------------------
        ' PURPOSE: Sets the default value whenever the measuring system changes
        '-----------------------------------------------------------------------------------------------------------
        Dim objItem As clsMultipleValues

        If Not g_LoadingOptions Then
            ' The combo items are clsMultipleValues, and the stored value is the ID of the
            ' selected item, not its display text.
            objItem = cboMeasuringSystem.SelectedItem
            g_objOptions.PageLayout.Margins.MeasuringSystem = objItem.getID

            ' RecalculateMargins runs before UpdatePreview, so the preview is drawn with margins
            ' already recalculated for the new measuring system.
            Call RecalculateMargins()
            Call UpdatePreview(False, enSupportedLanguages.BASIC)
        End If

    End Sub
#End Region

#Region "Private Methods - chkRenderCoversheet_CheckedChanged"
    Private Sub chkRenderCoversheet_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRenderCoversheet.CheckedChanged
        '-----------------------------------------------------------------------------------------------------------
        ' PURPOSE: Sets the default value whenever the checkbox state changes
        '-----------------------------------------------------------------------------------------------------------

        If Not g_LoadingOptions Then
            ' Only stores the flag; the preview is not refreshed for this option.
            g_objOptions.General.PrintCoversheet = chkRenderCoversheet.Checked
        End If
    End Sub
#End Region

#Region "Private Methods - chkRenderWatermark_CheckedChanged"

    Private Sub chkRenderWatermark_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRenderWatermark.CheckedChanged
        '-----------------------------------------------------------------------------------------------------------
        ' PURPOSE: Sets the default value whenever the checkbox state changes
        '-----------------------------------------------------------------------------------------------------------

        If Not g_LoadingOptions Then
            ' Only stores the flag; the preview is not refreshed for this option.
            g_objOptions.General.PrintWatermark = chkRenderWatermark.Checked
        End If
    End Sub

#End Region

#Region "Private Methods - chkbmIncludeFormBitmaps_CheckedChanged"
    Private Sub chkbmIncludeFormBitmaps_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkbmIncludeFormBitmaps.CheckedChanged
        '--------------------------------------------------------------------------------------------------------------------
        ' PURPOSE: Sets the default value whenever the checkbox state changes
        '--------------------------------------------------------------------------------------------------------------------

        If Not g_LoadingOptions Then
            ' Stores whether form bitmaps are included; no preview refresh follows.
            g_objOptions.Bitmaps.IncludeBitmaps = chkbmIncludeFormBitmaps.Checked
        End If
    End Sub

#End Region

#Region "Private Methods - chkBasicFormatSourceCode_CheckedChanged"
    'EIR10709: New indenting code
    Private Sub chkBasicFormatSourceCode_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBasicFormatSourceCode.CheckedChanged
        '-----------------------------------------------------------------------------------------------------------
        ' PURPOSE: Sets the default value whenever the checkbox state changes
        '-----------------------------------------------------------------------------------------------------------

        If Not g_LoadingOptions Then
            ' Only the Basic indenting entry is affected by this check box.
            g_objOptions.Indenting.Basic.FormatSourceCode = chkBasicFormatSourceCode.Checked

        End If
    End Sub

#End Region

#Region "Private Methods - chkCSharpFormatSourceCode_CheckedChanged"
    'EIR10709: New indenting code
    Private Sub chkCSharpFormatSourceCode_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCSharpFormatSourceCode.CheckedChanged
        '-----------------------------------------------------------------------------------------------------------
        ' PURPOSE: Sets the default value whenever the checkbox state changes
        '-----------------------------------------------------------------------------------------------------------

        If Not g_LoadingOptions Then
            ' Only the C# indenting entry is affected by this check box.
            g_objOptions.Indenting.CSharp.FormatSourceCode = chkCSharpFormatSourceCode.Checked

        End If
    End Sub
#End Region

#Region "Private Methods - chkCSSFormatSourceCode_CheckedChanged"

    ''' <summary>
    ''' Stores the CSS formatting flag and warns when formatting is turned on while the editor's CSS
    ''' indent style is None.
    ''' </summary>
    Private Sub chkCSSFormatSourceCode_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCSSFormatSourceCode.CheckedChanged
        '-----------------------------------------------------------------------------------------------------------
        ' PURPOSE: Sets the default value whenever the checkbox state changes
        '-----------------------------------------------------------------------------------------------------------

        If Not g_LoadingOptions Then
            ' The flag is stored before the check below, so the warning reflects the new state and
            ' appears only when formatting is being turned on.
            g_objOptions.Indenting.CSS.FormatSourceCode = chkCSSFormatSourceCode.Checked
            'EIR10709: Check whether they are using smart indenting
            If g_objOptions.Indenting.CSS.FormatSourceCode = True AndAlso g_objOptions.CSSIndentStyle = EnvDTE.vsIndentStyle.vsIndentStyleNone Then
                ' The message box is only a warning: the setting stays on whatever the user
                ' answers.
                MsgBox("Your current indenting settings for the CSS Editor are set to 'None'. " & vbNewLine &
                        vbNewLine &
                        "As a result the connecting lines may not be drawn as expected. " & vbNewLine &
                        "If this happens then set the indenting settings to SMART " & vbNewLine &
                        "using the following menu commands: " & vbNewLine &
                        vbNewLine &
                        "Tools|Options|Text Editor|Visual CSS|Tab" _
                , MsgBoxStyle.Exclamation)
            End If
        End If
    End Sub
#End Region

#Region "Private Methods - chkHideASPNETFontItems_CheckedChanged"
    ''' <summary>
    ''' Stores whether ASP.NET font items are hidden, then rebuilds lstFontFor from every font in
    ''' g_objOptions.Fonts, skipping ASP.NET fonts when hiding is on.
    ''' </summary>
    Private Sub chkHideASPNETFontItems_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkHideASPNETFontItems.CheckedChanged
        '-----------------------------------------------------------------------------------------------------------
        ' PURPOSE: Sets the default values whenever the checkbox value changes
        '-----------------------------------------------------------------------------------------------------------

        If Not g_LoadingOptions Then
            ' The flag is stored before the rebuild, because the loop below reads it back from
            ' g_objOptions rather than from the check box.
            g_objOptions.General.HideASPNETFontItems = chkHideASPNETFontItems.Checked
            Dim i As Integer
            ' Added code to sort listbox in ascending order
            Dim colFonts As New SortedList
            Dim objFont As clsFont
            Dim enumFont As IDictionaryEnumerator

            ' The list is cleared and refilled, and afterwards the first entry is selected. That
            ' selection also runs the list's own selection logic, so the font controls follow the
            ' new first entry.
            With lstFontFor

                ' Clear the fonts listbox
                .Items.Clear()

                ' Walks the whole font dictionary, where each Value is a clsFont.
                enumFont = g_objOptions.Fonts.GetEnumerator
                While enumFont.MoveNext
                    objFont = enumFont.Value

                    ' The empty Then branch is what skips a font: an ASP.NET font is left out only
                    ' while hiding is on, and every other font is added under its ID.
                    If objFont.ASPNETFont And g_objOptions.General.HideASPNETFontItems Then

                    Else
                        'Ensure that the collection is sorted correctly
                        colFonts.Add(objFont.ID, objFont)
                    End If
                End While

                'Ensure that the collection is sorted correctly
                For i = 0 To (colFonts.Count - 1)
                    ' GetByIndex returns the fonts in ascending key order, and each one becomes a
                    ' list item that pairs the display name with the FontFor value, which getID
                    ' later returns.
                    objFont = colFonts.GetByIndex(i)

                    ' Add the friendly text to the listbox
                    'Added fonts items to hold the font context to the font name
                    .Items.Add(New clsMultipleValues(objFont.DisplayName, objFont.FontFor))
                Next i

                ' Select the first font
                .SelectedIndex = 0
            End With
        End If
    End Sub

#End Region

#Region "Private Methods - chkHTMLFormatSourceCode_CheckedChanged"
    'EIR10709: New indenting code
    Private Sub chkHTMLFormatSourceCode_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHTMLFormatSourceCode.CheckedChanged
        '-----------------------------------------------------------------------------------------------------------
        ' PURPOSE: Sets the default value whenever the checkbox state changes
        '-----------------------------------------------------------------------------------------------------------

        If Not g_LoadingOptions Then
            ' One check box controls both ASP and HTML formatting, so both entries always hold the
            ' same value after a change.
            g_objOptions.Indenting.ASP.FormatSourceCode = chkHTMLFormatSourceCode.Checked
            ' HTML is written with the same value as ASP just above, which keeps the two entries
            ' in step.
            g_objOptions.Indenting.HTML.FormatSourceCode = chkHTMLFormatSourceCode.Checked

        End If
    End Sub
#End Region

#Region "Private Methods - chkJSharpFormatSourceCode_CheckedChanged"
    'EIR10709: New indenting code
    Private Sub chkJSharpFormatSourceCode_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkJSharpFormatSourceCode.CheckedChanged
        '-----------------------------------------------------------------------------------------------------------
        ' PURPOSE: Sets the default value whenever the checkbox state changes
        '-----------------------------------------------------------------------------------------------------------

        If Not g_LoadingOptions Then
            ' Only the J# indenting entry is affected by this check box.
            g_objOptions.Indenting.JSharp.FormatSourceCode = chkJSharpFormatSourceCode.Checked

        End If
    End Sub
#End Region

#Region "Private Methods - chkKeepProcLinesTogether_CheckedChanged"
    Private Sub chkKeepProcLinesTogether_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkKeepProcLinesTogether.CheckedChanged
        '-----------------------------------------------------------------------------------------------------------------------
        ' PURPOSE: Sets the default value whenever the checkbox state changes
        '-----------------------------------------------------------------------------------------------------------------------

        If Not g_LoadingOptions Then
            ' Only stores the flag; no preview refresh follows.
            g_objOptions.General.KeepProcLinesTogether = chkKeepProcLinesTogether.Checked
        End If
    End Sub

#End Region

#Region "Private Methods - chkMonochromePrinting_CheckedChanged"
    Private Sub chkMonochromePrinting_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMonochromePrinting.CheckedChanged
        '-----------------------------------------------------------------------------------------------------------
        ' PURPOSE: Sets the default value whenever the checkbox state changes
        '-----------------------------------------------------------------------------------------------------------

        If Not g_LoadingOptions Then
            ' ColorMode is stored as the inverse of the check box, so checking Monochrome sets
            ' ColorMode False. The preview is refreshed so the colour change shows.
            g_objOptions.Printer.ColorMode = Not chkMonochromePrinting.Checked
            Call UpdatePreview(False, enSupportedLanguages.BASIC)
        End If
    End Sub

#End Region

#Region "Private Methods - chkOutputCodeInClosedOutlines_CheckedChanged"
    Private Sub chkOutputCodeInClosedOutlines_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOutputCodeInClosedOutlines.CheckedChanged
        '-----------------------------------------------------------------------------------------------------------
        ' PURPOSE: Sets the default value whenever the checkbox state changes
        '-----------------------------------------------------------------------------------------------------------

        If Not g_LoadingOptions Then
            ' Only stores the flag; no preview refresh follows.
            g_objOptions.General.OutputCodeInClosedOutlines = chkOutputCodeInClosedOutlines.Checked
        End If
    End Sub
#End Region

End Class
