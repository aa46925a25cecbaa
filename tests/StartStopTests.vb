Imports Microsoft.VisualStudio.CommandBars

Public Class StartStopTests

    Private Const TOOLBAR As String = "VSNetcodePrintToolbar"

    ''' <summary>
    ''' Removes the ampersand access-key markers, so a caption such as "&amp;Print" compares as
    ''' "Print".
    ''' </summary>
    Private Shared Function Captions(ByVal bar As CommandBar) As List(Of String)
        Dim list As New List(Of String)
        For Each ctl As CommandBarControl In bar.Controls
            list.Add(ctl.Caption.Replace("&", ""))
        Next
        Return list
    End Function

    <Fact>
    Public Sub StartBuildsMenuAndToolbarAndStopSavesLayoutAndRemovesThem()
        Using boxes As New ModalCloser
            Dim ide As devenv.IDE = StartIDE()

            ' Options reuses the toolbar's command, so it keeps that command's caption.
            Dim menu As CommandBarPopup = DirectCast(ide.MenuItem("VS.NETcodePrint"), CommandBarPopup)
            ' Only ampersands are stripped, so the About entry keeps its trailing dots.
            Assert.Equal({"Preview", "Print", "Export", "Show Toolbar", "Custom Selection", "Customize Options", "Register", "Help", "About VS.NETcodePrint..."}, Captions(menu.CommandBar))
            For Each sOutput As String In {"Preview", "Print", "Export"}
                Dim scopes As CommandBarPopup = DirectCast(ide.MenuItem("VS.NETcodePrint", sOutput), CommandBarPopup)
                ' Each output submenu holds twelve scopes, the same count as the toolbar's Print
                ' What list, with Current Project Details last at index 11.
                Assert.Equal(12, scopes.Controls.Count)
                Assert.Equal("Current Project Details", Captions(scopes.CommandBar)(11))
            Next

            Dim bar As CommandBar = ide.Bar(TOOLBAR)
            Assert.Equal({"Customize Options", "Print What?", "Print", "Preview", "Export", "Custom Selection", "Help", "Register"}, Captions(bar))
            Dim combo As CommandBarComboBox = DirectCast(ide.BarControl(TOOLBAR, "Print What?"), CommandBarComboBox)
            Assert.Equal(12, combo.ListCount)
            ' Choosing from the combo updates the global options at once, with no save step.
            ide.ChooseComboItem(combo, "Current Class")
            Assert.Equal(enPrintWhat.pwCurrentClass, g_objOptions.General.PrintWhat)

            ' Moving the toolbar before disconnecting lets the checks below confirm that
            ' disconnect writes position, row index and top into options.xml, with msoBarLeft
            ' saved as its integer value.
            bar.Position = MsoBarPosition.msoBarLeft
            bar.RowIndex = 3
            bar.Top = 40
            ide.DisconnectAddIn()

            Assert.Null(ide.MenuItem("VS.NETcodePrint"))
            Assert.Null(ide.Bar(TOOLBAR))
            Assert.Equal(CInt(MsoBarPosition.msoBarLeft).ToString, ReadOption("Options/Toolbar", "Position"))
            Assert.Equal("3", ReadOption("Options/Toolbar", "Index"))
            Assert.Equal("40", ReadOption("Options/Toolbar", "Top"))
            Assert.Empty(boxes.Shown)
        End Using
    End Sub

    <Fact>
    Public Sub AnotherVisualStudioVersionGetsTheNoticeAndNoMenuOrToolbar()
        Using boxes As New ModalCloser
            Dim ide As devenv.IDE = devenv.IDE.Create(Path.Combine(SampleFolder, "Sample.sln"))
            ' Only the version reported by the host changes; with "7.1" the add-in shows the
            ' frmPurchase box instead of building its menu and toolbar.
            ide.Host.Version = "7.1"
            ide.ConnectAddIn()
            ' The closer kept the box's text prefixed with its form type name; the pattern accepts
            ' any four-part version number.
            Assert.Matches("^frmPurchase: .*VS\.NETcodePrint Version \d+\.\d+\.\d+\.\d+ is only designed to work Visual Studio 2005", boxes.Shown(0))
            Assert.Null(ide.MenuItem("VS.NETcodePrint"))
            Assert.Null(ide.Bar(TOOLBAR))
            ide.DisconnectAddIn()
            ' Disconnecting must not add a second box.
            Assert.Single(boxes.Shown)
        End Using
    End Sub

    <Fact>
    Public Sub ShowToolbarTogglesToolbarAndFaceAndTheChoiceIsSaved()
        Using boxes As New ModalCloser
            Dim ide As devenv.IDE = StartIDE()
            Dim entry As CommandBarButton = DirectCast(ide.MenuItem("VS.NETcodePrint", "Show Toolbar"), CommandBarButton)
            ' The entry shows face 990 while the toolbar is visible and 0 while it is hidden, so
            ' each click toggles both.
            Assert.Equal(990, entry.FaceId)

            ide.Click(entry)
            Assert.Null(ide.Bar(TOOLBAR))
            Assert.Equal(0, entry.FaceId)

            ide.Click(entry)
            Assert.NotNull(ide.Bar(TOOLBAR))
            Assert.Equal(990, entry.FaceId)

            ' A third click hides the toolbar again, and disconnect saves that choice as Visible
            ' "0".
            ide.Click(entry)
            ide.DisconnectAddIn()
            Assert.Equal("0", ReadOption("Options/Toolbar", "Visible"))
            Assert.Empty(boxes.Shown)
        End Using
    End Sub

    <Fact>
    Public Sub StoredRegistrationCodeIsRefusedSoEveryLanguageStaysUnregistered()
        ' Both stored codes are loaded but refused, so the user name arrives while every language
        ' flag stays off.
        Dim ide As devenv.IDE = StartIDE(Sub(xml)
                                             SetOption(xml, "Options/Registration", "UserName", "Jane Tester")
                                             SetOption(xml, "Options/Registration", "RegistrationCode_DeveloperSuite", "1F-0901-0903-ABCD-EF01")
                                             SetOption(xml, "Options/Registration", "RegistrationCode_Basic", "2A-0901-0903-ABCD-EF01")
                                         End Sub)
        Assert.Equal("Jane Tester", g_objOptions.Registeration.UserName)
        Assert.False(g_RegisteredLanguages.Basic Or g_RegisteredLanguages.CSharp Or g_RegisteredLanguages.JSharp Or g_RegisteredLanguages.ASP Or g_RegisteredLanguages.CSS)
        ide.DisconnectAddIn()
    End Sub

End Class
