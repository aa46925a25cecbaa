Option Compare Text

Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.IO
Imports System.Environment

'
' The installer locates the VS.NET Addins folder, deploys the Addin file there
' and records its location so that it can be removed on Uninstall.
'
<RunInstaller(True)> Public Class clsCustomInstallAction
    Inherits System.Configuration.Install.Installer

#Region " Component Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        ' 
        ' clsCustomInstallAction
        ' 
        components = New System.ComponentModel.Container
    End Sub

#End Region

    ''' <summary>
    ''' Context name passed to the trace so that log lines from this installer can be told apart.
    ''' </summary>
    Const COMPONENT_NAME As String = "clsCustomInstallAction"
    Const ADDIN_FILENAME_KEY As String = "AddinFileName"

    ''' <summary>
    ''' Writes the installed assembly path into the deployable .Addin file beside the assembly, then
    ''' copies it into the user's Addins folder. Any failure, including the InstallException thrown
    ''' below, ends in the outer Catch, is reported through ShowError and is thrown on to the
    ''' caller, so the installation is rolled back.
    ''' </summary>
    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)

        Try
            ' Set the context
            g_objTrace.SetContext(COMPONENT_NAME, "Install", "")

            ' Call the base installer
            MyBase.Install(stateSaver)

            Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly

            ' Load the addin file as an XML file
            Dim xmlAddInFile As New Xml.XmlDocument
            ' With no resolver, external DTDs or entities named in the file are not fetched during
            ' Load.
            xmlAddInFile.XmlResolver = Nothing

            ' The folder sits under the current user's My Documents, so the add-in is deployed for
            ' the installing user only.
            Dim strAddInFolder As String = Path.Combine(Environment.GetFolderPath(SpecialFolder.MyDocuments), "Visual Studio 2005\Addins")
            g_objTrace.LogTrace("Addins folder name ='" & strAddInFolder & "'")

            Dim dirAddin As DirectoryInfo = New DirectoryInfo(strAddInFolder)

            ' Created if absent so that CopyTo has a target directory.
            If Not dirAddin.Exists Then
                g_objTrace.LogTrace("Create addins folder name ='" & strAddInFolder & "'")
                dirAddin.Create()
            End If

            ' For example, an assembly at C:\App\Foo.dll gives C:\App\Foo - To Deploy.Addin. The
            ' copy in the Addins folder keeps the same file name.
            Dim strAddinFileName As String = Path.Combine(Path.GetDirectoryName(asm.Location), Path.GetFileNameWithoutExtension(asm.Location) & " - To Deploy.Addin")
            Dim fileAddin As System.IO.FileInfo = New System.IO.FileInfo(strAddinFileName)

            If Not fileAddin.Exists Then
                ' Throw an install exception
                Throw New Configuration.Install.InstallException("File '" & strAddinFileName & "' is not found. Installation will be aborted")
            End If

            Try
                ' Modify the Addin assembly location
                g_objTrace.LogTrace("Load the Addin file '" & fileAddin.FullName & "'")
                xmlAddInFile.Load(fileAddin.FullName)
                ' Item returns Nothing if the Extensibility or Addin element is missing. The loop
                ' then throws, and the inner Catch wraps that in an InstallException.
                For Each node As Xml.XmlNode In xmlAddInFile.Item("Extensibility").Item("Addin")
                    If node.Name = "Assembly" Then
                        ' Points Visual Studio at the assembly wherever it was installed. Only the
                        ' first Assembly node is changed.
                        node.InnerText = asm.Location
                        Exit For
                    End If
                Next

                ' Save addin to the folder early as possible
                xmlAddInFile.Save(fileAddin.FullName)

                ' Save the state of the install
                ' Save addin filename
                Dim addinFileName As String = Path.Combine(strAddInFolder, Path.GetFileNameWithoutExtension(asm.Location) & " - To Deploy.Addin")
                stateSaver.Add(ADDIN_FILENAME_KEY, addinFileName)

                ' Finally copy the file to the VS.NET Addins folder
                fileAddin.CopyTo(addinFileName, True)

            Catch ex As Exception
                ' Throw an install exception
                Throw New Configuration.Install.InstallException("Failure to process file '" & fileAddin.FullName & "'. Error= " & ex.ToString & ". Installation will be aborted")
            End Try

        Catch ex As Exception
            ShowError(ex, g_objTrace.Context)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Removes the Addins-folder copy recorded at install, then every file in the data files folder
    ''' and the folder itself. Each failed delete is logged and skipped, so one locked file does not
    ''' stop the rest.
    ''' </summary>
    Public Overrides Sub Uninstall(ByVal savedState As System.Collections.IDictionary)

        Try
            ' Set the context
            g_objTrace.SetContext(COMPONENT_NAME, "Uninstall", "")

            ' Get addin filename from saved state
            Dim strAddinFileName As String = CStr(savedState(ADDIN_FILENAME_KEY))

            ' Log the addins filename
            g_objTrace.LogTrace("Addins filename = '" & strAddinFileName & "'")
            ' A file that is already gone is not treated as an error.
            If System.IO.File.Exists(strAddinFileName) Then

                ' Remove the addin file from the VS.NET Addins folder
                Try
                    ' Clearing the read-only attribute first, because File.Delete fails on
                    ' read-only files.
                    System.IO.File.SetAttributes(strAddinFileName, FileAttributes.Normal)
                    System.IO.File.Delete(strAddinFileName)
                    g_objTrace.LogTrace("File = '" & strAddinFileName & "' deleted")
                Catch ex As Exception
                    ' Ignore errors deleting files
                    g_objTrace.LogTrace("Failure to delete file '" & strAddinFileName & "'. Error=" & Err.Description)
                End Try
            End If

            ' Get the C1Report template to be removed
            Dim strDataFilesPath As String = getDataFilesPath()

            ' Delete the template
            If FolderExists(strDataFilesPath) Then
                ' Delete all the installed file in that location
                For Each strDataFile As String In Directory.GetFiles(strDataFilesPath)
                    Try
                        System.IO.File.SetAttributes(strDataFile, FileAttributes.Normal)
                        System.IO.File.Delete(strDataFile)
                        g_objTrace.LogTrace("'" & strDataFile & "' deleted")
                    Catch ex As Exception
                        ' Ignore errors deleting files
                        g_objTrace.LogTrace("Failure to delete file '" & strDataFile & "'. Error=" & Err.Description)
                    End Try
                Next

                ' Delete the directory
                Try
                    ' The recursive delete also removes subfolders, which GetFiles above does not
                    ' list.
                    System.IO.Directory.Delete(strDataFilesPath, True)
                    g_objTrace.LogTrace("'" & strDataFilesPath & "' deleted")
                Catch ex As Exception
                    ' Ignore errors deleting files
                    g_objTrace.LogTrace("Failure to delete '" & strDataFilesPath & "'. Error=" & Err.Description)
                End Try
            End If

        Catch ex As Exception
            ShowError(ex, g_objTrace.Context)
        End Try

    End Sub

End Class
