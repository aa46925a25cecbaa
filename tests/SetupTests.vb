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
            Assert.Equal(addinDll, xml.Item("Extensibility").Item("Addin").Item("Assembly").InnerText)

            File.Delete(deployed)
            Call New clsFixAssembly().Install(New Hashtable)
            Assert.True(File.Exists(deployed))

            Dim dataFolder As String = getDataFilesPath()
            setup.Uninstall(state)
            Assert.False(File.Exists(deployed))
            Assert.False(Directory.Exists(dataFolder))
            Assert.Empty(boxes.Shown)
        End Using
    End Sub

End Class
