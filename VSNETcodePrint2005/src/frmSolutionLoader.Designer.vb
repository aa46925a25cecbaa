<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSolutionLoader
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.trwSolution = New System.Windows.Forms.TreeView
        Me.SuspendLayout()
        '
        'trwSolution
        '
        Me.trwSolution.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trwSolution.HideSelection = False
        Me.trwSolution.Location = New System.Drawing.Point(0, 0)
        Me.trwSolution.Name = "trwSolution"
        Me.trwSolution.Size = New System.Drawing.Size(320, 400)
        Me.trwSolution.TabIndex = 0
        '
        'frmSolutionLoader
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(320, 400)
        Me.Controls.Add(Me.trwSolution)
        Me.Name = COMPONENT_NAME
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Loading Solution"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents trwSolution As System.Windows.Forms.TreeView
End Class
