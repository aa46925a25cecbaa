' A plain stand-in for Visual Studio (part of the host), not Visual Studio's code.
'
' The host's command bars and commands, kept in memory: the bars (MenuBar and the bars added
' by the add-in), their controls (buttons, popups, combo boxes), the named commands and the
' add-in object. Every change raises HostCommandBars.Changed so the host window can redraw.
Imports EnvDTE
Imports Microsoft.VisualStudio.CommandBars

''' <summary>DTE.CommandBars.</summary>
Public Class HostCommandBars
    Inherits StandIn

    Friend ReadOnly Bars As New List(Of HostCommandBar)

    ''' <summary>Raised after any bar or control is added, deleted or changed.</summary>
    Public Event Changed As EventHandler

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(CommandBars), GetType(_CommandBars)}
    End Function

    Public Sub New()
        Dim menuBar As New HostCommandBar(Me, "MenuBar", MsoBarPosition.msoBarTop, Nothing)
        menuBar.Type = MsoBarType.msoBarTypeMenuBar
        menuBar.Visible = True
        Bars.Add(menuBar)
    End Sub

    Friend Sub NotifyChanged()
        RaiseEvent Changed(Me, EventArgs.Empty)
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Bars.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Object) As HostCommandBar
        Get
            If TypeOf Index Is String Then
                For Each b As HostCommandBar In Bars
                    If String.Equals(b.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return b
                Next
                Throw New ArgumentException("No command bar named '" & CStr(Index) & "'.")
            End If
            Return Bars(CInt(Index) - 1)
        End Get
    End Property

    ''' <summary>
    ''' Position is read, but MenuBar and Temporary are ignored in this stub. In Office a temporary
    ''' bar is deleted when the host closes; here every bar lives only in memory either way.
    ''' </summary>
    Public Function Add(Optional Name As Object = Nothing, Optional Position As Object = Nothing,
                        Optional MenuBar As Object = Nothing, Optional Temporary As Object = Nothing) As HostCommandBar
        Dim sName As String = If(Name Is Nothing, "Custom " & (Bars.Count + 1).ToString(), CStr(Name))
        For Each b As HostCommandBar In Bars
            If String.Equals(b.Name, sName, StringComparison.OrdinalIgnoreCase) Then
                Throw New ArgumentException("A command bar named '" & sName & "' already exists.")
            End If
        Next
        Dim pos As MsoBarPosition = If(Position Is Nothing, MsoBarPosition.msoBarTop, CType(CInt(Position), MsoBarPosition))
        Dim bar As New HostCommandBar(Me, sName, pos, Nothing)
        ' A new bar is hidden until the add-in shows it.
        bar.Visible = False
        Bars.Add(bar)
        NotifyChanged()
        Return bar
    End Function

    Public Function GetEnumerator() As IEnumerator
        Return Bars.ToArray().GetEnumerator()
    End Function
End Class

''' <summary>A command bar: the menu bar, a toolbar, or the bar of a popup.</summary>
Public Class HostCommandBar
    Inherits StandIn

    Friend ReadOnly Root As HostCommandBars
    Private m_Name As String
    Private m_Position As MsoBarPosition
    Private m_Visible As Boolean = True
    Private m_Enabled As Boolean = True
    Private m_RowIndex As Integer
    Private m_Left As Integer
    Private m_Top As Integer
    Public Property Type As MsoBarType = MsoBarType.msoBarTypeNormal
    Public ReadOnly Property Controls As HostCommandBarControls

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(CommandBar)}
    End Function

    Friend Sub New(root As HostCommandBars, name As String, position As MsoBarPosition, owner As HostPopup)
        Me.Root = root
        m_Name = name
        m_Position = position
        If owner IsNot Nothing Then Type = MsoBarType.msoBarTypePopup
        Controls = New HostCommandBarControls(Me)
    End Sub

    Public Property Name As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
            Root.NotifyChanged()
        End Set
    End Property

    Public Property NameLocal As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            Name = value
        End Set
    End Property

    Public Property Position As MsoBarPosition
        Get
            Return m_Position
        End Get
        Set(value As MsoBarPosition)
            m_Position = value
            Root.NotifyChanged()
        End Set
    End Property

    Public Property RowIndex As Integer
        Get
            Return m_RowIndex
        End Get
        Set(value As Integer)
            m_RowIndex = value
        End Set
    End Property

    Public Property Left As Integer
        Get
            Return m_Left
        End Get
        Set(value As Integer)
            m_Left = value
        End Set
    End Property

    Public Property Top As Integer
        Get
            Return m_Top
        End Get
        Set(value As Integer)
            m_Top = value
        End Set
    End Property

    Public Property Visible As Boolean
        Get
            Return m_Visible
        End Get
        Set(value As Boolean)
            m_Visible = value
            Root.NotifyChanged()
        End Set
    End Property

    Public Property Enabled As Boolean
        Get
            Return m_Enabled
        End Get
        Set(value As Boolean)
            m_Enabled = value
            Root.NotifyChanged()
        End Set
    End Property

    Public ReadOnly Property Index As Integer
        Get
            Return Root.Bars.IndexOf(Me) + 1
        End Get
    End Property

    ''' <summary>
    ''' Only the bar named MenuBar counts as built in here. Visual Studio has many built-in bars.
    ''' </summary>
    Public ReadOnly Property BuiltIn As Boolean
        Get
            Return m_Name = "MenuBar"
        End Get
    End Property

    Public ReadOnly Property Parent As Object
        Get
            Return Root
        End Get
    End Property

    Public Sub Delete()
        Root.Bars.Remove(Me)
        Root.NotifyChanged()
    End Sub

    Public Overrides Function ToString() As String
        Return m_Name
    End Function
End Class

''' <summary>The controls of a bar.</summary>
Public Class HostCommandBarControls
    Inherits StandIn

    Friend ReadOnly Bar As HostCommandBar
    Friend ReadOnly List As New List(Of HostControl)

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(CommandBarControls)}
    End Function

    Friend Sub New(bar As HostCommandBar)
        Me.Bar = bar
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Object) As HostControl
        Get
            If TypeOf Index Is String Then
                For Each c As HostControl In List
                    If String.Equals(c.Caption, CStr(Index), StringComparison.OrdinalIgnoreCase) OrElse
                       String.Equals(c.Caption.Replace("&", ""), CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return c
                Next
                Throw New ArgumentException("No control '" & CStr(Index) & "' on " & Bar.Name & ".")
            End If
            Return List(CInt(Index) - 1)
        End Get
    End Property

    Public ReadOnly Property Parent As HostCommandBar
        Get
            Return Bar
        End Get
    End Property

    ''' <summary>
    ''' Id and Temporary are ignored in this stub. Office adds the built-in control with that Id.
    ''' Any type other than popup, combo box, drop-down or edit becomes a plain button here, whereas
    ''' Office accepts only button, edit, drop-down, combo box and popup.
    ''' </summary>
    Public Function Add(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Parameter As Object = Nothing,
                        Optional Before As Object = Nothing, Optional Temporary As Object = Nothing) As HostControl
        Dim kind As MsoControlType = If(Type Is Nothing, MsoControlType.msoControlButton, CType(CInt(Type), MsoControlType))
        Dim c As HostControl
        Select Case kind
            Case MsoControlType.msoControlPopup
                c = New HostPopup(Bar)
            Case MsoControlType.msoControlComboBox, MsoControlType.msoControlDropdown, MsoControlType.msoControlEdit
                c = New HostComboBox(Bar, kind)
            Case Else
                c = New HostButton(Bar, Nothing)
        End Select
        If Parameter IsNot Nothing Then c.Parameter = CStr(Parameter)
        Insert(c, If(Before Is Nothing, 0, CInt(Before)))
        Return c
    End Function

    ''' <summary>Puts a control at a 1-based position (0 or past the end appends).</summary>
    Friend Sub Insert(c As HostControl, position As Integer)
        If position >= 1 AndAlso position <= List.Count Then
            List.Insert(position - 1, c)
        Else
            List.Add(c)
        End If
        Bar.Root.NotifyChanged()
    End Sub

    Public Function GetEnumerator() As IEnumerator
        Return List.ToArray().GetEnumerator()
    End Function
End Class

''' <summary>What every command bar control has.</summary>
Public MustInherit Class HostControl
    Inherits StandIn

    Friend Bar As HostCommandBar
    Private m_Caption As String = ""
    Private m_Visible As Boolean = True
    Private m_Enabled As Boolean = True
    Private m_BeginGroup As Boolean
    Private m_Tooltip As String
    Public Property Parameter As String = ""
    Public Property Tag As String = ""
    Public Property Width As Integer = 23
    Public Property Height As Integer = 22
    Public Property DescriptionText As String = ""

    Friend Sub New(bar As HostCommandBar)
        Me.Bar = bar
    End Sub

    Public MustOverride ReadOnly Property Type As MsoControlType

    Public Property Caption As String
        Get
            Return m_Caption
        End Get
        Set(value As String)
            m_Caption = If(value, "")
            Changed()
        End Set
    End Property

    Public Property TooltipText As String
        Get
            Return If(m_Tooltip, m_Caption.Replace("&", ""))
        End Get
        Set(value As String)
            m_Tooltip = value
            Changed()
        End Set
    End Property

    Public Property Visible As Boolean
        Get
            Return m_Visible
        End Get
        Set(value As Boolean)
            m_Visible = value
            Changed()
        End Set
    End Property

    Public Property Enabled As Boolean
        Get
            Return m_Enabled
        End Get
        Set(value As Boolean)
            m_Enabled = value
            Changed()
        End Set
    End Property

    Public Property BeginGroup As Boolean
        Get
            Return m_BeginGroup
        End Get
        Set(value As Boolean)
            m_BeginGroup = value
            Changed()
        End Set
    End Property

    Public ReadOnly Property Parent As HostCommandBar
        Get
            Return Bar
        End Get
    End Property

    Public ReadOnly Property Index As Integer
        Get
            If Bar Is Nothing Then Return 0
            Return Bar.Controls.List.IndexOf(Me) + 1
        End Get
    End Property

    Public ReadOnly Property BuiltIn As Boolean
        Get
            Return False
        End Get
    End Property

    Public Sub Delete(Optional Temporary As Object = Nothing)
        If Bar Is Nothing Then Return
        Dim root As HostCommandBars = Bar.Root
        Bar.Controls.List.Remove(Me)
        root.NotifyChanged()
    End Sub

    ''' <summary>What a click on the control does.</summary>
    Public Overridable Sub Execute()
    End Sub

    Protected Sub Changed()
        If Bar IsNot Nothing Then Bar.Root.NotifyChanged()
    End Sub

    Public Overrides Function ToString() As String
        Return m_Caption
    End Function
End Class

''' <summary>A button; when it belongs to a command, a click runs that command.</summary>
Public Class HostButton
    Inherits HostControl

    Private m_Style As MsoButtonStyle = MsoButtonStyle.msoButtonAutomatic
    Private m_FaceId As Integer
    Public ReadOnly Property Command As HostCommand

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(CommandBarControl), GetType(CommandBarButton), GetType(_CommandBarButton), GetType(_CommandBarButtonEvents_Event)}
    End Function

    Friend Sub New(bar As HostCommandBar, command As HostCommand)
        MyBase.New(bar)
        Me.Command = command
    End Sub

    Public Overrides ReadOnly Property Type As MsoControlType
        Get
            Return MsoControlType.msoControlButton
        End Get
    End Property

    Public Property Style As MsoButtonStyle
        Get
            Return m_Style
        End Get
        Set(value As MsoButtonStyle)
            m_Style = value
            Changed()
        End Set
    End Property

    Public Property FaceId As Integer
        Get
            Return m_FaceId
        End Get
        Set(value As Integer)
            m_FaceId = value
            Changed()
        End Set
    End Property

    Public Overrides Sub Execute()
        Dim cancel As Boolean = False
        RaiseComEvent("Click", Proxy(), cancel)
        If Command IsNot Nothing Then Command.Run()
    End Sub
