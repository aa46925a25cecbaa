''' <summary>
''' Drives the Register, About and Help menu entries through the connected add-in and checks the
''' in-memory options and the options.xml they save. Each test seeds the data folder through
''' StartIDE, then either runs a dialog through RunDialog or looks up the open form. Each test
''' disconnects the add-in in a Finally, so the next test starts from a freshly copied folder. The
''' register test also reconnects through Restart to see what a second load reads back from disk.
''' </summary>
Public Class RegisterHelpAboutTests

    Private Const MENU As String = "VS.NETcodePrint"
    Private Const SUITE_CODE As String = "1F-0901-0903-ABCD-EF01"
    Private Const CSHARP_CODE As String = "2C-0901-0903-ABCD-EF01"

    ''' <summary>The next start of Visual Studio on the same data folder: the add-in unloaded, then
    ''' loaded into a new process (fresh options in memory).</summary>
    Private Shared Function Restart(ide As devenv.IDE) As devenv.IDE
        ide.DisconnectAddIn()
        ' Replacing the global options object before reconnecting means every value asserted
        ' afterwards must come from the saved file, not from the previous connection.
        g_objOptions = New clsOptions
        Dim again = devenv.IDE.Create(Path.Combine(SampleFolder, "Sample.sln"))
        again.ConnectAddIn()
        Return again
    End Function

    ''' <summary>
    ''' Or on Booleans combines the five flags, so a single set flag makes the result False.
    ''' </summary>
    Private Shared Function NoLanguageRegistered() As Boolean
        Return Not (g_RegisteredLanguages.Basic Or g_RegisteredLanguages.CSharp Or g_RegisteredLanguages.JSharp Or g_RegisteredLanguages.ASP Or g_RegisteredLanguages.CSS)
    End Function

    <Fact>
    Public Sub RegisterStoresAndSavesWhatWasEnteredAndTheNextStartLeavesEveryLanguageUnregistered()
        Dim ide = StartIDE(Sub(xml) SetOption(xml, "Options/Registration", "UserName", "Old Name"))
        Try
            ' Kept as an Action so the same menu click can open the dialog twice: once to cancel
            ' and once to confirm.
            Dim register As Action = Sub() ide.Click(ide.MenuItem(MENU, "Register"))
            RunDialog(Of frmRegister)(register, Sub(frm)
                frm.txtUserName.Text = "Someone Else"
                frm.cmdCancel.PerformClick()
            End Sub)
            ' Cancel must discard the typed name both in memory and in options.xml.
            Assert.Equal("Old Name", g_objOptions.Registeration.UserName)
            Assert.Equal("Old Name", ReadOption("Options/Registration", "UserName"))

            ' The dialog must reopen showing the saved name, and confirming these values must
            ' leave the boxes list empty.
            Dim boxes = RunDialog(Of frmRegister)(register, Sub(frm)
                Assert.Equal("Old Name", frm.txtUserName.Text)
                ' The padding around the name and after the C# code checks that OK trims what was
                ' entered, so "  Jane Tester " is stored as "Jane Tester".
                frm.txtUserName.Text = "  Jane Tester "
                frm.txtDeveloperSuite.Text = SUITE_CODE
                frm.txtCSharp.Text = CSHARP_CODE & " "
                frm.cmdOK.PerformClick()
            End Sub)
            Assert.Empty(boxes)
            Assert.Equal("Jane Tester", ReadOption("Options/Registration", "UserName"))
            Assert.Equal(SUITE_CODE, ReadOption("Options/Registration", "RegistrationCode_DeveloperSuite"))
            Assert.Equal(CSHARP_CODE, ReadOption("Options/Registration", "RegistrationCode_CSharp"))
            ' A code box left blank is still written, as an empty attribute.
            Assert.Equal("", ReadOption("Options/Registration", "RegistrationCode_Basic"))

            ide = Restart(ide)
            Assert.Equal("Jane Tester", g_objOptions.Registeration.UserName)
            Assert.Equal(SUITE_CODE, g_objOptions.Registeration.RegistrationCode_DeveloperSuite)
            ' The stored codes load back, but none of them registers a language, so every flag
            ' stays off after the restart.
            Assert.True(NoLanguageRegistered())
        Finally
            ide.DisconnectAddIn()
        End Try
    End Sub

    <Fact>
    Public Sub AboutShowsTheVersionTheStoredNameAndFourUnregisteredLanguages()
        Dim ide = StartIDE(Sub(xml)
            SetOption(xml, "Options/Registration", "UserName", "Jane Tester")
            SetOption(xml, "Options/Registration", "RegistrationCode_DeveloperSuite", SUITE_CODE)
        End Sub)
        Try
            Dim boxes = RunDialog(Of frmAbout)(Sub() ide.Click(ide.MenuItem(MENU, "About VS.NETcodePrint")), Sub(frm)
                ' The expected label is built from the add-in assembly's own version, so this
                ' check follows whatever version is built.
                Assert.Equal("Version " & GetType(Connect).Assembly.GetName.Version.ToString, frm.lblProductVersion.Text)
                Assert.Equal("Jane Tester", frm.txtLicensedTo.Text)
                ' Four products are listed and none is checked, which agrees with a stored suite
                ' code that registers no language.
                Assert.Equal(4, frm.lstProducts.Items.Count)
                Assert.Empty(frm.lstProducts.CheckedItems)
                frm.cmdOK.PerformClick()
            End Sub)
            Assert.Empty(boxes)
        Finally
            ide.DisconnectAddIn()
        End Try
    End Sub

    <Fact>
    Public Sub HelpOpensAtItsContents()
        Using boxes As New ModalCloser
            Dim ide = StartIDE()
            Try
                ide.Click(ide.MenuItem(MENU, "Help"))
                ' Help is not shown modally, so the form is found among the open forms; Single
                ' fails if there is no help form or more than one.
                Dim frm As frmHelp = Application.OpenForms.OfType(Of frmHelp).Single
                Try
                    Assert.True(frm.Visible)
                    Dim sText As String = frm.rtbHelp.Text
                    Assert.Contains(vbLf & "Contents" & vbLf, sText)
                    ' The caret must sit on the Contents heading itself: IndexOf finds the line
                    ' feed before the heading, and adding one skips that line feed.
                    Assert.Equal(sText.IndexOf(vbLf & "Contents" & vbLf) + 1, frm.rtbHelp.SelectionStart)
                    For Each sEntry As String In {"The commands", "Print What: the scopes", "The options", "Registration"}
                        Assert.Contains(vbLf & sEntry, sText)
                    Next
                    Assert.True(frm.rtbHelp.SelectionFont.Bold)
                Finally
                    ' Closing in a Finally ensures a failed assertion leaves no help form open for
                    ' later tests.
                    frm.Close()
                End Try
                Assert.Empty(boxes.Shown)
            Finally
                ide.DisconnectAddIn()
            End Try
        End Using
    End Sub

End Class
