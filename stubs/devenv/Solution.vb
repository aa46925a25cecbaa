' A plain stand-in for Visual Studio (part of the host), not Visual Studio's code.
'
' The open solution of the stand-in IDE, read from disk: a .sln with its projects, or one
' project file (.vbproj / .csproj, old or SDK style) as a one-project solution. A project's
' items come from its project file (Compile, Content, None, EmbeddedResource, Page, Resource
' and Folder items; DependentUpon files nested under their parent); an SDK-style project
' without Compile items gets the source files on disk.
Imports System.Text.RegularExpressions
Imports System.Xml
Imports EnvDTE

''' <summary>DTE.Solution.</summary>
Public Class HostSolution
    Inherits StandIn

    Friend ReadOnly m_Dte As HostDTE
    Private ReadOnly m_Projects As HostProjects
    Private m_FullName As String = ""

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(Solution), GetType(_Solution), GetType(EnvDTE80.Solution2)}
    End Function

    Friend Sub New(dte As HostDTE)
        m_Dte = dte
        m_Projects = New HostProjects(Me)
    End Sub

    ''' <summary>Opens a .sln, or one project file as a one-project solution.</summary>
    Public Sub Open(FileName As String)
        Dim path As String = System.IO.Path.GetFullPath(FileName)
        If Not System.IO.File.Exists(path) Then Throw New System.IO.FileNotFoundException("No such solution or project file.", path)
        Close()
        If path.EndsWith(".sln", StringComparison.OrdinalIgnoreCase) Then
            m_FullName = path
            Dim dir As String = System.IO.Path.GetDirectoryName(path)
            Dim re As New Regex("^Project\(""\{([^}]*)\}""\)\s*=\s*""([^""]*)""\s*,\s*""([^""]*)""\s*,\s*""\{([^}]*)\}""")
            For Each line As String In System.IO.File.ReadAllLines(path)
                Dim m As Match = re.Match(line.Trim())
                If Not m.Success Then Continue For
                Dim rel As String = m.Groups(3).Value.Replace("\"c, System.IO.Path.DirectorySeparatorChar)
                Dim projPath As String = System.IO.Path.GetFullPath(System.IO.Path.Combine(dir, rel))
                Dim ext As String = System.IO.Path.GetExtension(projPath).ToLowerInvariant()
                If (ext = ".vbproj" OrElse ext = ".csproj") AndAlso System.IO.File.Exists(projPath) Then
                    m_Projects.List.Add(New HostProject(m_Projects, projPath, m.Groups(2).Value, rel))
                End If
            Next
        Else
            ' A project opened alone gets a solution of its name beside it, as the IDE makes one.
            m_FullName = System.IO.Path.ChangeExtension(path, ".sln")
            m_Projects.List.Add(New HostProject(m_Projects, path, System.IO.Path.GetFileNameWithoutExtension(path), System.IO.Path.GetFileName(path)))
        End If
    End Sub

    ''' <summary>
    ''' SaveFirst is ignored: the projects and the selection are dropped without saving anything,
    ''' whereas Visual Studio saves the solution first when SaveFirst is True.
    ''' </summary>
    Public Sub Close(Optional SaveFirst As Boolean = False)
        m_Projects.List.Clear()
        m_FullName = ""
        m_Dte.m_ActiveDocument = Nothing
        m_Dte.m_SelectedItems.List.Clear()
    End Sub

    Public ReadOnly Property FullName As String
        Get
            Return m_FullName
        End Get
    End Property

    Public ReadOnly Property FileName As String
        Get
            Return m_FullName
        End Get
    End Property

    Public ReadOnly Property IsOpen As Boolean
        Get
            Return m_FullName <> ""
        End Get
    End Property

    Public ReadOnly Property Projects As HostProjects
        Get
            Return m_Projects
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return m_Projects.Count
        End Get
    End Property

    Public Function Item(index As Object) As HostProject
        Return m_Projects.Item(index)
    End Function

    Public Function GetEnumerator() As IEnumerator
        Return m_Projects.GetEnumerator()
    End Function

    Public ReadOnly Property DTE As HostDTE
        Get
            Return m_Dte
        End Get
    End Property

    Public ReadOnly Property Parent As HostDTE
        Get
            Return m_Dte
        End Get
    End Property

    Public ReadOnly Property Saved As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>Every project item of the solution (depth first), for look-ups.</summary>
    Friend Iterator Function AllItems() As IEnumerable(Of HostProjectItem)
        For Each p As HostProject In m_Projects.List
            For Each i As HostProjectItem In p.Items.AllItems()
                Yield i
            Next
        Next
    End Function

    ''' <summary>The project item for a file, or Nothing.</summary>
    Friend Function FindItemByPath(path As String) As HostProjectItem
        Dim full As String = System.IO.Path.GetFullPath(path)
        For Each i As HostProjectItem In AllItems()
            If i.Path IsNot Nothing AndAlso String.Equals(i.Path, full, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return Nothing
    End Function
End Class

''' <summary>Solution.Projects.</summary>
Public Class HostProjects
    Inherits StandIn

    Friend ReadOnly Solution As HostSolution
    Friend ReadOnly List As New List(Of HostProject)

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(Projects)}
    End Function

    Friend Sub New(solution As HostSolution)
        Me.Solution = solution
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    ''' <summary>By 1-based index, name or unique name.</summary>
    Public Function Item(index As Object) As HostProject
        If TypeOf index Is String Then
            For Each p As HostProject In List
                If String.Equals(p.Name, CStr(index), StringComparison.OrdinalIgnoreCase) OrElse
                   String.Equals(p.UniqueName, CStr(index), StringComparison.OrdinalIgnoreCase) Then Return p
            Next
            Throw New ArgumentException("There is no project '" & CStr(index) & "'.")
        End If
        Return List(CInt(index) - 1)
    End Function

    Public Function GetEnumerator() As IEnumerator
        Return List.ToArray().GetEnumerator()
    End Function

    Public ReadOnly Property Parent As HostDTE
        Get
            Return Solution.m_Dte
        End Get
    End Property

    Public ReadOnly Property DTE As HostDTE
        Get
            Return Solution.m_Dte
        End Get
    End Property

    Public ReadOnly Property Kind As String
        Get
            Return "{96410B9F-3542-4A14-877F-BC7227B51D3B}"
        End Get
    End Property
End Class

''' <summary>A Visual Basic or C# project of the solution.</summary>
Public Class HostProject
    Inherits StandIn

    Public Const KIND_VB As String = "{F184B08F-C81C-45F6-A57F-5ABD9991F28F}"
    Public Const KIND_CSHARP As String = "{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}"

    Friend ReadOnly Projects As HostProjects
    Friend ReadOnly Items As HostProjectItems
    Private ReadOnly m_Properties As HostProperties
    Private ReadOnly m_CodeModel As HostCodeModel

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(Project)}
    End Function

    Friend Sub New(projects As HostProjects, fullName As String, name As String, uniqueName As String)
        Me.Projects = projects
        Me.FullName = fullName
        Me.Name = name
        Me.UniqueName = uniqueName
        Items = New HostProjectItems(Me, Me)
        m_Properties = New HostProperties(Me)
        m_CodeModel = New HostCodeModel(Me)
        Load()
    End Sub

    Public Property Name As String
    Public ReadOnly Property FullName As String
    ''' <summary>The project file's path relative to the solution folder.</summary>
    Public ReadOnly Property UniqueName As String

    Public ReadOnly Property FileName As String
        Get
            Return FullName
        End Get
    End Property

    Public ReadOnly Property IsVB As Boolean
        Get
            Return FullName.EndsWith(".vbproj", StringComparison.OrdinalIgnoreCase)
        End Get
    End Property

    Public ReadOnly Property Kind As String
        Get
            Return If(IsVB, KIND_VB, KIND_CSHARP)
        End Get
    End Property

    Public ReadOnly Property ProjectItems As HostProjectItems
        Get
            Return Items
        End Get
    End Property

    ''' <summary>RootNamespace, DefaultNamespace, AssemblyName, FullPath, FileName, ...</summary>
    Public ReadOnly Property Properties As HostProperties
        Get
            Return m_Properties
        End Get
    End Property

    Public ReadOnly Property CodeModel As HostCodeModel
        Get
            Return m_CodeModel
        End Get
    End Property

    Public ReadOnly Property Collection As HostProjects
        Get
            Return Projects
        End Get
    End Property

    Public ReadOnly Property DTE As HostDTE
        Get
            Return Projects.Solution.m_Dte
        End Get
    End Property

    ''' <summary>
    ''' Always Nothing here, whereas for a Visual Basic or C# project Visual Studio returns the
    ''' language-specific VSProject object through Project.Object.
    ''' </summary>
    Public ReadOnly Property [Object] As Object
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property ParentProjectItem As Object
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Saved is fixed at True and IsDirty below at False, whereas Visual Studio reports the
    ''' project's real unsaved state through both.
    ''' </summary>
    Public ReadOnly Property Saved As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property IsDirty As Boolean
        Get
            Return False
        End Get
    End Property

    Friend ReadOnly Property RootNamespace As String
        Get
            Return CStr(m_Properties.Item("RootNamespace").Value)
        End Get
    End Property

    Friend ReadOnly Property Folder As String
        Get
            Return System.IO.Path.GetDirectoryName(FullName)
        End Get
    End Property

    ' ---- reading the project file ----

    Private Sub Load()
        Dim xml As New XmlDocument()
        xml.Load(FullName)
        Dim root As XmlElement = xml.DocumentElement
        Dim sdk As Boolean = root.HasAttribute("Sdk") OrElse root.SelectSingleNode("*[local-name()='Sdk']") IsNot Nothing
        Dim projName As String = System.IO.Path.GetFileNameWithoutExtension(FullName)

        Dim rootNs As String = PropertyValue(root, "RootNamespace")
        If rootNs Is Nothing Then rootNs = If(sdk, projName, "")
        Dim asmName As String = If(PropertyValue(root, "AssemblyName"), projName)
        ' Only these seven properties are filled in from the project file, while Visual Studio's
        ' Project.Properties exposes many more project settings.
        m_Properties.Add("RootNamespace", rootNs)
        m_Properties.Add("DefaultNamespace", rootNs)
        m_Properties.Add("AssemblyName", asmName)
        m_Properties.Add("FullPath", Folder & System.IO.Path.DirectorySeparatorChar)
        m_Properties.Add("FileName", System.IO.Path.GetFileName(FullName))
        m_Properties.Add("LocalPath", Folder & System.IO.Path.DirectorySeparatorChar)
        m_Properties.Add("OutputType", If(PropertyValue(root, "OutputType"), "Library"))

        ' (relative path, link name, dependent-upon) of each item, in file order.
        Dim entries As New List(Of String())
        Dim removed As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim hasCompile As Boolean = False
        ' Only these seven item kinds are read, straight from the XML, with no Condition
        ' attributes, imported files or MSBuild evaluation applied; Visual Studio evaluates the
        ' project through MSBuild, so items can differ.
        For Each el As XmlNode In root.SelectNodes("//*[local-name()='ItemGroup']/*")
            Dim kind As String = el.LocalName
            If Not {"Compile", "Content", "None", "EmbeddedResource", "Page", "Resource", "Folder"}.Contains(kind) Then Continue For
            Dim e As XmlElement = DirectCast(el, XmlElement)
            If e.HasAttribute("Remove") Then
                For Each f As String In Expand(e.GetAttribute("Remove"))
                    removed.Add(f)
                Next
                Continue For
            End If
            Dim include As String = If(e.HasAttribute("Include"), e.GetAttribute("Include"), e.GetAttribute("Update"))
            ' Items named through MSBuild properties can't be resolved here.
            If include = "" OrElse include.Contains("$(") Then Continue For
            If kind = "Compile" AndAlso e.HasAttribute("Include") Then hasCompile = True
            Dim link As String = ChildText(e, "Link")
            Dim dep As String = ChildText(e, "DependentUpon")
            If kind = "Folder" Then
                entries.Add({include.TrimEnd("\"c, "/"c) & "/", Nothing, Nothing})
            ElseIf e.HasAttribute("Update") Then
                ' Update only adds metadata (e.g. DependentUpon) to an item found elsewhere.
                For Each f As String In Expand(include)
                    entries.Add({f, link, dep, "update"})
                Next
            Else
                For Each f As String In Expand(include)
                    entries.Add({f, link, dep})
                Next
            End If
        Next

        ' Default source files are added only when the project has no Compile item with Include,
        ' whereas the .NET SDK adds them by default even alongside explicit Compile items unless
        ' default items are turned off.
        If sdk AndAlso Not hasCompile Then
            Dim ext As String = If(IsVB, "*.vb", "*.cs")
            For Each pattern As String In {ext, "*.resx"}
                For Each f As String In Expand("**/" & pattern)
                    entries.Add({f, Nothing, Nothing})
                Next
            Next
        End If

        ' Merge: one entry per file; Update entries give metadata only.
        Dim files As New List(Of String)
        Dim links As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim deps As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each en As String() In entries
            Dim f As String = en(0)
            If removed.Contains(f) Then Continue For
            If en.Length < 4 AndAlso Not files.Contains(f, StringComparer.OrdinalIgnoreCase) Then files.Add(f)
            If en(1) <> "" Then links(f) = en(1)
            If en(2) <> "" Then deps(f) = en(2)
        Next
        ' SDK style: X.Designer.vb and X.resx go under X.vb when nothing says otherwise.
        If sdk Then
            For Each f As String In files
                If deps.ContainsKey(f) OrElse f.EndsWith("/") Then Continue For
                Dim name As String = System.IO.Path.GetFileName(f)
                Dim baseName As String = Nothing
                Dim m As Match = Regex.Match(name, "^(.*)\.designer\.(vb|cs)$", RegexOptions.IgnoreCase)
                If m.Success Then
                    baseName = m.Groups(1).Value & "." & m.Groups(2).Value
                ElseIf name.EndsWith(".resx", StringComparison.OrdinalIgnoreCase) Then
                    baseName = System.IO.Path.ChangeExtension(name, If(IsVB, ".vb", ".cs"))
                End If
                If baseName IsNot Nothing Then
                    Dim sibling As String = CombineRel(RelDir(f), baseName)
                    If files.Contains(sibling, StringComparer.OrdinalIgnoreCase) Then deps(f) = baseName
                End If
            Next
        End If

        ' Build the tree: folders from the paths, dependent files under their parent.
        Dim byPath As New Dictionary(Of String, HostProjectItem)(StringComparer.OrdinalIgnoreCase)
        Dim pending As New List(Of String)
        For Each f As String In files
            If deps.ContainsKey(f) Then pending.Add(f) : Continue For
            AddItem(f, If(links.ContainsKey(f), links(f), Nothing), byPath)
        Next
        ' Parents first: a dependent of a dependent waits for its parent.
        Dim progress As Boolean = True
        While pending.Count > 0 AndAlso progress
            progress = False
            For Each f As String In pending.ToArray()
                Dim parentRel As String = CombineRel(RelDir(f), deps(f).Replace("\"c, "/"c))
                Dim parent As HostProjectItem = Nothing
                If byPath.TryGetValue(parentRel, parent) Then
                    Dim item As New HostProjectItem(parent.Children, System.IO.Path.GetFileName(f), FullPathOf(f), False)
                    parent.Children.List.Add(item)
                    byPath(f) = item
                    pending.Remove(f)
                    progress = True
                End If
            Next
        End While
        For Each f As String In pending
            AddItem(f, Nothing, byPath)
        Next
    End Sub

    Private Sub AddItem(rel As String, link As String, byPath As Dictionary(Of String, HostProjectItem))
        Dim shown As String = If(link, rel).Replace("\"c, "/"c)
        If shown.StartsWith("../") Then shown = System.IO.Path.GetFileName(shown.TrimEnd("/"c))
        Dim parts As String() = shown.TrimEnd("/"c).Split("/"c)
        Dim coll As HostProjectItems = Items
        Dim sofar As String = ""
        For i As Integer = 0 To parts.Length - 2
            sofar &= parts(i) & "/"
            coll = GetFolder(coll, parts(i), sofar, byPath).Children
        Next
        If rel.EndsWith("/") Then
            GetFolder(coll, parts(parts.Length - 1), shown, byPath)
        ElseIf Not byPath.ContainsKey(rel) Then
            Dim item As New HostProjectItem(coll, parts(parts.Length - 1), FullPathOf(rel), False)
            coll.List.Add(item)
            byPath(rel) = item
        End If
    End Sub

    Private Function GetFolder(coll As HostProjectItems, name As String, rel As String, byPath As Dictionary(Of String, HostProjectItem)) As HostProjectItem
        Dim key As String = rel.TrimEnd("/"c) & "/"
        Dim f As HostProjectItem = Nothing
        If byPath.TryGetValue(key, f) Then Return f
        f = New HostProjectItem(coll, name, FullPathOf(key.TrimEnd("/"c)), True)
        coll.List.Add(f)
        byPath(key) = f
        Return f
    End Function

    Private Function FullPathOf(rel As String) As String
        Return System.IO.Path.GetFullPath(System.IO.Path.Combine(Folder, rel.Replace("/"c, System.IO.Path.DirectorySeparatorChar)))
    End Function

    Private Shared Function RelDir(rel As String) As String
        Dim i As Integer = rel.LastIndexOf("/"c)
        Return If(i < 0, "", rel.Substring(0, i + 1))
    End Function

    Private Shared Function CombineRel(dir As String, name As String) As String
        Return dir & name
    End Function

    ''' <summary>An Include value as relative paths with "/" (wildcards looked up on disk).</summary>
    Private Function Expand(include As String) As List(Of String)
        Dim result As New List(Of String)
        For Each part As String In include.Split(";"c)
            Dim p As String = part.Trim().Replace("\"c, "/"c)
            If p = "" Then Continue For
            If p.IndexOf("*"c) < 0 AndAlso p.IndexOf("?"c) < 0 Then result.Add(p) : Continue For
            Dim recursive As Boolean = p.Contains("**")
            Dim dirPart As String = RelDir(p)
            Dim pattern As String = p.Substring(dirPart.Length)
            If recursive Then dirPart = dirPart.Substring(0, dirPart.IndexOf("**"))
            Dim dir As String = System.IO.Path.Combine(Folder, dirPart)
            If Not System.IO.Directory.Exists(dir) Then Continue For
            Dim found As New List(Of String)(System.IO.Directory.GetFiles(dir, pattern,
                If(recursive, System.IO.SearchOption.AllDirectories, System.IO.SearchOption.TopDirectoryOnly)))
            found.Sort(StringComparer.OrdinalIgnoreCase)
            For Each f As String In found
                Dim rel As String = f.Substring(Folder.Length + 1).Replace(System.IO.Path.DirectorySeparatorChar, "/"c)
                Dim first As String = rel.Split("/"c)(0).ToLowerInvariant()
                If recursive AndAlso (first = "bin" OrElse first = "obj") Then Continue For
                result.Add(rel)
            Next
        Next
        Return result
    End Function

    Private Shared Function PropertyValue(root As XmlElement, name As String) As String
        Dim n As XmlNode = root.SelectSingleNode("*[local-name()='PropertyGroup']/*[local-name()='" & name & "']")
        If n Is Nothing Then Return Nothing
        Return n.InnerText.Trim()
    End Function

    Private Shared Function ChildText(e As XmlElement, name As String) As String
        If e.HasAttribute(name) Then Return e.GetAttribute(name)
        Dim n As XmlNode = e.SelectSingleNode("*[local-name()='" & name & "']")
        Return If(n Is Nothing, Nothing, n.InnerText.Trim())
    End Function

    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class

''' <summary>The items of a project, folder or file (nested files).</summary>
Public Class HostProjectItems
    Inherits StandIn

    Private ReadOnly m_Parent As Object
    Friend ReadOnly Project As HostProject
    Friend ReadOnly List As New List(Of HostProjectItem)

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(ProjectItems)}
    End Function

    Friend Sub New(parent As Object, project As HostProject)
        m_Parent = parent
        Me.Project = project
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    ''' <summary>By 1-based index or name.</summary>
    Public Function Item(index As Object) As HostProjectItem
        If TypeOf index Is String Then
            For Each i As HostProjectItem In List
                If String.Equals(i.Name, CStr(index), StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Throw New ArgumentException("There is no item '" & CStr(index) & "'.")
        End If
        Return List(CInt(index) - 1)
    End Function

    Public Function GetEnumerator() As IEnumerator
        Return List.ToArray().GetEnumerator()
    End Function

    ''' <summary>The project, or the folder or file these items belong to.</summary>
    Public ReadOnly Property Parent As Object
        Get
            Return m_Parent
        End Get
    End Property

    Public ReadOnly Property ContainingProject As HostProject
        Get
            Return Project
        End Get
    End Property

    Public ReadOnly Property DTE As HostDTE
        Get
            Return Project.DTE
        End Get
    End Property

    Public ReadOnly Property Kind As String
        Get
            Return "{6BB5F8EE-4483-11D3-8BCF-00C04F8EC28C}"
        End Get
    End Property

    Friend Iterator Function AllItems() As IEnumerable(Of HostProjectItem)
        For Each i As HostProjectItem In List
            Yield i
            For Each c As HostProjectItem In i.Children.AllItems()
                Yield c
            Next
        Next
    End Function
End Class

''' <summary>A file or folder of a project.</summary>
Public Class HostProjectItem
    Inherits StandIn

    Public Const KIND_FILE As String = "{6BB5F8EE-4483-11D3-8BCF-00C04F8EC28C}"
    Public Const KIND_FOLDER As String = "{6BB5F8EF-4483-11D3-8BCF-00C04F8EC28C}"

    Private ReadOnly m_Collection As HostProjectItems
    Friend ReadOnly Children As HostProjectItems
    Private ReadOnly m_IsFolder As Boolean
    Private m_Document As HostDocument
    Private m_CodeModel As HostFileCodeModel
    Private m_Properties As HostProperties

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(ProjectItem)}
    End Function

    Friend Sub New(collection As HostProjectItems, name As String, path As String, isFolder As Boolean)
        m_Collection = collection
        Me.Name = name
        Me.Path = path
        m_IsFolder = isFolder
        Children = New HostProjectItems(Me, collection.Project)
    End Sub

    Public Property Name As String
    ''' <summary>The full path of the file or folder.</summary>
    Public ReadOnly Property Path As String

    Public ReadOnly Property IsFolder As Boolean
        Get
            Return m_IsFolder
        End Get
    End Property

    Public ReadOnly Property Kind As String
        Get
            Return If(m_IsFolder, KIND_FOLDER, KIND_FILE)
        End Get
    End Property

    ''' <summary>The full path (index 0 or 1; a folder's ends with a separator).</summary>
    Public ReadOnly Property FileNames(index As Short) As String
        Get
            Return If(m_IsFolder, Path & System.IO.Path.DirectorySeparatorChar, Path)
        End Get
    End Property

    Public ReadOnly Property FileCount As Short
        Get
            Return 1
        End Get
    End Property

    Public ReadOnly Property ProjectItems As HostProjectItems
        Get
            Return Children
        End Get
    End Property

    Public ReadOnly Property Collection As HostProjectItems
        Get
            Return m_Collection
        End Get
    End Property

    Public ReadOnly Property ContainingProject As HostProject
        Get
            Return m_Collection.Project
        End Get
    End Property

    Public ReadOnly Property DTE As HostDTE
        Get
            Return m_Collection.Project.DTE
        End Get
    End Property

    Public ReadOnly Property Properties As HostProperties
        Get
            If m_Properties Is Nothing Then
                m_Properties = New HostProperties(Me)
                m_Properties.Add("FullPath", FileNames(0))
                m_Properties.Add("LocalPath", FileNames(0))
                m_Properties.Add("FileName", Name)
                m_Properties.Add("Extension", If(m_IsFolder, "", System.IO.Path.GetExtension(Path)))
            End If
            Return m_Properties
        End Get
    End Property

    ''' <summary>The code model of a .vb or .cs file, else Nothing.</summary>
    Public ReadOnly Property FileCodeModel As HostFileCodeModel
        Get
            If m_IsFolder Then Return Nothing
            Dim lang As String = HostDocument.LanguageOf(Path)
            If lang <> "Basic" AndAlso lang <> "CSharp" Then Return Nothing
            If m_CodeModel Is Nothing Then m_CodeModel = New HostFileCodeModel(GetDocument(), Me)
            Return m_CodeModel
        End Get
    End Property

    ''' <summary>The document behind the file, open or not.</summary>
    Friend Function GetDocument() As HostDocument
        If m_Document Is Nothing Then m_Document = New HostDocument(DTE, Path, Me)
        Return m_Document
    End Function

    ''' <summary>The open document of this file, or Nothing.</summary>
    Public ReadOnly Property Document As HostDocument
        Get
            If m_Document IsNot Nothing AndAlso m_Document.IsOpen Then Return m_Document
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' ViewKind is ignored and any open document counts, whereas Visual Studio checks whether the
    ''' item is open in that particular kind of view.
    ''' </summary>
    Public ReadOnly Property IsOpen(Optional ViewKind As String = "") As Boolean
        Get
            Return Document IsNot Nothing
        End Get
    End Property

    ''' <summary>Opens the file in the editor (not made the active document).</summary>
    Public Function Open(Optional ViewKind As String = "") As HostWindow
        ' ViewKind is ignored here, and opening only marks the document open and wraps it in a new
        ' window object, whereas Visual Studio opens the file in the requested view.
        If m_IsFolder Then Throw New InvalidOperationException("A folder cannot be opened.")
        Dim doc As HostDocument = GetDocument()
        doc.IsOpen = True
        Return New HostWindow(DTE.Windows, doc.Name, doc)
    End Function

    ''' <summary>
    ''' Saved is fixed at True and IsDirty below at False, whereas Visual Studio reflects whether
    ''' the item has unsaved edits.
    ''' </summary>
    Public ReadOnly Property Saved As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property IsDirty As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property SubProject As Object
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns the item itself, whereas in a Visual Basic or C# project Visual Studio returns a
    ''' language-specific VSProjectItem object here.
    ''' </summary>
    Public ReadOnly Property [Object] As Object
        Get
            Return Me
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
