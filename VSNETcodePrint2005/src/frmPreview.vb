'  Class Name: frmPreview
'  Synopsis: The preview window: the print document in a preview control filling the window.

''' <summary>
''' Opens at Preview.WindowCoordinates ("left,top,width,height") with Preview.ZoomMode and stores
''' both back into the options when it closes. Shown with Show, so the IDE stays usable.
''' </summary>
Friend Class frmPreview
    Inherits System.Windows.Forms.Form

    Private Const COMPONENT_NAME As String = "frmPreview"

    Friend WithEvents ppcPreview As S1PrintPreviewControl.S1PrintPreviewControl
    ''' <summary>The languages laid out in the document.</summary>
    Friend ReadOnly Languages As New List(Of enSupportedLanguages)

    Friend Sub New()
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "New", "")

            ppcPreview = New S1PrintPreviewControl.S1PrintPreviewControl
            ppcPreview.Dock = DockStyle.Fill
            ppcPreview.ShowToolBars = True
            ppcPreview.NavigationPanel = True
            ppcPreview.ZoomMode = g_objOptions.Preview.ZoomMode
            Controls.Add(ppcPreview)

            Text = g_ProductDisplayName & " - Preview"
            ShowInTaskbar = True

            Dim aCoordinates() As String = Split(g_objOptions.Preview.WindowCoordinates, ",")
            If aCoordinates.Length = 4 Then
                StartPosition = FormStartPosition.Manual
                Bounds = New Rectangle(CInt(aCoordinates(0)), CInt(aCoordinates(1)), CInt(aCoordinates(2)), CInt(aCoordinates(3)))
            End If
        Catch ex As Exception
            ShowError(ex, g_objTrace.Context)
        End Try
    End Sub

    ''' <summary>The document shown.</summary>
    Friend Property Document() As S1PrintPreviewControl.S1PrintDocument
        Get
            Return ppcPreview.Document
        End Get
        Set(ByVal value As S1PrintPreviewControl.S1PrintDocument)
            ppcPreview.Document = value
        End Set
    End Property

    ''' <summary>The preview's Print button prints after the evaluation notice, as Print does.</summary>
    Private Sub ppcPreview_PrintClicked(ByVal sender As Object, ByVal e As EventArgs) Handles ppcPreview.PrintClicked
        g_objCodeProcessor.ShowEvaluationNotice(Languages)
    End Sub

    Private Sub frmPreview_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "FormClosed", "")
            Dim rBounds As Rectangle = Bounds
            If WindowState <> FormWindowState.Normal Then rBounds = RestoreBounds
            g_objOptions.Preview.WindowCoordinates = rBounds.Left & "," & rBounds.Top & "," & rBounds.Width & "," & rBounds.Height
            g_objOptions.Preview.ZoomMode = ppcPreview.ZoomMode
        Catch ex As Exception
            ShowError(ex, g_objTrace.Context)
        End Try
    End Sub

End Class
