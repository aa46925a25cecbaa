<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNag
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNag))
        Me.lblProductVersion = New System.Windows.Forms.Label
        Me.lblWebsite = New System.Windows.Forms.LinkLabel
        Me.lblNotice = New System.Windows.Forms.Label
        Me.picFormTitle = New System.Windows.Forms.PictureBox
        Me.OK_Button = New System.Windows.Forms.Button
        Me.lblCopyRight_1 = New System.Windows.Forms.Label
        Me.lblCopyright_2 = New System.Windows.Forms.Label
        Me.pnlMain = New System.Windows.Forms.Panel
        Me.line = New System.Windows.Forms.PictureBox
        CType(Me.picFormTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMain.SuspendLayout()
        CType(Me.line, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblProductVersion
        '
        Me.lblProductVersion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblProductVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblProductVersion.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.lblProductVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProductVersion.ForeColor = System.Drawing.Color.DarkBlue
        Me.lblProductVersion.Location = New System.Drawing.Point(33, 55)
        Me.lblProductVersion.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
        Me.lblProductVersion.Name = "lblProductVersion"
        Me.lblProductVersion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblProductVersion.Size = New System.Drawing.Size(283, 15)
        Me.lblProductVersion.TabIndex = 2
        Me.lblProductVersion.Text = "Version"
        Me.lblProductVersion.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblWebsite
        '
        Me.lblWebsite.BackColor = System.Drawing.Color.Transparent
        Me.lblWebsite.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWebsite.LinkArea = New System.Windows.Forms.LinkArea(0, 28)
        Me.lblWebsite.Location = New System.Drawing.Point(75, 199)
        Me.lblWebsite.Name = "lblWebsite"
        Me.lblWebsite.Size = New System.Drawing.Size(192, 18)
        Me.lblWebsite.TabIndex = 3
        Me.lblWebsite.TabStop = True
        Me.lblWebsite.Text = "http://www.belvenex2000.com"
        Me.lblWebsite.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNotice
        '
        Me.lblNotice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblNotice.BackColor = System.Drawing.Color.Transparent
        Me.lblNotice.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNotice.ForeColor = System.Drawing.Color.RoyalBlue
        Me.lblNotice.Location = New System.Drawing.Point(23, 73)
        Me.lblNotice.Name = "lblNotice"
        Me.lblNotice.Size = New System.Drawing.Size(304, 88)
        Me.lblNotice.TabIndex = 4
        Me.lblNotice.Text = "lblNotice"
        Me.lblNotice.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'picFormTitle
        '
        Me.picFormTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picFormTitle.BackColor = System.Drawing.Color.Transparent
        Me.picFormTitle.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picFormTitle.Image = My.Resources.Resources.FormTitleProfessionalEdition
        Me.picFormTitle.Location = New System.Drawing.Point(0, 0)
        Me.picFormTitle.Margin = New System.Windows.Forms.Padding(0)
        Me.picFormTitle.Name = "picFormTitle"
        Me.picFormTitle.Size = New System.Drawing.Size(360, 54)
        Me.picFormTitle.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picFormTitle.TabIndex = 77
        Me.picFormTitle.TabStop = False
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK_Button.Location = New System.Drawing.Point(145, 237)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 26)
        Me.OK_Button.TabIndex = 5
        Me.OK_Button.Text = "OK"
        '
        'lblCopyRight_1
        '
        Me.lblCopyRight_1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCopyRight_1.BackColor = System.Drawing.Color.Transparent
        Me.lblCopyRight_1.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.lblCopyRight_1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopyRight_1.ForeColor = System.Drawing.Color.MidnightBlue
        Me.lblCopyRight_1.Location = New System.Drawing.Point(12, 164)
        Me.lblCopyRight_1.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
        Me.lblCopyRight_1.Name = "lblCopyRight_1"
        Me.lblCopyRight_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCopyRight_1.Size = New System.Drawing.Size(335, 17)
        Me.lblCopyRight_1.TabIndex = 0
        Me.lblCopyRight_1.Text = " (c) 1990-2009 BELVENEX LIMITED "
        Me.lblCopyRight_1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCopyright_2
        '
        Me.lblCopyright_2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCopyright_2.BackColor = System.Drawing.Color.Transparent
        Me.lblCopyright_2.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.lblCopyright_2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopyright_2.ForeColor = System.Drawing.Color.MidnightBlue
        Me.lblCopyright_2.Location = New System.Drawing.Point(12, 182)
        Me.lblCopyright_2.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lblCopyright_2.Name = "lblCopyright_2"
        Me.lblCopyright_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCopyright_2.Size = New System.Drawing.Size(326, 20)
        Me.lblCopyright_2.TabIndex = 1
        Me.lblCopyright_2.Text = "All rights reserved"
        Me.lblCopyright_2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'pnlMain
        '
        Me.pnlMain.BackColor = System.Drawing.Color.Transparent
        Me.pnlMain.Controls.Add(Me.lblCopyRight_1)
        Me.pnlMain.Controls.Add(Me.lblCopyright_2)
        Me.pnlMain.Controls.Add(Me.line)
        Me.pnlMain.Controls.Add(Me.OK_Button)
        Me.pnlMain.Controls.Add(Me.lblProductVersion)
        Me.pnlMain.Controls.Add(Me.lblWebsite)
        Me.pnlMain.Controls.Add(Me.lblNotice)
        Me.pnlMain.Controls.Add(Me.picFormTitle)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(350, 275)
        Me.pnlMain.TabIndex = 0
        '
        'line
        '
        Me.line.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.line.BackColor = System.Drawing.Color.LightGray
        Me.line.Location = New System.Drawing.Point(-2, 229)
        Me.line.Name = "line"
        Me.line.Size = New System.Drawing.Size(354, 1)
        Me.line.TabIndex = 134
        Me.line.TabStop = False
        '
        'frmNag
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = My.Resources.Resources.FormBackground1
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(350, 275)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlMain)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmNag"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        CType(Me.picFormTitle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMain.ResumeLayout(False)
        Me.pnlMain.PerformLayout()
        CType(Me.line, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblProductVersion As System.Windows.Forms.Label
    Friend WithEvents lblWebsite As System.Windows.Forms.LinkLabel
    Friend WithEvents lblNotice As System.Windows.Forms.Label
    Friend WithEvents picFormTitle As System.Windows.Forms.PictureBox
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents lblCopyRight_1 As System.Windows.Forms.Label
    Friend WithEvents lblCopyright_2 As System.Windows.Forms.Label
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents line As System.Windows.Forms.PictureBox

End Class
