Imports System.Runtime.InteropServices
Imports System.Math
Imports Constants_PRIDENEX
Imports VSNETcodePrint2005.Main

Imports Microsoft.VisualBasic
''' <summary>
''' Places pictures on the global printer and converts twips to device pixels.
''' </summary>
Public Class clsPictures
    Private Const COMPONENT_NAME As String = "clsPictures"
    Public Const DIRECTION_VERTICAL = 1
    Public Const DIRECTION_HORIZONTAL = 0
    ''' <summary>
    ''' GetDeviceCaps indexes for logical pixels per inch.
    ''' </summary>
    Friend Const LOGPIXELSX = 88    'Logical pixels/inch in X
    Friend Const LOGPIXELSY = 90    'Logical pixels/inch in Y

    Private Declare Function apiGetDC _
        Lib "user32" Alias "GetDC" _
        (ByVal hwnd As IntPtr) As IntPtr

    Private Declare Function apiReleaseDC _
        Lib "user32" Alias "ReleaseDC" _
        (ByVal hwnd As IntPtr, _
        ByVal hdc As IntPtr) As Integer

    Private Declare Function apiGetDeviceCaps _
        Lib "gdi32" Alias "GetDeviceCaps" _
        (ByVal hdc As IntPtr, _
        ByVal nIndex As Integer) As Integer
#Region "Picture Manipulation"
    Private ReadOnly Property CurrentY() As Double
        Get
            Return g_vsPrinter.CurrentY
        End Get
    End Property
    Private ReadOnly Property CurrentX() As Double
        Get
            Return g_vsPrinter.CurrentX
        End Get
    End Property
    Private ReadOnly Property X1() As Double
        Get
            Return g_vsPrinter.X1
        End Get
    End Property
    Private ReadOnly Property Y1() As Double
        Get
            Return g_vsPrinter.Y1
        End Get
    End Property
    Private ReadOnly Property Y2() As Double
        Get
            Return g_vsPrinter.Y2
        End Get
    End Property
    Private ReadOnly Property X2() As Double
        Get
            Return g_vsPrinter.X2
        End Get
    End Property

    Public Sub DrawPicture(ByVal Filename As String, ByVal xPos As Integer, ByVal yPos As Integer, _
         ByVal Width As Integer, ByVal Height As Integer)
        Dim Msg As String = ""
        Dim hDC As IntPtr
        Dim oBMP As Bitmap
        Dim lngX, lngY, dblX1, dblY1 As Integer
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "DrawPicture", "")
            hDC = New IntPtr(g_vsPrinter.hDC)

            oBMP = System.Drawing.Image.FromFile(Filename)
            ' * remove the pale blue color int he pic
            oBMP.MakeTransparent(Color.FromArgb(140, 195, 247))
            ' Fixes the bitmap's DPI at 600, so any size derived from it is pixels/600 inches,
            ' whatever the file stored.
            oBMP.SetResolution(600, 600)
            With g_vsPrinter
                'save our current printer position
                lngX = .CurrentX
                lngY = .CurrentY
                dblX1 = .X1
                dblY1 = .Y1


                'Now we will make the picture cell the size of the margins
                .GetMargins()

                .X1 = xPos
                .Y1 = yPos

                'Only set the picture if it fits within the width of the
                'page margins
                If xPos + Width <= X2 Then
                    .CalcPicture = oBMP
                End If
                ' X1 already holds xPos, so the picture is Width wide.
                .X2 = .X1 + Width
                ' Y1 already holds yPos, so the picture is Height tall.
                .Y2 = Y1 + Height
                .Picture = oBMP
                'Now we will return it back to where we were before
                .CurrentX = lngX
                .CurrentY = lngY
                .X1 = dblX1
                .Y1 = dblY1
            End With
            oBMP.Dispose()
            Exit Sub
        Catch ex As Exception
            ' A missing or unreadable file lands here and is reported instead of thrown.
            ShowError(ex, Msg)
        End Try

    End Sub

    'This function will take in the number of twips 
    'and return the number of pixels.
    Public Function TwipsToPixels( _
        ByVal lngTwips As Long, _
        ByVal lngDirection As Long) As Long

        Dim lngDevCap As Long
        Dim lngDC As IntPtr
        Dim hDC As Long
        On Error GoTo TwipsToPixels_Err

        'Get the DC   
        hDC = g_vsPrinter.hDC
        lngDC = apiGetDC(IntPtr.Zero)

        'Get the device-context capabilities
        If lngDirection = 0 Then
            ' A direction of 0 means horizontal, and any other value means vertical. The result is
            ' lngTwips / 1440 * dpi, so 2880 twips at 96 dpi give 192 pixels.
            lngDevCap = apiGetDeviceCaps(New IntPtr(hDC), LOGPIXELSX)
        Else
            lngDevCap = apiGetDeviceCaps(New IntPtr(hDC), LOGPIXELSY)
        End If

        'Release the DC
        hDC = apiReleaseDC(IntPtr.Zero, lngDC)

        'Return the number of pixels.
        TwipsToPixels = lngTwips / 1440 * lngDevCap


TwipsToPixels_Exit:
        On Error GoTo 0
        Exit Function


TwipsToPixels_Err:
        ' After the message, the function returns 0.
        MsgBox(Err.Description, vbCritical, "Error: " & Err.Number)
        Resume TwipsToPixels_Exit

    End Function

#End Region
End Class
