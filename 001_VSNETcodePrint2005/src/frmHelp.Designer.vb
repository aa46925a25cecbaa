<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHelp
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
        Me.splHelp = New System.Windows.Forms.SplitContainer
        Me.trwContents = New System.Windows.Forms.TreeView
        Me.rtbHelp = New System.Windows.Forms.RichTextBox
        Me.pnlButtons = New System.Windows.Forms.Panel
        Me.cmdClose = New System.Windows.Forms.Button
        Me.splHelp.Panel1.SuspendLayout()
        Me.splHelp.Panel2.SuspendLayout()
        Me.splHelp.SuspendLayout()
        Me.pnlButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'splHelp
        '
        Me.splHelp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splHelp.Location = New System.Drawing.Point(0, 0)
        Me.splHelp.Name = "splHelp"
        '
        'splHelp.Panel1
        '
        Me.splHelp.Panel1.Controls.Add(Me.trwContents)
        '
        'splHelp.Panel2
        '
        Me.splHelp.Panel2.Controls.Add(Me.rtbHelp)
        Me.splHelp.Size = New System.Drawing.Size(760, 500)
        Me.splHelp.SplitterDistance = 220
        Me.splHelp.TabIndex = 0
        '
        'trwContents
        '
        Me.trwContents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trwContents.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.trwContents.HideSelection = False
        Me.trwContents.Location = New System.Drawing.Point(0, 0)
        Me.trwContents.Name = "trwContents"
        Me.trwContents.Size = New System.Drawing.Size(220, 500)
        Me.trwContents.TabIndex = 0
        '
        'rtbHelp
        '
        Me.rtbHelp.BackColor = System.Drawing.Color.White
        Me.rtbHelp.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbHelp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbHelp.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbHelp.Location = New System.Drawing.Point(0, 0)
        Me.rtbHelp.Name = "rtbHelp"
        Me.rtbHelp.ReadOnly = True
        Me.rtbHelp.Size = New System.Drawing.Size(536, 500)
        Me.rtbHelp.TabIndex = 1
        Me.rtbHelp.Text = ""
        '
        'pnlButtons
        '
        Me.pnlButtons.Controls.Add(Me.cmdClose)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(0, 500)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(760, 40)
        Me.pnlButtons.TabIndex = 1
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(672, 7)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(76, 27)
        Me.cmdClose.TabIndex = 2
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'frmHelp
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(760, 540)
        Me.Controls.Add(Me.splHelp)
        Me.Controls.Add(Me.pnlButtons)
        Me.MinimizeBox = False
        Me.Name = COMPONENT_NAME
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "VS.NETcodePrint Help"
        Me.splHelp.Panel1.ResumeLayout(False)
        Me.splHelp.Panel2.ResumeLayout(False)
        Me.splHelp.ResumeLayout(False)
        Me.pnlButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents splHelp As System.Windows.Forms.SplitContainer
    Friend WithEvents trwContents As System.Windows.Forms.TreeView
    Friend WithEvents rtbHelp As System.Windows.Forms.RichTextBox
    Friend WithEvents pnlButtons As System.Windows.Forms.Panel
    Friend WithEvents cmdClose As System.Windows.Forms.Button
End Class
