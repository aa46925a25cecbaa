<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lblProductVersion As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbout))
        Me.pnlProgress = New System.Windows.Forms.Panel
        Me.cmdCheckVersion = New System.Windows.Forms.Button
        Me.lblProductVersion = New System.Windows.Forms.Label
        Me.cmdOK = New System.Windows.Forms.Button
        Me.picFormTitle = New System.Windows.Forms.PictureBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.txtLicensedTo = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lstProducts = New System.Windows.Forms.CheckedListBox
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.lblCopyright_2 = New System.Windows.Forms.Label
        Me.lblWebsite = New System.Windows.Forms.LinkLabel
        Me.lblCopyRight_1 = New System.Windows.Forms.Label
        Me.lblWarning = New System.Windows.Forms.Label
        Me.pnlProgress.SuspendLayout()
        CType(Me.picFormTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlProgress
        '
        Me.pnlProgress.BackColor = System.Drawing.Color.Transparent
        Me.pnlProgress.BackgroundImage = Global.VSNETcodePrint2005.My.Resources.Resources.FormBackground1
        Me.pnlProgress.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.pnlProgress.Controls.Add(Me.cmdCheckVersion)
        Me.pnlProgress.Controls.Add(Me.lblProductVersion)
        Me.pnlProgress.Controls.Add(Me.cmdOK)
        Me.pnlProgress.Controls.Add(Me.picFormTitle)
        Me.pnlProgress.Controls.Add(Me.GroupBox2)
        Me.pnlProgress.Controls.Add(Me.GroupBox1)
        Me.pnlProgress.Controls.Add(Me.PictureBox2)
        Me.pnlProgress.Controls.Add(Me.lblCopyright_2)
        Me.pnlProgress.Controls.Add(Me.lblWebsite)
        Me.pnlProgress.Controls.Add(Me.lblCopyRight_1)
        Me.pnlProgress.Controls.Add(Me.lblWarning)
        Me.pnlProgress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlProgress.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlProgress.Location = New System.Drawing.Point(0, 0)
        Me.pnlProgress.Name = "pnlProgress"
        Me.pnlProgress.Size = New System.Drawing.Size(340, 400)
        Me.pnlProgress.TabIndex = 28
        '
        'cmdCheckVersion
        '
        Me.cmdCheckVersion.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdCheckVersion.Location = New System.Drawing.Point(6, 361)
        Me.cmdCheckVersion.Name = "cmdCheckVersion"
        Me.cmdCheckVersion.Size = New System.Drawing.Size(122, 27)
        Me.cmdCheckVersion.TabIndex = 78
        Me.cmdCheckVersion.Text = "Check for updates"
        Me.cmdCheckVersion.UseVisualStyleBackColor = True
        Me.cmdCheckVersion.Visible = False
        '
        'lblProductVersion
        '
        Me.lblProductVersion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblProductVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblProductVersion.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblProductVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProductVersion.ForeColor = System.Drawing.Color.MidnightBlue
        Me.lblProductVersion.Location = New System.Drawing.Point(0, 52)
        Me.lblProductVersion.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
        Me.lblProductVersion.Name = "lblProductVersion"
        Me.lblProductVersion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblProductVersion.Size = New System.Drawing.Size(337, 19)
        Me.lblProductVersion.TabIndex = 23
        Me.lblProductVersion.Text = "Version"
        Me.lblProductVersion.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(147, 361)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(48, 27)
        Me.cmdOK.TabIndex = 77
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'picFormTitle
        '
        Me.picFormTitle.BackColor = System.Drawing.Color.LightBlue
        Me.picFormTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.picFormTitle.Image = Global.VSNETcodePrint2005.My.Resources.Resources.FormTitleProfessionalEdition
        Me.picFormTitle.Location = New System.Drawing.Point(0, 0)
        Me.picFormTitle.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
        Me.picFormTitle.Name = "picFormTitle"
        Me.picFormTitle.Size = New System.Drawing.Size(340, 50)
        Me.picFormTitle.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picFormTitle.TabIndex = 62
        Me.picFormTitle.TabStop = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox2.Controls.Add(Me.txtLicensedTo)
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(8, 74)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(325, 50)
        Me.GroupBox2.TabIndex = 61
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "This product is licensed to:"
        '
        'txtLicensedTo
        '
        Me.txtLicensedTo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLicensedTo.BackColor = System.Drawing.Color.WhiteSmoke
        Me.txtLicensedTo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtLicensedTo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLicensedTo.Location = New System.Drawing.Point(8, 22)
        Me.txtLicensedTo.Name = "txtLicensedTo"
        Me.txtLicensedTo.ReadOnly = True
        Me.txtLicensedTo.Size = New System.Drawing.Size(311, 13)
        Me.txtLicensedTo.TabIndex = 59
        Me.txtLicensedTo.TabStop = False
        Me.txtLicensedTo.Text = "XX"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.lstProducts)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(8, 126)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(3, 1, 3, 2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(325, 96)
        Me.GroupBox1.TabIndex = 60
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Registered products:"
        '
        'lstProducts
        '
        Me.lstProducts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstProducts.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lstProducts.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstProducts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstProducts.FormattingEnabled = True
        Me.lstProducts.Location = New System.Drawing.Point(8, 30)
        Me.lstProducts.Name = "lstProducts"
        Me.lstProducts.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.lstProducts.Size = New System.Drawing.Size(311, 60)
        Me.lstProducts.TabIndex = 57
        '
        'PictureBox2
        '
        Me.PictureBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox2.BackColor = System.Drawing.Color.SteelBlue
        Me.PictureBox2.Location = New System.Drawing.Point(1, 354)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(336, 1)
        Me.PictureBox2.TabIndex = 56
        Me.PictureBox2.TabStop = False
        '
        'lblCopyright_2
        '
        Me.lblCopyright_2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCopyright_2.BackColor = System.Drawing.Color.Transparent
        Me.lblCopyright_2.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCopyright_2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopyright_2.ForeColor = System.Drawing.Color.MidnightBlue
        Me.lblCopyright_2.Location = New System.Drawing.Point(1, 299)
        Me.lblCopyright_2.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lblCopyright_2.Name = "lblCopyright_2"
        Me.lblCopyright_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCopyright_2.Size = New System.Drawing.Size(336, 20)
        Me.lblCopyright_2.TabIndex = 36
        Me.lblCopyright_2.Text = "All rights reserved"
        Me.lblCopyright_2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblWebsite
        '
        Me.lblWebsite.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWebsite.AutoSize = True
        Me.lblWebsite.BackColor = System.Drawing.Color.Transparent
        Me.lblWebsite.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWebsite.LinkArea = New System.Windows.Forms.LinkArea(0, 28)
        Me.lblWebsite.Location = New System.Drawing.Point(81, 322)
        Me.lblWebsite.Name = "lblWebsite"
        Me.lblWebsite.Size = New System.Drawing.Size(179, 14)
        Me.lblWebsite.TabIndex = 30
        Me.lblWebsite.TabStop = True
        Me.lblWebsite.Text = "http://www.telrono.com"
        Me.lblWebsite.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCopyRight_1
        '
        Me.lblCopyRight_1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCopyRight_1.BackColor = System.Drawing.Color.Transparent
        Me.lblCopyRight_1.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCopyRight_1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopyRight_1.ForeColor = System.Drawing.Color.MidnightBlue
        Me.lblCopyRight_1.Location = New System.Drawing.Point(5, 281)
        Me.lblCopyRight_1.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
        Me.lblCopyRight_1.Name = "lblCopyRight_1"
        Me.lblCopyRight_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCopyRight_1.Size = New System.Drawing.Size(330, 17)
        Me.lblCopyRight_1.TabIndex = 28
        Me.lblCopyRight_1.Text = "Copyright (c) 1990-2009 BELVENEX LIMITED "
        Me.lblCopyRight_1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblWarning
        '
        Me.lblWarning.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWarning.BackColor = System.Drawing.Color.Transparent
        Me.lblWarning.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblWarning.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarning.ForeColor = System.Drawing.Color.MidnightBlue
        Me.lblWarning.Location = New System.Drawing.Point(8, 234)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(325, 44)
        Me.lblWarning.TabIndex = 29
        Me.lblWarning.Text = "Warning: This computer program is protected by copyright laws and international tr" & _
            "eaties. Unauthorized reproduction or distribution of this program may result in " & _
            "severe civil or criminal penalties."
        '
        'frmAbout
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(340, 400)
        Me.Controls.Add(Me.pnlProgress)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = COMPONENT_NAME
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "About VSNETcodePrint"
        Me.pnlProgress.ResumeLayout(False)
        Me.pnlProgress.PerformLayout()
        CType(Me.picFormTitle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblWebsite As System.Windows.Forms.LinkLabel
    Friend WithEvents pnlProgress As System.Windows.Forms.Panel
    Friend WithEvents lblCopyright_2 As System.Windows.Forms.Label
    Friend WithEvents lblCopyRight_1 As System.Windows.Forms.Label
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents lstProducts As System.Windows.Forms.CheckedListBox
    Friend WithEvents txtLicensedTo As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents picFormTitle As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCheckVersion As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
End Class
