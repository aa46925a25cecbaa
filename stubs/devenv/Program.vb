' A plain stand-in for Visual Studio (part of the host), not Visual Studio's code.
'
' The host's start program: creates the stand-in IDE, loads the add-in into it and shows its
' window.
'
'   devenv.exe [--solution <.sln or project file>] [--host-version <version>]
'              [--document <file> [--line N | --select A-B]]
'              [--selected <name;name...>]
'              [--command <command name>]...  [--exit]
'
' --command runs a command (e.g. VSNETcodePrint2005_Preview_CurrentClass) once the window is
' up; --exit closes the window (unloading the add-in) after the commands. --host-version is the
' Visual Studio version the add-in is told (DTE.Version, "8.0" for Visual Studio 2005).
Public Module Program

    <STAThread>
    Public Function Main(args As String()) As Integer
        Dim solution As String = Nothing
        Dim document As String = Nothing
        Dim line As Integer = 1
        Dim selectFrom As Integer = 0, selectTo As Integer = 0
        Dim selected As String = Nothing
        Dim commands As New List(Of String)
        Dim exitAfter As Boolean = False
        Dim hostVersion As String = "8.0"
        Try
            Dim i As Integer = 0
            While i < args.Length
                Dim a As String = args(i)
                Dim value As Func(Of String) = Function()
                                                   i += 1
                                                   If i >= args.Length Then Throw New ArgumentException(a & " needs a value.")
                                                   Return args(i)
                                               End Function
                Select Case a
                    Case "--solution" : solution = value()
                    Case "--document" : document = value()
                    Case "--line" : line = Integer.Parse(value())
                    Case "--select"
                        Dim range As String() = value().Split("-"c)
                        selectFrom = Integer.Parse(range(0))
                        selectTo = Integer.Parse(range(range.Length - 1))
                    Case "--selected" : selected = value()
                    Case "--command" : commands.Add(value())
                    Case "--exit" : exitAfter = True
                    Case "--host-version" : hostVersion = value()
                    Case "--help", "-h", "/?"
                        Console.WriteLine("devenv [--solution <sln|vbproj|csproj>] [--host-version <version>] [--document <file> [--line N | --select A-B]] [--selected <name;name>] [--command <name>]... [--exit]")
                        Return 0
                    Case Else
                        Throw New ArgumentException("Unknown option " & a)
                End Select
                i += 1
            End While
        Catch ex As Exception
            Console.Error.WriteLine("devenv: " & ex.Message)
            Return 2
        End Try

        Application.EnableVisualStyles()
        Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
        AddHandler Application.ThreadException, Sub(s, e) Console.Error.WriteLine("devenv: unhandled: " & e.Exception.ToString())

        Dim ide As IDE
        Try
            ide = IDE.Create(solution)
            ide.Host.Version = hostVersion
            ' The document is opened last: the current project is then its project.
            If selected IsNot Nothing Then ide.SelectItems(selected.Split(";"c))
            If document IsNot Nothing Then
                If selectFrom > 0 Then
                    ide.SelectLines(document, selectFrom, selectTo)
                Else
                    ide.OpenDocument(document, line)
                End If
            End If
        Catch ex As Exception
            Console.Error.WriteLine("devenv: " & ex.Message)
            Return 2
        End Try

        Dim form As New HostForm(ide)
        form.StartCommands.AddRange(commands)
        form.ExitAfterCommands = exitAfter
        Application.Run(form)
        Return form.ExitCode
    End Function
End Module
