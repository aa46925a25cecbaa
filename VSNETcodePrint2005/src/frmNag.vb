'-----------------------------------------------------------------------------------------------------
'    Date:      01/09/2009  Initial Coding 3.1
'
'-----------------------------------------------------------------------------------------------------
Public Class frmNag

#Region "-Routines-"

    ''' <summary>
    ''' The link label's own text is handed to ShellExecute with the "Open" verb, so the shell
    ''' launches whatever program is registered for that address. The show flag 1 asks for a normal
    ''' window.
    ''' </summary>
    Private Sub lblWebsite_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblWebsite.LinkClicked
        '########### START DEFAULT BROWSER #############
        Call ShellExecute(0, "Open", lblWebsite.Text, Nothing, "c:\", 1)
    End Sub

    '########## FORM 'OK' CLICK EVENT #############
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.Close() 'enable closing
    End Sub

    '########## FORM LOAD EVENT ###################
    Private Sub frmNag_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The notice is built up in order, each &= appending to what came before. The vbCr and
        ' vbLf pairs set the blank lines between paragraphs.
        lblNotice.Text = "This is an evaluation copy. " & _
                         "This version only supports limited printing and exporting." & vbCr & vbCr
        lblNotice.Text &= " You can buy this product by secure online system"
        lblNotice.Text &= " available using the Internet by clicking on our website link below." & vbCr & vbCr
        lblNotice.Text &= vbLf & vbLf & "I understand that I may use this product only for evaluation and that any other use requires purchase of a license" & vbCr
        ' The version label and window title are read from the shared globals when the form loads,
        ' so they show whatever those values hold at that moment.
        lblProductVersion.Text = g_ProductVersion
        Me.Text = g_ProductDisplayName
    End Sub

    Private Sub pnlMain_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlMain.Paint
    End Sub
#End Region

End Class
