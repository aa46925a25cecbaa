' Hooks a code-printing add-in into the Visual Studio IDE. OnConnection loads options, probes
' which language editors are installed and checks the stored registration codes. It then builds a
' top-level menu and, when the saved options say so, a toolbar. The menu's leaf items and the
' toolbar buttons are named add-in commands, so the host sends them to Exec, which either sets the
' print target and passes the job to the shared code processor or opens a form. Most state lives
' in globals set by OnConnection, so every other member assumes it ran first; OnDisconnection
' saves the toolbar layout into the options before writing them. Option Compare Text makes = and
' Select Case on strings in this file ignore case.
Option Compare Text
Option Strict On
Option Explicit On

Imports System
Imports System.Windows.Forms
Imports System.Reflection
Imports Microsoft.VisualStudio.CommandBars

Imports System.Globalization

Imports Extensibility
Imports EnvDTE
Imports EnvDTE80

''' <summary>
''' Implements IDTExtensibility2 for the load and unload lifecycle, and IDTCommandTarget so the host
''' sends QueryStatus and Exec for this add-in's named commands here.
''' </summary>
Public Class Connect
    Implements Extensibility.IDTExtensibility2
    Implements IDTCommandTarget
    Implements IDisposable

    ''' <summary>
    ''' Declared WithEvents so the RegisteredKey and RegisteredProductCode handlers below fire. It
    ''' is assigned only for the length of one ChabiWala call inside Chabi, so those handlers can
    ''' run only then.
    ''' </summary>
    Private WithEvents CheckRegistration As clsChabiWala

    Const PRODUCT_DISPLAY_NAME As String = "VS.NETcodePrint"

    Private m_CodeWindowCommandBarControl As CommandBarControl
    Const COMPONENT_NAME As String = "clsConnect"

    ''' <summary>
    ''' Menu table filled by CreateMenu: 51 rows of 5 columns holding level, caption, command name,
    ''' divider flag and face id, in that order. An empty first column marks the end of the used
    ''' rows, so the table can hold at most 51 entries.
    ''' </summary>
    Private m_Menu(50, 4) As String
    ''' <summary>
    ''' Set by the RegisteredKey event during Chabi and read back by getProductCode straight
    ''' afterwards.
    ''' </summary>
    Private m_RegisteredCode As String
    Private m_RegisteredVersion As String
    Private m_RegisteredUser As String
    Private m_ApplicationTampered As Boolean
    ''' <summary>
    ''' Written by the RegisteredProductCode event. getProductCode resets it to PRODUCT_CODE_NONE
    ''' before each check, so a value left from an earlier code cannot carry over.
    ''' </summary>
    Private m_ProductCode As en_PRODUCT_CODES

    Private m_ApplicationObject As EnvDTE80.DTE2

    ''' <summary>
    ''' The Show Toolbar menu button, kept so its face can be switched between 990 when the toolbar
    ''' is visible and 0 when hidden. It stays Nothing until CreateMenu has built that row.
    ''' </summary>
    Private m_cbbShowToolbar As Microsoft.VisualStudio.CommandBars.CommandBarButton

    ''' <summary>
    ''' The top-level popup on the main menu bar that CreateMenu adds. RemoveAddinMenu deletes the
    ''' add-in's menu through this reference.
    ''' </summary>
    Private m_MyMenuCommandBarControl As Microsoft.VisualStudio.CommandBars.CommandBarControl

    ''' <summary>
    ''' The same control as m_MyMenuCommandBarControl, cast to CommandBarPopup. Level-2 rows in
    ''' CreateMenu are appended to its CommandBar.
    ''' </summary>
    Private oLevel1CommandBarPopup As CommandBarPopup = Nothing

    ''' <summary>
    ''' Toolbar combo box, declared WithEvents so oPrintWhat_Change updates the print target as soon
    ''' as the user picks an entry. HandleMenuClick also reads its Text for the toolbar's Print,
    ''' Preview and Export buttons.
    ''' </summary>
    Private WithEvents oPrintWhat As CommandBarComboBox

    ''' <summary>
    ''' Builds the toolbar at its saved position and appends, in order, an Options button, the
    ''' "Print What?" combo, and then Print, Preview, Export, Custom Selection, Help and Register
    ''' buttons. It needs the DTE and options globals set in OnConnection. The result is True on
    ''' both paths, including after an exception has been caught and shown.
    ''' </summary>
    Private Function CreateToolbar() As Boolean
        Const SUBNAME As String = "CreateToolbar"
        Try
            g_objTrace.SetContext(COMPONENT_NAME, SUBNAME, "")

            ' See if toolbar exists ie previous run crashed
            Dim c As EnvDTE.Command
            Dim ct As CommandBar

            ' Deleting any toolbar that already has this name lets CreateToolbar be called again,
            ' for example from HandleShowToolbar, without leaving two toolbars. Under Option
            ' Compare Text the name match ignores case.
            Dim cbs As CommandBars = DirectCast(DirectCast(g_objDTE, EnvDTE._DTE).CommandBars, CommandBars)

            For Each ct In cbs
                If ct.Name = "VSNetcodePrintToolbar" Then
                    ct.Delete()

                    Exit For
                End If
            Next ct

            Dim colCmdBars As CommandBars = DirectCast(g_Application.CommandBars, CommandBars)
            ' The last argument True creates the bar as temporary, so the host does not keep it
            ' between sessions and it is rebuilt on each load.
            g_objToolbar = colCmdBars.Add("VSNetcodePrintToolbar", MsoBarPosition.msoBarTop, Type.Missing, True)

            g_objTrace.LogTrace("Position Toolbar")
            With g_objToolbar
                ' The position comes from the options that RemoveToolbar saved. Which coordinates
                ' apply depends on the dock side: top or bottom bars use row index plus Left, left
                ' or right bars use row index plus Top, and any other position, such as floating,
                ' uses Left and Top only.
                .Position = CType(g_objOptions.Toolbar.Position, MsoBarPosition)

                Select Case g_objOptions.Toolbar.Position
                    Case MsoBarPosition.msoBarTop, MsoBarPosition.msoBarBottom
                        .RowIndex = g_objOptions.Toolbar.Index
                        .Left = g_objOptions.Toolbar.Left
                    Case MsoBarPosition.msoBarLeft, MsoBarPosition.msoBarRight
                        .RowIndex = g_objOptions.Toolbar.Index
                        .Top = g_objOptions.Toolbar.Top
                    Case Else
                        .Left = g_objOptions.Toolbar.Left
                        .Top = g_objOptions.Toolbar.Top
                End Select
            End With

            g_objTrace.LogTrace("Add toolbar button - Options")
            ' Each button is a named command that AddMenuEntry finds or creates. Adding it at
            ' Controls.Count + 1 appends it after the controls already on the bar.
            c = AddMenuEntry("VSNETcodePrint2005_Options", "Customize Options", "Customize Options", 837)
            Dim cbb_Options As CommandBarButton = DirectCast(c.AddControl(g_objToolbar, g_objToolbar.Controls.Count + 1), Microsoft.VisualStudio.CommandBars.CommandBarButton)

            ' Registers a PrintWhat command, but the combo itself is added directly to the
            ' toolbar's Controls. Its Change event, not a command, is what reaches this class.
            AddMenuEntry("PrintWhat", "Print What?", "Print what?", 837)
            oPrintWhat = DirectCast(g_objToolbar.Controls.Add(MsoControlType.msoControlComboBox, Missing.Value, Missing.Value, Missing.Value, Missing.Value), Microsoft.VisualStudio.CommandBars.CommandBarComboBox)
            With oPrintWhat
                .Style = MsoComboStyle.msoComboNormal
                .Caption = "Print What?"
                .AddItem("Current Solution")
                .AddItem("Current Project")
                .AddItem("Current ProjectItem")
                .AddItem("Current Namespace")
                .AddItem("Current Class")
                .AddItem("Current Module")
                .AddItem("Current Procedure")
                .AddItem("Current Selection")
                .AddItem("Selected Projects")
                .AddItem("Selected Project Items")
                .AddItem("Current Solution Details")
                .AddItem("Current Project Details")
                .TooltipText = "Print What?"
                .DropDownWidth = 120
                .Width = 130
                ' Command bar combo indexes start at 1, so 1 selects "Current Solution". PrintWhat
                ' is set to the same choice so the stored option and the displayed text agree from
                ' the start.
                .ListIndex = 1
                g_objOptions.General.PrintWhat = enPrintWhat.pwCurrentSolution
            End With

            g_objTrace.LogTrace("Add toolbar button - Print")
            ' Face ids such as 4 and 5 are passed on as Office face ids. They only take effect
            ' when AddMenuEntry has to create the command.
            c = AddMenuEntry("VSNETcodePrint2005_Print", "Print", "Print", 4)
            Dim cbb_Print As CommandBarButton = DirectCast(c.AddControl(g_objToolbar, g_objToolbar.Controls.Count + 1), Microsoft.VisualStudio.CommandBars.CommandBarButton)

            g_objTrace.LogTrace("Add toolbar button - Preview")
            c = AddMenuEntry("VSNETcodePrint2005_Preview", "Preview", "Preview", 5)
            Dim cbb_Preview As CommandBarButton = DirectCast(c.AddControl(g_objToolbar, g_objToolbar.Controls.Count + 1), Microsoft.VisualStudio.CommandBars.CommandBarButton)


            g_objTrace.LogTrace("Add toolbar button - Export")
            c = AddMenuEntry("VSNETcodePrint2005_Export", "Export", "Export", 2670)
            Dim cbb_Export As CommandBarButton = DirectCast(c.AddControl(g_objToolbar, g_objToolbar.Controls.Count + 1), Microsoft.VisualStudio.CommandBars.CommandBarButton)
            cbb_Export.Visible = True

            g_objTrace.LogTrace("Add toolbar button - Custom Selection")
            c = AddMenuEntry("VSNETcodePrint2005_CustomSelection", "Custom Selection", "Custom selection", 220)
            Dim cbb_CustomSel As CommandBarControl = DirectCast(c.AddControl(g_objToolbar, g_objToolbar.Controls.Count + 1), Microsoft.VisualStudio.CommandBars.CommandBarButton)

            g_objTrace.LogTrace("Add toolbar button - Help")
            c = AddMenuEntry("VSNETcodePrint2005_Help", "Help", "Help", 983)
            Dim cbb_Help As CommandBarButton = DirectCast(c.AddControl(g_objToolbar, g_objToolbar.Controls.Count + 1), Microsoft.VisualStudio.CommandBars.CommandBarButton)

            g_objTrace.LogTrace("Add toolbar button - Register")
            c = AddMenuEntry("VSNETcodePrint2005_Register", "Register", "Register", 277)
            Dim cbb_Register As CommandBarButton = DirectCast(c.AddControl(g_objToolbar, g_objToolbar.Controls.Count + 1), Microsoft.VisualStudio.CommandBars.CommandBarButton)

            ' The bar is made visible and enabled only after every control has been added.
            g_objToolbar.Visible = True
            g_objToolbar.Enabled = True

        Catch ex As Exception
            ShowError(ex, g_objTrace.Context)
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Builds the add-in's top-level menu from a text table with one row per entry. Level 1 becomes
    ''' the popup on the main menu bar. A level-2 row becomes a submenu popup when the next row is
    ''' level 3, and a command button otherwise. Level-3 rows become buttons in the most recent
    ''' level-2 submenu. Returns False only when an exception reaches the outer handler.
    ''' </summary>
    Private Function CreateMenu() As Boolean
        Const SUBNAME As String = "CreateMenu"
        Const MENUBAR As String = "MenuBar"

        Dim bDeleteAll As Boolean
        Dim sCaption As String
        Dim sDivider As String
        Dim iFaceId As Integer
        Dim sFaceId As String
        Dim sbuf As String
        Dim cbc As CommandBarControl
        Dim cbs As CommandBars
        Dim cbMenuBar As CommandBar
        Dim sCommand() As String
        Dim cbb As CommandBarButton
        Dim cb As CommandBarPopup
        Dim sCommandName As String
        Dim iMenuLevel As Integer
        Dim sSplit() As String
        Dim iRow As Integer
        Dim iNextMenuLevel As Integer
        Dim iColumn As Integer
        Try
            g_objTrace.SetContext(COMPONENT_NAME, SUBNAME, "")
            cb = Nothing : cbb = Nothing
            sCaption = ""
            sDivider = ""
            iFaceId = 0
            sFaceId = ""
            sbuf = ""
            bDeleteAll = True

            cbs = DirectCast(DirectCast(g_ApplicationObject, EnvDTE._DTE).CommandBars, CommandBars)
            cbMenuBar = cbs.Item(MENUBAR)

            ' A menu left from an earlier load is found by its lower-cased caption and deleted
            ' before the new one is built.
            For Each cbc In cbMenuBar.Controls
                If cbc.Caption.ToLower = "vs.netcodepri&nt" Then
                    g_objTrace.LogTrace("Menu already exists. Delete '" & cbc.Caption & "'")
                    cbc.Visible = True
                    cbc.Delete()
                    bDeleteAll = True
                    Exit For
                End If
            Next

            ' bDeleteAll starts as True, so the table is parsed and the menu built whether or not
            ' a leftover menu was found.
            If bDeleteAll Then

                g_objTrace.LogTrace("Setup Menu entries")
                ' MenuLevel, Caption, Parameter, BeginGroup, FaceId
                sbuf &= "1, VS.NETcodePri&nt        ,VSNETcodePrint2005          ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "2, Preview                 ,VSNETcodePrint2005_Preview                       ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Solution        ,VSNETcodePrint2005_Preview_CurrentSolution       ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Project         ,VSNETcodePrint2005_Preview_CurrentProject        ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current ProjectItem     ,VSNETcodePrint2005_Preview_CurrentProjectItem    ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Namespace       ,VSNETcodePrint2005_Preview_CurrentNamespace      ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Class           ,VSNETcodePrint2005_Preview_CurrentClass          ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Module          ,VSNETcodePrint2005_Preview_CurrentModule         ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Procedure       ,VSNETcodePrint2005_Preview_CurrentProcedure      ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Selection       ,VSNETcodePrint2005_Preview_CurrentSelection      ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Selected Projects       ,VSNETcodePrint2005_Preview_SelectedProjects      ,TRUE ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Selected ProjectItems   ,VSNETcodePrint2005_Preview_SelectedProjectItems  ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Solution Details,VSNETcodePrint2005_Preview_CurrentSolutionDetails,TRUE ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Project Details ,VSNETcodePrint2005_Preview_CurrentProjectDetails ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "2, Print                   ,VSNETcodePrint2005_Print                         ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Solution        ,VSNETcodePrint2005_Print_CurrentSolution         ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Project         ,VSNETcodePrint2005_Print_CurrentProject          ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current ProjectItem     ,VSNETcodePrint2005_Print_CurrentProjectItem      ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Namespace       ,VSNETcodePrint2005_Print_CurrentNamespace        ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Class           ,VSNETcodePrint2005_Print_CurrentClass            ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Module          ,VSNETcodePrint2005_Print_CurrentModule           ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Procedure       ,VSNETcodePrint2005_Print_CurrentProcedure        ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Selection       ,VSNETcodePrint2005_Print_CurrentSelection        ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Selected Projects       ,VSNETcodePrint2005_Print_SelectedProjects        ,TRUE ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Selected ProjectItems   ,VSNETcodePrint2005_Print_SelectedProjectItems    ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Solution Details,VSNETcodePrint2005_Print_CurrentSolutionDetails  ,TRUE ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Project Details ,VSNETcodePrint2005_Print_CurrentProjectDetails   ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "2, &Export                 ,VSNETcodePrint2005_Export                        ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Solution        ,VSNETcodePrint2005_Export_CurrentSolution        ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Project         ,VSNETcodePrint2005_Export_CurrentProject         ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current ProjectItem     ,VSNETcodePrint2005_Export_CurrentProjectItem     ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Namespace       ,VSNETcodePrint2005_Export_CurrentNamespace       ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Class           ,VSNETcodePrint2005_Export_CurrentClass           ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Module          ,VSNETcodePrint2005_Export_CurrentModule          ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Procedure       ,VSNETcodePrint2005_Export_CurrentProcedure       ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Selection       ,VSNETcodePrint2005_Export_CurrentSelection       ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Selected Projects       ,VSNETcodePrint2005_Export_SelectedProjects       ,TRUE ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Selected ProjectItems   ,VSNETcodePrint2005_Export_SelectedProjectItems   ,     ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Solution Details,VSNETcodePrint2005_Export_CurrentSolutionDetails ,TRUE ,"
                sbuf &= vbCr	'return
                sbuf &= "3, Current Project Details ,VSNETcodePrint2005_Export_CurrentProjectDetails  ,     ,"
                sbuf &= vbCr	'return
                ' The 0 here is non-empty, and that is what makes CreateMenu replace it with 990
                ' or 0 according to the saved toolbar visibility.
                sbuf &= "2, &Show Toolbar           ,VSNETcodePrint2005_ShowToolbar                   ,TRUE ,0"
                sbuf &= vbCr	'return
                sbuf &= "2, &Custom Selection       ,VSNETcodePrint2005_CustomSelection               ,TRUE ,220"
                sbuf &= vbCr	'return
                sbuf &= "2, &Options                ,VSNETcodePrint2005_Options                       ,TRUE ,837"
                sbuf &= vbCr	'return
                sbuf &= "2, &Register               ,VSNETcodePrint2005_Register                      ,TRUE ,277"
                sbuf &= vbCr	'return
                sbuf &= "2, H&elp                   ,VSNETcodePrint2005_Help                          ,TRUE ,983"
                sbuf &= vbCr	'return
                ' The last row has no trailing vbCr, so the split yields one element per row with
                ' no empty tail: 46 rows in all.
                sbuf &= "2, &About VS.NETcodePrint...,VSNETcodePrint2005_About                        ,      ,"

                sSplit = Split(sbuf, vbCr, , CompareMethod.Text)

                ' Clears the whole table first, so on a rebuild the first empty row still marks
                ' where the current table ends.
                For iRow = 0 To UBound(m_Menu, 1)
                    For iColumn = 0 To 4
                        m_Menu(iRow, iColumn) = ""
                    Next
                Next

                ' Copies each row's five trimmed fields into m_Menu. A row with fewer than five
                ' fields throws here and aborts the whole menu.
                For iRow = 0 To sSplit.Length - 1
                    sCommand = Split(sSplit(iRow), ",")
                    For iColumn = 0 To 4
                        m_Menu(iRow, iColumn) = Trim(sCommand(iColumn))
                    Next
                Next iRow

                ' The loop is bounded by the total element count, 255, rather than the row count.
                ' It therefore depends on reaching an empty row; with 46 rows it stops at row 46.
                For iRow = 0 To m_Menu.Length - 1
                    If m_Menu(iRow, 0) = "" Then Exit For
                    iMenuLevel = Integer.Parse(Trim(m_Menu(iRow, 0)))
                    sCaption = Trim(m_Menu(iRow, 1))
                    sCommandName = Trim(m_Menu(iRow, 2))
                    sDivider = Trim(m_Menu(iRow, 3))
                    sFaceId = Trim(m_Menu(iRow, 4))

                    iFaceId = 0
                    ' An empty face id column means 0.
                    If sFaceId <> "" Then iFaceId = Integer.Parse(sFaceId)

                    ' Looks one row ahead, because the next row's level decides whether a level-2
                    ' entry becomes a submenu; after the last table row it finds an empty row and
                    ' gets 0. For example, Preview is followed by the level-3 Current Solution, so
                    ' it becomes a popup. Show Toolbar is followed by the level-2 Custom
                    ' Selection, so it becomes a button.
                    If iRow < m_Menu.Length - 2 Then
                        If m_Menu(iRow + 1, 0).Equals("") Then
                            iNextMenuLevel = 0
                        Else
                            iNextMenuLevel = Integer.Parse(Trim(m_Menu(iRow + 1, 0)))
                        End If
                    End If

                    g_objTrace.LogTrace("Row = " & iRow.ToString)
                    g_objTrace.LogTrace("  MenuLevel =" & iMenuLevel)
                    g_objTrace.LogTrace("  Caption   =" & sCaption)
                    g_objTrace.LogTrace("  Parameter =" & sCommandName)
                    g_objTrace.LogTrace("  Divider   =" & sDivider)
                    g_objTrace.LogTrace("  FaceId    =" & iFaceId)

                    Select Case iMenuLevel
                        Case 1 ' top level menu

                            g_objTrace.LogTrace("  Level 1: Create CommandBarPopup for '" & sCaption & "'")
                            ' Temporary is True, as for the toolbar, so the popup is rebuilt on
                            ' each load rather than kept by the host.
                            m_MyMenuCommandBarControl = cbMenuBar.Controls.Add(MsoControlType.msoControlPopup, _
                                                                               Type.Missing, _
                                                                                Type.Missing, _
                                                                                Type.Missing, _
                                                                                True)

                            g_objTrace.LogTrace("  Level 1: Cast it to CommandBarPopup")
                            oLevel1CommandBarPopup = CType(m_MyMenuCommandBarControl, CommandBarPopup)
                            g_objTrace.LogTrace("  Level 1: Set the caption")
                            oLevel1CommandBarPopup.Caption = sCaption
                            g_objTrace.LogTrace("  Level 1: Set the name")
                            ' Names the popup's command bar after the level-1 command name.
                            oLevel1CommandBarPopup.CommandBar.Name = sCommandName

                            g_objTrace.LogTrace("  Level 1: Make it visible")
                            m_MyMenuCommandBarControl.Visible = True


                            ' Clean up
                            cbb = Nothing


                        Case 2 ' items under the top level menu

                            If iNextMenuLevel = 3 Then
                                g_objTrace.LogTrace("  Level 2: Create CommandBarPopup: Parameter='" & sCommandName & "', Caption= '" & sCaption & "'")
                                ' cb stays the current submenu until the next level-2 popup is
                                ' made, and the level-3 rows that follow are added to it.
                                cb = AddSubMenu(oLevel1CommandBarPopup, sCommandName, sCaption)

                                ' String.CompareTo is not governed by Option Compare and is
                                ' case-sensitive, so the divider flag must be written as
                                ' upper-case TRUE. A match sets BeginGroup, which starts a new
                                ' group.
                                If sDivider.CompareTo("TRUE") = 0 Then cb.BeginGroup = True
                                cb.Parameter = sCommandName

                                cbb = Nothing
                            Else
                                g_objTrace.LogTrace("  Level 2: Create CommandBarButton Else for '" & sCaption & "'")

                                ' Only the Show Toolbar row has its face id replaced, chosen from
                                ' the saved toolbar option.
                                If sFaceId <> "" Then
                                    If sCommandName = "VSNETcodePrint2005_ShowToolbar" Then
                                        If g_objOptions.Toolbar.Visible Then
                                            iFaceId = 990
                                        Else
                                            iFaceId = 0
                                        End If
                                    End If
                                End If

                                ' As on the toolbar, the named command is found or created by
                                ' AddMenuEntry and then appended to the end of the top-level
                                ' popup.
                                Dim cmd As EnvDTE.Command = AddMenuEntry(sCommandName, sCaption, "", iFaceId)

                                cbc = DirectCast(cmd.AddControl(oLevel1CommandBarPopup.CommandBar, oLevel1CommandBarPopup.CommandBar.Controls.Count + 1), Microsoft.VisualStudio.CommandBars.CommandBarControl)
                                cbb = DirectCast(cbc, CommandBarButton)
                                If sDivider.CompareTo("TRUE") = 0 Then cbb.BeginGroup = True

                                If sCommandName = "VSNETcodePrint2005_ShowToolbar" Then
                                    ' Kept so its face can be changed when the toolbar is toggled
                                    ' later.
                                    m_cbbShowToolbar = cbb
                                End If
                                cbb.Parameter = sCommandName
                            End If


                        Case 3 ' sub menu under above

                            g_objTrace.LogTrace("  Level 3: Create CommandBarButton for '" & sCaption & "'")

                            ' A level-3 row needs an earlier level-2 popup in cb. One placed
                            ' before any submenu would hit Nothing and end the build through the
                            ' outer handler.
                            Dim cmd As EnvDTE.Command = AddMenuEntry(sCommandName, sCaption, "", iFaceId)

                            cbc = DirectCast(cmd.AddControl(cb.CommandBar, cb.CommandBar.Controls.Count + 1), Microsoft.VisualStudio.CommandBars.CommandBarControl)
                            cbb = DirectCast(cbc, CommandBarButton)
                            If sDivider.CompareTo("TRUE") = 0 Then cbb.BeginGroup = True
                            cbb.Parameter = sCommandName

                    End Select
                Next iRow

                ' Applies the toggle state again once the menu is built. This needs the Show
                ' Toolbar row to exist, because m_cbbShowToolbar is otherwise Nothing.
                If g_objOptions.Toolbar.Visible Then
                    m_cbbShowToolbar.Style = MsoButtonStyle.msoButtonIconAndCaption
                    m_cbbShowToolbar.FaceId = 990
                Else
                    m_cbbShowToolbar.Style = MsoButtonStyle.msoButtonIconAndCaption
                    m_cbbShowToolbar.FaceId = 0
                End If

                g_objTrace.LogTrace("Menu created ok")

            End If

            CreateMenu = True
        Catch ex As Exception
            ShowError(ex, g_objTrace.Context)
            CreateMenu = False
        End Try

    End Function


    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown

    End Sub
    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate

    End Sub
    ''' <summary>
    ''' Runs after the host finishes starting and re-applies the Show Toolbar face from the saved
    ''' option. When OnConnection built no menu, m_cbbShowToolbar is Nothing and the exception is
    ''' swallowed.
    ''' </summary>
    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
        Const METHOD_NAME As String = "OnStartupComplete"

        Try
            g_objTrace.SetContext(COMPONENT_NAME, METHOD_NAME, "")
            If g_objOptions.Toolbar.Visible Then
                m_cbbShowToolbar.Style = MsoButtonStyle.msoButtonIconAndCaption
                m_cbbShowToolbar.FaceId = 990
            Else
                m_cbbShowToolbar.FaceId = 0
                m_cbbShowToolbar.Style = MsoButtonStyle.msoButtonIconAndCaption
            End If
        Catch ex As Exception
            'fail silent at the moment
        End Try
    End Sub

    ''' <summary>
    ''' Called by the host when the add-in loads. It stores the host objects in globals and shows a
    ''' purchase form, then stops, when the host version string does not start with 8. Otherwise it
    ''' copies config files, loads tag preferences and options.xml, probes which language editors
    ''' exist, checks registration codes through ChabiOks, and builds the UI only for startup or
    ''' after-startup loads. g_Initialised ends False when options loading or menu creation fails or
    ''' an exception is caught, and OnDisconnection uses that to skip teardown.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As _
        Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As _
        System.Array) Implements Extensibility.IDTExtensibility2.OnConnection

        Const SUBNAME As String = "OnConnection"

        Dim sFile As String
        Dim sContext As String = ""

        'initialise globals and options
        Dim asmi As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo

        Try

            ' This fixes the Bad Invalid Ptr Crash
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            m_ApplicationObject = DirectCast(application, EnvDTE80.DTE2)
            ' g_Initialised is set before the host version check, so the early exits below
            ' leave it True; the host version check sets it False.
            g_LoadingOptions = True

            'substitue set cast operator for vb6 code.. type mismatch error
            'before the event sink were attached
            g_objAddIn = DirectCast(addInInst, EnvDTE.AddIn)
            ' The same host object is held as DTE in two globals and as DTE2 in g_Application and
            ' m_ApplicationObject. The menu code reads g_ApplicationObject, while the toolbar code
            ' reads g_objDTE and g_Application.
            g_objDTE = DirectCast(application, EnvDTE.DTE)
            g_ApplicationObject = DirectCast(application, EnvDTE.DTE)
            g_Application = m_ApplicationObject

            g_Initialised = True


            ' Make sure this code should only be active in VS 2005
            ' Its use will override Ready, Error and other important prompts if
            ' used in earlier versions such as VS 2003. Earlier versions have their own add-in project
            ' frmPurchase shows the product's name and version, not set yet.
            If Not DirectCast(g_objDTE, EnvDTE._DTE).Version.StartsWith("8") Then
                g_ProductDisplayName = PRODUCT_DISPLAY_NAME
                g_ProductVersion = String.Format("Version {0}", System.Reflection.Assembly.GetExecutingAssembly.GetName.Version)
                Using frm As New frmPurchase
                    frm.ShowDialog()
                End Using
                g_Initialised = False ' nothing was built for OnDisconnection to remove
                Exit Sub
            End If

            ' Tracing is off until the options are loaded. It is turned back on below only when
            ' the Options/Trace Level option is "1".
            g_objTrace.SetTrace = False

            ' Copies the config folder from the add-in's folder into the data files folder. A
            ' failure only shows and logs a message, and loading continues.
            Try
                'copy config files
                CopyDirectory(System.IO.Path.Combine(getAddinPath(), "config"), getDataFilesPath, False)

            Catch ex As Exception
                MsgBox("Failure to copy config files from " & System.IO.Path.Combine(getAddinPath(), "config") & " to " & getDataFilesPath)
                g_objTrace.LogTrace("Failure to copy config files from " & System.IO.Path.Combine(getAddinPath(), "config") & " to " & getDataFilesPath)
            End Try

            ' Without tag preferences the load stops here, before the menu, toolbar and outlining
            ' are set up.
            If Not g_objOptions.LoadTagPreferences(False) Then
                g_objTrace.LogTrace("Failure to load Tag preferences")
                Exit Sub
            End If


            sFile = getDataFilesPath() & "\options.xml"
            ' A missing options.xml shows a message and skips the rest of the setup, including
            ' Outlining.LowLevel.Initialize.
            If Not System.IO.File.Exists(sFile) Then
                MsgBox("Options file '" + sFile + "' does not exist")
            Else

                If g_objOptions.LoadOptions(sFile, True) Then


                    'Get the Build and Revision version
                    ' 1. Get the version of the current version. 
                    'Look if the version is more than the build no in the options.
                    asmi = New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly)
                    ' Reads the stored version, which defaults to "0.0.0". Only a three-part value
                    ' has its third part parsed: for "1.2.3" major becomes 3, while a two-part
                    ' value or a non-numeric third part leaves 0.
                    Dim sVersion As String = CStr(g_objOptions.LoadOption("Options", "Version", "0.0.0", -1, -1))
                    'This might be zero
                    Dim major As Integer = 0
                    Dim Version() As String = sVersion.Split("."c)
                    If Version.Length = 3 AndAlso Not Integer.TryParse(Version(2), major) Then major = 0

                    ' Outline image list of 11 by 11 pixel, 8-bit colour images, loaded with the
                    ' plus image from the add-in's img folder.
                    With g_imgOutlines
                        .ImageSize = New System.Drawing.Size(11, 11)
                        .ColorDepth = ColorDepth.Depth8Bit
                        g_imgOutlines.Images.Add(System.Drawing.Image.FromFile(System.IO.Path.Combine(getAddinPath(), "img", "OutlinePlus.gif"), True))
                    End With

                    ' LoadOption's default here is 0, so tracing stays off unless the option is
                    ' present and equals "1".
                    If CStr(g_objOptions.LoadOption("Options/Trace", "Level", 0, -1, -1)).Equals("1") Then
                        g_objTrace.SetTrace = True
                    End If

                    g_InitializingAddin = True

                    g_objTrace.SetContext(COMPONENT_NAME, SUBNAME, "")
                    g_objTrace.TraceMemberEntry("Entry")

                    g_objTrace.LogTrace("Initialise installed languages")

                    g_InstalledLanguages.Basic = False
                    g_InstalledLanguages.CSharp = False
                    g_InstalledLanguages.JSharp = False
                    Dim iVal As Integer

                    ' Each probe reads one editor setting. Properties throws when that editor
                    ' category is not registered with the host, so the exception is what marks the
                    ' language as missing. The value read is not used.
                    Try
                        iVal = CInt(DirectCast(g_objDTE, EnvDTE._DTE).Properties("TextEditor", "HTML").Item("TabSize").Value)
                        g_InstalledLanguages.HTML = True
                        g_objTrace.LogTrace("ASP is installed")
                    Catch ex As Exception
                        g_InstalledLanguages.HTML = False
                        g_objTrace.LogTrace("HTML is not installed")
                    End Try

                    Try
                        iVal = CInt(DirectCast(g_objDTE, EnvDTE._DTE).Properties("TextEditor", "Basic").Item("IndentSize").Value)
                        g_InstalledLanguages.Basic = True
                        g_objTrace.LogTrace("Basic is installed")
                    Catch ex As Exception
                        g_InstalledLanguages.Basic = False
                        g_objTrace.LogTrace("Basic is not installed")
                    End Try

                    Try
                        iVal = CInt(DirectCast(g_objDTE, EnvDTE._DTE).Properties("TextEditor", "CSharp").Item("IndentSize").Value)
                        g_InstalledLanguages.CSharp = True
                        g_objTrace.LogTrace("C# is Installed")
                    Catch ex As Exception
                        g_InstalledLanguages.CSharp = False
                        g_objTrace.LogTrace("C# is not installed")
                    End Try

                    Try
                        iVal = CInt(DirectCast(g_objDTE, EnvDTE._DTE).Properties("TextEditor", "Visual JSharp").Item("IndentSize").Value)
                        g_InstalledLanguages.JSharp = True
                        g_objTrace.LogTrace("J# is installed")
                    Catch ex As Exception
                        g_InstalledLanguages.JSharp = False
                        g_objTrace.LogTrace("J# is not installed")
                    End Try

                    sContext = "Get product version"

                    ' Product name and version come from the executing add-in assembly's
                    ' attributes.
                    g_ProductName = asmi.ProductName
                    g_ProductVersion = _
                        String.Format("Version {0}", asmi.Version.ToString())
                    g_ProductDisplayName = PRODUCT_DISPLAY_NAME

                    g_objTrace.LogTrace(g_ProductName & " " & g_ProductVersion)

                    ' Must run after the options are loaded, since it reads the stored user name
                    ' and codes from g_objOptions.Registeration.
                    ChabiOks()
                    g_objTrace.LogTrace("ConnectMode=" & connectMode.ToString)
                    ' Other connect modes, such as a command-line load, skip the UI entirely. In
                    ' that case no toolbar, menu or Show Toolbar button exists afterwards.
                    Select Case connectMode

                        Case Extensibility.ext_ConnectMode.ext_cm_Startup, Extensibility.ext_ConnectMode.ext_cm_AfterStartup

                            g_objTrace.LogTrace("Create Addin Toolbar")
                            sContext = "Create toolbar"

                            ' The toolbar is built only when the saved option says it is visible,
                            ' while the menu is always built.
                            If g_objOptions.Toolbar.Visible Then
                                If CreateToolbar() Then
                                    g_objTrace.LogTrace("Addin toolbar created ok. ")

                                Else
                                    g_objTrace.LogTrace("Failed to create Addin toolbar")
                                    g_Initialised = False
                                End If
                            End If
                            g_objTrace.LogTrace("Create Addin menu")
                            sContext = "Create Menu"
                            If CreateMenu() Then
                                g_objTrace.LogTrace("Addin menu created ok. ")
                                ' The options form is created once here and reused later by
                                ' HandleOptions.
                                If g_frmOptions Is Nothing Then
                                    g_objTrace.LogTrace("Load and initialise Options form")
                                    g_frmOptions = New frmOptions
                                    g_frmOptions.InitialiseForm()
                                End If
                            Else
                                g_objTrace.LogTrace("Failed to create addin menu")
                                g_Initialised = False
                            End If
                    End Select
                Else
                    g_objTrace.LogTrace("Failed to load Options")
                    MsgBox("Unexpected error. Unable to read options file.", MsgBoxStyle.Critical)
                    g_Initialised = False
                End If

                ' Outlining is set up whether or not the options loaded, but only when options.xml
                ' exists.
                Outlining.LowLevel.Initialize(g_objDTE)
            End If
            g_objTrace.LogTrace("Exit OnConnection. g_Initialised=" & g_Initialised.ToString)

            g_InitializingAddin = False
            ' Restores the normal cursor that replaced the wait cursor at the start; both catch
            ' handlers do the same.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Catch ex As NullReferenceException

            ' The null-reference handler and the general handler do the same clean-up: show the
            ' error with the last context, restore the cursor and mark the add-in as not
            ' initialised.
            ShowError(ex, sContext)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            g_Initialised = False
            g_InitializingAddin = False

        Catch ex As Exception
            ShowError(ex, sContext)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            g_Initialised = False
            g_InitializingAddin = False
        End Try

    End Sub

    ''' <summary>
    ''' Tears the add-in down only when g_Initialised is True, and the order matters. RemoveToolbar
    ''' copies the toolbar's layout into the options before SaveOptions writes them. Then the custom
    ''' selection window is closed without saving and the options form is disposed. Every exception
    ''' is swallowed so unloading always finishes.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
        Const SUBNAME As String = "OnDisconnection"

        Try
            g_objTrace.SetContext(COMPONENT_NAME, SUBNAME, "")

            If g_Initialised Then
                Outlining.LowLevel.UnInitialize()
                g_objTrace.LogTrace("Delete Toolbar")
                RemoveToolbar()

                g_objTrace.LogTrace("Delete Menu")
                RemoveAddinMenu()

                If Not g_objOptions Is Nothing Then
                    g_objTrace.LogTrace("Save Options")
                    g_objOptions.SaveOptions()
                End If

                If g_wndCustomSelection IsNot Nothing Then
                    g_objTrace.LogTrace("Close custom select window")
                    g_wndCustomSelection.Close(vsSaveChanges.vsSaveChangesNo)
                    g_wndCustomSelection = Nothing
                End If
                Try
                    g_objTrace.LogTrace("Dispose frmOptions")
                    ' Errors while disposing the options form are ignored so teardown can still
                    ' finish.
                    g_frmOptions.Dispose()
                    g_frmOptions = Nothing
                Catch ex As Exception
                    'bomb on 64bit vista after print to pdf - obect not disposed error.
                End Try
            End If
        Catch ex As System.NullReferenceException
            'OK. was not called
            'so nothing to tidy up
        Catch ex As Exception
            'system error? Disconnect, unload
        End Try
        g_objTrace.LogTrace("Exit")
    End Sub

    'This is called in response to a menu option.
    <CLSCompliant(False)> _
    Public Sub Exec(ByVal CmdName As String, _
                    ByVal ExecuteOption As EnvDTE.vsCommandExecOption, _
                    ByRef VariantIn As Object, _
                    ByRef VariantOut As Object, _
                    ByRef handled As Boolean) Implements EnvDTE.IDTCommandTarget.Exec

        ' Every command sent to this add-in goes to HandleMenuClick and is reported as handled,
        ' whatever the execute option and whether or not the name was recognised.
        HandleMenuClick(CmdName)
        handled = True
    End Sub


    'Called by VSNET to determine status of the menu item
    <CLSCompliant(False)> _
    Public Sub QueryStatus(ByVal CmdName As String, _
            ByVal NeededText As EnvDTE.vsCommandStatusTextWanted, _
            ByRef StatusOption As EnvDTE.vsCommandStatus, _
            ByRef CommandText As Object) Implements EnvDTE.IDTCommandTarget.QueryStatus
        ' Every command name is reported as supported and enabled, so the add-in's items are never
        ' greyed out.
        StatusOption = EnvDTE.vsCommandStatus.vsCommandStatusSupported Or EnvDTE.vsCommandStatus.vsCommandStatusEnabled
    End Sub

    ' Adds a submenu to existing popup.
    Private Function AddSubMenu(cbParent As CommandBarPopup, name As String, Caption As String) As CommandBarPopup

        ' Adds a popup at the end of the parent popup and sets its caption. On failure it shows
        ' the error and returns Nothing, and CreateMenu then fails when it sets BeginGroup on the
        ' result.
        Const SUBNAME As String = "AddSubMenu"
        AddSubMenu = Nothing
        Try
            g_objTrace.SetContext(COMPONENT_NAME, SUBNAME, "")
            Dim cbc As CommandBarControl = cbParent.Controls.Add(MsoControlType.msoControlPopup, Type.Missing, Type.Missing, Type.Missing, Type.Missing)
            AddSubMenu = DirectCast(cbc, CommandBarPopup)
            AddSubMenu.Caption = Caption
        Catch ex As Exception
            ShowError(ex, g_objTrace.Context)
        End Try

    End Function

    ''' <summary>
    ''' Returns the host command named ProgID.Name and creates it only when the lookup fails.
    ''' Commands.Item throws for an unknown name, so the inner catch is the not-found path. An
    ''' existing command is returned unchanged, so a new caption, tooltip or face id passed here has
    ''' no effect once the command is registered.
    ''' </summary>
    Private Function AddMenuEntry(Name As String, _
                                  Caption As String, _
                                  Tooltip As String, _
                                  FaceId As Integer) As EnvDTE.Command
        Const SUBNAME As String = "AddMenuEntry"

        AddMenuEntry = Nothing

        Try
            g_objTrace.SetContext(COMPONENT_NAME, SUBNAME, "")

            Try
                g_objTrace.LogTrace("Locate command item '" & g_objAddIn.ProgID & "." & Name & "'")
                AddMenuEntry = DirectCast(g_objDTE, EnvDTE._DTE).Commands.Item(g_objAddIn.ProgID & "." & Name, -1)
            Catch ex As Exception
                g_objTrace.LogTrace(g_objAddIn.ProgID & "." & Name & " - Not found ")
            End Try

            If AddMenuEntry Is Nothing Then
                g_objTrace.LogTrace("Add command '" & Name & "' with Caption '" & Caption & "'")

                ' True marks FaceId as an Office face id. The context array is Nothing, and the
                ' last argument is the disabled-flags value.
                AddMenuEntry = DirectCast(g_objDTE, EnvDTE._DTE).Commands. _
                       AddNamedCommand(g_objAddIn, Name, Caption, Tooltip, True, FaceId, Nothing, 16)

            Else
                g_objTrace.LogTrace(g_objAddIn.ProgID & "." & Name & " already exists")

            End If

        Catch ex As Exception
            ShowError(ex, g_objTrace.Context)
        End Try

    End Function


    ''' <summary>
    ''' Turns a command name into an action. The name is passed through After with the ProgID
    ''' prefix, stripped of ampersands and split on underscores. For
    ''' ProgID.VSNETcodePrint2005_Export_CurrentClass that gives three parts, so the output type is
    ''' otExport and PrintWhat is set from "CurrentClass". Two-part names come from the toolbar
    ''' buttons and from the menu's action entries.
    ''' </summary>
    Private Sub HandleMenuClick(ByVal MenuItem As String)
        Const SUBNAME As String = "HandleMenuClick"
        Dim sContext As String = ""
        Dim otPrintTo As enOutputType

        Dim sAry() As String
        Try
            g_objTrace.SetContext(COMPONENT_NAME, SUBNAME, "")
            g_LineNumber = 1

            sAry = Split(Replace(After(MenuItem, g_objAddIn.ProgID & "."), "&", ""), "_")

            'Print, Preview, Export had a separate option
            If sAry.Length = 3 Then
                ' When the middle part matches none of the three cases, otPrintTo keeps its
                ' default value but output still runs.
                Select Case sAry(1)
                    Case "Print"
                        otPrintTo = enOutputType.otPrint
                    Case "Preview"
                        otPrintTo = enOutputType.otPreview
                    Case "Export"
                        otPrintTo = enOutputType.otExport
                End Select

                SetPrintWhat(sAry(2))

                g_objCodeProcessor.OutputSourceCode(otPrintTo, Nothing)
            ElseIf sAry.Length = 2 Then
                Select Case sAry(1)
                    Case "ShowToolbar"
                        HandleShowToolbar()
                    Case "Print"                                               'toolbar comboxbox
                        ' Reads the text of the toolbar combo that CreateToolbar set up.
                        ' SetPrintWhat removes the spaces before matching.
                        SetPrintWhat(oPrintWhat.Text)
                        g_objCodeProcessor.OutputSourceCode(enOutputType.otPrint, Nothing)
                    Case "Preview"
                        SetPrintWhat(oPrintWhat.Text)
                        g_objCodeProcessor.OutputSourceCode(enOutputType.otPreview, Nothing)
                    Case "Export"
                        SetPrintWhat(oPrintWhat.Text)
                        g_objCodeProcessor.OutputSourceCode(enOutputType.otExport, Nothing)
                    Case "CustomSelection"
                        HandleCustomSelection()
                    Case "Options"
                        HandleOptions()
                    Case "Register"
                        HandleRegister()
                    Case "Help"
                        HandleHelp()
                    Case "About"
                        HandleAbout()
                    Case "CheckUpdates"
                        CheckForUpdates()
                End Select
            End If

            Exit Sub
        Catch ex As Exception
            ShowError(ex, sContext)
        End Try
    End Sub

    ''' <summary>
    ''' Maps a target name to enPrintWhat after removing spaces, so "Selected Project Items" from
    ''' the combo and "SelectedProjectItems" from a menu command both give pwSelectedProjectItems.
    ''' Select Case follows Option Compare Text, so case is ignored. An unknown name leaves
    ''' PrintWhat unchanged.
    ''' </summary>
    Private Sub SetPrintWhat(ByVal Selection As String)
        Dim s As String

        s = Selection.Replace(" ", "")
        Select Case s
            Case "CurrentSolution"
                g_objOptions.General.PrintWhat = enPrintWhat.pwCurrentSolution
            Case "CurrentSelection"
                g_objOptions.General.PrintWhat = enPrintWhat.pwCurrentSelection
            Case "CurrentProject"
                g_objOptions.General.PrintWhat = enPrintWhat.pwCurrentProject
            Case "CurrentProjectItem"
                g_objOptions.General.PrintWhat = enPrintWhat.pwCurrentProjectItem
            Case "CurrentNamespace"
                g_objOptions.General.PrintWhat = enPrintWhat.pwCurrentNamespace
            Case "CurrentClass"
                g_objOptions.General.PrintWhat = enPrintWhat.pwCurrentClass
            Case "CurrentModule"
                g_objOptions.General.PrintWhat = enPrintWhat.pwCurrentModule
            Case "CurrentProcedure"
                g_objOptions.General.PrintWhat = enPrintWhat.pwCurrentProcedure
            Case "SelectedProjects"
                g_objOptions.General.PrintWhat = enPrintWhat.pwSelectedProjects
            Case "SelectedProjectItems"
                g_objOptions.General.PrintWhat = enPrintWhat.pwSelectedProjectItems
            Case "CurrentSolutionDetails"
                g_objOptions.General.PrintWhat = enPrintWhat.pwSolutionDetails
            Case "CurrentProjectDetails"
                g_objOptions.General.PrintWhat = enPrintWhat.pwProjectDetails
            Case "CustomSelection"
                g_objOptions.General.PrintWhat = enPrintWhat.pwCustomSelection
        End Select
    End Sub


    Private Sub HandleCustomSelection()

        ShowCustomSelectionWindow()
    End Sub

    ''' <summary>
    ''' Creates the options form only when it is missing and otherwise reuses it. A form shown with
    ''' ShowDialog is hidden rather than disposed when closed, so the same instance can be shown
    ''' again.
    ''' </summary>
    Private Sub HandleOptions()
        Const SUBNAME As String = "HandleOptions"
        Dim sContext As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, SUBNAME, "")

            If g_frmOptions Is Nothing Then
                g_frmOptions = New frmOptions
                g_frmOptions.InitialiseForm()
            End If
            g_frmOptions.ShowDialog()
        Catch ex As Exception
            ShowError(ex, sContext)
        End Try
    End Sub


    ''' <summary>
    ''' Flips the saved toolbar option, builds or removes the toolbar to match, and updates the Show
    ''' Toolbar menu face. It relies on m_cbbShowToolbar having been set by CreateMenu.
    ''' </summary>
    Private Sub HandleShowToolbar()

        g_objOptions.Toolbar.Visible = Not g_objOptions.Toolbar.Visible
        If g_objOptions.Toolbar.Visible Then
            CreateToolbar()
            m_cbbShowToolbar.Style = MsoButtonStyle.msoButtonIconAndCaption
            m_cbbShowToolbar.FaceId = 990
        Else
            RemoveToolbar()
            m_cbbShowToolbar.FaceId = 0
            m_cbbShowToolbar.Style = MsoButtonStyle.msoButtonIconAndCaption
        End If

    End Sub
    ''' <summary>
    ''' The dialog is disposed once it closes, because closing a form shown with ShowDialog does not
    ''' dispose it.
    ''' </summary>
    Private Sub HandleRegister()
        Dim frmReg As New frmRegister
        frmReg.ShowDialog()
        frmReg.Dispose()
    End Sub

    Private Sub HandleHelp()

        Dim frm As New frmHelp

        frm.DisplayHelp(HelpNavigator.TableOfContents, 1)
    End Sub

    ''' <summary>
    ''' Disposed after closing for the same reason as the register dialog.
    ''' </summary>
    Private Sub HandleAbout()
        Dim frmAboutBox As New frmAbout

        frmAboutBox.ShowDialog()
        frmAboutBox.Dispose()
    End Sub
    ''' <summary>
    ''' Enables or disables the add-in's top-level menu entry, found by caption on the main menu
    ''' bar. Under Option Compare Text this caption matches whatever its case. Only the first match
    ''' is changed, and errors are shown rather than thrown.
    ''' </summary>
    Public WriteOnly Property EnableMenu() As Boolean
        Set(ByVal bValue As Boolean)
            Const SUBNAME As String = "EnableMenu"
            Dim sContext As String = ""
            Dim cb As CommandBarControl
            Try
                g_objTrace.SetContext(COMPONENT_NAME, SUBNAME, "")

                Dim cbMenuBar As CommandBar
                Dim cbs As CommandBars

                cbs = DirectCast(DirectCast(g_ApplicationObject, EnvDTE._DTE).CommandBars, CommandBars)

                ' Get Menu Bar Command Bar.
                cbMenuBar = cbs.Item("MenuBar")
                For Each cb In cbMenuBar.Controls
                    If cb.Caption = "VS.NetcodePri&nt" Then
                        cb.Enabled = bValue
                        Exit For
                    End If
                Next cb
            Catch ex As Exception
                ShowError(ex, sContext)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Raised by clsChabiWala while Chabi's call is running; stores the key for getProductCode.
    ''' </summary>
    Private Sub CheckRegistration_RegisteredKey(ByRef Key As String) Handles CheckRegistration.RegisteredKey
        m_RegisteredCode = Key
    End Sub

    Private Sub CheckRegistration_RegisteredVersion(ByRef Version As Short) Handles CheckRegistration.RegisteredVersion
    End Sub


    ''' <summary>
    ''' Recomputes which languages are registered. All flags start False, and each of the four
    ''' stored codes that is not blank is checked against the stored user name. A result of
    ''' PRODUCT_CODE_VSNETCODEPRINT_2005 turns on Basic, C#, J# and ASP; the upgrade result does so
    ''' only when the upgrade code also passes isPuraniChabi. Exceptions from these checks are not
    ''' caught here and reach OnConnection's handlers.
    ''' </summary>
    Private Sub ChabiOks()
        Const MY_FUNCTION_NAME As String = "ChabiOks"

        Dim UserName As String = ""
        Dim sProductCode As String = ""

        Dim ProductCodes(3) As String
        Dim ipc As en_PRODUCT_CODES
        Dim i As Integer

        Dim UpgradeRegistrationCode As String


        g_RegisteredLanguages.Basic = False
        g_RegisteredLanguages.CSharp = False
        g_RegisteredLanguages.JSharp = False
        g_RegisteredLanguages.ASP = False
        g_RegisteredLanguages.CSS = False

        ' The user name and every code are trimmed before checking, so surrounding spaces in the
        ' stored options do not matter.
        UserName = Trim(g_objOptions.Registeration.UserName)
        ProductCodes(0) = Trim(g_objOptions.Registeration.RegistrationCode_DeveloperSuite)
        ProductCodes(1) = Trim(g_objOptions.Registeration.RegistrationCode_Basic)
        ProductCodes(2) = Trim(g_objOptions.Registeration.RegistrationCode_CSharp)
        ProductCodes(3) = Trim(g_objOptions.Registeration.RegistrationCode_JSharp)

        UpgradeRegistrationCode = Trim(g_objOptions.Registeration.UpgradeRegistrationCode)

        Dim iPreviousPC As en_PRODUCT_CODES
        For i = 0 To ProductCodes.Length - 1
            sProductCode = ProductCodes(i)

            If sProductCode <> "" Then
                ipc = getProductCode(UserName, sProductCode)
                ' Flags are only ever set to True inside the loop, so one accepted code is enough,
                ' and other product code results change nothing.
                Select Case ipc
                    Case en_PRODUCT_CODES.PRODUCT_CODE_VSNETCODEPRINT_2005
                        g_RegisteredLanguages.Basic = True
                        g_RegisteredLanguages.CSharp = True
                        g_RegisteredLanguages.JSharp = True
                        g_RegisteredLanguages.ASP = True
                    Case en_PRODUCT_CODES.PRODUCT_CODE_VSNETCODEPRINT_2005_UPGRADE
                        If UpgradeRegistrationCode <> "" Then
                            If isPuraniChabi(UserName, Trim(UpgradeRegistrationCode), iPreviousPC) Then
                                g_RegisteredLanguages.Basic = True
                                g_RegisteredLanguages.CSharp = True
                                g_RegisteredLanguages.JSharp = True
                                g_RegisteredLanguages.ASP = True
                            End If
                        End If
                End Select
            End If
        Next


    End Sub


    ''' <summary>
    ''' Checks an upgrade code. The first dash-separated part is read as hexadecimal, so "1A2B-..."
    ''' gives 6699; if reading fails, lReturnCode stays 0. The code passes when that number equals
    ''' an entry of g_UpgradeproductCodes and parts 1 to 3 are non-empty. ProductCode is then set to
    ''' the upgrade value or to none.
    ''' </summary>
    Private Function isPuraniChabi(ByVal UserName As String, ByVal RegistrationCode As String, ByRef ProductCode As en_PRODUCT_CODES) _
                                    As Boolean
        Const MY_FUNCTION_NAME As String = "isPuraniChabi"

        Dim loCLib_Special60 As New clsLicenseKey

        Dim lReturnCode As Long
        Dim sLowerCode() As String = Nothing
        Dim bOk As Boolean = False

        Try
            sLowerCode = RegistrationCode.Split(CChar("-"))
            ' The "&H" prefix makes CLng read the first part as hexadecimal.
            lReturnCode = CLng("&H" + sLowerCode(0))

        Catch ex As Exception

        End Try

        For i As Integer = 0 To g_UpgradeproductCodes.Length - 1
            ' And evaluates every operand, so a code with fewer than four parts throws
            ' IndexOutOfRangeException here, outside the Try, even when the first part does not
            ' match.
            If lReturnCode = g_UpgradeproductCodes(i) And _
                sLowerCode(1) <> "" And sLowerCode(2) <> "" And sLowerCode(3) <> "" Then
                bOk = True

                Exit For
            End If
        Next

        If bOk Then
            ProductCode = en_PRODUCT_CODES.PRODUCT_CODE_VSNETCODEPRINT_2005_UPGRADE
        Else
            ProductCode = en_PRODUCT_CODES.PRODUCT_CODE_NONE
        End If

        isPuraniChabi = bOk

    End Function

    ''' <summary>
    ''' Runs Chabi to get the key and product code through events. It then returns PRODUCT_CODE_NONE
    ''' for a listed user name, or for a key whose run digits do not match this assembly's version.
    ''' m_ProductCode and m_RegisteredCode are cleared first so only values raised during this call
    ''' count.
    ''' </summary>
    Private Function getProductCode(ByVal UserName As String, ByVal RegistrationCode As String) As en_PRODUCT_CODES
        Const MY_FUNCTION_NAME As String = "getProductCode"

        m_ProductCode = en_PRODUCT_CODES.PRODUCT_CODE_NONE
        m_RegisteredCode = ""

        Chabi(UserName, RegistrationCode) 'this sets m_RegisteredCode
        'm_RegisteredCode contains the key if it has any. 
        ' It is set inside the CheckRegistration_RegisteredKey event

        'Evaluate user name against the listed names
        Dim bListedUser As Boolean = False
        Dim i, j As Integer
        Dim KeyBytes As Byte() = chorkey

        Dim chor() As String = getChor()
        Dim Original As Char()

        Dim lComputer As Char() = UserName.ToCharArray()

        ' Each entry from getChor is decrypted with chorkey, saltValue and initVector. Only
        ' entries of the same length as the user name are compared with it, character by
        ' character.
        For i = 0 To chor.Length - 1

            Original = clsEandD.Decrypt(chor(i), KeyBytes, saltValue, initVector).ToCharArray

            If Original.Length = UserName.Length Then
                bListedUser = True
                For j = 0 To Original.Length - 1

                    If lComputer(j) <> Original(j) Then
                        bListedUser = False
                        Exit For

                    End If
                Next
            End If
        Next

        If bListedUser Then
            Return en_PRODUCT_CODES.PRODUCT_CODE_NONE
        End If

        ' m_RegisteredCode was set to "" above, so this branch is taken only when the event handed
        ' back Nothing. An empty key instead splits into one part and fails the five-part check.
        If m_RegisteredCode Is Nothing Then
            getProductCode = en_PRODUCT_CODES.PRODUCT_CODE_NONE
        Else
            'check run digit
            Dim sLowerCode() As String
            Dim sRunLower As String
            Dim sRunUpper As String
            sLowerCode = m_RegisteredCode.Split(CChar("-"))
            'should have 5 parts
            If sLowerCode.Length <> 5 Then
                ' A key must split on dashes into exactly five parts.
                Return en_PRODUCT_CODES.PRODUCT_CODE_NONE
            End If

            sRunLower = sLowerCode(2)
            If sRunLower.Length <> 4 Then
                Return en_PRODUCT_CODES.PRODUCT_CODE_NONE
            End If

            ' The third part must be four hex digits: the first two must equal the assembly's
            ' major version and the last two its minor version. For example, "0A03" passes for
            ' version 10.3. Non-hex characters make Int32.Parse throw, and that exception is not
            ' caught here.
            sRunUpper = sRunLower.Substring(0, 2)
            sRunLower = sRunLower.Substring(2)
            'Currently using 9.0.8.* as the version number, therefore only
            'test the Major and minor version numbers

            If Int32.Parse(sRunUpper, Globalization.NumberStyles.HexNumber) <> _
                My.Application.Info.Version.Major Then
                Return en_PRODUCT_CODES.PRODUCT_CODE_NONE
            End If

            If Int32.Parse(sRunLower, Globalization.NumberStyles.HexNumber) <> _
                My.Application.Info.Version.Minor Then
                Return en_PRODUCT_CODES.PRODUCT_CODE_NONE
            End If

            ' Returns the product code that the RegisteredProductCode event set during Chabi.
            Return m_ProductCode


        End If

    End Function
    ''' <summary>
    ''' Puts a fresh clsChabiWala into the WithEvents field so its handlers are attached, runs
    ''' ChabiWala, then clears the field, which detaches them again. getProductCode reads the
    ''' results as soon as this returns, so it depends on the events being raised during the
    ''' ChabiWala call.
    ''' </summary>
    Private Sub Chabi(ByVal UserName As String, ByVal RegistrationCode As String)
        Const MY_FUNCTION_NAME As String = "Chabi"

        ' check incoming code, set if all ok

        Dim loCLib_Special60 As New clsLicenseKey 'wrapper to license key dll

        'CheckRegistration a switch variable with get/set. to make it safe with Stack frame
        CheckRegistration = New clsChabiWala

        CheckRegistration.ChabiWala(UserName, RegistrationCode)
        CheckRegistration = Nothing
    End Sub

    ''' <summary>
    ''' Stores the product code for getProductCode to return.
    ''' </summary>
    Private Sub CheckRegistration_RegisteredProductCode(ByRef ProductCode As en_PRODUCT_CODES) Handles CheckRegistration.RegisteredProductCode
        m_ProductCode = ProductCode
    End Sub

    ''' <summary>
    ''' Saves the toolbar's position, row index, Left and Top into the options before deleting it,
    ''' so the next CreateToolbar restores the same layout. The toolbar is found again by name among
    ''' the host's command bars and deleted there. Errors while saving or deleting are ignored, and
    ''' nothing happens when g_objToolbar is Nothing.
    ''' </summary>
    Public Sub RemoveToolbar()
        Const SUBNAME As String = "Remove Toolbar"
        Dim sContext As String = ""

        Dim ct As CommandBar
        Dim cbs As CommandBars

        Try
            g_objTrace.SetContext(COMPONENT_NAME, SUBNAME, "")

            If (Not g_objToolbar Is Nothing) Then
                g_objTrace.LogTrace("Remember Toolbar configuration")
                Try
                    With g_objToolbar
                        g_objOptions.Toolbar.Position = .Position
                        g_objOptions.Toolbar.Index = .RowIndex
                        g_objOptions.Toolbar.Left = .Left
                        g_objOptions.Toolbar.Top = .Top
                    End With
                Catch ex As Exception
                    'do nothing
                End Try

                Try
                    sContext = "Set RowIndex=-1"
                    g_objToolbar.RowIndex = -1

                    sContext = "Remove toolbar"
                    cbs = DirectCast(DirectCast(g_objDTE, EnvDTE._DTE).CommandBars, CommandBars)

                    For Each ct In cbs
                        If ct.Name = "VSNetcodePrintToolbar" Then
                            g_objTrace.LogTrace("Delete toolbar")
                            ct.Delete()
                            Exit For
                        End If
                    Next ct
                Catch ex As Exception
                    'do nothing
                End Try


                sContext = "set toolbar object to Nothing"

                ' Clearing the global is what makes later calls treat the toolbar as gone.
                g_objToolbar = Nothing
            End If
        Catch ex As Exception
            ShowError(ex, sContext)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the menu controls this class created, and ignores any errors. Both deletes share one
    ''' Try, so a failure on the first skips the second. The fields keep their references
    ''' afterwards, so when both OnDisconnection and Dispose call this, a second Delete can fail and
    ''' is silently caught.
    ''' </summary>
    Public Sub RemoveAddinMenu()
        Const SUBNAME As String = "RemoveAddinMenu"

        Try
            g_objTrace.SetContext(COMPONENT_NAME, SUBNAME, "")
            If Not m_MyMenuCommandBarControl Is Nothing Then
                m_MyMenuCommandBarControl.Delete()

            End If

            If Not m_CodeWindowCommandBarControl Is Nothing Then
                m_CodeWindowCommandBarControl.Delete()
            End If

        Catch ex As Exception
            'try and remove all
        End Try

    End Sub

    ''' <summary>
    ''' Maps the selected combo text to enPrintWhat as soon as the selection changes. The texts
    ''' match the combo items added in CreateToolbar, case is ignored under Option Compare Text, and
    ''' unknown text leaves the option unchanged.
    ''' </summary>
    Private Sub oPrintWhat_Change(ByVal Ctrl As Microsoft.VisualStudio.CommandBars.CommandBarComboBox) Handles oPrintWhat.Change
        Const SUBNAME As String = "oPrintWhat_Change"
        Dim sContext As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, SUBNAME, "")
            g_objTrace.LogTrace(Ctrl.Text)
            Select Case Ctrl.Text
                Case "Current Solution"
                    g_objOptions.General.PrintWhat = enPrintWhat.pwCurrentSolution
                Case "Current Selection"
                    g_objOptions.General.PrintWhat = enPrintWhat.pwCurrentSelection
                Case "Current Project"
                    g_objOptions.General.PrintWhat = enPrintWhat.pwCurrentProject
                Case "Current ProjectItem"
                    g_objOptions.General.PrintWhat = enPrintWhat.pwCurrentProjectItem
                Case "Current Namespace"
                    g_objOptions.General.PrintWhat = enPrintWhat.pwCurrentNamespace
                Case "Current Class"
                    g_objOptions.General.PrintWhat = enPrintWhat.pwCurrentClass
                Case "Current Module"
                    g_objOptions.General.PrintWhat = enPrintWhat.pwCurrentModule
                Case "Current Procedure"
                    g_objOptions.General.PrintWhat = enPrintWhat.pwCurrentProcedure
                Case "Selected Projects"
                    g_objOptions.General.PrintWhat = enPrintWhat.pwSelectedProjects
                Case "Selected Project Items"
                    g_objOptions.General.PrintWhat = enPrintWhat.pwSelectedProjectItems
                Case "Current Solution Details"
                    g_objOptions.General.PrintWhat = enPrintWhat.pwSolutionDetails
                Case "Current Project Details"
                    g_objOptions.General.PrintWhat = enPrintWhat.pwProjectDetails
                Case "Custom Selection"
                    g_objOptions.General.PrintWhat = enPrintWhat.pwCustomSelection
            End Select

        Catch ex As Exception
            ShowError(ex, sContext)
        End Try
    End Sub

    ''' <summary>
    ''' Only removes the menu; toolbar removal and saving options are left to OnDisconnection.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveAddinMenu()

    End Sub
End Class
