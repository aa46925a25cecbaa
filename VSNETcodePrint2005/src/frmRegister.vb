''' <summary>
''' The Register command's dialog: the user name and the registration codes kept in
''' g_objOptions.Registeration. OK stores what was entered and saves the options file; Cancel leaves
''' the stored values as they were. The codes are not checked here: Connect.ChabiOks checks them
''' when the add-in next starts.
''' </summary>
Friend Class frmRegister

    ''' <summary>
    ''' The designer sets the form's Name from this constant.
    ''' </summary>
    Private Const COMPONENT_NAME As String = "frmRegister"

    Private Sub frmRegister_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Const SUBNAME As String = "frmRegister_Load"
        Try
            g_objTrace.SetContext(COMPONENT_NAME, SUBNAME, "")

            If g_ProductDisplayName <> "" Then Me.Text = "Register " & g_ProductDisplayName

            With g_objOptions.Registeration
                txtUserName.Text = .UserName
                txtDeveloperSuite.Text = .RegistrationCode_DeveloperSuite
                txtBasic.Text = .RegistrationCode_Basic
                txtCSharp.Text = .RegistrationCode_CSharp
                txtJSharp.Text = .RegistrationCode_JSharp
                txtUpgrade.Text = .UpgradeRegistrationCode
            End With
        Catch ex As Exception
            ShowError(ex, SUBNAME)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Const SUBNAME As String = "cmdOK_Click"
        Try
            g_objTrace.SetContext(COMPONENT_NAME, SUBNAME, "")

            ' Stored trimmed, as ChabiOks reads them; an empty code is kept empty and skipped there.
            With g_objOptions.Registeration
                .UserName = Trim(txtUserName.Text)
                .RegistrationCode_DeveloperSuite = Trim(txtDeveloperSuite.Text)
                .RegistrationCode_Basic = Trim(txtBasic.Text)
                .RegistrationCode_CSharp = Trim(txtCSharp.Text)
                .RegistrationCode_JSharp = Trim(txtJSharp.Text)
                .UpgradeRegistrationCode = Trim(txtUpgrade.Text)
            End With
            g_objOptions.SaveOptions()

            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ShowError(ex, SUBNAME)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
