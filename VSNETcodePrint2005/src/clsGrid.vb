' Builds a borderless VSPrinter table from three strings in the control's tab-and-carriage-return
' layout: column formats, a header row and data cells. Initialise attaches the printer, SetColumns
' sets widths, SetHeader sets the header, AddColumns appends cells over any number of calls, and
' PrintGrid passes everything to AddTable and then clears only the data. Each of these public
' methods clears any error it traps without reporting it.
Imports System.Runtime
Imports System.Math
Imports Constants_PRIDENEX
Imports VSNETcodePrint2005.Main
Imports Microsoft.VisualBasic
Friend Class clsGrid


    Private Const COMPONENT_NAME As String = "clsGrid"
    Private m_data As String = ""
    Private m_fmt As String = ""
    Private m_hdr As String = ""
    ''' <summary>
    ''' m_Columns is the highest column index, one less than the column count, because SetColumns
    ''' sets it from UBound.
    ''' </summary>
    Private m_Columns As Integer, m_vsprinter As AxVSPrinter7Lib.AxVSPrinter
    Private m_CurrentColumn As Integer
    Public Sub New()

    End Sub
    Public Sub Initialise(ByVal vsPrinter As AxVSPrinter7Lib.AxVSPrinter)
        On Error GoTo ErrorHandler
        m_data = ""
        m_vsprinter = vsPrinter
        ' Tab separates cells and carriage return ends a row; every buffer here follows that
        ' layout.
        m_vsprinter.TableSep = vbTab & vbCr
        m_CurrentColumn = 0

        m_vsprinter.Orientation = VSPrinter7Lib.OrientationSettings.orLandscape
        Exit Sub
ErrorHandler:
        Err.Clear()
    End Sub

    Public Sub PrintGrid(ByVal FontsFor As enFONTS, Optional ByVal IndentLevel As Integer = 1)
        On Error GoTo ErrorHandler
        Dim lngIndent As Double
        Dim strFormats, strHeaders, strData As String

        strFormats = ""
        strHeaders = ""

        With m_vsprinter
            strFormats = m_fmt
            strHeaders = m_hdr
            strData = m_data

            .TableBorder = VSPrinter7Lib.TableBorderSettings.tbNone
            .SpaceAfter = 20
            ' The left indent is saved and zeroed so the table starts at the left margin, matching
            ' the width SetColumns derived from the margins. It is restored afterwards.
            lngIndent = .IndentLeft
            .IndentLeft = 0
            .TableSep = vbTab & vbCr
            Dim objFont As clsFont
            objFont = g_ObjFonts.Font(FontsFor)
            Call g_objCodeProcessor.SetFont(objFont.Name, 8, objFont.Foreground, objFont.Bold, objFont.Italic, objFont.Underline)
            .AddTable(strFormats, strHeaders, strData)
            .SpaceAfter = 10
            .IndentLeft = lngIndent
            .CurrentX = .IndentLeft
        End With
        ' m_fmt and m_hdr are kept, so a following table reuses the same columns and header unless
        ' SetColumns or SetHeader runs again.
        m_data = ""
        m_CurrentColumn = 0
        Exit Sub
