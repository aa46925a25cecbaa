Imports S1PrintPreviewControl

''' <summary>The Custom Selection tool window (ShowCustomSelectionWindow, ctlCustomSelection).</summary>
Public Class CustomSelectionTests

    ''' <summary>The node reached from the solution's node through the texts given.</summary>
    Private Shared Function Node(ByVal tree As TreeView, ByVal ParamArray texts() As String) As TreeNode
        ' Starts from the first root node, which is the solution's, and steps down one level per
        ' text by exact match; First throws when a level has no such child, and that fails the
        ' test.
        Dim ndx As TreeNode = tree.Nodes(0)
        For Each s As String In texts
            ndx = ndx.Nodes.Cast(Of TreeNode).First(Function(n) n.Text = s)
        Next
        Return ndx
    End Function

    <Fact>
    Public Sub WindowShowsTheSolutionTreeAndPreviewsJustTheCheckedFilesAndProcedure()
        ' A snapshot of the forms already open, so that the cleanup after the Using block closes
        ' only the forms this test left behind.
        Dim formsBefore As New List(Of Form)(Application.OpenForms.Cast(Of Form))
        Using boxes As New ModalCloser
            Dim ide As devenv.IDE = StartIDE()
            Assert.True(ide.ExecuteCommand("VSNETcodePrint2005_CustomSelection"))
            ' The command runs, its window is hidden, then the command runs again: the assertions
            ' require the second run to show the same window again rather than add a second one,
            ' so Count stays 1.
            ide.Host.Windows.Item(1).Visible = False
            Assert.True(ide.ExecuteCommand("VSNETcodePrint2005_CustomSelection"))
            Assert.Equal(1, ide.Host.Windows.Count)
            Assert.True(ide.Host.Windows.Item(1).Visible)

            Dim ctl As ctlCustomSelection = CType(ide.Host.Windows.Item(1).Object, ctlCustomSelection)
            Dim tree As TreeView = ctl.trwSolution
            Assert.Equal("Sample", tree.Nodes(0).Text)
            Assert.Equal({"VbApp", "CsLib"}, tree.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            Node(tree, "VbApp", "Module1.vb", "Tools", "Module1", "Twice").Checked = True
            Node(tree, "VbApp", "Helpers", "Util.vb").Checked = True
            Node(tree, "CsLib", "Class1.cs").Checked = True
            ctl.cmdPreview.PerformClick()

            ' The pages of code name their item in the header's third part.
            Dim doc As S1PrintDocument = g_objCodeProcessor.Document
            ' Page texts without the table of contents and index pages; Assert.Equal on sequences
            ' compares lengths too, so exactly three code pages are expected, one per checked
            ' file, in tree order.
            Dim aCode As List(Of String) = Enumerable.Range(0, doc.Pages.Count).Select(Function(i) doc.Pages(i).Text) _
                .Where(Function(s) Not s.StartsWith("Table of Contents") AndAlso Not s.StartsWith("Index")).ToList
            Assert.Equal({"Module1.vb", "Util.vb", "Class1.cs"}, aCode.Select(Function(s) s.Split(ChrW(10))(2)))
            Assert.Contains("Function Twice", aCode(0))
            Assert.DoesNotContain("Sub Main", aCode(0))

            ' Disconnecting the add-in has to close its tool window, leaving the host's window
            ' list empty, and no modal box may have been recorded during the whole run.
            ide.DisconnectAddIn()
            Assert.Equal(0, ide.Host.Windows.Count)
            Assert.Empty(boxes.Shown)
        End Using
        For Each frm As Form In Application.OpenForms.Cast(Of Form).Except(formsBefore).ToList
            frm.Close()
        Next
    End Sub

End Class
