<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the add-in as the start program does (the Visual Studio stand-in on the sample
''' solution), with a fresh data folder, and closes the modal boxes it shows.
''' </summary>
Friend Module TestHost

    Friend ReadOnly Property SampleFolder As String
        Get
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "Sample")
        End Get
    End Property

    Friend ReadOnly Property OptionsFile As String
        Get
            Return Path.Combine(getDataFilesPath(), "options.xml")
        End Get
    End Property

    ''' <summary>The stand-in IDE on the sample solution with the add-in connected. EditOptions may
    ''' change the shipped options.xml in the data folder before the add-in reads it.</summary>
    Friend Function StartIDE(Optional ByVal EditOptions As Action(Of XmlDocument) = Nothing) As devenv.IDE
        Dim sData As String = getDataFilesPath()
        Directory.Delete(sData, True)
        CopyDirectory(Path.Combine(getAddinPath(), "config"), getDataFilesPath(), False)
        If EditOptions IsNot Nothing Then
            Dim xml As New XmlDocument
            xml.Load(OptionsFile)
            EditOptions(xml)
            xml.Save(OptionsFile)
        End If
        Dim ide As devenv.IDE = devenv.IDE.Create(Path.Combine(SampleFolder, "Sample.sln"))
        ide.ConnectAddIn()
        Return ide
    End Function

    Friend Sub SetOption(ByVal xml As XmlDocument, ByVal Key As String, ByVal Name As String, ByVal Value As String)
        DirectCast(xml.SelectSingleNode(Key), XmlElement).SetAttribute(Name, Value)
    End Sub

    Friend Function ReadOption(ByVal Key As String, ByVal Name As String) As String
        Dim xml As New XmlDocument
        xml.Load(OptionsFile)
        Return DirectCast(xml.SelectSingleNode(Key), XmlElement).GetAttribute(Name)
    End Function

    ''' <summary>Closes each modal box (message boxes, frmNag, dialogs) as it opens and keeps the
    ''' texts it showed.</summary>
    Friend Class ModalCloser
        Implements IDisposable

        Friend ReadOnly Shown As New List(Of String)
        Private WithEvents m_Timer As New Timer With {.Interval = 50, .Enabled = True}

        Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
            For Each frm As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form))
                If frm.Modal Then
                    Shown.Add(frm.GetType.Name & ": " & AllText(frm))
                    frm.Close()
                End If
            Next
        End Sub

        Private Shared Function AllText(ByVal ctl As Control) As String
            Dim s As String = ctl.Text
            For Each child As Control In ctl.Controls
                s &= " " & AllText(child)
            Next
            Return s
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            m_Timer.Dispose()
        End Sub
    End Class

End Module
