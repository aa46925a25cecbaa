Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Shows the add-in's help, the page help\VSNETcodePrint2005.htm beside the add-in. Help.ShowHelp and
''' the WebBrowser control show nothing under Mono, so the page is laid out here: its headings,
''' paragraphs, lists and links in a read-only rich text box, and its sections (h2, with their h3
''' below them) as a contents tree beside it.
''' </summary>
Friend Class frmHelp

    ''' <summary>
    ''' The designer sets the form's Name from this constant.
    ''' </summary>
    Private Const COMPONENT_NAME As String = "frmHelp"

    ''' <summary>The help page, in the folder help beside the add-in.</summary>
    Friend Const HELP_FILE_NAME As String = "VSNETcodePrint2005.htm"

    ''' <summary>The id of the page's contents section.</summary>
    Friend Const CONTENTS_SECTION As String = "contents"

    Private Structure stHelpRun
        Dim Start As Integer
        Dim Length As Integer
        Dim Font As Font
        Dim Color As Color
    End Structure

    Private Structure stHelpLink
        Dim Start As Integer
        Dim Length As Integer
        Dim Target As String
    End Structure

    ' Where each id of the page starts in the text, and the in-page links with their targets.
    Private m_Sections As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
    Private m_Links As New List(Of stHelpLink)

    ' The state of the layout while the page is read.
    Private m_Text As StringBuilder
    Private m_Runs As List(Of stHelpRun)
    Private m_Skip As Integer
    Private m_Bold As Integer
    Private m_Heading As Integer
    Private m_HeadingStart As Integer
    Private m_HeadingText As StringBuilder
    Private m_LinkTarget As String
    Private m_LinkStart As Integer
    Private m_LastSection As TreeNode

    ' The fonts of the headings and links, made once from the text box's font.
    Private m_Fonts As Dictionary(Of String, Font)

    ''' <summary>
    ''' Shows the help at its contents section. Connect asks for HelpNavigator.TableOfContents;
    ''' the page is short, so every navigator opens there and Param is not used.
    ''' </summary>
    Friend Sub DisplayHelp(ByVal Navigator As HelpNavigator, ByVal Param As Object)
        Const SUBNAME As String = "DisplayHelp"
        Dim sContext As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, SUBNAME, "")

            sContext = "Read the help page " & HelpFileName()
            LoadHelp(HelpFileName())

            If g_ProductDisplayName <> "" Then Me.Text = g_ProductDisplayName & " Help"
            Me.Show()
            ShowSection(CONTENTS_SECTION)
        Catch ex As Exception
            ShowError(ex, sContext)
        End Try
    End Sub

    Friend Shared Function HelpFileName() As String
        Return Path.Combine(Path.Combine(getAddinPath(), "help"), HELP_FILE_NAME)
    End Function

    ''' <summary>
    ''' Scrolls the section with this id to the top of the text and selects its entry in the tree.
    ''' An unknown id leaves the view as it is.
    ''' </summary>
    Private Sub ShowSection(ByVal Id As String)
        If Not m_Sections.ContainsKey(Id) Then Exit Sub
        Dim iStart As Integer = m_Sections(Id)
        Dim node As TreeNode = FindNode(trwContents.Nodes, iStart)
        If node IsNot Nothing Then
            ' AfterSelect scrolls; selecting the node already selected raises no event.
            If trwContents.SelectedNode Is node Then ScrollTo(iStart) Else trwContents.SelectedNode = node
        Else
            ScrollTo(iStart)
        End If
    End Sub

    Private Function FindNode(ByVal Nodes As TreeNodeCollection, ByVal Start As Integer) As TreeNode
        For Each node As TreeNode In Nodes
            If CInt(node.Tag) = Start Then Return node
            Dim child As TreeNode = FindNode(node.Nodes, Start)
            If child IsNot Nothing Then Return child
        Next
        Return Nothing
    End Function

    ''' <summary>Puts the caret at Start with that line at the top of the view.</summary>
    Private Sub ScrollTo(ByVal Start As Integer)
        ' Scrolling to the end first makes ScrollToCaret bring the line in from below, so it ends
        ' at the top rather than the bottom of the view.
        rtbHelp.Select(rtbHelp.TextLength, 0)
        rtbHelp.ScrollToCaret()
        rtbHelp.Select(Start, 0)
        rtbHelp.ScrollToCaret()
    End Sub

#Region "Reading the page"
    ''' <summary>
    ''' Lays out the page: h1 to h3 headings, p, ul/ol with li, br, b/strong, a href="#id" links
    ''' and id or name anchors on any element; head, style and script are left out and other
    ''' elements keep only their text.
    ''' </summary>
    Private Sub LoadHelp(ByVal FileName As String)
        If Not File.Exists(FileName) Then
            Throw New FileNotFoundException("The help file '" & FileName & "' does not exist.", FileName)
        End If

        Dim sHtml As String = File.ReadAllText(FileName)
        Dim rxTag As New Regex("<!--.*?-->|<![^>]*>|<(/?)([a-zA-Z][a-zA-Z0-9]*)([^>]*)>", RegexOptions.Singleline)
        Dim iPos As Integer = 0

        m_Text = New StringBuilder
        m_Runs = New List(Of stHelpRun)
        m_HeadingText = New StringBuilder
        m_Sections.Clear()
        m_Links.Clear()
        m_Skip = 0
        m_Bold = 0
        m_Heading = 0
        m_LinkTarget = ""
        m_LastSection = Nothing
        If m_Fonts Is Nothing Then
            Dim fnt As Font = rtbHelp.Font
            m_Fonts = New Dictionary(Of String, Font)
            m_Fonts.Add("h1", New Font(fnt.FontFamily, 16, FontStyle.Bold))
            m_Fonts.Add("h2", New Font(fnt.FontFamily, 13, FontStyle.Bold))
            m_Fonts.Add("h3", New Font(fnt.FontFamily, 10, FontStyle.Bold))
            m_Fonts.Add("a", New Font(fnt, FontStyle.Underline))
        End If
        trwContents.BeginUpdate()
        trwContents.Nodes.Clear()

        For Each m As Match In rxTag.Matches(sHtml)
            AddText(sHtml.Substring(iPos, m.Index - iPos))
            iPos = m.Index + m.Length
            If m.Groups(2).Success Then
                If m.Groups(1).Value = "/" Then
                    EndTag(m.Groups(2).Value.ToLowerInvariant)
                Else
                    StartTag(m.Groups(2).Value.ToLowerInvariant, m.Groups(3).Value)
                End If
            End If
        Next
        AddText(sHtml.Substring(iPos))
        trwContents.EndUpdate()
        trwContents.ExpandAll()

        ' Mono's rich text box keeps the fonts and colours set below only once its window exists.
        Dim hWnd As IntPtr = rtbHelp.Handle
        rtbHelp.Text = m_Text.ToString.TrimEnd(ControlChars.Lf)
        For Each run As stHelpRun In m_Runs
            If run.Start + run.Length <= rtbHelp.TextLength Then
                rtbHelp.Select(run.Start, run.Length)
                rtbHelp.SelectionFont = run.Font
                rtbHelp.SelectionColor = run.Color
            End If
        Next
        rtbHelp.Select(0, 0)
    End Sub

    Private Sub StartTag(ByVal Tag As String, ByVal Attributes As String)
        Select Case Tag
            Case "head", "style", "script"
                m_Skip += 1
                Exit Sub
        End Select
        If m_Skip > 0 Then Exit Sub

        Select Case Tag
            Case "h1", "h2", "h3"
                EndLines(2)
                m_Heading = CInt(Tag.Substring(1))
                m_HeadingStart = m_Text.Length
                m_HeadingText.Length = 0
            Case "p", "ul", "ol", "div", "table"
                EndLines(2)
            Case "li", "tr"
                EndLines(1)
                Append("    " & ChrW(&H2022) & " ")
            Case "br"
                m_Text.Append(ControlChars.Lf)
            Case "b", "strong"
                m_Bold += 1
            Case "a"
                Dim sHref As String = GetAttribute(Attributes, "href")
                If sHref.StartsWith("#") Then
                    m_LinkTarget = sHref.Substring(1)
                    m_LinkStart = m_Text.Length
                End If
        End Select

        ' An anchor marks where its element's text begins.
        For Each sName As String In New String() {"id", "name"}
            Dim sId As String = GetAttribute(Attributes, sName)
            If sId <> "" AndAlso Not m_Sections.ContainsKey(sId) Then m_Sections.Add(sId, m_Text.Length)
        Next
    End Sub

    Private Sub EndTag(ByVal Tag As String)
        Select Case Tag
            Case "head", "style", "script"
                If m_Skip > 0 Then m_Skip -= 1
                Exit Sub
        End Select
        If m_Skip > 0 Then Exit Sub

        Select Case Tag
            Case "h1", "h2", "h3"
                AddSection(m_Heading, m_HeadingText.ToString.Trim)
                m_Heading = 0
                EndLines(1)
            Case "p", "ul", "ol", "div", "table"
                EndLines(2)
            Case "b", "strong"
                If m_Bold > 0 Then m_Bold -= 1
            Case "a"
                If m_LinkTarget <> "" AndAlso m_Text.Length > m_LinkStart Then
                    Dim link As stHelpLink
                    link.Start = m_LinkStart
                    link.Length = m_Text.Length - m_LinkStart
                    link.Target = m_LinkTarget
                    m_Links.Add(link)
                End If
                m_LinkTarget = ""
        End Select
    End Sub

    ''' <summary>The sections of the tree: each h2, and each h3 under the h2 before it.</summary>
    Private Sub AddSection(ByVal Level As Integer, ByVal Title As String)
        Dim node As TreeNode
        Select Case Level
            Case 2
                node = trwContents.Nodes.Add(Title)
                m_LastSection = node
            Case 3
                If m_LastSection Is Nothing Then
                    node = trwContents.Nodes.Add(Title)
                Else
                    node = m_LastSection.Nodes.Add(Title)
                End If
            Case Else
                Exit Sub
        End Select
        node.Tag = m_HeadingStart
    End Sub

    ''' <summary>Adds the text of the page, with white space run together as a browser does.</summary>
    Private Sub AddText(ByVal Html As String)
        If m_Skip > 0 Then Exit Sub
        Dim s As String = Regex.Replace(System.Net.WebUtility.HtmlDecode(Html), "\s+", " ")
        If m_Text.Length = 0 OrElse m_Text.Chars(m_Text.Length - 1) = ControlChars.Lf OrElse m_Text.Chars(m_Text.Length - 1) = " "c Then
            s = s.TrimStart()
        End If
        If s = "" Then Exit Sub
        Append(s)
        If m_Heading > 0 Then m_HeadingText.Append(s)
    End Sub

    Private Sub Append(ByVal s As String)
        Dim run As stHelpRun
        Dim fnt As Font = rtbHelp.Font
        run.Color = rtbHelp.ForeColor
        If m_Heading > 0 Then
            fnt = m_Fonts("h" & m_Heading)
            run.Color = Color.MidnightBlue
        ElseIf m_LinkTarget <> "" Then
            fnt = m_Fonts("a")
            run.Color = Color.Blue
        ElseIf m_Bold > 0 Then
            ' Mono's rich text box misplaces a bold run inside a line, so bold text is marked by its
            ' colour alone.
            run.Color = Color.MidnightBlue
        End If
        run.Start = m_Text.Length
        run.Length = s.Length
        run.Font = fnt
        m_Text.Append(s)
        If fnt IsNot rtbHelp.Font OrElse run.Color <> rtbHelp.ForeColor Then m_Runs.Add(run)
    End Sub

    ''' <summary>Ends the text so far with at least Count line ends (none at the very start).</summary>
    Private Sub EndLines(ByVal Count As Integer)
        If m_Text.Length = 0 Then Exit Sub
        ' A space left before a line end would start the next line.
        While m_Text.Length > 0 AndAlso m_Text.Chars(m_Text.Length - 1) = " "c
            m_Text.Length -= 1
        End While
        Dim iHave As Integer = 0
        While iHave < m_Text.Length AndAlso m_Text.Chars(m_Text.Length - 1 - iHave) = ControlChars.Lf
            iHave += 1
        End While
        If iHave < Count Then m_Text.Append(ControlChars.Lf, Count - iHave)
    End Sub

    Private Function GetAttribute(ByVal Attributes As String, ByVal Name As String) As String
        Dim m As Match = Regex.Match(Attributes, "\b" & Name & "\s*=\s*(""([^""]*)""|'([^']*)'|([^\s>]+))", RegexOptions.IgnoreCase)
        If Not m.Success Then Return ""
        Return System.Net.WebUtility.HtmlDecode(m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value)
    End Function
#End Region

    Private Sub trwContents_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trwContents.AfterSelect
        Try
            If e.Node IsNot Nothing AndAlso e.Node.Tag IsNot Nothing Then ScrollTo(CInt(e.Node.Tag))
        Catch ex As Exception
            ShowError(ex, "Show the section '" & e.Node.Text & "'")
        End Try
    End Sub

    ''' <summary>A click on an in-page link shows the section it names.</summary>
    Private Sub rtbHelp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rtbHelp.MouseUp
        Try
            If e.Button <> Windows.Forms.MouseButtons.Left OrElse rtbHelp.SelectionLength > 0 Then Exit Sub
            Dim sTarget As String = LinkAt(rtbHelp.GetCharIndexFromPosition(e.Location))
            If sTarget <> "" Then ShowSection(sTarget)
        Catch ex As Exception
            ShowError(ex, "Follow a link")
        End Try
    End Sub

    Private Sub rtbHelp_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rtbHelp.MouseMove
        If LinkAt(rtbHelp.GetCharIndexFromPosition(e.Location)) <> "" Then
            rtbHelp.Cursor = Cursors.Hand
        Else
            rtbHelp.Cursor = Cursors.IBeam
        End If
    End Sub

    Private Function LinkAt(ByVal Index As Integer) As String
        For Each link As stHelpLink In m_Links
            If Index >= link.Start AndAlso Index < link.Start + link.Length Then Return link.Target
        Next
        Return ""
    End Function

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
