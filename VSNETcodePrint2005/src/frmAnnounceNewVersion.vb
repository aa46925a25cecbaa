' Checks whether a newer release of the running add-in exists and shows the result in this form,
' with links to download it, view its history or open the web site. CheckVersion shows the form
' with a waiting message, probes the site with WebSiteIsAvailable, then downloads a
' comma-separated version list and compares the matching product's version with the running
' assembly's version. Each link handler probes its own address with WebSiteIsAvailable before
' opening it, and falls back to the same "no response" message box. Option Compare Text makes the
' string "=" comparisons here case-insensitive, including the product-name match.
Option Compare Text

Imports System.Net
Imports System.IO

Public Class frmAnnounceNewVersion

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

    Private Sub lnkDownload_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkDownload.LinkClicked
        Dim strSiteURL As String
        Dim strDownloadURL As String

        strSiteURL = "http://www.vsaddins.example"
        strDownloadURL = strSiteURL & "/downloads/VSNETcodePrint2005.exe"

        ' The download file's own address is probed, not the site root, so a missing file reports
        ' "No Response" even when the site is up.
        If WebSiteIsAvailable(strDownloadURL) Then
            Process.Start(strDownloadURL)
        Else
            Dim strMessage As String
            strMessage = "Unable to connect to the site" & vbCrLf & _
                         strSiteURL & vbCrLf & vbCrLf & _
                         "(Are you connected to the Internet?!?)"
            MessageBox.Show(strMessage, "No Response", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only if a response is obtained and closed without any exception. An HTTP error
    ''' status, a DNS failure or a timeout all throw, so they yield False. The Uri constructor is
    ''' outside the Try, so malformed text throws to the caller.
    ''' </summary>
    Private Function WebSiteIsAvailable(ByVal linkText As String) As Boolean
        Dim wrRequest As Net.WebRequest
        Dim wrResponse As Net.WebResponse
        Dim uriChecking As Uri

        uriChecking = New Uri(linkText)
        Try
            wrRequest = WebRequest.Create(uriChecking)
            wrResponse = wrRequest.GetResponse
            wrResponse.Close()
            WebSiteIsAvailable = True
        Catch
            WebSiteIsAvailable = False
        End Try
    End Function

    Friend Sub CheckVersion()

        'nb. uses the txt file from the web site - this needs to be updated when a new version is available.

        'compares current version with latest version from the web site
        Dim assemblyInfo As New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo( _
        System.Reflection.Assembly.GetExecutingAssembly())

        Dim strSiteURL As String
        strSiteURL = "http://www.vsaddins.example"

        Dim TargetWebClient As Net.WebClient
        TargetWebClient = New Net.WebClient
        Dim line As String
        Dim tokens As String()
        Dim i As Integer
        Dim prodName As String
        Dim sBuild As String
        Dim serverVersion As String
        Dim sMajor As String
        Dim sMinor As String
        Dim sRevision As String

        lblMessage.Text = "Checking for updates..." & vbCrLf & "It may take a while. Please wait..."
        lnkViewVersionHistory.Visible = False
        lnkDownload.Visible = False
        ' Showing the form and pumping messages lets the waiting text paint before the blocking
        ' network calls run on the UI thread.
        Me.Show()
        Application.DoEvents()

        Try

            If WebSiteIsAvailable(strSiteURL) Then

                Dim strVersionListFileName As String
                ' GetTempFileName creates an empty file, which DownloadFile overwrites. It is
                ' deleted once read, or when the download or the reading fails.
                strVersionListFileName = IO.Path.GetTempFileName
                Try
                    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                    Dim sr As IO.StreamReader

                    Try
                        TargetWebClient.DownloadFile("http://www.vsaddins.example/versions/versions.txt", strVersionListFileName)
                        sr = IO.File.OpenText(strVersionListFileName)
                        line = sr.ReadToEnd()

                        sr.Close()
                        IO.File.Delete(strVersionListFileName)
                        ' Splitting on both CR and LF with empty entries removed treats CRLF, LF
                        ' and blank lines alike. An empty file gives an empty array, and UBound -1
                        ' skips the loop.
                        tokens = line.Split(vbCrLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                        ' The wait cursor is reset only on this success path; failures leave it as
                        ' set.
                        System.Windows.Forms.Cursor.Current = Cursors.Default
                        For i = 0 To UBound(tokens)

                            line = tokens(i)
                            ' Removing tabs lets the columns be tab-aligned without the padding
                            ' ending up in the fields; lines beginning with an apostrophe are then
                            ' skipped as comments.
                            line = line.Replace(vbTab, "")
                            If line.StartsWith("'") Then Continue For

                            'parse line and get values

                            Dim lineToken() As String
                            ' A line with fewer than seven fields throws IndexOutOfRangeException
                            ' here, which the inner Catch reports as a failure.
                            lineToken = line.Split(",".ToCharArray)
                            prodName = lineToken(0)
                            ' Fields 3 and 5 are ignored. Example: "VSNETcodePrint2005, 120, 2, x,
                            ' 1, x, 5" gives major 2, minor 1, build 120, revision 5.
                            sBuild = lineToken(1).Trim
                            sMajor = lineToken(2).Trim
                            sMinor = lineToken(4).Trim
                            sRevision = lineToken(6).Trim

                            serverVersion = sMajor & "." & sMinor & "." & sBuild & "." & sRevision

                            If prodName = assemblyInfo.AssemblyName Then

                                ' The comparison is textual, so both sides must be written with
                                ' exactly the same digits to match.
                                If assemblyInfo.Version.ToString.Trim = serverVersion.Trim Then
                                    lblMessage.Text = String.Format("You are using the latest version {0} ", _
                                               assemblyInfo.Version.ToString)
                                Else
                                    lblMessage.Text = String.Format("You are using version {0} and the current version is {1}. You can download the new version, view revision history or visit our web site by clicking on one of the links below." & vbNewLine & vbNewLine & "Please remember to closedown all Visual Studio .NET sessions before installing the new version.", _
                                               assemblyInfo.Version.ToString, serverVersion)
                                    lnkViewVersionHistory.Visible = True
                                    lnkDownload.Visible = True
                                End If

                                ' The first matching product line decides the result. If no line
                                ' matches, the label keeps the "Checking for updates" text and the
                                ' links stay hidden.
                                Exit For
                            End If
                        Next

                    Catch ex As Exception
                        ' Covers download, read and parse failures; the Finally still removes the
                        ' temp file.
                        MsgBox("Failure to obtain version details. ", MsgBoxStyle.Information)
                    Finally
                        IO.File.Delete(strVersionListFileName)
                    End Try

                Catch ex As Exception
                    ' Reached for failures outside the inner block, such as creating the temp
                    ' file.
                    MsgBox("Failure to obtain version details. ", MsgBoxStyle.Information)
                End Try
            Else
                'site not currently available

                Dim strMessage As String
                strMessage = "Unable to connect to the site" & vbCrLf & _
                             strSiteURL & vbCrLf & vbCrLf & _
                             "(Are you connected to the Internet?!?)"
                MessageBox.Show(strMessage, "No Response", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            ' Anything not caught above, including a malformed site address, is shown with its
            ' full exception text.
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub lnkViewVersionHistory_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkViewVersionHistory.LinkClicked
        Dim strSiteURL As String
        Dim strHistoryURL As String

        strSiteURL = "http://www.vsaddins.example"
        strHistoryURL = strSiteURL & "/VSNETcodePrint2005_amendment_history.html"

        ' The history page is probed by its full address before the default browser is launched
        ' with it.
        If WebSiteIsAvailable(strHistoryURL) Then
            Process.Start(strHistoryURL)
        Else
            Dim strMessage As String
            strMessage = "Unable to connect to the site" & vbCrLf & _
                         strSiteURL & vbCrLf & vbCrLf & _
                         "(Are you connected to the Internet?!?)"
            MessageBox.Show(strMessage, "No Response", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub pnlProgress_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlProgress.Paint

    End Sub

    Private Sub lblWebsite_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblWebsite.LinkClicked
        Dim strSiteURL As String

        strSiteURL = "http://www.vsaddins.example"

        If WebSiteIsAvailable(strSiteURL) Then
            Process.Start(strSiteURL)
        Else
            Dim strMessage As String
            strMessage = "Unable to connect to the site" & vbCrLf & _
                         strSiteURL & vbCrLf & vbCrLf & _
                         "(Are you connected to the Internet?!?)"
            MessageBox.Show(strMessage, "No Response", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub frmAnnounceNewVersion_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The caption comes from the shared display name in Main, not from the designer.
        Me.Text = Main.g_ProductDisplayName
    End Sub

End Class
