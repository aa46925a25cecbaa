<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRegister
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
        Me.picFormTitle = New System.Windows.Forms.PictureBox
        Me.lblNotice = New System.Windows.Forms.Label
        Me.grpRegistration = New System.Windows.Forms.GroupBox
        Me.lblUserName = New System.Windows.Forms.Label
        Me.txtUserName = New System.Windows.Forms.TextBox
        Me.lblDeveloperSuite = New System.Windows.Forms.Label
        Me.txtDeveloperSuite = New System.Windows.Forms.TextBox
        Me.lblBasic = New System.Windows.Forms.Label
        Me.txtBasic = New System.Windows.Forms.TextBox
        Me.lblCSharp = New System.Windows.Forms.Label
        Me.txtCSharp = New System.Windows.Forms.TextBox
        Me.lblJSharp = New System.Windows.Forms.Label
        Me.txtJSharp = New System.Windows.Forms.TextBox
        Me.lblUpgrade = New System.Windows.Forms.Label
        Me.txtUpgrade = New System.Windows.Forms.TextBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        CType(Me.picFormTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpRegistration.SuspendLayout()
        Me.SuspendLayout()
        '
        'picFormTitle
        '
        Me.picFormTitle.BackColor = System.Drawing.Color.LightBlue
        Me.picFormTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.picFormTitle.Image = Global.VSNETcodePrint2005.My.Resources.Resources.FormTitleProfessionalEdition
        Me.picFormTitle.Location = New System.Drawing.Point(0, 0)
        Me.picFormTitle.Name = "picFormTitle"
        Me.picFormTitle.Size = New System.Drawing.Size(430, 50)
        Me.picFormTitle.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picFormTitle.TabIndex = 0
        Me.picFormTitle.TabStop = False
        '
        'lblNotice
        '
        Me.lblNotice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblNotice.ForeColor = System.Drawing.Color.MidnightBlue
        Me.lblNotice.Location = New System.Drawing.Point(8, 58)
        Me.lblNotice.Name = "lblNotice"
        Me.lblNotice.Size = New System.Drawing.Size(414, 44)
        Me.lblNotice.TabIndex = 1
        Me.lblNotice.Text = "Enter your user name and the registration codes exactly as you received them; lea" & _
            "ve empty the codes you do not have. The codes are checked when Visual Studio next starts the add-in."
        '
        'grpRegistration
        '
        Me.grpRegistration.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpRegistration.Controls.Add(Me.lblUserName)
        Me.grpRegistration.Controls.Add(Me.txtUserName)
        Me.grpRegistration.Controls.Add(Me.lblDeveloperSuite)
        Me.grpRegistration.Controls.Add(Me.txtDeveloperSuite)
        Me.grpRegistration.Controls.Add(Me.lblBasic)
        Me.grpRegistration.Controls.Add(Me.txtBasic)
        Me.grpRegistration.Controls.Add(Me.lblCSharp)
        Me.grpRegistration.Controls.Add(Me.txtCSharp)
        Me.grpRegistration.Controls.Add(Me.lblJSharp)
        Me.grpRegistration.Controls.Add(Me.txtJSharp)
        Me.grpRegistration.Controls.Add(Me.lblUpgrade)
        Me.grpRegistration.Controls.Add(Me.txtUpgrade)
        Me.grpRegistration.Location = New System.Drawing.Point(8, 106)
        Me.grpRegistration.Name = "grpRegistration"
        Me.grpRegistration.Size = New System.Drawing.Size(414, 210)
        Me.grpRegistration.TabIndex = 2
        Me.grpRegistration.TabStop = False
        Me.grpRegistration.Text = "Registration:"
        '
        'lblUserName
        '
        Me.lblUserName.Location = New System.Drawing.Point(10, 27)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(140, 17)
        Me.lblUserName.TabIndex = 0
        Me.lblUserName.Text = "User name:"
        '
        'txtUserName
        '
        Me.txtUserName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUserName.Location = New System.Drawing.Point(155, 24)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(245, 20)
        Me.txtUserName.TabIndex = 1
        '
        'lblDeveloperSuite
        '
        Me.lblDeveloperSuite.Location = New System.Drawing.Point(10, 57)
        Me.lblDeveloperSuite.Name = "lblDeveloperSuite"
        Me.lblDeveloperSuite.Size = New System.Drawing.Size(140, 17)
        Me.lblDeveloperSuite.TabIndex = 2
        Me.lblDeveloperSuite.Text = "Developer suite code:"
        '
        'txtDeveloperSuite
        '
        Me.txtDeveloperSuite.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDeveloperSuite.Location = New System.Drawing.Point(155, 54)
        Me.txtDeveloperSuite.Name = "txtDeveloperSuite"
        Me.txtDeveloperSuite.Size = New System.Drawing.Size(245, 20)
        Me.txtDeveloperSuite.TabIndex = 3
        '
        'lblBasic
        '
        Me.lblBasic.Location = New System.Drawing.Point(10, 87)
        Me.lblBasic.Name = "lblBasic"
        Me.lblBasic.Size = New System.Drawing.Size(140, 17)
        Me.lblBasic.TabIndex = 4
        Me.lblBasic.Text = "Visual Basic code:"
        '
        'txtBasic
        '
        Me.txtBasic.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBasic.Location = New System.Drawing.Point(155, 84)
        Me.txtBasic.Name = "txtBasic"
        Me.txtBasic.Size = New System.Drawing.Size(245, 20)
        Me.txtBasic.TabIndex = 5
        '
        'lblCSharp
        '
        Me.lblCSharp.Location = New System.Drawing.Point(10, 117)
        Me.lblCSharp.Name = "lblCSharp"
        Me.lblCSharp.Size = New System.Drawing.Size(140, 17)
        Me.lblCSharp.TabIndex = 6
        Me.lblCSharp.Text = "Visual C# code:"
        '
        'txtCSharp
        '
        Me.txtCSharp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCSharp.Location = New System.Drawing.Point(155, 114)
        Me.txtCSharp.Name = "txtCSharp"
        Me.txtCSharp.Size = New System.Drawing.Size(245, 20)
        Me.txtCSharp.TabIndex = 7
        '
        'lblJSharp
        '
        Me.lblJSharp.Location = New System.Drawing.Point(10, 147)
        Me.lblJSharp.Name = "lblJSharp"
        Me.lblJSharp.Size = New System.Drawing.Size(140, 17)
        Me.lblJSharp.TabIndex = 8
        Me.lblJSharp.Text = "Visual J# code:"
        '
        'txtJSharp
        '
        Me.txtJSharp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtJSharp.Location = New System.Drawing.Point(155, 144)
        Me.txtJSharp.Name = "txtJSharp"
        Me.txtJSharp.Size = New System.Drawing.Size(245, 20)
        Me.txtJSharp.TabIndex = 9
        '
        'lblUpgrade
        '
        Me.lblUpgrade.Location = New System.Drawing.Point(10, 177)
        Me.lblUpgrade.Name = "lblUpgrade"
        Me.lblUpgrade.Size = New System.Drawing.Size(140, 17)
        Me.lblUpgrade.TabIndex = 10
        Me.lblUpgrade.Text = "Upgrade code:"
        '
        'txtUpgrade
        '
        Me.txtUpgrade.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUpgrade.Location = New System.Drawing.Point(155, 174)
        Me.txtUpgrade.Name = "txtUpgrade"
        Me.txtUpgrade.Size = New System.Drawing.Size(245, 20)
        Me.txtUpgrade.TabIndex = 11
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(264, 326)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(76, 27)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(346, 326)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(76, 27)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'frmRegister
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(430, 363)
        Me.Controls.Add(Me.picFormTitle)
        Me.Controls.Add(Me.lblNotice)
        Me.Controls.Add(Me.grpRegistration)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = COMPONENT_NAME
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Register VS.NETcodePrint"
        CType(Me.picFormTitle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpRegistration.ResumeLayout(False)
        Me.grpRegistration.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents picFormTitle As System.Windows.Forms.PictureBox
    Friend WithEvents lblNotice As System.Windows.Forms.Label
    Friend WithEvents grpRegistration As System.Windows.Forms.GroupBox
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents lblDeveloperSuite As System.Windows.Forms.Label
    Friend WithEvents txtDeveloperSuite As System.Windows.Forms.TextBox
    Friend WithEvents lblBasic As System.Windows.Forms.Label
    Friend WithEvents txtBasic As System.Windows.Forms.TextBox
    Friend WithEvents lblCSharp As System.Windows.Forms.Label
    Friend WithEvents txtCSharp As System.Windows.Forms.TextBox
    Friend WithEvents lblJSharp As System.Windows.Forms.Label
    Friend WithEvents txtJSharp As System.Windows.Forms.TextBox
    Friend WithEvents lblUpgrade As System.Windows.Forms.Label
    Friend WithEvents txtUpgrade As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
