' A plain stand-in for Visual Studio (part of the host), not Visual Studio's code.
'
' The stand-in IDE as a whole, usable without its window (e.g. by tests): open a solution and
' documents, select lines or Solution Explorer items, load the add-in (OnConnection), find its
' menu entries and toolbar controls, "click" them as the window would, and unload it.
Imports EnvDTE
Imports Microsoft.VisualStudio.CommandBars

Public Class IDE
    Public Const ADDIN_PROGID As String = "VSNETcodePrint2005.Connect"

    Private ReadOnly m_Host As HostDTE
    Private ReadOnly m_AddIn As HostAddIn
    Private ReadOnly m_LooseDocuments As New Dictionary(Of String, HostDocument)(StringComparer.OrdinalIgnoreCase)
    Private m_Connect As VSNETcodePrint2005.Connect

    Private Sub New()
        m_Host = New HostDTE()
        m_AddIn = New HostAddIn(m_Host, ADDIN_PROGID)
        m_AddIn.Name = "VSNETcodePrint 2005"
    End Sub

    ''' <summary>A new stand-in IDE, with a solution (.sln or project file) open if one is named.</summary>
    Public Shared Function Create(Optional solution As String = Nothing) As IDE
        Dim ide As New IDE()
        If Not String.IsNullOrEmpty(solution) Then ide.OpenSolution(solution)
        Return ide
    End Function

    ''' <summary>The stand-in objects themselves (not what the add-in sees).</summary>
    Public ReadOnly Property Host As HostDTE
        Get
            Return m_Host
        End Get
    End Property

    ''' <summary>The DTE as the add-in sees it.</summary>
    Public ReadOnly Property DTE As EnvDTE80.DTE2
        Get
            Return DirectCast(m_Host.Proxy(), EnvDTE80.DTE2)
        End Get
    End Property

    ''' <summary>The AddIn object handed to OnConnection.</summary>
    Public ReadOnly Property AddIn As EnvDTE.AddIn
        Get
            Return DirectCast(m_AddIn.Proxy(), EnvDTE.AddIn)
        End Get
    End Property

    Public ReadOnly Property CommandBars As HostCommandBars
        Get
            Return m_Host.CommandBars
        End Get
    End Property

    ''' <summary>The loaded add-in, or Nothing.</summary>
    Public ReadOnly Property Connect As VSNETcodePrint2005.Connect
        Get
            Return m_Connect
        End Get
    End Property

    Public Sub OpenSolution(path As String)
        m_Host.Solution.Open(path)
        m_LooseDocuments.Clear()
    End Sub

    ''' <summary>Opens a file in the editor, makes it the active document and puts the caret on a line.</summary>
    Public Function OpenDocument(path As String, Optional line As Integer = 1) As EnvDTE.Document
        Dim doc As HostDocument = DocumentFor(path)
        doc.Activate()
        doc.Selection.SetRange(line, 1, line, 1)
        Return DirectCast(doc.Proxy(), EnvDTE.Document)
    End Function

    ''' <summary>Opens a file and selects whole lines fromLine to toLine.</summary>
    Public Sub SelectLines(path As String, fromLine As Integer, toLine As Integer)
        Dim doc As HostDocument = DocumentFor(path)
        doc.Activate()
        doc.Selection.SetRange(fromLine, 1, toLine, doc.Buffer.LineLength(toLine) + 1)
    End Sub

    Friend Function DocumentFor(path As String) As HostDocument
        Dim full As String = System.IO.Path.GetFullPath(path)
        Dim item As HostProjectItem = m_Host.Solution.FindItemByPath(full)
        If item IsNot Nothing Then Return item.GetDocument()
        Dim doc As HostDocument = Nothing
        If Not m_LooseDocuments.TryGetValue(full, doc) Then
            If Not System.IO.File.Exists(full) Then Throw New System.IO.FileNotFoundException("No such file.", full)
            doc = New HostDocument(m_Host, full, Nothing)
            m_LooseDocuments(full) = doc
        End If
        Return doc
    End Function

    ''' <summary>Selects projects or project items in the Solution Explorer, by name (project
    ''' name or unique name; item name, or its path relative to its project or full). Until a
    ''' document is opened or selected again, the current project is the first selected one.</summary>
    Public Sub SelectItems(ParamArray names() As String)
        Dim chosen As New List(Of Object)
        For Each n As String In names
            Dim name As String = n.Trim()
            If name = "" Then Continue For
            Dim found As Object = Nothing
            For Each p As HostProject In m_Host.Solution.Projects.List
                If String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase) OrElse
                   String.Equals(p.UniqueName, name, StringComparison.OrdinalIgnoreCase) Then found = p : Exit For
            Next
            If found Is Nothing Then
                For Each i As HostProjectItem In m_Host.Solution.AllItems()
                    Dim rel As String = i.Path.Substring(Math.Min(i.Path.Length, i.ContainingProject.Folder.Length + 1))
                    If String.Equals(i.Name, name, StringComparison.OrdinalIgnoreCase) OrElse
                       String.Equals(rel, name.Replace("\"c, System.IO.Path.DirectorySeparatorChar), StringComparison.OrdinalIgnoreCase) OrElse
                       String.Equals(i.Path, name, StringComparison.OrdinalIgnoreCase) Then found = i : Exit For
                Next
            End If
            If found Is Nothing Then Throw New ArgumentException("No project or project item named '" & name & "'.")
            chosen.Add(found)
        Next
        SelectObjects(chosen)
    End Sub

    ''' <summary>Selects the given HostProject / HostProjectItem objects.</summary>
    Public Sub SelectObjects(items As IEnumerable(Of Object))
        Dim sel As HostSelectedItems = m_Host.SelectedItems
        sel.List.Clear()
        For Each o As Object In items
            sel.List.Add(New HostSelectedItem(sel, TryCast(o, HostProject), TryCast(o, HostProjectItem)))
        Next
        m_Host.m_ExplorerActive = True
    End Sub

    ''' <summary>Creates the add-in's Connect and calls OnConnection (after start-up).</summary>
    Public Function ConnectAddIn() As VSNETcodePrint2005.Connect
        m_Connect = New VSNETcodePrint2005.Connect()
        m_AddIn.Object = m_Connect
        Dim custom As Array = New Object() {}
        m_Connect.OnConnection(m_Host.Proxy(), Extensibility.ext_ConnectMode.ext_cm_AfterStartup, m_AddIn.Proxy(), custom)
        m_AddIn.Connected = True
        Return m_Connect
    End Function

    ''' <summary>Calls OnBeginShutdown and OnDisconnection (host shutdown).</summary>
    Public Sub DisconnectAddIn()
        If m_Connect Is Nothing Then Return
        Dim custom As Array = New Object() {}
        m_Connect.OnBeginShutdown(custom)
        m_Connect.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, custom)
        m_AddIn.Connected = False
        m_Connect = Nothing
    End Sub

    ''' <summary>A command bar by name, or Nothing.</summary>
    Public Function Bar(name As String) As CommandBar
        For Each b As HostCommandBar In m_Host.CommandBars.Bars
            If String.Equals(b.Name, name, StringComparison.OrdinalIgnoreCase) Then Return DirectCast(b.Proxy(), CommandBar)
        Next
        Return Nothing
    End Function

    ''' <summary>A menu entry by its captions from the menu bar down, e.g. MenuItem("VS.NETcodePrint",
    ''' "Preview", "Current Class"). "&amp;", case and a trailing "..." are ignored. Nothing when absent.</summary>
    Public Function MenuItem(ParamArray captions() As String) As CommandBarControl
        Dim bar As HostCommandBar = m_Host.CommandBars.Item("MenuBar")
        Dim found As HostControl = Nothing
        For Each caption As String In captions
            If bar Is Nothing Then Return Nothing
            found = FindOn(bar, caption)
            If found Is Nothing Then Return Nothing
            Dim popup As HostPopup = TryCast(found, HostPopup)
            bar = If(popup Is Nothing, Nothing, popup.CommandBar)
        Next
        Return If(found Is Nothing, Nothing, DirectCast(found.Proxy(), CommandBarControl))
    End Function

    ''' <summary>A control of a bar (e.g. the toolbar) by caption, or Nothing.</summary>
    Public Function BarControl(barName As String, caption As String) As CommandBarControl
        For Each b As HostCommandBar In m_Host.CommandBars.Bars
            If String.Equals(b.Name, barName, StringComparison.OrdinalIgnoreCase) Then
                Dim c As HostControl = FindOn(b, caption)
                Return If(c Is Nothing, Nothing, DirectCast(c.Proxy(), CommandBarControl))
            End If
        Next
        Return Nothing
    End Function

    Private Shared Function FindOn(bar As HostCommandBar, caption As String) As HostControl
        For Each c As HostControl In bar.Controls.List
            If Plain(c.Caption) = Plain(caption) Then Return c
        Next
        Return Nothing
    End Function

    Friend Shared Function Plain(caption As String) As String
        Return caption.Replace("&", "").Trim().TrimEnd("."c).ToLowerInvariant()
    End Function

    ''' <summary>Clicks a control as the window would: a button runs its command (the add-in's Exec).</summary>
    Public Sub Click(control As CommandBarControl)
        DirectCast(StandIn.Unwrap(control), HostControl).Execute()
    End Sub

    ''' <summary>Chooses an entry of a combo box as the user would (raises its Change event).</summary>
    Public Sub ChooseComboItem(combo As CommandBarControl, text As String)
        Dim c As HostComboBox = DirectCast(StandIn.Unwrap(combo), HostComboBox)
        Dim i As Integer = c.Items.FindIndex(Function(x) String.Equals(x, text, StringComparison.OrdinalIgnoreCase))
        If i < 0 Then Throw New ArgumentException("The combo box has no entry '" & text & "'.")
        c.Select(i + 1)
    End Sub

    ''' <summary>Runs a named command ("VSNETcodePrint2005_Preview_CurrentClass", with or without
    ''' the "ProgID." prefix) through the add-in's Exec. False when no such command is registered.</summary>
    Public Function ExecuteCommand(name As String) As Boolean
        Dim full As String = If(name.StartsWith(ADDIN_PROGID & ".", StringComparison.OrdinalIgnoreCase), name, ADDIN_PROGID & "." & name)
        Dim cmd As HostCommand = m_Host.Commands.Find(full)
        If cmd Is Nothing Then Return False
        Return cmd.Run()
    End Function
End Class
