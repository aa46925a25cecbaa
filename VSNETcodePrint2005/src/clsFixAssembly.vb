' Installer step that points an add-in registration file at the installed assembly: it rewrites
' the Assembly element of the '<name> - To Deploy.Addin' file next to the executing assembly,
' saves it, and copies it into My Documents\Visual Studio 2005\Addins. A missing file or any
' processing failure becomes an InstallException, which aborts the install.
Option Compare Text
Imports System.Collections.Generic
Imports System.IO
Imports System.Diagnostics
Imports System.Windows.Forms
Imports System.Xml

<System.ComponentModel.RunInstaller(True)> Public Class clsFixAssembly
    Inherits System.Configuration.Install.Installer

    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
        MyBase.Install(stateSaver)

        Dim objAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim objAddinsFolder As DirectoryInfo
        Dim szAddinFile As String = My.Computer.FileSystem.SpecialDirectories.Desktop
        Dim objAddinFile As FileInfo

        Dim szAddinsFolder As String

        Dim xdoc As New Xml.XmlDocument

        Dim nd As XmlNode

        szAddinsFolder = Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "Visual Studio 2005\Addins")
        objAddinsFolder = New DirectoryInfo(szAddinsFolder)
        If objAddinsFolder.Exists = False Then
            Call objAddinsFolder.Create()
        End If
        ' For Foo.dll this is 'Foo - To Deploy.Addin' in the same folder.
        szAddinFile = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(objAssembly.Location) _
              , System.IO.Path.GetFileNameWithoutExtension(objAssembly.Location) & " - To Deploy.Addin")
        objAddinFile = New FileInfo(szAddinFile)
        If objAddinFile.Exists = False Then
            Throw New System.Configuration.Install.InstallException( _
              "File '" & szAddinFile & "' is not found. Installation will be aborted")
        End If

        Try
            ' With no resolver, Load does not fetch external DTDs or entities that the file
            ' references.
            xdoc.XmlResolver = Nothing
            xdoc.Load(objAddinFile.FullName)
            ' Only direct children of Extensibility/Addin are scanned. If either element is
            ' absent, Item returns Nothing and the loop fails into the Catch. Option Compare Text
            ' makes the name test case-insensitive.
            For Each nd In xdoc.Item("Extensibility").Item("Addin")
                If nd.Name = "Assembly" Then
                    nd.InnerText = objAssembly.Location
                    Exit For
                End If
            Next

            xdoc.Save(objAddinFile.FullName)
            objAddinFile.CopyTo(Path.Combine(szAddinsFolder, System.IO.Path.GetFileNameWithoutExtension(objAssembly.Location) _
                  & " - To Deploy.Addin"), True)


        Catch ex As Exception
            Throw New System.Configuration.Install.InstallException( _
              "Failure to process file '" & objAddinFile.FullName & "'. Error= " & ex.ToString & ". Installation will be aborted")
        End Try

    End Sub

End Class
