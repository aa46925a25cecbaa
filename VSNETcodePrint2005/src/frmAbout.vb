''' <summary>
''' About dialog that fills its version label, licensee box, caption and product list from global
''' settings when it loads. Its buttons close the form or start an update check, and the website
''' link is opened through the shell.
''' </summary>
Friend Class frmAbout

    Private Const COMPONENT_NAME As String = "frmAbout"

    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblProductVersion.Text = g_ProductVersion
        txtLicensedTo.Text = g_objOptions.Registeration.UserName
        Me.Text = g_ProductDisplayName

        ' Cleared first so the list holds exactly these four entries each time the form loads.
        lstProducts.Items.Clear()
        lstProducts.Items.Add("VS.NETcodePrint - Visual Basic .NET", g_RegisteredLanguages.Basic)
        lstProducts.Items.Add("VS.NETcodePrint - Visual C#    .NET", g_RegisteredLanguages.CSharp)
        lstProducts.Items.Add("VS.NETcodePrint - Visual J#    .NET", g_RegisteredLanguages.JSharp)
        lstProducts.Items.Add("VS.NETcodePrint - ASP          .NET", g_RegisteredLanguages.ASP)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

    Private Sub lblWebsite_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblWebsite.LinkClicked
        ' The link label's own text is passed to ShellExecute with the Open verb, so whatever the
        ' system associates with it opens it.
        ShellExecute(Me.Handle.ToInt32, "Open", lblWebsite.Text, vbNullString, "c:\", 1)
    End Sub

    Private Sub lblWarning_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblWarning.Click

    End Sub

    Private Sub cmdCheckVersion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCheckVersion.Click
        CheckForUpdates()
    End Sub
End Class
