' Sets up and drives the options dialog. InitialiseForm builds a navigation tree whose node Tags
' name tab pages, wires the control events to their handlers, and fills the header/footer, font,
' divider, measuring, size and preview-language lists from g_objOptions before showing the stored
' values. NodeSelect turns a chosen node's Tag into the matching tab page; for indenting pages it
' also refreshes that language's editor data and preview. The radio-button handlers write the
' checked choice straight into g_objOptions, and the line spacing and orientation handlers also
' redraw the preview. Every event handler here depends on the shared g_LoadingOptions flag, so
' setup must raise it before filling controls and lower it when done.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Reflection
Imports System.io

Imports system.Drawing.Text

Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills every list and tree on the dialog, then loads the stored options into the controls.
    ''' Any exception is caught, shown through Main.ShowError, and the loading flag is cleared so
    ''' the form still responds to later edits.
    ''' </summary>
    Public Sub InitialiseForm()

      Dim strProcName As String = ""

      Dim thisNode As TreeNode
      Dim newNode As TreeNode



      Dim objInstalledFonts As InstalledFontCollection
      Dim lngFont As Integer

      Dim strValue As String

      Dim colSortedFonts As SortedList

      Dim objFont As clsFont

      Dim myEnum As IDictionaryEnumerator

      Try

        ' Records this component and procedure for tracing before any step that can fail.
        g_objTrace.SetContext(COMPONENT_NAME, "InitialiseForm", "")
        ' Every handler below returns early while this flag is True, so filling lists, setting
        ' SelectedIndex and ShowOptions do not write options back or redraw the preview. It is
        ' cleared at the end of the Try block, or when the setup fails.
        g_LoadingOptions = True

        ToolTips.SetToolTip(Me.cboFontSize, "Fonts for all items will have same size font")

        ' Growing and then shrinking the height by 5 leaves the size unchanged, but it changes the
        ' size twice, so the form's size-change handling runs once setup has begun.
        Me.Height = Me.Height + 5
        Me.Height = Me.Height - 5

        Me.Text = g_ProductDisplayName

        ' Clearing first means a repeated call rebuilds the tree instead of appending a second
        ' copy; the Items.Clear calls below do the same for each list.
        trwOptions.Nodes.Clear()
        ' Setup the treeview to mimic the tab pages
        thisNode = trwOptions.Nodes.Add("Fonts")
        ' ImageIndex and SelectedImageIndex are positions in the tree's image list. Nodes given no
        ' SelectedImageIndex keep the TreeView's default image when selected.
        thisNode.ImageIndex = 3
        thisNode.SelectedImageIndex = 2
        thisNode.Tag = enOptionsTabs.TBMAIN_FONTS
        thisNode = trwOptions.Nodes.Add("Page Layout")
        thisNode.ImageIndex = 3
        thisNode.Tag = enOptionsTabs.TBMAIN_PAGEMARGINS
        With trwOptions.Nodes.Add("Header and Footer")
            .ImageIndex = 3
            .Tag = enOptionsTabs.TBMAIN_HEADER
        End With
        ' This parent node carries the Basic indenting Tag, so clicking the group header opens the
        ' same page as its Basic child.
        thisNode = trwOptions.Nodes.Add("Formatting / Indenting")
        thisNode.ImageIndex = 1
        thisNode.Tag = enOptionsTabs.TBMAIN_BASIC_INDENTING
        ' A language gets a child node only when its flag in g_InstalledLanguages is set. If no
        ' language is installed, the group has no children, but it still opens the Basic page.
        If g_InstalledLanguages.Basic Then
            newNode = thisNode.Nodes.Add("Basic")
            newNode.ImageIndex = 3
            newNode.SelectedImageIndex = 2
            newNode.Tag = enOptionsTabs.TBMAIN_BASIC_INDENTING
        End If
        If g_InstalledLanguages.CSharp Then
            newNode = thisNode.Nodes.Add("C#")
            newNode.ImageIndex = 3
            newNode.SelectedImageIndex = 2
            newNode.Tag = enOptionsTabs.TBMAIN_CSHARP_INDENTING
        End If
        If g_InstalledLanguages.JSharp Then
            newNode = thisNode.Nodes.Add("Visual J#")

            newNode.ImageIndex = 3
            newNode.SelectedImageIndex = 2
            newNode.Tag = enOptionsTabs.TBMAIN_JSHARP_INDENTING
        End If
        If g_InstalledLanguages.HTML Then
            newNode = thisNode.Nodes.Add("HTML")
            newNode.ImageIndex = 3
            newNode.SelectedImageIndex = 2
            newNode.Tag = enOptionsTabs.TBMAIN_HTML_INDENTING
        End If
        ' The CSS node is gated by the HTML flag too, so the HTML and CSS nodes appear together or
        ' not at all.
        If g_InstalledLanguages.HTML Then
            newNode = thisNode.Nodes.Add("CSS")
            newNode.ImageIndex = 3
            newNode.SelectedImageIndex = 2
            newNode.Tag = enOptionsTabs.TBMAIN_CSS_INDENTING
        End If
        With trwOptions.Nodes.Add("Connecting Lines")
            .ImageIndex = 3
            .SelectedImageIndex = 2
            .Tag = enOptionsTabs.TBMAIN_CONNECTING_LINES
        End With
        With trwOptions.Nodes.Add("Line Numbers")
            .ImageIndex = 3
            .SelectedImageIndex = 2
            .Tag = enOptionsTabs.TBMAIN_LINE_NUMBERS
        End With
        With trwOptions.Nodes.Add("Dividers")
            .ImageIndex = 3
            .SelectedImageIndex = 2
            .Tag = enOptionsTabs.TBMAIN_DIVIDERS
        End With
        With trwOptions.Nodes.Add("Bitmaps")
            .ImageIndex = 3
            .SelectedImageIndex = 2
            .Tag = enOptionsTabs.TBMAIN_BITMAPS
        End With
        ' The General parent and its Misc child both carry TBMAIN_MISC, so either node shows the
        ' Misc page.
        With trwOptions.Nodes.Add("General")
            .ImageIndex = 1
            .Tag = enOptionsTabs.TBMAIN_MISC

            thisNode = .Nodes.Add("Misc")
        End With
        With thisNode
            .ImageIndex = 3
            .SelectedImageIndex = 2
            .Tag = enOptionsTabs.TBMAIN_MISC
        End With
        ' thisNode.Parent is the General node, so each Add here makes a sibling of Misc rather
        ' than a grandchild.
        thisNode = thisNode.Parent.Nodes.Add("Coversheet")
        With thisNode
            .ImageIndex = 3
            .SelectedImageIndex = 2
            .Tag = enOptionsTabs.TBMAIN_COVERSHEET
        End With
        thisNode = thisNode.Parent.Nodes.Add("Watermark")
        With thisNode
            .ImageIndex = 3
            .SelectedImageIndex = 2
            .Tag = enOptionsTabs.TBMAIN_WATERMARK
        End With
        thisNode = thisNode.Parent.Nodes.Add("Exclude Folders and Files")
        With thisNode
            .ImageIndex = 3
            .SelectedImageIndex = 2
            .Tag = enOptionsTabs.TBMAIN_EXCLUDE_FILES
        End With

        ' Several controls share one handler, and each handler tells them apart by comparing
        ' sender with specific controls. The wiring happens after the tree is built but before any
        ' list is filled. Events raised during filling are still caught by g_LoadingOptions.
        AddHandler Me.cmbFooterCentre.TextChanged, AddressOf Me.FooterTextChanged
        AddHandler Me.cmbFooterLeft.TextChanged, AddressOf Me.FooterTextChanged
        AddHandler Me.cmbFooterRight.TextChanged, AddressOf Me.FooterTextChanged
        AddHandler Me.cmbHeaderCentre.TextChanged, AddressOf Me.HeaderTextChanged
        AddHandler Me.cmbHeaderLeft.TextChanged, AddressOf Me.HeaderTextChanged
        AddHandler Me.cmbHeaderRight.TextChanged, AddressOf Me.HeaderTextChanged
        AddHandler Me.optBasicIndentStyleBlock.CheckedChanged, AddressOf Me.IndentStyleChanged
        AddHandler Me.optBasicIndentStyleNone.CheckedChanged, AddressOf Me.IndentStyleChanged
        AddHandler Me.optBasicIndentStyleSmart.CheckedChanged, AddressOf Me.IndentStyleChanged
        AddHandler Me.optCSharpIndentStyleBlock.CheckedChanged, AddressOf Me.IndentStyleChanged
        AddHandler Me.optCSharpIndentStyleNone.CheckedChanged, AddressOf Me.IndentStyleChanged
        AddHandler Me.optCSharpIndentStyleSmart.CheckedChanged, AddressOf Me.IndentStyleChanged
        AddHandler Me.optCSSIndentStyleBlock.CheckedChanged, AddressOf Me.IndentStyleChanged
        AddHandler Me.optCSSIndentStyleNone.CheckedChanged, AddressOf Me.IndentStyleChanged
        AddHandler Me.optCSSIndentStyleSmart.CheckedChanged, AddressOf Me.IndentStyleChanged
        AddHandler Me.optHTMLIndentStyleBlock.CheckedChanged, AddressOf Me.IndentStyleChanged
        AddHandler Me.optHTMLIndentStyleNone.CheckedChanged, AddressOf Me.IndentStyleChanged
        AddHandler Me.optHTMLIndentStyleSmart.CheckedChanged, AddressOf Me.IndentStyleChanged
        AddHandler Me.optIndexEndOfProject.CheckedChanged, AddressOf Me.IndexChanged
        AddHandler Me.optIndexEndOfProjectItem.CheckedChanged, AddressOf Me.IndexChanged
        AddHandler Me.optIndexEndOfSolution.CheckedChanged, AddressOf Me.IndexChanged
        AddHandler Me.optIndexNone.CheckedChanged, AddressOf Me.IndexChanged
        AddHandler Me.optJSharpIndentStyleBlock.CheckedChanged, AddressOf Me.IndentStyleChanged
        AddHandler Me.optJSharpIndentStyleNone.CheckedChanged, AddressOf Me.IndentStyleChanged
        AddHandler Me.optJSharpIndentStyleSmart.CheckedChanged, AddressOf Me.IndentStyleChanged
        AddHandler Me.optLineSpacing1Point5.CheckedChanged, AddressOf Me.LineSpacingChanged
        AddHandler Me.optLineSpacingDouble.CheckedChanged, AddressOf Me.LineSpacingChanged
        AddHandler Me.optLineSpacingPoint5.CheckedChanged, AddressOf Me.LineSpacingChanged
        AddHandler Me.optLineSpacingSingle.CheckedChanged, AddressOf Me.LineSpacingChanged
        AddHandler Me.optPortraitOrientation.CheckedChanged, AddressOf Me.OrientationChanged
        AddHandler Me.optPrintQualityDraft.CheckedChanged, AddressOf Me.PrintQualityChanged
        AddHandler Me.optPrintQualityHigh.CheckedChanged, AddressOf Me.PrintQualityChanged
        AddHandler Me.optPrintQualityLow.CheckedChanged, AddressOf Me.PrintQualityChanged
        AddHandler Me.optPrintQualityMedium.CheckedChanged, AddressOf Me.PrintQualityChanged
        AddHandler Me.optResetLineNumbersNever.CheckedChanged, AddressOf Me.ResetLineNumbersChanged
        AddHandler Me.optResetLineNumbersStartOfProcedure.CheckedChanged, AddressOf Me.ResetLineNumbersChanged
        AddHandler Me.optResetLineNumbersStartOfProjectItem.CheckedChanged, AddressOf Me.ResetLineNumbersChanged
        AddHandler Me.rbtnDividerLine.CheckedChanged, AddressOf Me.DividerCheckedChanged
        AddHandler Me.rbtnDividerNone.CheckedChanged, AddressOf Me.DividerCheckedChanged
        AddHandler Me.txtBasicIndentSize.ValueChanged, AddressOf Me.IndentSizeChanged
        AddHandler Me.txtBasicTabSize.ValueChanged, AddressOf Me.TabSizeChanged
        AddHandler Me.txtCSharpIndentSize.ValueChanged, AddressOf Me.IndentSizeChanged
        AddHandler Me.txtCSharpTabSize.ValueChanged, AddressOf Me.TabSizeChanged
        AddHandler Me.txtCSSIndentSize.ValueChanged, AddressOf Me.IndentSizeChanged
        AddHandler Me.txtCSSTabSize.ValueChanged, AddressOf Me.TabSizeChanged
        AddHandler Me.txtJSharpIndentSize.ValueChanged, AddressOf Me.IndentSizeChanged
        AddHandler Me.txtJSharpTabSize.ValueChanged, AddressOf Me.TabSizeChanged
        AddHandler Me.optLandscapeOrientation.CheckedChanged, AddressOf Me.OrientationChanged
        AddHandler Me.optXMLIndentStyleBlock.CheckedChanged, AddressOf Me.IndentStyleChanged
        AddHandler Me.optXMLIndentStyleNone.CheckedChanged, AddressOf Me.IndentStyleChanged
        AddHandler Me.optXMLIndentStyleSmart.CheckedChanged, AddressOf Me.IndentStyleChanged
        AddHandler Me.txtHTMLIndentSize.ValueChanged, AddressOf Me.IndentSizeChanged
        AddHandler Me.txtHTMLTabSize.ValueChanged, AddressOf Me.TabSizeChanged
        AddHandler Me.txtXMLIndentSize.ValueChanged, AddressOf Me.IndentSizeChanged
        AddHandler Me.txtXMLTabSize.ValueChanged, AddressOf Me.TabSizeChanged

        AddHandler Me.lstFontFor.SelectedIndexChanged, AddressOf Me.lstFontForSelectedIndexChanged
        AddHandler Me.lstDividerFor.SelectedIndexChanged, AddressOf Me.lstDividerForSelectedIndexChanged
        AddHandler Me.cmdWatermarkBitmapFile.Click, AddressOf Me.cmdWatermarkBitmapFileClick
        AddHandler Me.cmdResetDefaults.Click, AddressOf Me.cmdResetDefaultsClick
        AddHandler Me.cmdOK.Click, AddressOf Me.cmdOKClick
        AddHandler Me.cmdCoversheetFileName.Click, AddressOf Me.cmdCoversheetFileNameClick
        AddHandler Me.cmdbmFormBitmapDirectory.Click, AddressOf Me.cmdbmFormBitmapDirectoryClick
        AddHandler Me.cmbPaperSizes.SelectedIndexChanged, AddressOf Me.cmbPaperSizesSelectedIndexChanged

        ' Set the header/footer items.
        With cmbHeaderLeft
            ' The left header combo is the master list of fourteen placeholder tokens. The loop
            ' below copies it to the other five combos.
            .Items.Clear()
            .Items.Add("{Solution Name}")
            .Items.Add("{Project Name}")
            .Items.Add("{Project Long Filename}")
            .Items.Add("{Project Short Filename}")
            .Items.Add("{Project Last Modified}")
            .Items.Add("{ProjectItem Name}")
            .Items.Add("{ProjectItem Long Filename}")
            .Items.Add("{ProjectItem Short Filename}")
            .Items.Add("{ProjectItem Last Modified}")
            .Items.Add("{Date}")
            .Items.Add("{Time}")
            .Items.Add("{Datetime}")
            .Items.Add("{Page Number}")
            .Items.Add("{Blank}")
        End With
        cmbHeaderCentre.Items.Clear()
        cmbHeaderRight.Items.Clear()
        cmbFooterLeft.Items.Clear()
        cmbFooterCentre.Items.Clear()
        cmbFooterRight.Items.Clear()
        ' Copying by index keeps the tokens in the same order in all six header and footer combos,
        ' so a given position means the same token everywhere.
        For lngFont = 0 To cmbHeaderLeft.Items.Count - 1
            strValue = cmbHeaderLeft.Items(lngFont)

            cmbHeaderCentre.Items.Add(strValue)
            cmbHeaderRight.Items.Add(strValue)
            cmbFooterLeft.Items.Add(strValue)
            cmbFooterCentre.Items.Add(strValue)
            cmbFooterRight.Items.Add(strValue)
        Next lngFont

        ValidateMargins()

        ' Lists every installed font family name in the font-name combo, in the order the
        ' collection returns them.
        objInstalledFonts = New InstalledFontCollection

        cboFontName.Items.Clear()
        For lngFont = 0 To objInstalledFonts.Families.Length - 1
            cboFontName.Items.Add(objInstalledFonts.Families(lngFont).Name)
        Next lngFont

        ' Setting SelectedIndex here raises SelectedIndexChanged, but
        ' lstDividerForSelectedIndexChanged returns at once while g_LoadingOptions is True.
        With lstDividerFor
            .Items.Clear()
            .Items.Add(New clsMultipleValues("Namespace Header", enDividers.NAMESPACES))
            .Items.Add(New clsMultipleValues("Class/Module Header", enDividers.CLASS_MODULES))
            .Items.Add(New clsMultipleValues("Procedure Header", enDividers.PROCEDURES))
            .SelectedIndex = 0
        End With

        ' The SortedList is keyed by each font's ID, so reading it back by index gives ascending
        ' ID order, whatever order the options dictionary enumerates in.
        colSortedFonts = New System.Collections.SortedList

        lstFontFor.Items.Clear()

        ' NOTE :
        '   IF YOU ADD A NEW LINE HERE, THEN RICH TEXT FORMAT AND HTML MUST BE UPDATED AS WELL !!!
        '   They are arrayed as an array, so each additional line of coding must also be added to these arrays.

        myEnum = g_objOptions.Fonts.GetEnumerator

        ' Just add the keys for rtf and html - no new fonts
        For lngFont = 1 To m_FontKeys.Count
            ' This removes item 1 once for each entry counted when the loop starts. That empties
            ' m_FontKeys, so the keys are rebuilt from scratch on every call.
            m_FontKeys.Remove(1)
        Next

        ' Need to sort all the fonts into the correct order, but to make this easier,
        '   use the ID as the key. This means that they are held in the correct ID order
        While myEnum.MoveNext
            ' Get the next font object in sequence
            objFont = myEnum.Value

            ' Add the key for the dictionary, also used for rtf and html code
            m_FontKeys.Add(objFont.FontFor, objFont.FontFor)

            ' ASP.NET fonts are hidden only when both flags are True. Their keys were already
            ' added to m_FontKeys above, so m_FontKeys can hold more entries than lstFontFor
            ' shows.
            If (objFont.ASPNETFont) And (g_objOptions.General.HideASPNETFontItems) Then
                ' Do not add this to the list.
            Else
                ' SortedList.Add throws on a key that is already present. Two fonts sharing an ID
                ' would therefore end setup in the Catch block.
                colSortedFonts.Add(objFont.ID, objFont)
            End If

        End While

        With lstFontFor
            ' If the fonts are enumerated with IDs 3, 1 and 2, GetByIndex returns IDs 1, 2 and 3
            ' in turn, and the list shows them in that order. Each item pairs the display name
            ' with FontFor, which the font handlers later read back with getID.
            For lngFont = 0 To colSortedFonts.Count - 1
                objFont = colSortedFonts.GetByIndex(lngFont)
                lstFontFor.Items.Add(New clsMultipleValues(objFont.DisplayName, objFont.FontFor))
            Next
            ' If every font is hidden or none exist, the list is empty, and setting SelectedIndex
            ' to 0 would throw. The guard skips the selection in that case.
            If lstFontFor.Items.Count > 0 Then
                .SelectedIndex = 0
            End If
        End With

        With cboBmFileExtensions
            .Items.Clear()
            ' The extension list starts with GIF selected; ShowOptions runs later and may change
            ' the selection.
            .Items.AddRange(New Object() {"GIF", "BMP", "DIB", "JPG", "WWF", "EMF", "ICO", "CUR"})
            .SelectedIndex = 0
        End With

        With cboMeasuringSystem
            .Items.Clear()
            ' Each entry pairs the display text with a short unit code, and Inches is the initial
            ' choice.
            .Items.Add(New clsMultipleValues("Inches", "in"))
            .Items.Add(New clsMultipleValues("Centimeters", "cm"))
            .SelectedIndex = 0
        End With

        With cboFontSize
            .Items.Clear()
            ' Index 2 selects "8", the third entry, as the starting font size.
            .Items.AddRange(New Object() {"6", "7", "8", "9", "10", "11", "12", "14", "18", "20", "26", "28"})
            .SelectedIndex = 2
        End With

        With cboPreviewLanguage
            .Items.Clear()
            .Items.Add(New clsMultipleValues("Basic", enSupportedLanguages.BASIC))
            .Items.Add(New clsMultipleValues("CSharp", enSupportedLanguages.CSHARP))
            .Items.Add(New clsMultipleValues("JSharp", enSupportedLanguages.JSHARP))
            .Items.Add(New clsMultipleValues("HTML", enSupportedLanguages.HTML))
            .Items.Add(New clsMultipleValues("CSS", enSupportedLanguages.CSS))
            ' Maps the stored preview language to its position in the list just built. For
            ' example, HTML selects index 3. Any value not listed here leaves the combo with no
            ' selection after the Clear.
            Select Case g_objOptions.General.PreviewLanguage
                Case enSupportedLanguages.BASIC
                    .SelectedIndex = 0
                Case enSupportedLanguages.CSHARP
                    .SelectedIndex = 1
                Case enSupportedLanguages.JSHARP
                    .SelectedIndex = 2
                Case enSupportedLanguages.HTML
                    .SelectedIndex = 3
                Case enSupportedLanguages.CSS
                    .SelectedIndex = 4
            End Select
        End With

        ' These run while the loading flag is still True, so the control changes made by
        ' ShowOptions do not write back into g_objOptions.
        LoadLines()

        DeviceChanged()

        ShowOptions()

        ' Node 0 is "Fonts", the first node added. The flag is cleared only after this selection
        ' is made.
        trwOptions.SelectedNode = trwOptions.Nodes(0)

        g_LoadingOptions = False
      Catch ex As Exception

        ' Clearing the flag here as well keeps the handlers from staying disabled after a failed
        ' setup.
        g_LoadingOptions = False
        Main.ShowError(ex, strProcName)

      End Try

    End Sub

    ''' <summary>
    ''' Stores the line spacing of the radio button that was just checked. Switching buttons raises
    ''' CheckedChanged on both the old and the new button, so each branch acts only when its button
    ''' is now checked.
    ''' </summary>
    Private Sub LineSpacingChanged(ByVal sender As Object, ByVal e As System.EventArgs)

      If Not g_LoadingOptions Then
        If sender Is optLineSpacingSingle Then
          If optLineSpacingSingle.Checked Then
            ' Spacing is stored as a percentage of single spacing. For example, the 1.5 button
            ' stores 150 and the 0.5 button stores 50.
            g_objOptions.Printer.LineSpacing = 100
            ' The preview is redrawn in the chosen preview language; BASIC only stands in for none.
            UpdatePreview(False, enSupportedLanguages.BASIC)
          End If
        ElseIf sender Is optLineSpacing1Point5 Then
          If optLineSpacing1Point5.Checked Then
            g_objOptions.Printer.LineSpacing = 150
            UpdatePreview(False, enSupportedLanguages.BASIC)
          End If
        ElseIf sender Is optLineSpacingDouble Then
          If optLineSpacingDouble.Checked Then
            g_objOptions.Printer.LineSpacing = 200
            UpdatePreview(False, enSupportedLanguages.BASIC)
          End If
        ElseIf sender Is optLineSpacingPoint5 Then
          If optLineSpacingPoint5.Checked Then
            g_objOptions.Printer.LineSpacing = 50
            UpdatePreview(False, enSupportedLanguages.BASIC)
          End If
        End If

      End If

    End Sub

    ''' <summary>
    ''' Fills both line-count combos with the strings "1" to "5" and a 15-pixel item height.
    ''' BeginUpdate and EndUpdate suspend repainting while the items change.
    ''' </summary>
    Private Sub LoadLines()

      With cboLines
        .BeginUpdate()
        .ItemHeight = 15
        .Items.Clear()
        .Items.Add("1")
        .Items.Add("2")
        .Items.Add("3")
        .Items.Add("4")
        .Items.Add("5")
        .EndUpdate()
      End With

      With cboDividerLines
        .BeginUpdate()
        .ItemHeight = 15
        .Items.Clear()
        .Items.Add("1")
        .Items.Add("2")
        .Items.Add("3")
        .Items.Add("4")
        .Items.Add("5")
        .EndUpdate()
      End With

    End Sub

    ''' <summary>
    ''' Passes the getID value of the newly selected divider entry to ShowDividerFor. Nothing
    ''' happens while options are loading.
    ''' </summary>
    Private Sub lstDividerForSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

      Dim objItem As clsMultipleValues

      If Not g_LoadingOptions Then

        objItem = lstDividerFor.SelectedItem
        ShowDividerFor(objItem.getID)

      End If

    End Sub

    ''' <summary>
    ''' Shows the settings for the chosen font entry, passing False as the second argument, whereas
    ''' NodeSelect passes True.
    ''' </summary>
    Private Sub lstFontForSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

      Dim objItem As clsMultipleValues


      If Not g_LoadingOptions Then

        ' Acts only when exactly one entry is selected, so an empty selection or a multiple
        ' selection changes nothing.
        If lstFontFor.SelectedItems.Count = 1 Then

          objItem = lstFontFor.SelectedItem
          ShowFontsFor(objItem.getID, False)

        End If

      End If


    End Sub

    ''' <summary>
    ''' Switches the tab control to the page named by the node's Tag. Each page is looked up with
    ''' IndexOf, so the result does not depend on the order of the tab pages.
    ''' </summary>
    Private Sub NodeSelect(ByVal thisNode As TreeNode)

      Select Case CType(thisNode.Tag, enOptionsTabs)

        Case enOptionsTabs.TBMAIN_PRINT_QUALITY
        ' A Tag that matches no Case leaves the current tab page unchanged.
        tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_Print_Quality)

        Case enOptionsTabs.TBMAIN_LINE_SPACING
        tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_Line_Spacing)

        Case enOptionsTabs.TBMAIN_BASIC_INDENTING
        ' For indenting pages, the language's editor data is refreshed before the preview is
        ' redrawn in that same language, so the preview uses the refreshed data.
        tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_Basic_Indenting)
        RefreshBasicEditorData()
        UpdatePreview(False, enSupportedLanguages.BASIC)

        Case enOptionsTabs.TBMAIN_CSHARP_INDENTING
        tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_CSharp_Indenting)
        RefreshCSharpEditorData()
        UpdatePreview(False, enSupportedLanguages.CSHARP)

        Case enOptionsTabs.TBMAIN_JSHARP_INDENTING
        tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_JSharp_Indenting)
        RefreshJSharpEditorData()
        UpdatePreview(False, enSupportedLanguages.JSHARP)

        Case enOptionsTabs.TBMAIN_HTML_INDENTING
        tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_HTML_Indenting)
        RefreshHTMLEditorData()
        UpdatePreview(False, enSupportedLanguages.HTML)

        Case enOptionsTabs.TBMAIN_XML_INDENTING
        tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_XML_Indenting)
        RefreshXMLEditorData()
        UpdatePreview(False, enSupportedLanguages.XML)

        Case enOptionsTabs.TBMAIN_CSS_INDENTING
        tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_CSS_Indenting)
        RefreshCSSEditorData()
        UpdatePreview(False, enSupportedLanguages.CSS)

        Case enOptionsTabs.TBMAIN_BITMAPS
        tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_Bitmaps)

        Case enOptionsTabs.TBMAIN_DIVIDERS
        tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_Dividers)

        Case enOptionsTabs.TBMAIN_FONTS
        tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_Fonts)

        ' On the Fonts page, the current font entry is shown again, but only when exactly one
        ' entry is selected.
        If lstFontFor.SelectedItems.Count = 1 Then

          Dim objItem As clsMultipleValues

          objItem = lstFontFor.SelectedItem
          ShowFontsFor(objItem.getID, True)

        End If

        Case enOptionsTabs.TBMAIN_MISC
        tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_Misc)

        Case enOptionsTabs.TBMAIN_HEADER
        tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_HeaderFooter)

        Case enOptionsTabs.TBMAIN_LINE_NUMBERS
        tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_Line_Numbers)

        Case enOptionsTabs.TBMAIN_CONNECTING_LINES
        tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_Connecting_Lines)

        Case enOptionsTabs.TBMAIN_EXCLUDE_FILES
        tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_ExcludeFiles)

        Case enOptionsTabs.TBMAIN_PAGEMARGINS
        tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_PageMargins)

        Case enOptionsTabs.TBMAIN_COVERSHEET
        tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_Coversheet)

        Case enOptionsTabs.TBMAIN_WATERMARK
        tbMain.SelectedIndex = tbMain.TabPages.IndexOf(tbMain_Watermark)

      End Select

    End Sub

    ''' <summary>
    ''' Walks from the given node up to the tree root, giving each node on the way ImageIndex 0. The
    ''' walk stops when Parent returns Nothing, so passing Nothing does nothing.
    ''' </summary>
    Private Sub OpenParent(ByVal node As System.Windows.Forms.TreeNode)

      If node Is Nothing Then
        Exit Sub
      End If

      node.ImageIndex = 0
      OpenParent(node.Parent)

    End Sub

    ''' <summary>
    ''' Stores the checked orientation, shows the picture that matches it, and redraws the preview.
    ''' As with line spacing, only the button being turned on acts.
    ''' </summary>
    Private Sub OrientationChanged(ByVal sender As Object, ByVal e As System.EventArgs)

      If Not g_LoadingOptions Then
        If sender Is optPortraitOrientation Then

          If optPortraitOrientation.Checked Then
            g_objOptions.PageLayout.Orientation = PageOrientationSettings.orPortrait
            ' Exactly one of the two orientation pictures is made visible at a time.
            imgLandscapeOrientation.Visible = False
            imgPortraitOrientation.Visible = True
            UpdatePreview(False, enSupportedLanguages.BASIC)
          End If

        ElseIf sender Is optLandscapeOrientation Then

          If optLandscapeOrientation.Checked Then
            g_objOptions.PageLayout.Orientation = PageOrientationSettings.orLandscape
            imgLandscapeOrientation.Visible = True
            imgPortraitOrientation.Visible = False
            UpdatePreview(False, enSupportedLanguages.BASIC)
          End If

        End If

      End If

    End Sub

    ''' <summary>
    ''' Stores the printer resolution kind for the radio button just checked. Unlike the line
    ''' spacing and orientation handlers, it does not redraw the preview.
    ''' </summary>
    Private Sub PrintQualityChanged(ByVal sender As Object, ByVal e As System.EventArgs)

      If Not g_LoadingOptions Then

        If sender Is optPrintQualityDraft Then

          If optPrintQualityDraft.Checked Then
            ' The choice is held as a System.Drawing.Printing.PrinterResolutionKind value; Draft,
            ' Low, Medium and High each map to the member of the same name.
            g_objOptions.Printer.PrintQuality = Printing.PrinterResolutionKind.Draft
          End If

        ElseIf sender Is optPrintQualityLow Then

          If optPrintQualityLow.Checked Then
            g_objOptions.Printer.PrintQuality = Printing.PrinterResolutionKind.Low
          End If

        ElseIf sender Is optPrintQualityMedium Then

          If optPrintQualityMedium.Checked Then
            g_objOptions.Printer.PrintQuality = Printing.PrinterResolutionKind.Medium
          End If

        ElseIf sender Is optPrintQualityHigh Then

          If optPrintQualityHigh.Checked Then
            g_objOptions.Printer.PrintQuality = Printing.PrinterResolutionKind.High
          End If

        End If

      End If

    End Sub

  End Class
