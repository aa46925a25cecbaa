'  Class Name: frmSolutionLoader
'  Synopsis: Reads the open solution into a tree: the solution, its projects, their folders and
'  items, and the code elements of each file. clsTOC walks the tree to lay out the table of
'  contents; the custom selection window shows it with check boxes.

Imports System.IO
Imports EnvDTE

''' <summary>
''' What a node of the solution tree stands for. Item is the EnvDTE object (Solution, Project,
''' ProjectItem or CodeElement), Name the text listed for it and KindName its kind: "Solution",
''' "Project", the item kind as DecodeProjectItemKind names it ("File", "Folder", ...) or the
''' vsCMElement name of a code element ("vsCMElementFunction"). SelectForTOC is clsTOC's mark for
''' the nodes its table of contents lists.
''' </summary>
Friend Structure NodeTag
    Dim Item As Object
    Dim SelectForTOC As Boolean
    Dim KindName As String
    Dim Name As String
End Structure

''' <summary>
''' Holds the tree trwSolution, which LoadSolution fills. The form itself is never shown; the tree
''' is used as it is (clsTOC) or LoadSolution fills the tree of another window.
''' </summary>
Friend Class frmSolutionLoader

    Private Const COMPONENT_NAME As String = "frmSolutionLoader"

    ' The image index of each kind of node. The tree has no image list, so no images show; clsTOC
    ' leaves out the project items and code elements of IMAGE_OTHER.
    Friend Const IMAGE_SOLUTION As Integer = 0
    Friend Const IMAGE_PROJECT As Integer = 1
    Friend Const IMAGE_FOLDER As Integer = 2
    Friend Const IMAGE_FILE As Integer = 3
    Friend Const IMAGE_NAMESPACE As Integer = 4
    Friend Const IMAGE_CLASS As Integer = 5
    Friend Const IMAGE_MODULE As Integer = 6
    Friend Const IMAGE_TYPE As Integer = 7
    Friend Const IMAGE_PROCEDURE As Integer = 8
    ''' <summary>An item that is neither file nor folder, or a variable, event or delegate.</summary>
    Friend Const IMAGE_OTHER As Integer = 9

    ''' <summary>
    ''' Fills Tree with one node for the solution, below it one per project, below each project one
    ''' per folder and item (the items below an item, such as a form's designer file, below it), and
    ''' below each file one per namespace, type and procedure of its code model, in the order the
    ''' solution holds them. Each node's Tag is its NodeTag, each node starts as Checked says.
    ''' Preview is the preview window the tree is read for (Nothing when printing or exporting); the
    ''' tree does not depend on it.
    ''' </summary>
    Friend Sub LoadSolution(ByVal Solution As EnvDTE.Solution, ByVal Tree As TreeView, ByVal Checked As Boolean, ByVal Preview As frmPreview)
        Dim ndxSolution As TreeNode
        Dim ndxProject As TreeNode

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "LoadSolution", "")
            Tree.BeginUpdate()
            Tree.Nodes.Clear()

            ndxSolution = AddNode(Tree.Nodes, Solution, Path.GetFileNameWithoutExtension(Solution.FullName), "Solution", IMAGE_SOLUTION, Checked)
            For Each objProject As Project In Solution.Projects
                ndxProject = AddNode(ndxSolution.Nodes, objProject, objProject.Name, "Project", IMAGE_PROJECT, Checked)
                AddItems(ndxProject.Nodes, objProject.ProjectItems, Checked)
            Next
            ndxSolution.Expand()
        Catch ex As Exception
            ShowError(ex, g_objTrace.Context)
        Finally
            Tree.EndUpdate()
        End Try
    End Sub

    Private Function AddNode(ByVal Nodes As TreeNodeCollection, ByVal Item As Object, ByVal Name As String, ByVal KindName As String, ByVal ImageIndex As Integer, ByVal Checked As Boolean) As TreeNode
        Dim ndx As New TreeNode(Name)
        Dim NodeInfo As NodeTag

        NodeInfo.Item = Item
        NodeInfo.Name = Name
        NodeInfo.KindName = KindName
        NodeInfo.SelectForTOC = False

        ndx.Tag = NodeInfo
        ndx.ImageIndex = ImageIndex
        ndx.SelectedImageIndex = ImageIndex
        ndx.Checked = Checked
        Nodes.Add(ndx)
        Return ndx
    End Function

    Private Sub AddItems(ByVal Nodes As TreeNodeCollection, ByVal Items As ProjectItems, ByVal Checked As Boolean)
        Dim ndx As TreeNode
        Dim iImage As Integer
        Dim objCodeModel As FileCodeModel

        If Items Is Nothing Then Exit Sub
        For Each objItem As ProjectItem In Items
            Select Case objItem.Kind.ToUpper
                Case EnvDTE.Constants.vsProjectItemKindPhysicalFile : iImage = IMAGE_FILE
                Case EnvDTE.Constants.vsProjectItemKindPhysicalFolder : iImage = IMAGE_FOLDER
                Case Else : iImage = IMAGE_OTHER
            End Select
            ndx = AddNode(Nodes, objItem, objItem.Name, DecodeProjectItemKind(objItem.Kind), iImage, Checked)

            If iImage = IMAGE_FILE Then
                objCodeModel = Nothing
                Try
                    objCodeModel = objItem.FileCodeModel
                Catch ex As Exception
                    ' No code model for this kind of file.
                End Try
                If objCodeModel IsNot Nothing Then AddElements(ndx.Nodes, objCodeModel.CodeElements, Checked)
            End If

            AddItems(ndx.Nodes, objItem.ProjectItems, Checked)
        Next
    End Sub

    Private Sub AddElements(ByVal Nodes As TreeNodeCollection, ByVal Elements As CodeElements, ByVal Checked As Boolean)
        Dim ndx As TreeNode
        Dim iImage As Integer
        Dim bMembers As Boolean

        If Elements Is Nothing Then Exit Sub
        For Each objElement As CodeElement In Elements
            bMembers = False
            Select Case objElement.Kind
                Case vsCMElement.vsCMElementNamespace : iImage = IMAGE_NAMESPACE : bMembers = True
                Case vsCMElement.vsCMElementClass : iImage = IMAGE_CLASS : bMembers = True
                Case vsCMElement.vsCMElementModule : iImage = IMAGE_MODULE : bMembers = True
                Case vsCMElement.vsCMElementStruct, vsCMElement.vsCMElementInterface : iImage = IMAGE_TYPE : bMembers = True
                Case vsCMElement.vsCMElementEnum : iImage = IMAGE_TYPE
                Case vsCMElement.vsCMElementFunction, vsCMElement.vsCMElementProperty : iImage = IMAGE_PROCEDURE
                Case vsCMElement.vsCMElementVariable, vsCMElement.vsCMElementEvent, vsCMElement.vsCMElementDelegate : iImage = IMAGE_OTHER
                Case Else : Continue For
            End Select
            ndx = AddNode(Nodes, objElement, objElement.Name, objElement.Kind.ToString, iImage, Checked)
            If bMembers Then AddElements(ndx.Nodes, objElement.Children, Checked)
        Next
    End Sub

End Class
