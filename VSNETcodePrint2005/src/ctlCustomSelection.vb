'  Class Name: ctlCustomSelection
'  Synopsis: The user control of the Custom Selection tool window: the solution's tree with check
'  boxes, and Print, Preview and Export buttons that output the checked projects, items and code
'  elements.

Imports EnvDTE

''' <summary>
''' Visual Studio creates this control in the tool window ShowCustomSelectionWindow opens, so it
''' is public and has a constructor without parameters. A checked node stands for the nodes below
''' it, except that a file stands only for its code elements (the files below it, such as its
''' designer file, are chosen on their own). Checking a node checks what it stands for; unchecking
''' one unchecks the nodes that stand for it, so that the rest stays chosen on its own.
''' </summary>
Public Class ctlCustomSelection

    Private Const COMPONENT_NAME As String = "ctlCustomSelection"

    ''' <summary>The full name of the solution the tree was read from.</summary>
    Private m_SolutionName As String = Nothing

    ''' <summary>True while the check marks are being set from code.</summary>
    Private m_Checking As Boolean

    ''' <summary>Reads the open solution into the tree, unless the tree already shows it.</summary>
    Friend Sub ShowSolution()
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "ShowSolution", "")
            If g_objDTE.Solution Is Nothing OrElse g_objDTE.Solution.FullName = "" Then
                trwSolution.Nodes.Clear()
                m_SolutionName = Nothing
                Exit Sub
            End If
            If g_objDTE.Solution.FullName = m_SolutionName AndAlso trwSolution.Nodes.Count > 0 Then Exit Sub

            Using frm As New frmSolutionLoader
                frm.LoadSolution(g_objDTE.Solution, trwSolution, False, Nothing)
            End Using
            For Each ndx As TreeNode In trwSolution.Nodes
                For Each ndxProject As TreeNode In ndx.Nodes
                    ndxProject.Expand()
                Next
            Next
            m_SolutionName = g_objDTE.Solution.FullName
        Catch ex As Exception
            ShowError(ex, g_objTrace.Context)
        End Try
    End Sub

    ''' <summary>
    ''' The EnvDTE objects of the checked nodes (Project, ProjectItem, CodeElement) in the tree's
    ''' order, without the nodes a checked node stands for. A checked solution gives its projects.
    ''' </summary>
    Friend Function CheckedItems() As ArrayList
        Dim objChecked As New ArrayList
        For Each ndx As TreeNode In trwSolution.Nodes
            CollectChecked(ndx, objChecked)
        Next
        Return objChecked
    End Function

    Private Sub CollectChecked(ByVal ndx As TreeNode, ByVal Checked As ArrayList)
        Dim NodeInfo As NodeTag = CType(ndx.Tag, NodeTag)
        Dim bStandsFor As Boolean = ndx.Checked AndAlso Not TypeOf NodeInfo.Item Is EnvDTE.Solution
        If bStandsFor Then Checked.Add(NodeInfo.Item)
        For Each ndxChild As TreeNode In ndx.Nodes
            If Not (bStandsFor AndAlso StandsFor(ndx, ndxChild)) Then CollectChecked(ndxChild, Checked)
        Next
    End Sub

    ''' <summary>Whether the node stands for its child: a file does not for the files below it.</summary>
    Private Function StandsFor(ByVal ndx As TreeNode, ByVal ndxChild As TreeNode) As Boolean
        Return Not (ndx.ImageIndex = frmSolutionLoader.IMAGE_FILE AndAlso TypeOf CType(ndxChild.Tag, NodeTag).Item Is EnvDTE.ProjectItem)
    End Function

    ''' <summary>The items checked in the custom selection window; empty when it was never opened.</summary>
    Friend Shared Function WindowSelection() As ArrayList
        Dim ctl As ctlCustomSelection = Nothing
        If g_wndCustomSelection IsNot Nothing Then ctl = TryCast(g_wndCustomSelection.Object, ctlCustomSelection)
        If ctl Is Nothing Then Return New ArrayList
        Return ctl.CheckedItems
    End Function

    Private Sub trwSolution_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trwSolution.AfterCheck
        Dim ndx As TreeNode
        If m_Checking Then Exit Sub
        Try
            m_Checking = True
            SetChildren(e.Node, e.Node.Checked)
            If Not e.Node.Checked Then
                ndx = e.Node
                While ndx.Parent IsNot Nothing AndAlso StandsFor(ndx.Parent, ndx)
                    ndx = ndx.Parent
                    ndx.Checked = False
                End While
            End If
        Finally
            m_Checking = False
        End Try
    End Sub

    Private Sub SetChildren(ByVal ndx As TreeNode, ByVal Checked As Boolean)
        For Each ndxChild As TreeNode In ndx.Nodes
            If StandsFor(ndx, ndxChild) Then
                ndxChild.Checked = Checked
                SetChildren(ndxChild, Checked)
            End If
        Next
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        OutputChecked(enOutputType.otPrint)
    End Sub

    Private Sub cmdPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPreview.Click
        OutputChecked(enOutputType.otPreview)
    End Sub

    Private Sub cmdExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExport.Click
        OutputChecked(enOutputType.otExport)
    End Sub

    ''' <summary>Outputs the checked items with pwCustomSelection, as the menu commands do their scopes.</summary>
    Private Sub OutputChecked(ByVal OutputType As enOutputType)
        Dim objChecked As ArrayList
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "OutputChecked", OutputType.ToString)
            objChecked = CheckedItems()
            If objChecked.Count = 0 Then
                MsgBox("Check the projects, project items or code elements to output.", MsgBoxStyle.Information, g_ProductDisplayName)
                Exit Sub
            End If
            g_LineNumber = 1
            g_objOptions.General.PrintWhat = enPrintWhat.pwCustomSelection
            g_objCodeProcessor.OutputSourceCode(OutputType, objChecked)
        Catch ex As Exception
            ShowError(ex, g_objTrace.Context)
        End Try
    End Sub

End Class