End Class

''' <summary>A popup (submenu) with its own bar.</summary>
Public Class HostPopup
    Inherits HostControl

    Public ReadOnly Property CommandBar As HostCommandBar

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(CommandBarControl), GetType(CommandBarPopup)}
    End Function

    Friend Sub New(bar As HostCommandBar)
        MyBase.New(bar)
        CommandBar = New HostCommandBar(bar.Root, "", MsoBarPosition.msoBarPopup, Me)
    End Sub

    Public Overrides ReadOnly Property Type As MsoControlType
        Get
            Return MsoControlType.msoControlPopup
        End Get
    End Property

    Public ReadOnly Property Controls As HostCommandBarControls
        Get
            Return CommandBar.Controls
        End Get
    End Property
End Class

''' <summary>A combo box; the user's choice raises its Change event.</summary>
Public Class HostComboBox
    Inherits HostControl

    Private ReadOnly m_Kind As MsoControlType
    Friend ReadOnly Items As New List(Of String)
    Private m_ListIndex As Integer
    Private m_Text As String = ""
    Public Property Style As MsoComboStyle = MsoComboStyle.msoComboNormal
    Public Property DropDownWidth As Integer = -1
    Public Property DropDownLines As Integer

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(CommandBarControl), GetType(CommandBarComboBox), GetType(_CommandBarComboBox), GetType(_CommandBarComboBoxEvents_Event)}
    End Function

    Friend Sub New(bar As HostCommandBar, kind As MsoControlType)
        MyBase.New(bar)
        m_Kind = kind
        Width = 100
    End Sub

    Public Overrides ReadOnly Property Type As MsoControlType
        Get
            Return m_Kind
        End Get
    End Property

    Public Sub AddItem(Text As String, Optional Index As Object = Nothing)
        If Index Is Nothing OrElse CInt(Index) < 1 OrElse CInt(Index) > Items.Count Then
            Items.Add(Text)
        Else
            Items.Insert(CInt(Index) - 1, Text)
        End If
        Changed()
    End Sub

    Public Sub RemoveItem(Index As Integer)
        Items.RemoveAt(Index - 1)
        Changed()
    End Sub

    Public Sub Clear()
        Items.Clear()
        m_ListIndex = 0
        Changed()
    End Sub

    Public ReadOnly Property ListCount As Integer
        Get
            Return Items.Count
        End Get
    End Property

    Public Property List(Index As Integer) As String
        Get
            Return Items(Index - 1)
        End Get
        Set(value As String)
            Items(Index - 1) = value
            Changed()
        End Set
    End Property

    ''' <summary>1-based; 0 when nothing in the list is chosen.</summary>
    Public Property ListIndex As Integer
        Get
            Return m_ListIndex
        End Get
        Set(value As Integer)
            m_ListIndex = value
            If value >= 1 AndAlso value <= Items.Count Then m_Text = Items(value - 1)
            Changed()
        End Set
    End Property

    Public Property Text As String
        Get
            Return m_Text
        End Get
        Set(value As String)
            m_Text = If(value, "")
            m_ListIndex = Items.IndexOf(m_Text) + 1
            Changed()
        End Set
    End Property

    ''' <summary>The user picks an entry (1-based): sets ListIndex and Text and raises Change.</summary>
    Public Sub [Select](index As Integer)
        m_ListIndex = index
        m_Text = If(index >= 1 AndAlso index <= Items.Count, Items(index - 1), "")
        RaiseComEvent("Change", Proxy())
    End Sub
