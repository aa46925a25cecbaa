Option Compare Text

Imports System.Security.Permissions
Imports System.Diagnostics
Imports System.Collections
Imports System.Drawing
Imports C1.C1Preview
Imports S1PrintPreviewControl
Imports S1PrintPreviewControl.S1RenderCanvas

''' <summary>
''' Two-level index. The outer SortedList maps an upper-case first letter to an inner SortedList,
''' which maps each name to an ArrayList of the RenderObjects where it occurs. Render turns this
''' into a C1 RenderIndex.
''' </summary>
Public Class clsIndex

    Private COMPONENT_NAME As String = "clsIndexHandler"
    Const BaseFont As String = "Trebuchet MS"

    ' Sorted list to hold the entries
    ' The key is the first letter of the indexed name

    Private m_IndexList As New Collections.SortedList

    ''' <summary>
    ''' The getter copies only the outer list, so the inner lists are shared with this object. The
    ''' setter keeps the list passed in by reference.
    ''' </summary>
    Public Property IndexList() As Collections.SortedList
        Get
            Dim e As DictionaryEntry
            Dim sl As New SortedList

            ' Create a copy of the list
            For Each e In m_IndexList
                sl.Add(e.Key, e.Value)
            Next

            Return sl
        End Get
        Set(ByVal Value As Collections.SortedList)
            m_IndexList = Value
        End Set
    End Property

    Public Function Contains(ByVal Key As String) As Boolean

        Return m_IndexList.ContainsKey(Key)
    End Function

    Public Function Count() As Integer
        ' Added to process the index entries to be used by
        ' the clients
        Return m_IndexList.Count
    End Function


    ''' <summary>
    ''' Returns the inner SortedList for a letter, or Nothing.
    ''' </summary>
    Public Function Item(ByVal Key As String) As Object
        ' Added to process the index entries to be used by
        ' the clients
        Return m_IndexList(Key)
    End Function


    ''' <summary>
    ''' Adding the same name again appends another occurrence. NameToIndex must not be empty,
    ''' because Chars(0) throws on an empty string.
    ''' </summary>
    Public Sub Add(ByVal NameToIndex As String, ByVal roIndex As RenderObject)

        ' No need to process if generation is NEVER
        If g_objOptions.General.PrintProcedureIndex = enPrintProcedureIndex.pxa_NEVER Then
            Exit Sub
        End If

        ' Get the first letter of the entry
        Dim strFirstLetter As String = NameToIndex.Chars(0)
        ' Upper-casing makes "abc" and "Abc" share the key "A".
        strFirstLetter = strFirstLetter.ToUpper

        ' Names failing this test are not indexed, and nothing is reported.
        If (strFirstLetter Like "[A-z]") Or (NameToIndex.Length > 1 And strFirstLetter = "_") Then

            Dim lst As SortedList

            ' Check if the key exists, otherwise create an entry with that key
            If Not m_IndexList.Contains(strFirstLetter) Then
                ' The inner list is created with the first name for that letter.
                m_IndexList.Add(strFirstLetter, New Collections.SortedList)
            End If
            lst = DirectCast(m_IndexList(strFirstLetter), SortedList)

            Dim al As ArrayList

            ' Check if item is there
            If Not lst.Contains(NameToIndex) Then
                al = New ArrayList
                ' Within one letter, names that differ only in case become separate entries.
                lst.Add(NameToIndex, al)
            Else
                al = DirectCast(lst(NameToIndex), ArrayList)
            End If

            'Now add the render object to this entry
            al.Add(roIndex)
        End If

    End Sub

    Public Sub Clear()
        Me.m_IndexList.Clear()
    End Sub

    Public Sub Remove(ByVal Key As String)
        Me.m_IndexList.Remove(Key)
    End Sub

    Private Sub SetPageHeaderFooter(ByVal canvas As S1RenderCanvas, ByVal HeaderText As String, ByVal FooterText As String, ByVal Columns As Integer, ByVal Landscape As Boolean, ByVal NewPage As Boolean)
        canvas.SetPageHeaderFooter(HeaderText, FooterText, g_objOptions.Style(enSTYLES.PAGE_HEADER, False), Columns, Landscape, NewPage)
    End Sub


    ''' <summary>
    ''' Sets the page header and footer, adds a styled RenderIndex to the canvas, then fills it with
    ''' one entry per name and one occurrence per recorded RenderObject.
    ''' </summary>
    Friend Sub Render(ByRef objRenderCanvas As S1RenderCanvas, ByVal frmPreview As frmPreview)

        Dim strIndex As String
        Dim i As Integer
        Dim occ As IndexEntryOccurrence
        Dim de1, de2 As DictionaryEntry
        Dim lst As SortedList
        Dim al As ArrayList
        Dim ProcName As String = ""
        Dim iep As IndexEntry = Nothing
        Dim objIndex As New RenderIndex
        Dim ro As RenderObject
        Dim target As C1LinkTargetDocumentLocation

        Try
            ' Set the trace message
            g_objTrace.SetContext(COMPONENT_NAME, "Render", "")

            ' Index pages use 3 columns, portrait orientation, and start on a new page.
            SetPageHeaderFooter(objRenderCanvas, "Index|" & GetMacroValue("{Solution Name}") & "|Index", Now.ToString & "|~~~[PageNo~~~] of ~~~[PageCount~~~]|" & GetMacroValue("{Solution Name}"), 3, False, True)

            g_SomeOutputGenerated = True

            'Update the mode
            g_CurrentPrintingMode = enPrinting.PRINTING_PROCEDURE_INDEX
            DoEvents()

            With objIndex
                .HeadingStyle.FontName = BaseFont
                .HeadingStyle.FontSize = 12
                .HeadingStyle.FontBold = True
                .HeadingStyle.TextColor = Color.DarkBlue
                .HeadingStyle.Padding.Top = "2mm"

                ' Set the appearance of individual entries...
                .EntryStyles(0).FontName = BaseFont
                .EntryStyles(0).FontSize = 8
                .EntryStyles(0).TextColor = Color.Black

                ' Show the index on one line
                .RunIn = True
                .PageNumbersAtRight = True
                .FillChar = " "C
            End With
            ' Finally add the index to the canvas
            objRenderCanvas.Children.Add(objIndex)

            ' Start generating the index
            For Each de1 In Me.m_IndexList

                ' Set the starting index to be printed
                strIndex = CType(de1.Key, Char)
                lst = DirectCast(m_IndexList(strIndex), SortedList)
                For Each de2 In lst

                    al = DirectCast(de2.Value, ArrayList)

                    ' Create the index entry

                    iep = New IndexEntry(de2.Key.ToString)
                    objIndex.Entries.Add(iep)

                    For i = 0 To al.Count - 1
                        ro = DirectCast(al(i), RenderObject)
                        ' The link target lets each page number in the index lead to the
                        ' RenderObject's location in the document.
                        target = New C1LinkTargetDocumentLocation(ro)

                        ' Create the occurrence of this procedure
                        occ = New IndexEntryOccurrence(target)
                        iep.Occurrences.Add(occ)

                        If g_fCancelPrinting Then
                            Exit For
                        End If

                        'check if any messages are in the event queue
                        DoEvents()

                    Next

                    'check if any messages are in the event queue
                    DoEvents()

                    If g_fCancelPrinting Then
                        Exit For
                    End If
                Next


                'check if any messages are in the event queue
                DoEvents()

                If g_fCancelPrinting Then
                    Exit For
                End If
            Next

            Exit Sub

        Catch ex As Exception
            ShowError(ex, ProcName)
        End Try

    End Sub

End Class
