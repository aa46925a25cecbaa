Imports C1.C1Preview
Imports S1PrintPreviewControl

''' <summary>
''' The table of contents, procedure index, cover sheet and watermark that the code
''' processor lays out around the code (Preview of the current solution through Connect.Exec).
''' </summary>
Public Class TocIndexTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this snapshot holds the forms open before the
    ''' test and lets Dispose close only the ones the test opened.
    ''' </summary>
    Private ReadOnly m_FormsBefore As New List(Of Form)(Application.OpenForms.Cast(Of Form))
    Private ReadOnly m_Boxes As New ModalCloser
    Private m_IDE As devenv.IDE

    Private Function Preview() As S1PrintDocument
        ' Runs the preview command for the current solution by name, then returns the document
        ' held by the global code processor.
        Assert.True(m_IDE.ExecuteCommand("VSNETcodePrint2005_Preview_CurrentSolution"))
        Return g_objCodeProcessor.Document
    End Function

    ''' <summary>The number of the first page whose header names the project item.</summary>
    Private Shared Function PageOf(ByVal doc As S1PrintDocument, ByVal Item As String) As Integer
        For i As Integer = 0 To doc.Pages.Count - 1
            ' The item is looked for on the third line of each page's text; the result is 1-based,
            ' and 0 means no page matched.
            If doc.Pages(i).Text.Split(ChrW(10))(2) = Item Then Return i + 1
        Next
        Return 0
    End Function

    Private Shared Function TempFile(ByVal Name As String) As String
        ' Creates a fixed subfolder of the temp folder if it is absent; it holds the cover and
        ' watermark files that the options point to.
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "VSNETcodePrint2005.Tests.TocIndex")
        Directory.CreateDirectory(sFolder)
        Return Path.Combine(sFolder, Name)
    End Function

    <Fact>
    Public Sub TableOfContentsListsProceduresWithTheirPagesAndOutlinesTheSolution()
        m_IDE = StartIDE(Sub(xml) SetOption(xml, "Options/General", "PrintTOC", "1"))
        Dim doc As S1PrintDocument = Preview()
        Dim sToc As String = doc.Pages(0).Text
        Assert.StartsWith("Table of Contents", sToc)
        ' Each entry is the name, its kind in braces, a dot leader and a page number; Twice must
        ' carry the page that PageOf finds for Module1.vb.
        Assert.Matches("\nTwice \{Function\} \.+" & PageOf(doc, "Module1.vb") & "\n", sToc)
        Assert.Matches("\nGreet \{Function\} \.+" & PageOf(doc, "Class1.cs") & "\n", sToc)
        Assert.Matches("\nShade \{Enum\} \.+" & PageOf(doc, "Util.vb") & "\n", sToc)
        ' The outline tree starts at the solution and puts the VbApp project first beneath it.
        Assert.Equal("Sample", doc.Outlines(0).Text)
        Assert.Equal("VbApp", doc.Outlines(0).Children(0).Text)
        Assert.Empty(m_Boxes.Shown)
    End Sub

    <Fact>
    Public Sub IndexFollowsEachProjectItemOrEndsThePrintoutAsPrintProcedureIndexSays()
        m_IDE = StartIDE()
        ' Set in memory after connecting, so it takes effect without touching options.xml.
        g_objOptions.General.PrintProcedureIndex = enPrintProcedureIndex.pxa_END_OF_PROJECT_ITEM
        Dim doc As S1PrintDocument = Preview()
        Dim n As Integer = PageOf(doc, "Module1.vb")
        ' PageOf is 1-based, so Pages(n) is the page after Module1.vb's first page, where that
        ' item's own index is expected.
        Dim sIndex As String = doc.Pages(n).Text
        Assert.StartsWith("Index", sIndex)
        Assert.Matches("\nTwice +" & n & "\n", sIndex)
        ' Greet lives in Class1.cs, so the index for Module1.vb must not list it.
        Assert.DoesNotContain("Greet", sIndex)

        g_objOptions.General.PrintProcedureIndex = enPrintProcedureIndex.pxa_END_OF_PRINTOUT
        doc = Preview()
        Dim aPages As List(Of String) = Enumerable.Range(0, doc.Pages.Count).Select(Function(i) doc.Pages(i).Text).ToList
        ' At the end of the printout there is exactly one index page, and it is the last one.
        Assert.Single(aPages.Where(Function(s) s.StartsWith("Index")))
        sIndex = aPages.Last
        Assert.StartsWith("Index", sIndex)
        For Each sName As String In {"Main", "Twice", "Form1_Load", "Add", "zeta", "Count"}
            Assert.Matches("\n" & sName & " +\d+\n", sIndex)
        Next
        Assert.Matches("\nGreet +" & PageOf(doc, "Class1.cs") & "\n", sIndex)
        Assert.Empty(m_Boxes.Shown)
    End Sub

    <Fact>
    Public Sub CoverSheetFileIsTheFirstPageOnlyWhenItsOptionIsOn()
        Dim sCover As String = TempFile("cover.txt")
        File.WriteAllText(sCover, "Cover line one" & vbCrLf & "Cover line two")
        m_IDE = StartIDE(Sub(xml)
                             SetOption(xml, "Options/General", "PrintCoversheet", "1")
                             SetOption(xml, "Options/General", "CoverSheetFileName", sCover)
                         End Sub)
        Dim doc As S1PrintDocument = Preview()
        ' The CR LF written into the cover file shows up as a single line feed in the page text.
        Assert.Equal("Cover line one" & vbLf & "Cover line two", doc.Pages(0).Text)
        Assert.StartsWith("Table of Contents", doc.Pages(1).Text)

        ' Turning the option off in memory drops the cover, so the table of contents moves back to
        ' the first page.
        g_objOptions.General.PrintCoversheet = False
        Assert.StartsWith("Table of Contents", Preview().Pages(0).Text)
        Assert.Empty(m_Boxes.Shown)
    End Sub

    <Fact>
    Public Sub WatermarkPictureIsSetOnlyWhenItsOptionIsOn()
        Dim sPicture As String = TempFile("watermark.png")
        ' An all-red 4 by 4 picture means any single pixel identifies the watermark.
        Using bmp As New Bitmap(4, 4)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.Red)
            End Using
            bmp.Save(sPicture, Imaging.ImageFormat.Png)
        End Using
        m_IDE = StartIDE(Sub(xml)
                             SetOption(xml, "Options/General", "PrintWatermark", "1")
                             SetOption(xml, "Options/General", "WatermarkBitmapFile", sPicture)
                         End Sub)
        Dim wm As Bitmap = CType(Preview().PageLayout.Watermark, Bitmap)
        Assert.Equal(Color.Red.ToArgb, wm.GetPixel(1, 1).ToArgb)

        g_objOptions.General.PrintWatermark = False
        ' With the option off, no watermark is set at all.
        Assert.Null(Preview().PageLayout.Watermark)
        Assert.Empty(m_Boxes.Shown)
    End Sub

    ''' <summary>clsIndex.Add keys a name by its upper-case first letter, keeps names differing in
    ''' case apart, and leaves out names that do not start with a letter ("_x" but not "_" alone).</summary>
    <Fact>
    Public Sub IndexGroupsNamesByFirstLetterAndSkipsNamesStartingWithNoLetter()
        m_IDE = StartIDE()
        Dim ix As New clsIndex
        For Each sName As String In {"beta", "alpha", "Alpha", "beta", "_x", "_", "1st", "$y", "[z", "`z"}
            ix.Add(sName, New RenderEmpty)
        Next
        ' alpha and Alpha stay as two separate keys under A, in this order.
        Assert.Equal({"alpha", "Alpha"}, CType(ix.Item("A"), SortedList).Keys.Cast(Of String))
        ' The repeated beta shares one key, whose ArrayList holds both entries.
        Assert.Equal(2, CType(CType(ix.Item("B"), SortedList)("beta"), ArrayList).Count)
        ' Only "_x" creates the "_" group; "_", "1st", "$y", "[z" and "`z" add nothing.
        Assert.Equal({"_", "A", "B"}, ix.IndexList.Keys.Cast(Of String))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disconnects only if the test got as far as starting the IDE.
        If m_IDE IsNot Nothing Then m_IDE.DisconnectAddIn()
        m_Boxes.Dispose()
        ' ToList copies the list before closing, because closing a form changes OpenForms.
        For Each frm As Form In Application.OpenForms.Cast(Of Form).Except(m_FormsBefore).ToList
            frm.Close()
        Next
    End Sub

End Class