End Class

''' <summary>DTE.Commands.</summary>
Public Class HostCommands
    Inherits StandIn

    Friend ReadOnly Dte As HostDTE
    Friend ReadOnly List As New List(Of HostCommand)

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(Commands), GetType(EnvDTE80.Commands2)}
    End Function

    Friend Sub New(dte As HostDTE)
        Me.Dte = dte
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    ''' <summary>By full name ("ProgID.Name") or 1-based index; throws when there is none.</summary>
    Public Function Item(index As Object, Optional ID As Integer = -1) As HostCommand
        If TypeOf index Is String Then
            Dim c As HostCommand = Find(CStr(index))
            If c Is Nothing Then Throw New ArgumentException("The command '" & CStr(index) & "' does not exist.")
            Return c
        End If
        Return List(CInt(index) - 1)
    End Function

    Friend Function Find(name As String) As HostCommand
        For Each c As HostCommand In List
            If String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase) Then Return c
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' MSOButton, ContextUIGUIDs and vsCommandDisabledFlagsValue are ignored here, and Bitmap
    ''' always becomes the button's face id. In Visual Studio, MSOButton False makes Bitmap a
    ''' resource in the satellite DLL, and the disabled flags set the command's state before the
    ''' add-in loads.
    ''' </summary>
    Public Function AddNamedCommand(AddInInstance As HostAddIn, Name As String, ButtonText As String, Tooltip As String,
                                    MSOButton As Boolean, Optional Bitmap As Integer = 0,
                                    Optional ByRef ContextUIGUIDs As Object() = Nothing,
                                    Optional vsCommandDisabledFlagsValue As Integer = 16) As HostCommand
        Dim fullName As String = AddInInstance.ProgID & "." & Name
        If Find(fullName) IsNot Nothing Then Throw New ArgumentException("The command '" & fullName & "' already exists.")
        Dim c As New HostCommand(Me, AddInInstance, fullName, ButtonText, Tooltip, Bitmap)
        List.Add(c)
        Return c
    End Function

    Public Function GetEnumerator() As IEnumerator
        Return List.ToArray().GetEnumerator()
    End Function

    Public ReadOnly Property Parent As HostDTE
        Get
            Return Dte
        End Get
    End Property
