''' <summary>
''' Sample form whose load handler sets its window title to Sample.
''' </summary>
Public Class Form1
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.Text = "Sample"
    End Sub
End Class
