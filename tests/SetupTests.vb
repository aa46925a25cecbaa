''' <summary>
''' Runs the custom installer actions directly and checks the add-in file they deploy into the
''' user's Visual Studio 2005 Addins folder. Install, the separate assembly-fixing action and
''' Uninstall all act on the same deployed path. The same state table passes from Install to
''' Uninstall. The last step hides the source add-in file so that Install fails and rolls back.
''' </summary>
Public Class SetupTests

    <Fact>
    Public Sub InstallDeploysTheAddinFileAndUninstallRemovesItAndTheDataFolder()
        Using boxes As New ModalCloser
            Dim addinDll As String = GetType(Connect).Assembly.Location
            Dim deployed As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Visual Studio 2005", "Addins", "VSNETcodePrint2005 - To Deploy.Addin")
            Dim state As New Hashtable

            Dim setup As New clsCustomInstallAction
            setup.Install(state)
            Dim xml As New XmlDocument
            xml.Load(deployed)
            ' The deployed file must point the IDE at the tested assembly's own location.
            Assert.Equal(addinDll, xml.Item("Extensibility").Item("Addin").Item("Assembly").InnerText)

            File.Delete(deployed)
            Call New clsFixAssembly().Install(New Hashtable)
            Assert.True(File.Exists(deployed))

            Dim dataFolder As String = getDataFilesPath()
            setup.Uninstall(state)
            Assert.False(File.Exists(deployed))
            Assert.False(Directory.Exists(dataFolder))
            Assert.Empty(boxes.Shown)

            ' Without the add-in file beside the assembly, Install fails, so the installation is rolled back.
            Dim source As String = Path.Combine(Path.GetDirectoryName(addinDll), "VSNETcodePrint2005 - To Deploy.Addin")
            File.Move(source, source & ".away")
            Try
                Assert.Throws(Of Configuration.Install.InstallException)(Sub() setup.Install(New Hashtable))
            Finally
                ' Moving the file back in a Finally lets later runs still find it.
                File.Move(source & ".away", source)
            End Try
        End Using
    End Sub

End Class
