''' <summary>
''' Shows the add-in's help, help\VSNETcodePrint2005.rtf beside the add-in. Help.ShowHelp shows
''' nothing under Mono, so the document is shown here in a read-only rich text box.
''' </summary>
Friend Class frmHelp

    Private Const COMPONENT_NAME As String = "frmHelp"

    ''' <summary>
    ''' Shows the help at its contents. Connect asks for HelpNavigator.TableOfContents; the
    ''' document is short, so every navigator opens there and Param is not used.
    ''' </summary>
    Friend Sub DisplayHelp(ByVal Navigator As HelpNavigator, ByVal Param As Object)
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "DisplayHelp", "")
            ' Shown first: the box keeps the document's fonts only once its window exists.
            Me.Show()
            rtbHelp.LoadFile(System.IO.Path.Combine(getAddinPath(), "help", "VSNETcodePrint2005.rtf"))
            rtbHelp.SelectionStart = rtbHelp.Text.IndexOf(vbLf & "Contents" & vbLf) + 1
            rtbHelp.ScrollToCaret()
        Catch ex As Exception
            ShowError(ex, g_objTrace.Context)
        End Try
    End Sub

End Class