End Class

''' <summary>A named command of an add-in.</summary>
Public Class HostCommand
    Inherits StandIn

    Friend ReadOnly Commands As HostCommands
    Public ReadOnly Property AddIn As HostAddIn
    Public ReadOnly Property Name As String
    Public ReadOnly Property ButtonText As String
    Public ReadOnly Property Tooltip As String
    Public ReadOnly Property FaceId As Integer
    Public ReadOnly Property Guid As String = "{1E58696E-C90F-11D2-AAB2-00C04F688DDE}"
    Public ReadOnly Property ID As Integer

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(Command)}
    End Function

    Friend Sub New(commands As HostCommands, addIn As HostAddIn, name As String, buttonText As String, tooltip As String, faceId As Integer)
        Me.Commands = commands
        Me.AddIn = addIn
        Me.Name = name
        Me.ButtonText = buttonText
        Me.Tooltip = tooltip
        Me.FaceId = faceId
        ID = commands.List.Count + 1
    End Sub

    Public ReadOnly Property LocalizedName As String
        Get
            Return Name
        End Get
    End Property

    ''' <summary>
    ''' This is always True in this stub, while Visual Studio reports whether the command is
    ''' currently available.
    ''' </summary>
    Public ReadOnly Property IsAvailable As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property Collection As HostCommands
        Get
            Return Commands
        End Get
    End Property

    Public ReadOnly Property DTE As HostDTE
        Get
            Return Commands.Dte
        End Get
    End Property

    ''' <summary>Puts a button for this command on a bar at a 1-based position.</summary>
    Public Function AddControl(Owner As Object, Optional Position As Integer = 1) As HostControl
        Dim bar As HostCommandBar = DirectCast(Owner, HostCommandBar)
        Dim b As New HostButton(bar, Me)
        b.Caption = ButtonText
        If Not String.IsNullOrEmpty(Tooltip) Then b.TooltipText = Tooltip
        b.FaceId = FaceId
        bar.Controls.Insert(b, Position)
        Return b
    End Function

    Public Sub Delete()
        Commands.List.Remove(Me)
    End Sub

    ''' <summary>Runs the command: the add-in's Exec with this command's full name.</summary>
    Public Function Run() As Boolean
        Dim target As IDTCommandTarget = TryCast(AddIn.Object, IDTCommandTarget)
        If target Is Nothing Then Return False
        Dim handled As Boolean = False
        Dim status As vsCommandStatus = vsCommandStatus.vsCommandStatusUnsupported
        Dim text As Object = Nothing
        ' The status this returns is not checked, so Exec runs even when the add-in reports the
        ' command as unsupported or disabled. Visual Studio runs a command only when it is
        ' supported and enabled.
        target.QueryStatus(Name, vsCommandStatusTextWanted.vsCommandStatusTextWantedNone, status, text)
        target.Exec(Name, vsCommandExecOption.vsCommandExecOptionDoDefault, Nothing, Nothing, handled)
        Return handled
    End Function
End Class

''' <summary>The add-in as the host knows it.</summary>
Public Class HostAddIn
    Inherits StandIn

    Private ReadOnly m_Dte As HostDTE
    Public Property ProgID As String
    Public Property Name As String
    Public Property Description As String = ""
    Public Property Guid As String = "{00000000-0000-0000-0000-000000000000}"
    Public Property Connected As Boolean
    ''' <summary>The add-in's Connect object.</summary>
    Public Property [Object] As Object
    Public Property SatelliteDllPath As String = ""

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(AddIn)}
    End Function

    Friend Sub New(dte As HostDTE, progId As String)
        m_Dte = dte
        Me.ProgID = progId
        Me.Name = progId
    End Sub

    Public ReadOnly Property DTE As HostDTE
        Get
            Return m_Dte
        End Get
    End Property
End Class
