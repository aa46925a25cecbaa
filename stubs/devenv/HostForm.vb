' A plain stand-in for Visual Studio (part of the host), not Visual Studio's code.
'
' The stand-in IDE's window: the menu bar and the visible toolbars as they stand in the command
' bars (rebuilt whenever they change), a Solution Explorer tree and a read-only editor whose
' caret or selection is the active document's selection.
Imports Microsoft.VisualStudio.CommandBars

Public Class HostForm
    Inherits Form

    Private ReadOnly m_Ide As IDE
    Private ReadOnly m_Menu As New MenuStrip()
    Private ReadOnly m_Toolbars As New Panel()
    Private ReadOnly m_Split As New SplitContainer()
    Private ReadOnly m_Tree As New TreeView()
    Private ReadOnly m_Editor As New RichTextBox()
    Private ReadOnly m_Status As New StatusStrip()
    Private ReadOnly m_StatusText As New ToolStripStatusLabel()
    Private ReadOnly m_Faces As New Dictionary(Of String, Image)
    Private m_Pending As Boolean
    Private m_Building As Boolean
    Private m_Closing As Boolean
    Private m_EditorDoc As HostDocument

    ''' <summary>Commands run one after the other once the window is shown.</summary>
    Public Property StartCommands As New List(Of String)
    ''' <summary>Close the window after the start commands.</summary>
    Public Property ExitAfterCommands As Boolean
    ''' <summary>0, or 1 when a start command was not found or failed.</summary>
    Public Property ExitCode As Integer

    Public Sub New(ide As IDE)
        m_Ide = ide
        Text = "Visual Studio stand-in"
        ClientSize = New Size(1000, 680)
        StartPosition = FormStartPosition.CenterScreen

        m_Tree.Dock = DockStyle.Fill
        m_Tree.HideSelection = False
        m_Editor.Dock = DockStyle.Fill
        m_Editor.ReadOnly = True
        m_Editor.WordWrap = False
        m_Editor.DetectUrls = False
        m_Editor.HideSelection = False
        m_Editor.BackColor = Color.White
        m_Editor.Font = New Font(FontFamily.GenericMonospace, 10)
        m_Split.Dock = DockStyle.Fill
        m_Split.Panel1.Controls.Add(m_Tree)
        m_Split.Panel2.Controls.Add(m_Editor)
        m_Toolbars.Dock = DockStyle.Top
        m_Toolbars.AutoSize = True
        m_Toolbars.AutoSizeMode = AutoSizeMode.GrowAndShrink
        m_Status.Items.Add(m_StatusText)
        m_StatusText.Spring = True
        m_StatusText.TextAlign = ContentAlignment.MiddleLeft

        Controls.Add(m_Split)
        Controls.Add(m_Toolbars)
        Controls.Add(m_Menu)
        Controls.Add(m_Status)
        MainMenuStrip = m_Menu

        AddHandler m_Ide.CommandBars.Changed, AddressOf BarsChanged
        AddHandler m_Tree.AfterSelect, AddressOf TreeSelected
        AddHandler m_Tree.NodeMouseDoubleClick, AddressOf TreeDoubleClick
        AddHandler m_Editor.SelectionChanged, AddressOf EditorSelectionChanged
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        m_Split.SplitterDistance = 260
        m_Ide.Host.Windows.OwnerForm = Me
        LoadTree()
        ShowActiveDocument()
        Try
            m_Ide.ConnectAddIn()
        Catch ex As Exception
            Report("OnConnection failed: " & ex.ToString())
        End Try
        Rebuild()
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        m_Editor.ScrollToCaret()
        If StartCommands.Count > 0 OrElse ExitAfterCommands Then BeginInvoke(New MethodInvoker(AddressOf RunStartCommands))
    End Sub

    Private Sub RunStartCommands()
        For Each name As String In StartCommands
            Console.WriteLine("devenv: running " & name)
            Try
                If m_Ide.ExecuteCommand(name) Then
                    Console.WriteLine("devenv: " & name & " handled")
                Else
                    Console.Error.WriteLine("devenv: no command " & name)
                    ExitCode = 1
                End If
            Catch ex As Exception
                Console.Error.WriteLine("devenv: " & name & " failed: " & ex.ToString())
                ExitCode = 1
            End Try
        Next
        If ExitAfterCommands Then Close()
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        If e.Cancel Then Return
        m_Closing = True
        Try
            m_Ide.DisconnectAddIn()
        Catch ex As Exception
            Report("OnDisconnection failed: " & ex.ToString())
        End Try
    End Sub

    Private Sub Report(message As String)
        Console.Error.WriteLine("devenv: " & message)
        m_StatusText.Text = message.Split({vbLf}, StringSplitOptions.None)(0)
    End Sub

    ' ---- menu bar and toolbars ----

    Private Sub BarsChanged(sender As Object, e As EventArgs)
        If m_Closing OrElse IsDisposed OrElse Not IsHandleCreated OrElse m_Pending Then Return
        m_Pending = True
        BeginInvoke(New MethodInvoker(Sub()
                                          m_Pending = False
                                          If Not m_Closing AndAlso Not IsDisposed Then Rebuild()
                                      End Sub))
    End Sub

    ''' <summary>Redraws the menu bar and the toolbars from the command bars.</summary>
    Public Sub Rebuild()
        m_Building = True
        SuspendLayout()
        Try
            m_Menu.Items.Clear()
            m_Menu.Items.Add(FileMenu())
            Dim menuBar As HostCommandBar = m_Ide.CommandBars.Item("MenuBar")
            For Each c As HostControl In menuBar.Controls.List
                If c.Visible Then m_Menu.Items.Add(MenuEntry(c))
            Next

            For Each old As Control In m_Toolbars.Controls.Cast(Of Control)().ToList()
                old.Dispose()
            Next
            m_Toolbars.Controls.Clear()
            Dim bars As New List(Of HostCommandBar)
            For Each b As HostCommandBar In m_Ide.CommandBars.Bars
                If b IsNot menuBar AndAlso b.Visible Then bars.Add(b)
            Next
            ' Docked Top controls stack upwards, so the first bar is added last.
            For i As Integer = bars.Count - 1 To 0 Step -1
                m_Toolbars.Controls.Add(Toolbar(bars(i)))
            Next
        Finally
            ResumeLayout()
            m_Building = False
        End Try
    End Sub

    Private Function FileMenu() As ToolStripMenuItem
        ' Unlike Visual Studio, where File is one of the menu bar's own command-bar popups, this
        ' File menu is fixed and built outside the command bars with only these entries, so an
        ' add-in can neither find nor change it.
        Dim file As New ToolStripMenuItem("&File")
        file.DropDownItems.Add("Open &Solution or Project...", Nothing, AddressOf OpenSolutionClicked)
        file.DropDownItems.Add("&Open File...", Nothing, AddressOf OpenFileClicked)
        file.DropDownItems.Add(New ToolStripSeparator())
        file.DropDownItems.Add("E&xit", Nothing, Sub() Close())
        Return file
    End Function

    Private Function MenuEntry(c As HostControl) As ToolStripItem
        Dim popup As HostPopup = TryCast(c, HostPopup)
        If popup IsNot Nothing Then
            Dim item As New ToolStripMenuItem(c.Caption)
            item.Enabled = c.Enabled
            For Each child As HostControl In popup.Controls.List
                If Not child.Visible Then Continue For
                If child.BeginGroup AndAlso item.DropDownItems.Count > 0 Then item.DropDownItems.Add(New ToolStripSeparator())
                item.DropDownItems.Add(MenuEntry(child))
            Next
            Return item
        End If
        Dim combo As HostComboBox = TryCast(c, HostComboBox)
        If combo IsNot Nothing Then Return ComboEntry(combo)
        Dim button As HostButton = DirectCast(c, HostButton)
        Dim mi As New ToolStripMenuItem(c.Caption, Face(button))
        mi.Enabled = c.Enabled
        mi.ToolTipText = c.TooltipText
        AddHandler mi.Click, Sub() Execute(button)
        Return mi
    End Function

    Private Function Toolbar(bar As HostCommandBar) As ToolStrip
        Dim ts As New ToolStrip()
        ts.Dock = DockStyle.Top
        ts.GripStyle = ToolStripGripStyle.Visible
        ts.Enabled = bar.Enabled
        ts.Name = bar.Name
        ts.ShowItemToolTips = True
        For Each c As HostControl In bar.Controls.List
            If Not c.Visible Then Continue For
            If c.BeginGroup AndAlso ts.Items.Count > 0 Then ts.Items.Add(New ToolStripSeparator())
            Dim combo As HostComboBox = TryCast(c, HostComboBox)
            Dim popup As HostPopup = TryCast(c, HostPopup)
            If combo IsNot Nothing Then
                ts.Items.Add(ComboEntry(combo))
            ElseIf popup IsNot Nothing Then
                Dim dd As New ToolStripDropDownButton(c.Caption)
                For Each child As HostControl In popup.Controls.List
                    If child.Visible Then dd.DropDownItems.Add(MenuEntry(child))
                Next
                ts.Items.Add(dd)
            Else
                Dim button As HostButton = DirectCast(c, HostButton)
                Dim tb As New ToolStripButton(c.Caption.Replace("&", ""), Face(button))
                Select Case button.Style
                    Case MsoButtonStyle.msoButtonCaption : tb.DisplayStyle = ToolStripItemDisplayStyle.Text
                    Case MsoButtonStyle.msoButtonIcon : tb.DisplayStyle = ToolStripItemDisplayStyle.Image
                    Case Else : tb.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                End Select
                tb.ToolTipText = c.TooltipText
                tb.Enabled = c.Enabled
                AddHandler tb.Click, Sub() Execute(button)
                ts.Items.Add(tb)
            End If
        Next
        Return ts
    End Function

    Private Function ComboEntry(combo As HostComboBox) As ToolStripComboBox
        Dim cb As New ToolStripComboBox()
        cb.DropDownStyle = ComboBoxStyle.DropDownList
        cb.Items.AddRange(combo.Items.ToArray())
        cb.AutoSize = False
        cb.Width = Math.Max(60, combo.Width)
        If combo.DropDownWidth > 0 Then cb.DropDownWidth = combo.DropDownWidth
        cb.ToolTipText = combo.TooltipText
        cb.Enabled = combo.Enabled
        If combo.ListIndex >= 1 AndAlso combo.ListIndex <= combo.Items.Count Then cb.SelectedIndex = combo.ListIndex - 1
        AddHandler cb.SelectedIndexChanged, Sub()
                                                If m_Building OrElse cb.SelectedIndex < 0 Then Return
                                                Try
                                                    combo.Select(cb.SelectedIndex + 1)
                                                    m_StatusText.Text = combo.Caption & ": " & combo.Text
                                                Catch ex As Exception
                                                    Report(combo.Caption & " failed: " & ex.ToString())
                                                End Try
                                            End Sub
        Return cb
    End Function

    Private Sub Execute(button As HostButton)
        Dim name As String = If(button.Command Is Nothing, button.Caption, button.Command.Name)
        m_StatusText.Text = "Running " & name & "..."
        Try
            button.Execute()
            m_StatusText.Text = "Ran " & name
        Catch ex As Exception
            Report(name & " failed: " & ex.ToString())
        End Try
    End Sub

    ''' <summary>Office face ids can't be drawn here: a face is a tile with the caption's first letter.</summary>
    Private Function Face(button As HostButton) As Image
        If button.FaceId = 0 Then Return Nothing
        Dim letter As String = button.Caption.Replace("&", "").Trim()
        letter = If(letter = "", "?", letter.Substring(0, 1).ToUpperInvariant())
        Dim key As String = button.FaceId & letter
        Dim img As Image = Nothing
        If m_Faces.TryGetValue(key, img) Then Return img
        Dim bmp As New Bitmap(16, 16)
        Dim hue As Integer = (button.FaceId * 37) Mod 360
        Using g As Graphics = Graphics.FromImage(bmp)
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            g.Clear(Color.Transparent)
            Using b As New SolidBrush(FromHue(hue))
                g.FillRectangle(b, 1, 1, 14, 14)
            End Using
            Using f As New Font(FontFamily.GenericSansSerif, 8, FontStyle.Bold, GraphicsUnit.Pixel)
                Dim sz As SizeF = g.MeasureString(letter, f)
                g.DrawString(letter, f, Brushes.White, (16 - sz.Width) / 2, (16 - sz.Height) / 2)
            End Using
        End Using
        m_Faces(key) = bmp
        Return bmp
    End Function

    Private Shared Function FromHue(hue As Integer) As Color
        Dim x As Integer = CInt(150 * (1 - Math.Abs((hue / 60.0) Mod 2 - 1)))
        Select Case hue \ 60
            Case 0 : Return Color.FromArgb(150, x, 0)
            Case 1 : Return Color.FromArgb(x, 150, 0)
            Case 2 : Return Color.FromArgb(0, 150, x)
            Case 3 : Return Color.FromArgb(0, x, 150)
            Case 4 : Return Color.FromArgb(x, 0, 150)
            Case Else : Return Color.FromArgb(150, 0, x)
        End Select
    End Function

    ' ---- Solution Explorer and editor ----

    Private Sub LoadTree()
        m_Tree.BeginUpdate()
        m_Tree.Nodes.Clear()
        Dim sln As HostSolution = m_Ide.Host.Solution
        If sln.IsOpen Then
            Dim root As TreeNode = m_Tree.Nodes.Add("Solution '" & System.IO.Path.GetFileNameWithoutExtension(sln.FullName) & "'")
            For Each p As HostProject In sln.Projects.List
                Dim pn As TreeNode = root.Nodes.Add(p.Name)
                pn.Tag = p
                AddItems(pn, p.Items)
                pn.Expand()
            Next
            root.Expand()
        End If
        m_Tree.EndUpdate()
        UpdateStatus()
    End Sub

    Private Sub AddItems(node As TreeNode, items As HostProjectItems)
        For Each i As HostProjectItem In items.List
            Dim n As TreeNode = node.Nodes.Add(If(i.IsFolder, "[" & i.Name & "]", i.Name))
            n.Tag = i
            AddItems(n, i.Children)
        Next
    End Sub

    Private Sub TreeSelected(sender As Object, e As TreeViewEventArgs)
        ' Only the user's choice counts (not the node the tree picks by itself).
        If e.Action = TreeViewAction.Unknown Then Return
        If e.Node.Tag Is Nothing Then
            m_Ide.SelectObjects(New Object() {})
        Else
            m_Ide.SelectObjects(New Object() {e.Node.Tag})
        End If
        UpdateStatus()
    End Sub

    Private Sub TreeDoubleClick(sender As Object, e As TreeNodeMouseClickEventArgs)
        Dim item As HostProjectItem = TryCast(e.Node.Tag, HostProjectItem)
        If item Is Nothing OrElse item.IsFolder Then Return
        Try
            m_Ide.OpenDocument(item.Path, 1)
            ShowActiveDocument()
        Catch ex As Exception
            Report("Cannot open " & item.Path & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>Shows the active document in the editor with its selection.</summary>
    Private Sub ShowActiveDocument()
        Dim doc As HostDocument = m_Ide.Host.ActiveDocument
        m_EditorDoc = doc
        m_Building = True
        Try
            If doc Is Nothing Then
                m_Editor.Text = ""
            Else
                m_Editor.Text = String.Join(vbLf, doc.Buffer.Lines)
                Dim sel As HostTextSelection = doc.Selection
                Dim a As Integer = IndexOf(sel.TopPoint.Line, sel.TopPoint.LineCharOffset)
                Dim b As Integer = IndexOf(sel.BottomPoint.Line, sel.BottomPoint.LineCharOffset)
                m_Editor.Select(a, b - a)
                m_Editor.ScrollToCaret()
            End If
        Finally
            m_Building = False
        End Try
        UpdateStatus()
    End Sub

    Private Function IndexOf(line As Integer, col As Integer) As Integer
        Return m_EditorDoc.Buffer.Absolute(line, col) - 1
    End Function

    Private Sub EditorSelectionChanged(sender As Object, e As EventArgs)
        If m_Building OrElse m_EditorDoc Is Nothing Then Return
        Dim l1 As Integer, c1 As Integer, l2 As Integer, c2 As Integer
        m_EditorDoc.Buffer.FromAbsolute(m_Editor.SelectionStart + 1, l1, c1)
        ' Mono's SelectionLength counts each line break twice; the selected text has the true length.
        m_EditorDoc.Buffer.FromAbsolute(m_Editor.SelectionStart + m_Editor.SelectedText.Length + 1, l2, c2)
        m_EditorDoc.Selection.SetRange(l1, c1, l2, c2)
        m_Ide.Host.m_ExplorerActive = False
        UpdateStatus()
    End Sub

    Private Sub UpdateStatus()
        Dim parts As New List(Of String)
        Dim sln As HostSolution = m_Ide.Host.Solution
        If sln.IsOpen Then parts.Add("Solution: " & System.IO.Path.GetFileName(sln.FullName))
        Dim doc As HostDocument = m_Ide.Host.ActiveDocument
        If doc IsNot Nothing Then
            Dim sel As HostTextSelection = doc.Selection
            parts.Add("Document: " & doc.Name & If(sel.IsEmpty, " line " & sel.CurrentLine, " lines " & sel.TopLine & "-" & sel.BottomLine))
        End If
        Dim names As New List(Of String)
        For Each s As HostSelectedItem In m_Ide.Host.SelectedItems.List
            names.Add(s.Name)
        Next
        If names.Count > 0 Then parts.Add("Selected: " & String.Join(", ", names))
        m_StatusText.Text = String.Join("   |   ", parts)
    End Sub

    Private Sub OpenSolutionClicked(sender As Object, e As EventArgs)
        Using dlg As New OpenFileDialog()
            dlg.Filter = "Solutions and projects|*.sln;*.vbproj;*.csproj|All files|*.*"
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
            Try
                m_Ide.OpenSolution(dlg.FileName)
            Catch ex As Exception
                Report("Cannot open " & dlg.FileName & ": " & ex.Message)
            End Try
            LoadTree()
            ShowActiveDocument()
        End Using
    End Sub

    Private Sub OpenFileClicked(sender As Object, e As EventArgs)
        Using dlg As New OpenFileDialog()
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
            Try
                m_Ide.OpenDocument(dlg.FileName, 1)
            Catch ex As Exception
                Report("Cannot open " & dlg.FileName & ": " & ex.Message)
            End Try
            ShowActiveDocument()
        End Using
    End Sub
End Class
