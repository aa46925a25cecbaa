' Builds the table of contents and the document outline for a printed solution. Render loads the
' whole solution into a tree of nodes and walks it twice with OutputTocNode. The first pass
' decides which nodes are listed, using entries held in a sorted list keyed by path and added
' through Add and AddParent. The second pass writes one TOC line and one outline node for each
' listed node that has an entry. Each entry links to its RenderedObject, which is either a marker
' placed in the document body by Add or an object copied up from a descendant by CheckTOCParents.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Math
Imports C1.C1Preview

Imports System.Text
Imports EnvDTE
Imports Microsoft.VisualStudio.CommandBars
Imports System.Collections
''' <summary>
''' One TOC entry. Path is its key in clsTOC's list, RenderedObject is the position its TOC line and
''' outline node link to, and Render is set by OutputTocNode to show whether the entry is listed.
''' </summary>
Public Class tocEntry
    Public Name As String
    Public Kind As EnvDTE.vsCMElement
    Public KindName As String
    Public Path As String
    Public PageNumber As Integer
    Public RenderedObject As RenderObject
    Public Render As Boolean
End Class

Public Class clsTOC
    Private COMPONENT_NAME As String = "clsOutputTableOfContents"
    ''' <summary>
    ''' Keys are paths built the same way in Add, CheckTOCParents and OutputTocNode. Looking up a
    ''' missing key returns Nothing, and the lookups in this class test for it.
    ''' </summary>
    Private m_tocEntries As SortedList = New SortedList
    Private m_AmbientParentStyle As Style
    Private m_rtLines As RenderTable
    Private m_PrintDocument As C1PrintDocument
    Private m_TOC As RenderToc
    Public Sub New()
    End Sub


    ''' <summary>
    ''' Counts into SomethingPrinted the node and its descendants that the first pass left selected
    ''' and whose kind is not "Folder", so a PhysicalFolder node counts itself. The folder branch of
    ''' the second pass lists a folder only when this count is above zero. An error is reported
    ''' through ShowError and stops the count below that node.
    ''' </summary>
    Private Sub CheckChildren(ByVal ndx As TreeNode, ByRef SomethingPrinted As Integer)
        Dim strErrorMessage As String = ""
        Dim nodechildNode As TreeNode
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "CheckChildren", "")
            Dim ThisNode As NodeTag = CType(ndx.Tag, NodeTag)

            If ThisNode.SelectForTOC _
            And (Not ThisNode.KindName = "Folder") Then
                SomethingPrinted += 1
            End If

            For Each nodechildNode In ndx.Nodes
                CheckChildren(nodechildNode, SomethingPrinted)
            Next
        Catch ex As Exception
            ShowError(ex, strErrorMessage)
        End Try
    End Sub

    ''' <summary>
    ''' Walks from a node up to the root and gives each solution, project and folder entry on the
    ''' way the render object ro, if that entry has none yet. The first rendered item reached below
    ''' an entry therefore fixes where that entry's TOC line and outline node point. A folder or
    ''' file with no entry gets a new one, keyed by its path.
    ''' </summary>
    Private Sub CheckTOCParents(ByVal ndx As TreeNode, ByVal ro As RenderObject)
        Dim msg As String = ""
        Dim ThisNode As NodeTag
        Dim Project As EnvDTE.Project
        Dim projItem As EnvDTE.ProjectItem
        Dim Solution As EnvDTE.Solution
        Dim tocEntry As tocEntry = Nothing

        Const VS_FILE_KIND_FOLDER As String = "{66A26722-8FB5-11D2-AA7E-00C04F688DDE}"

        ThisNode = CType(ndx.Tag, NodeTag)
        ' Solutions are keyed by full name and projects by unique name, matching the keys
        ' AddParent uses.
        If TypeOf ThisNode.Item Is EnvDTE.Solution Then
            msg = "Processing a Solution node"
            Solution = CType(ThisNode.Item, EnvDTE.Solution)
            tocEntry = CType(m_tocEntries.Item(Solution.FullName), tocEntry)
            If Not tocEntry Is Nothing Then
                If tocEntry.RenderedObject Is Nothing Then
                    tocEntry.RenderedObject = ro
                End If
            End If
        ElseIf TypeOf ThisNode.Item Is EnvDTE.Project Then
            msg = "Processing a Project node"
            Project = CType(ThisNode.Item, EnvDTE.Project)
            tocEntry = CType(m_tocEntries.Item(Project.UniqueName), tocEntry)
            If Not tocEntry Is Nothing Then
                If tocEntry.RenderedObject Is Nothing Then
                    tocEntry.RenderedObject = ro
                End If
            End If
        ElseIf TypeOf ThisNode.Item Is EnvDTE.ProjectItem _
        And Not ndx.ImageIndex = frmSolutionLoader.IMAGE_OTHER Then
            Dim strKey As String
            msg = "Processing a ProjectItem node"
            Try
                projItem = CType(ThisNode.Item, EnvDTE.ProjectItem)
                Project = projItem.ContainingProject

                ' Items whose Kind matches VS_FILE_KIND_FOLDER are keyed by project unique name
                ' and folder name, and files by their first file name.
                If projItem.Kind = VS_FILE_KIND_FOLDER Then
                    strKey = projItem.ContainingProject.UniqueName & "." & projItem.Name
                Else
                    ' Each dot becomes a tab first, then each backslash becomes a dot, so
                    ' C:\src\a.vb gives C:.src.a<tab>vb and an extension's dot is never taken for
                    ' a separator.
                    strKey = Replace(Replace(projItem.FileNames(0), ".", vbTab), "\", ".")
                End If
                tocEntry = CType(m_tocEntries.Item(strKey), tocEntry)
                If tocEntry Is Nothing Then

                    tocEntry = New tocEntry
                    With tocEntry
                        .Kind = CType(Nothing, EnvDTE.vsCMElement)
                        .KindName = DecodeProjectItemKind(projItem.Kind)
                        .Name = projItem.Name
                        If projItem.Kind = VS_FILE_KIND_FOLDER Then
                            .Path = projItem.ContainingProject.UniqueName & "." & projItem.Name
                        Else
                            .Path = Replace(Replace(projItem.FileNames(0), ".", vbTab), "\", ".")
                        End If
                        .RenderedObject = ro
                    End With

                    ' Added without a marker, since ro already holds the position the entry should
                    ' point to.
                    Me.Add(tocEntry.Path, tocEntry, False)
                Else
                    If tocEntry.RenderedObject Is Nothing Then
                        tocEntry.RenderedObject = ro
                    End If
                End If
            Catch exProcessing As Exception
            End Try
        End If
        ' An exception while handling a project item is swallowed above, so the walk still moves
        ' on to the parent.
        If Not (ndx Is Nothing) _
        AndAlso Not IsNothing(ndx.Parent) Then
            CheckTOCParents(ndx.Parent, ro)
        End If
    End Sub

    ''' <summary>
    ''' Runs once per node in each of two passes, visiting a node before its children. In the first
    ''' pass it selects the node, looks up its entry by a key built as in CheckTOCParents, and keeps
    ''' the node selected only if the entry exists and Render is set. In the second pass it writes a
    ''' TOC line and an outline child for each selected node that has an entry, and it descends only
    ''' into selected nodes. nodeOutline is passed ByVal, so a node's new outline child becomes the
    ''' parent for its own children but not for its siblings.
    ''' </summary>
    Private Sub OutputTocNode(ByVal nodeOutline As OutlineNode, ByRef trwSolution As TreeView, ByVal ndx As TreeNode, ByVal Checked As Boolean, ByRef IndentLevel As Integer, ByVal FirstPass As Boolean)
        Dim strErrorMessage As String = ""
        Dim msg As String = ""
        Dim myTocEntry As tocEntry = Nothing
        Dim nodepart As TreeNode

        Const VS_FILE_KIND_FOLDER As String = "{66A26722-8FB5-11D2-AA7E-00C04F688DDE}"

        Dim sb As New StringBuilder
        Dim myParameters As String
        Dim myCodeElement As CodeElement = Nothing
        Dim ProjectsNamespace As String = ""
        Dim NodeInfo As NodeTag
        Dim FullyQualifiedName As String
        Dim myCodeFunction As CodeFunction
        Dim myParameter As CodeParameter
        Dim ndxAncestor As TreeNode
        Dim nOutlineIndex As Integer

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "OutputTocNode", "")
            FullyQualifiedName = ""
            myTocEntry = Nothing
            g_CurrentProjectItem = Nothing
            NodeInfo = CType(ndx.Tag, NodeTag)

            ' Every node starts selected; the block after the lookups clears the flag when the
            ' node is not listed.
            If FirstPass Then
                NodeInfo.SelectForTOC = True
                ndx.Tag = NodeInfo
            End If

            If TypeOf NodeInfo.Item Is EnvDTE.Solution Then
                msg = "Processing a Solution node"
                g_CurrentSolution = CType(NodeInfo.Item, EnvDTE.Solution)
                myTocEntry = CType(m_tocEntries.Item(g_CurrentSolution.FullName), tocEntry)
                If Not myTocEntry Is Nothing Then
                    myTocEntry.Render = True
                End If
            ElseIf TypeOf NodeInfo.Item Is EnvDTE.Project Then
                msg = "Processing a Project node"
                g_CurrentProject = CType(NodeInfo.Item, EnvDTE.Project)
                g_CurrentSolution = g_CurrentProject.DTE.Solution

                Try
                    myTocEntry = CType(m_tocEntries.Item(g_CurrentProject.UniqueName), tocEntry)
                Catch ex As Exception
                End Try
                If Not myTocEntry Is Nothing Then
                    myTocEntry.Render = True
                End If
            ElseIf TypeOf NodeInfo.Item Is EnvDTE.ProjectItem _
            And Not ndx.ImageIndex = frmSolutionLoader.IMAGE_OTHER Then

                msg = "Processing a ProjectItem node"

                Try
                    g_CurrentProjectItem = CType(NodeInfo.Item, EnvDTE.ProjectItem)
                    g_CurrentProject = g_CurrentProjectItem.ContainingProject
                    g_CurrentSolution = g_CurrentProject.DTE.Solution

                    Try
                        ProjectsNamespace = g_CurrentProject.Properties.Item("RootNamespace").Value.ToString
                    Catch exp As Exception
                        ProjectsNamespace = ""
                    End Try

                    If g_CurrentProjectItem.Kind = VS_FILE_KIND_FOLDER Then
                        FullyQualifiedName = g_CurrentProjectItem.ContainingProject.UniqueName & "." & g_CurrentProjectItem.Name
                    Else
                        FullyQualifiedName = Replace(Replace(g_CurrentProjectItem.FileNames(0), ".", vbTab), "\", ".")
                    End If

                    myTocEntry = CType(m_tocEntries.Item(FullyQualifiedName), tocEntry)
                    If Not myTocEntry Is Nothing Then

                        ' A project item is listed only once a render object has been set on it,
                        ' and it then passes that object up to its folder, project and solution
                        ' entries.
                        myTocEntry.Render = Not (myTocEntry.RenderedObject Is Nothing)
                        If myTocEntry.Render Then
                            CheckTOCParents(ndx, myTocEntry.RenderedObject)
                        End If
                    End If
                Catch exProjectItem As Exception
                    MsgBox("VS.NETcodePrint. Internal error. TOC entry not found for '" + g_CurrentProjectItem.Name + "'", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)

                End Try
            ElseIf TypeOf NodeInfo.Item Is EnvDTE.CodeFunction _
                Or TypeOf NodeInfo.Item Is EnvDTE.CodeEnum _
                Or TypeOf NodeInfo.Item Is EnvDTE.CodeInterface _
                Or TypeOf NodeInfo.Item Is EnvDTE.CodeProperty Then

                msg = "Processing a CodeElement code"
                myCodeElement = CType(NodeInfo.Item, EnvDTE.CodeElement)
                g_CurrentProject = myCodeElement.ProjectItem.ContainingProject
                Try
                    ProjectsNamespace = g_CurrentProject.Properties.Item("RootNamespace").Value.ToString
                Catch exp As Exception
                    ProjectsNamespace = ""
                End Try

                ' With no root namespace, the element's full name is used as it stands.
                If ProjectsNamespace.Equals("") Then
                    FullyQualifiedName = myCodeElement.FullName
                Else
                    FullyQualifiedName = After(myCodeElement.FullName, ProjectsNamespace & ".")
                End If

                ' The key joins the project name, the item's file name with dots turned into tabs,
                ' and the element name. For a Form1.vb item in project App, it begins
                ' App.Form1<tab>vb.
                FullyQualifiedName = g_CurrentProject.Name & "." & myCodeElement.ProjectItem.Name.Replace(".", vbTab) & "." & FullyQualifiedName

                If (TypeOf myCodeElement Is CodeFunction) Then
                    myParameters = ""
                    myCodeFunction = CType(myCodeElement, CodeFunction)

                    For Each myParameter In myCodeFunction.Parameters
                        If myParameters = "" Then
                            myParameters = myParameter.Name & " AS " & myParameter.Type.AsString
                        Else
                            myParameters = myParameters & ", " & myParameter.Name & " AS " & myParameter.Type.AsString
                        End If
                    Next

                    ' Each parameter is written as its name, AS and its type string, joined by ",
                    ' " and wrapped in parentheses, so overloads of one function get separate
                    ' keys.
                    FullyQualifiedName = FullyQualifiedName & "(" & myParameters & ")"
                    myTocEntry = CType(m_tocEntries.Item(FullyQualifiedName), tocEntry)

                    If Not myTocEntry Is Nothing Then
                        myTocEntry.Render = True
                    End If

                ElseIf (TypeOf myCodeElement Is CodeProperty) Then
                    'Properties are indexed by name and enclosing class
                    'because of overloading
                    myTocEntry = CType(m_tocEntries.Item(FullyQualifiedName), tocEntry)
                    If Not myTocEntry Is Nothing Then
                        myTocEntry.Render = True
                    End If
                ElseIf (TypeOf myCodeElement Is CodeInterface) Or (TypeOf myCodeElement Is CodeEnum) Then
                    myTocEntry = CType(m_tocEntries.Item(FullyQualifiedName), tocEntry)
                    If Not myTocEntry Is Nothing Then
                        myTocEntry.Render = True
                    End If
                End If
            ElseIf Not ndx.ImageIndex = frmSolutionLoader.IMAGE_OTHER Then
                msg = "Processing a Namespace, Module or Class node"
                myCodeElement = CType(NodeInfo.Item, EnvDTE.CodeElement)
                g_CurrentProjectItem = myCodeElement.ProjectItem

                Try
                    ProjectsNamespace = g_CurrentProject.Properties.Item("RootNamespace").Value.ToString
                Catch exp As Exception
                    ProjectsNamespace = ""
                End Try

                If ProjectsNamespace.Equals("") Then
                    FullyQualifiedName = myCodeElement.FullName
                Else
                    FullyQualifiedName = After(myCodeElement.FullName, ProjectsNamespace & ".")
                End If

                FullyQualifiedName = g_CurrentProject.Name & "." & myCodeElement.ProjectItem.Name.Replace(".", vbTab) & "." & FullyQualifiedName

                myTocEntry = CType(m_tocEntries.Item(FullyQualifiedName), tocEntry)
                If Not myTocEntry Is Nothing Then
                    myTocEntry.Render = True
                End If
            End If

            If FirstPass Then

                ' Nodes with no entry, or with an entry that is not rendered, are deselected;
                ' ancestors marked later by a listed descendant override this.
                If myTocEntry Is Nothing Then
                    NodeInfo.SelectForTOC = False
                    ndx.Tag = NodeInfo
                ElseIf Not myTocEntry.Render Then
                    NodeInfo.SelectForTOC = False
                    ndx.Tag = NodeInfo
                Else
                    ' A listed node marks its parent and every node above it. They were visited
                    ' earlier, so this overrides their own result: the second pass then reaches
                    ' this node even below a class or folder that has no line of its own.
                    ndxAncestor = ndx.Parent
                    While Not ndxAncestor Is Nothing
                        NodeInfo = CType(ndxAncestor.Tag, NodeTag)
                        NodeInfo.SelectForTOC = True
                        ndxAncestor.Tag = NodeInfo
                        ndxAncestor = ndxAncestor.Parent
                    End While
                End If

                ' The first pass returns below, before the decrement at the end, so IndentLevel
                ' only grows during it; Render resets it to 0 before the second pass.
                For Each nodepart In ndx.Nodes
                    IndentLevel = IndentLevel + 1
                    OutputTocNode(nodeOutline, trwSolution, nodepart, Checked, IndentLevel, FirstPass)
                Next
                Exit Sub
            End If

            'this is the second pass so print everything
            If NodeInfo.SelectForTOC Then
                With m_PrintDocument

                    sb.Append(NodeInfo.Name)
                    If NodeInfo.KindName = "Folder" _
                    Or NodeInfo.KindName = "PhysicalFolder" Then
                        'file name does not come before open brace for kind
                        sb.Append(" {")
                        sb.Append(NodeInfo.KindName)
                        sb.Append("} ")
                        Dim sofar As Integer = 0

                        ' sofar starts at zero for each folder, so the count covers only this
                        ' folder's subtree.
                        CheckChildren(ndx, sofar)

                        ' A folder is listed only if something in it is listed, it has a child
                        ' node, and its entry has a render object to link to.
                        If sofar > 0 Then
                            If Not ndx.FirstNode Is Nothing _
                            AndAlso Not myTocEntry Is Nothing _
                            AndAlso Not myTocEntry.RenderedObject Is Nothing Then
                                m_TOC.AddItem(sb.ToString, myTocEntry.RenderedObject, IndentLevel)
                                ' Its children hang under this outline node because nodeOutline
                                ' now refers to it for the rest of this call.
                                nOutlineIndex = nodeOutline.Children.Add(myTocEntry.Name, myTocEntry.RenderedObject)
                                nodeOutline = nodeOutline.Children.Item(nOutlineIndex)
                            End If

                        End If
                    ElseIf TypeOf NodeInfo.Item Is EnvDTE.Solution Then
                        sb.Append(" {")
                        sb.Append(NodeInfo.KindName)
                        sb.Append("} ")
                        ' The solution line starts the document's top-level outline and raises
                        ' IndentLevel once more. Starting from 0, the solution line is at level 0,
                        ' its projects at 2 and their items at 3.
                        If Not myTocEntry Is Nothing Then
                            m_TOC.AddItem(sb.ToString, myTocEntry.RenderedObject, IndentLevel)
                            nOutlineIndex = m_PrintDocument.Outlines.Add(myTocEntry.Name, myTocEntry.RenderedObject)
                            nodeOutline = m_PrintDocument.Outlines.Item(nOutlineIndex)
                            IndentLevel += 1
                        End If
                    Else
                        sb.Append(" {")
                        ' Code element kinds are shown without the vsCMElement prefix.
                        If NodeInfo.KindName.StartsWith("vsCMElement") Then
                            sb.Append(After(NodeInfo.KindName, "vsCMElement"))
                        Else
                            sb.Append(NodeInfo.KindName)
                        End If
                        sb.Append("} ")

                        ' A node marked only by a listed node below it (a class whose start was
                        ' not laid out) has no entry: its line is left out and the nodes below it
                        ' are listed under its parent's outline node.
                        If Not myTocEntry Is Nothing Then
                            m_TOC.AddItem(sb.ToString, myTocEntry.RenderedObject, IndentLevel)
                            nOutlineIndex = nodeOutline.Children.Add(myTocEntry.Name, myTocEntry.RenderedObject)
                            nodeOutline = nodeOutline.Children.Item(nOutlineIndex)
                        End If
                    End If
                End With

                ' Each child is called with IndentLevel one higher, and every call lowers it by
                ' one at its end, so siblings share a level and the caller's level comes back
                ' after the loop.
                For Each nodepart In ndx.Nodes
                    IndentLevel = IndentLevel + 1
                    OutputTocNode(nodeOutline, trwSolution, nodepart, Checked, IndentLevel, FirstPass)
                Next
            End If
            IndentLevel = IndentLevel - 1
        Catch ex As Exception
            ShowError(ex, strErrorMessage)
        End Try
    End Sub

    ''' <summary>
    ''' Only the entries are cleared; the document and TOC kept from the last Render remain.
    ''' </summary>
    Public Sub Clear()
        m_tocEntries.Clear()
    End Sub

    Public Function Contains(ByVal Key As String) As Boolean
        Return m_tocEntries.ContainsKey(Key)
    End Function

    ''' <summary>
    ''' Makes sure the project and solution that hold a project item have entries, with the solution
    ''' shown by its file name. Both start without a render object, and CheckTOCParents later gives
    ''' them the one from the first listed item below them.
    ''' </summary>
    Public Sub AddParent(ByVal PItem As EnvDTE.ProjectItem)
        Dim proj As EnvDTE.Project = PItem.ContainingProject
        Dim soln As EnvDTE.Solution = proj.DTE.Solution

        If Not Contains(proj.UniqueName) Then
            Dim p As New tocEntry
            With p
                .Kind = CType(Nothing, EnvDTE.vsCMElement)
                .KindName = "Project"
                .Name = proj.Name
                .Path = proj.UniqueName
                .RenderedObject = Nothing
            End With

            Add(p.Path, p, False)
        End If

        If Not Contains(soln.FullName) Then
            Dim s As New tocEntry
            Dim SolutionDisplayName As String

            ' The name after the last backslash (or slash, as the paths of the stand-in IDE have),
            ' without its extension. With neither in the full name, the whole name is shown.
            Dim I As Integer = soln.FullName.LastIndexOfAny(New Char() {"\"c, "/"c})
            If I = -1 Then
                SolutionDisplayName = soln.FullName
            Else
                SolutionDisplayName = Before(soln.FullName.Substring(I + 1), ".")
            End If
            With s
                .Kind = CType(Nothing, EnvDTE.vsCMElement)
                .KindName = "Solution"
                .Name = SolutionDisplayName
                .Path = g_objDTE.Solution.FullName
                .RenderedObject = Nothing
            End With

            Add(s.Path, s, False)
        End If
    End Sub

    ''' <summary>
    ''' Stores Entry under Entry.Path, not under Key, and ignores an entry whose path is already
    ''' present, adding no marker for it. With RenderMarker set, an empty render object is appended
    ''' at the current end of the document body, and the entry links to that spot. m_PrintDocument
    ''' must already have been set by Render.
    ''' </summary>
    Public Sub Add(ByVal Key As String, ByVal Entry As tocEntry, ByVal RenderMarker As Boolean)
        If Not Contains(Entry.Path) Then
            If RenderMarker Then
                Dim m As New RenderEmpty
                m_PrintDocument.Body.Children.Add(m)
                Entry.RenderedObject = m
            End If
            m_tocEntries.Add(Entry.Path, Entry)
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing for a key that is not present.
    ''' </summary>
    Public Function Item(ByVal Key As String) As tocEntry
        Return CType(m_tocEntries(Key), tocEntry)
    End Function
    Public Sub Remove(ByVal Key As String)
        m_tocEntries.Remove(Key)
    End Sub

    ''' <summary>
    ''' Reads the page count from the document stored by the last Render.
    ''' </summary>
    Public ReadOnly Property PageCount() As Integer
        Get
            Return m_PrintDocument.Pages.MaxPageNo
        End Get
    End Property

    ''' <summary>
    ''' Sets the canvas header and footer, loads the whole solution into the tree of a new loader
    ''' form, and sets units and the TOC font. It then adds the RenderToc to the canvas and runs
    ''' both passes of OutputTocNode from the tree's first root node, which is the solution.
    ''' </summary>
    Friend Sub Render(ByVal objPrintDocument As S1PrintPreviewControl.S1PrintDocument, ByRef OutputCanvas As S1PrintPreviewControl.S1RenderCanvas, frmPreview As frmPreview)
        Dim strErrorMessage As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "CreateTOC", "")
            Dim I As Integer
            Dim myOutline As OutlineNode
            Dim sfont As clsFont
            Dim frmLoader As frmSolutionLoader = New frmSolutionLoader
            Dim trwSolution As TreeView
            OutputCanvas.SetPageHeaderFooter("Table of Contents|" & GetMacroValue("{Solution Name}") & "|Table of Contents", Now.ToString _
                                             & "|~~~[PageNo~~~] of ~~~[PageCount~~~]|" _
                                             & GetMacroValue("{Solution Name}"), g_objOptions.Style(enSTYLES.PAGE_HEADER, False), 0, False, True)
            m_PrintDocument = objPrintDocument
            trwSolution = frmLoader.trwSolution

            With frmLoader
                .LoadSolution(g_objDTE.Solution, trwSolution, True, frmPreview)

                Dim ndxSolution As TreeNode = trwSolution.Nodes.Item(0)
                trwSolution.Visible = True

                m_PrintDocument.DefaultUnit = UnitTypeEnum.Twip
                m_PrintDocument.ResolvedUnit = UnitTypeEnum.Twip
                sfont = g_objOptions.Fonts.Font(enFONTS.TABLE_OF_CONTENTS)
                m_PrintDocument.Style.Font = New Font(sfont.Name, _
                                                      sfont.Size, FontStyle.Regular, GraphicsUnit.Point)
                m_PrintDocument.Style.TextColor = TranslateColor(sfont.Foreground)

                m_TOC = New RenderToc
                m_TOC.Style.Font = New Font(sfont.Name, _
                                                      sfont.Size, FontStyle.Regular, GraphicsUnit.Point)
                m_TOC.Style.TextColor = TranslateColor(sfont.Foreground)
                m_TOC.LevelSpacing = "0.125in"

                ' The RenderToc is added while still empty; the AddItem calls in the second pass
                ' fill it.
                OutputCanvas.Children.Add(m_TOC)


                I = 0
                myOutline = Nothing
                ' The first pass builds no outline, so myOutline is still Nothing here, and the
                ' second pass starts the outline at the solution node.
                OutputTocNode(myOutline, trwSolution, ndxSolution, ndxSolution.Checked, I, True)

                I = 0
                OutputTocNode(myOutline, trwSolution, ndxSolution, ndxSolution.Checked, I, False)

            End With
            frmLoader.Dispose()
        Catch ex As Exception
            ShowError(ex, strErrorMessage)
        End Try
    End Sub

End Class
