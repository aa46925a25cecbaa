'  Class Name: clsOutputExtras
'  Synopsis: What the code processor lays out around the code of an output: the cover sheet, the
'  table of contents (clsTOC), the procedure index (clsIndex) and the watermark.

Imports System.IO
Imports EnvDTE
Imports C1.C1Preview
Imports S1PrintPreviewControl

''' <summary>
''' One for the code processor. Begin takes the document of an output; the code processor then
''' reports each canvas it makes, each project item and code element it lays out, and the end of
''' each project item, project and solution; Finish lays out the table of contents and the index
''' left over. Only the document given to Begin gets these pages (not the options' sample).
''' </summary>
Friend Class clsOutputExtras

    Private Const COMPONENT_NAME As String = "clsOutputExtras"

    ''' <summary>clsTOC keys a Solution Items folder by name, any other item by its file name.</summary>
    Private Const VS_FILE_KIND_FOLDER As String = "{66A26722-8FB5-11D2-AA7E-00C04F688DDE}"

    Private m_TOC As New clsTOC
    Private m_Index As New clsIndex
    Private m_Document As S1PrintDocument
    Private m_FrontAdded As Boolean
    ''' <summary>The canvas the table of contents is laid out on, first in the body but filled last.</summary>
    Private m_TOCCanvas As S1RenderCanvas

    ''' <summary>Starts an output into Document: empty table of contents and index, the watermark.</summary>
    Friend Sub Begin(ByVal Document As S1PrintDocument)
        g_objTrace.SetContext(COMPONENT_NAME, "Begin", "")
        m_Document = Document
        m_FrontAdded = False
        m_TOCCanvas = Nothing
        m_TOC.Clear()
        m_Index.Clear()

        With g_objOptions.General
            If .PrintWatermark AndAlso File.Exists(.WatermarkBitmapFile) Then
                m_Document.PageLayout.Watermark = LoadPicture(.WatermarkBitmapFile)
            Else
                m_Document.PageLayout.Watermark = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Called before the first canvas of code goes into Document: the cover sheet and the canvas
    ''' of the table of contents go first.
    ''' </summary>
    Friend Sub AddFrontPages(ByVal Document As S1PrintDocument)
        If m_FrontAdded OrElse Document IsNot m_Document Then Exit Sub
        m_FrontAdded = True
        g_objTrace.SetContext(COMPONENT_NAME, "AddFrontPages", "")

        AddCoverSheet()
        If g_objOptions.General.PrintTOC Then
            m_TOCCanvas = New S1RenderCanvas
            m_Document.Body.Children.Add(m_TOCCanvas)
        End If
    End Sub

    ''' <summary>
    ''' The cover sheet file as the first page, without header or footer: a picture as it is, an
    ''' RTF file as its text, any other file as text.
    ''' </summary>
    Private Sub AddCoverSheet()
        Dim sFile As String = g_objOptions.General.CoverSheetFileName
        Dim objCanvas As S1RenderCanvas
        Dim objText As C1.C1Preview.Style = g_objOptions.Style(enSTYLES.TEXT, False)

        If Not g_objOptions.General.PrintCoversheet Then Exit Sub
        If sFile Is Nothing OrElse Not File.Exists(sFile) Then
            g_objTrace.LogTrace("No cover sheet file '" & sFile & "'")
            Exit Sub
        End If

        objCanvas = New S1RenderCanvas
        objCanvas.SetPageHeaderFooter("", "", g_objOptions.Style(enSTYLES.PAGE_HEADER, False), 1, False, True)
        Select Case Path.GetExtension(sFile).ToLower(g_enUS)
            Case ".bmp", ".gif", ".jpg", ".jpeg", ".png", ".tif", ".tiff", ".ico", ".emf", ".wmf"
                objCanvas.Children.Add(New RenderImage(LoadPicture(sFile)))
            Case ".rtf"
                Using rtb As New RichTextBox
                    rtb.Rtf = File.ReadAllText(sFile)
                    objCanvas.Children.Add(New RenderText(rtb.Text, objText))
                End Using
            Case Else
                objCanvas.Children.Add(New RenderText(File.ReadAllText(sFile), objText))
        End Select
        m_Document.Body.Children.Add(objCanvas)
    End Sub

    ''' <summary>A copy of the picture in the file, so that the file is not held open.</summary>
    Private Function LoadPicture(ByVal FileName As String) As Image
        Using img As Image = Image.FromFile(FileName)
            Return New Bitmap(img)
        End Using
    End Function

    ''' <summary>
    ''' Anchors the project item laid out on Canvas: its table of contents entry, and entries
    ''' without anchors for its project and solution (clsTOC gives them the first anchor below them).
    ''' </summary>
    Friend Sub AnchorItem(ByVal Canvas As S1RenderCanvas, ByVal Item As ProjectItem)
        Dim ro As RenderEmpty
        Dim Entry As tocEntry

        If Item Is Nothing OrElse m_Document Is Nothing Then Exit Sub
        ro = New RenderEmpty
        Canvas.Children.Add(ro)

        Entry = New tocEntry
        With Entry
            .Kind = CType(Nothing, EnvDTE.vsCMElement)
            .KindName = DecodeProjectItemKind(Item.Kind)
            .Name = Item.Name
            If Item.Kind = VS_FILE_KIND_FOLDER Then
                .Path = Item.ContainingProject.UniqueName & "." & Item.Name
            Else
                .Path = Replace(Replace(Item.FileNames(0), ".", vbTab), "\", ".")
            End If
            .RenderedObject = ro
        End With
        m_TOC.AddParent(Item)
        m_TOC.Add(Entry.Path, Entry, False)
    End Sub

    ''' <summary>
    ''' Anchors a code element starting on Canvas: its table of contents entry (keyed as clsTOC
    ''' looks it up) and, for a procedure, its index entry.
    ''' </summary>
    Friend Sub AnchorElement(ByVal Canvas As S1RenderCanvas, ByVal Element As CodeElement)
        Dim ro As RenderEmpty
        Dim Entry As tocEntry
        Dim objProject As Project
        Dim sRootNamespace As String = ""
        Dim sParameters As String = ""
        Dim sKey As String

        If m_Document Is Nothing Then Exit Sub
        ro = New RenderEmpty
        Canvas.Children.Add(ro)

        If Element.Kind = vsCMElement.vsCMElementFunction OrElse Element.Kind = vsCMElement.vsCMElementProperty Then
            If Element.Name <> "" Then m_Index.Add(Element.Name, ro)
        End If

        objProject = Element.ProjectItem.ContainingProject
        Try
            sRootNamespace = objProject.Properties.Item("RootNamespace").Value.ToString
        Catch ex As Exception
            sRootNamespace = ""
        End Try
        If sRootNamespace.Equals("") Then
            sKey = Element.FullName
        Else
            sKey = After(Element.FullName, sRootNamespace & ".")
        End If
        sKey = objProject.Name & "." & Element.ProjectItem.Name.Replace(".", vbTab) & "." & sKey
        If Element.Kind = vsCMElement.vsCMElementFunction Then
            For Each objParameter As CodeParameter In CType(Element, CodeFunction).Parameters
                If sParameters <> "" Then sParameters &= ", "
                sParameters &= objParameter.Name & " AS " & objParameter.Type.AsString
            Next
            sKey &= "(" & sParameters & ")"
        End If

        Entry = New tocEntry
        With Entry
            .Kind = Element.Kind
            .KindName = Element.Kind.ToString
            .Name = Element.Name
            .Path = sKey
            .RenderedObject = ro
        End With
        m_TOC.Add(Entry.Path, Entry, False)
    End Sub

    ''' <summary>
    ''' The end of a project item, project or solution: when General.PrintProcedureIndex names this
    ''' place, the index of the procedures since the last index follows.
    ''' </summary>
    Friend Sub EndOf(ByVal Place As enPrintProcedureIndex)
        If m_Document Is Nothing Then Exit Sub
        If g_objOptions.General.PrintProcedureIndex = Place Then OutputIndex(Nothing)
    End Sub

    ''' <summary>
    ''' The end of the output: the index of the procedures left (at the end of the printout, or of
    ''' a project or solution the output did not reach the end of), then the table of contents.
    ''' </summary>
    Friend Sub Finish(ByVal Preview As frmPreview)
        If m_Document Is Nothing Then Exit Sub
        g_objTrace.SetContext(COMPONENT_NAME, "Finish", "")
        If g_objOptions.General.PrintProcedureIndex <> enPrintProcedureIndex.pxa_NEVER Then OutputIndex(Preview)
        If m_TOCCanvas IsNot Nothing Then m_TOC.Render(m_Document, m_TOCCanvas, Preview)
        m_Document = Nothing
    End Sub

    Private Sub OutputIndex(ByVal Preview As frmPreview)
        Dim objCanvas As S1RenderCanvas
        If m_Index.Count = 0 Then Exit Sub
        objCanvas = New S1RenderCanvas
        m_Document.Body.Children.Add(objCanvas)
        m_Index.Render(objCanvas, Preview)
        m_Index.Clear()
    End Sub

End Class