ErrorHandler:
        Err.Clear()
    End Sub
    Private ReadOnly Property CurrentY() As Double
        Get
            Return m_vsprinter.CurrentY
        End Get
    End Property
    Private ReadOnly Property CurrentX() As Double
        Get
            Return m_vsprinter.CurrentX
        End Get
    End Property
    Private ReadOnly Property X1() As Double
        Get
            Return m_vsprinter.X1
        End Get
    End Property
    Private ReadOnly Property Y1() As Double
        Get
            Return m_vsprinter.Y1
        End Get
    End Property
    Private ReadOnly Property Y2() As Double
        Get
            Return m_vsprinter.Y2
        End Get
    End Property
    Private ReadOnly Property X2() As Double
        Get
            Return m_vsprinter.X2
        End Get
    End Property
    Public Sub SetColumns(ByVal ParamArray szFmts() As Object)
        On Error GoTo ErrorHandler
        '<  width %\for left aligned
        '>  width %\for right aligned
        '.  width %\for centre aligned (default)
        Dim szBuffer As String = ""
        Dim szClm As String = ""
        Dim arrW(0 To UBound(szFmts)) As String
        Dim arrA(0 To UBound(szFmts)) As String
        Dim lngTot As Long
        Dim c As Long
        Dim dblTot As Double

        m_Columns = UBound(szFmts)
        'convert percentages to row numbers
        For c = LBound(szFmts) To UBound(szFmts)
            szClm = szFmts(c)
            ' A bare number is a left-aligned weight. Otherwise the text before the first space is
            ' the alignment mark and the rest is the weight, as in '> 30'.
            If IsNumeric(Trim(szClm)) Then
                arrA(c) = "<"
                arrW(c) = szClm
            Else
                arrA(c) = Trim(Before(szClm, " "))
                arrW(c) = Trim(After(szClm, " "))
            End If
        Next

        With m_vsprinter
            For c = LBound(arrW) To UBound(arrW)
                ' Weights are strings summed by implicit numeric conversion. A non-numeric weight
                ' raises an error and leaves m_fmt as it was.
                lngTot = lngTot + arrW(c)
            Next
            .GetMargins()
            dblTot = X2 - X1 - 360
        End With
        For c = LBound(arrW) To UBound(arrW)
            ' Widths split the available space by weight. With 7000 available and weights 1 and 3,
            ' the entries are '<1750' and '<5250', joined by tabs.
            szBuffer = szBuffer & arrA(c) & dblTot * arrW(c) / lngTot & vbTab
        Next c
        szBuffer = Mid(szBuffer, 1, Len(szBuffer) - 1) & vbCr
        m_fmt = szBuffer
        'format of actual data
        m_data = ""
        m_CurrentColumn = 0
        Exit Sub
ErrorHandler:
        Err.Clear()
    End Sub
    Public Function SetHeader(ByVal ParamArray colHeaders() As Object) As String
        On Error GoTo ErrorHandler
        Dim szBuffer As String = ""
        Dim colHeader As Object
        For Each colHeader In colHeaders
            szBuffer = szBuffer & colHeader & vbTab
        Next
        ' The stored header ends with a carriage return, but the returned string still ends with
        ' the tab.
        m_hdr = FinaliseRow(szBuffer)
        m_CurrentColumn = 0
        Return szBuffer
ErrorHandler:
        Err.Clear()
    End Function
    Public Sub AddColumns(ByVal ParamArray Columns() As Object)

        On Error GoTo ErrorHandler
        Dim colData As Object
        Dim szIn As String = ""
        'Initially, we ignore my current X position property
        'and simply 'flow' the data across the page
        'Note that we need the characters must be valid data
        'for word wrapping and will depend on the passed font
        'This new version will use the (new) m_CurrentColumn member
        'to select the correct column to add the value to.  This
        'counter is incremented as we go and the column value
        'will wrap round when maxColumns is reached. m_CurrentColumn
        'will be reset to zero when the document data is printed
        For Each colData In Columns
            ' Tabs are stripped from each value so it cannot spill into the next cell.
            szIn = colData.ToString.Replace(vbTab, "")
            If m_CurrentColumn = 0 Then
                m_data += szIn
            Else
                m_data += vbTab & szIn
            End If
            m_CurrentColumn += 1
            ' After the last column the row closes and the counter wraps, so rows may span calls.
            ' With three columns, AddColumns('a','b','c','d') yields a, tab, b, tab, c, CR, d.
            If m_CurrentColumn > m_Columns Then
                m_data += vbCr
                m_CurrentColumn = 0
            End If
        Next
        Exit Sub
ErrorHandler:
        Err.Clear()
    End Sub
    Private Function FinaliseRow(ByVal szBuffer As String) As String
        On Error GoTo ErrorHandler
        ' Replaces the final character, normally the trailing tab, with a carriage return. An
        ' empty buffer gives a lone carriage return.
        If Len(szBuffer) > 0 Then
            Return Mid(szBuffer, 1, Len(szBuffer) - 1) & vbCr
        Else
            Return vbCr
        End If
ErrorHandler:
        Err.Clear()
    End Function
End Class
