Option Compare Text
Imports System.Collections.Generic
Imports System.IO
Imports System.Diagnostics
Imports System.Windows.Forms
Imports System.Xml

''' <summary>
''' Installer run at setup. It points the "&lt;assembly name&gt; - To Deploy.Addin" file beside the
''' assembly at the installed library, then copies that file into the Visual Studio 2005 add-in
''' folder under My Documents.
''' </summary>
<System.ComponentModel.RunInstaller(True)> Public Class clsFixAssembly
    Inherits System.Configuration.Install.Installer

    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
        MyBase.Install(stateSaver)

        Dim objAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim objInfoDesk As DirectoryInfo
        Dim szFil1 As String = My.Computer.FileSystem.SpecialDirectories.Desktop
        Dim objInfo1 As FileInfo

        Dim szDestTemp As String
        Dim bOK As Boolean

        Dim xdoc As New Xml.XmlDocument

        Dim nd As XmlNode, xStartPosition As String
        bOK = False

        xStartPosition = ""

        szDestTemp = ""
        szDestTemp = Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "Visual Studio 2005\Addins")
        objInfoDesk = New DirectoryInfo(szDestTemp)
        ' Creates the add-in folder when absent, so the CopyTo below has a destination.
        If objInfoDesk.Exists = False Then
            Call objInfoDesk.Create()
        End If
        szFil1 = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(objAssembly.Location) _
              , System.IO.Path.GetFileNameWithoutExtension(objAssembly.Location) & " - To Deploy.Addin")
        objInfo1 = New FileInfo(szFil1)
        ' A missing registration file aborts the whole installation rather than installing an
        ' add-in that never loads.
        If objInfo1.Exists = False Then
            Throw New System.Configuration.Install.InstallException( _
              "File '" & szFil1 & "' is not found. Installation will be aborted")
        End If

        Try
            xdoc.XmlResolver = Nothing
            xdoc.Load(objInfo1.FullName)
            ' Only the first Assembly element under Extensibility/Addin is rewritten. If none
            ' exists, the file is saved and copied unchanged. If either parent element is missing,
            ' the loop fails and installation is aborted.
            For Each nd In xdoc.Item("Extensibility").Item("Addin")
                If nd.Name = "Assembly" Then
                    nd.InnerText = objAssembly.Location
                    Exit For
                End If
            Next

            xdoc.Save(objInfo1.FullName)
            ' The source file is edited in place first, then copied with overwrite, so
            ' reinstalling replaces an earlier copy.
            objInfo1.CopyTo(Path.Combine(szDestTemp, System.IO.Path.GetFileNameWithoutExtension(objAssembly.Location) _
                  & " - To Deploy.Addin"), True)


        Catch ex As Exception
            Throw New System.Configuration.Install.InstallException( _
              "Failure to process file '" & objInfo1.FullName & "'. Error= " & ex.ToString & ". Installation will be aborted")
        End Try

    End Sub

End Class
