''' <summary>
''' Dialog that, on load, fills its notice, version label and title bar from the global product name
''' and version; the link label opens a web page in the default browser, and OK closes it.
''' </summary>
Public Class frmPurchase

    Private Sub lblWebsite_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblWebsite.LinkClicked
        Process.Start("http://www.belvenex2000.com/default.aspx")

    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Close()

    End Sub

    Private Sub frmPurchase_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Plain assignment resets the notice, so the append on the next line must follow it; each
        ' pair of carriage returns leaves a blank line between paragraphs.
        lblNotice.Text = g_ProductDisplayName & " " & g_ProductVersion & " is only designed to work Visual Studio 2005" & ControlChars.Cr + ControlChars.Cr
        lblNotice.Text &= " Please visit our website www.belvenex2000.com for the addin for this version of Visual Studio." & ControlChars.Cr + ControlChars.Cr

        lblProductVersion.Text = g_ProductVersion
        Me.Text = g_ProductDisplayName

    End Sub
End Class
