' Measures how long a section of work takes and appends the result as a time-stamped line to the
' same log file that clsTrace writes to, but only while the TraceCalls switch is on. Callers pair
' Start with LogElapsedTime, which stops, formats, logs and resets the watch, so the next Start
' counts from zero.
Option Compare Text
Option Strict Off
Imports System.Diagnostics
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Text
''' <summary>
''' Times one section at a time: Start, then LogElapsedTime, which stops the watch, logs the time
''' and resets it to zero.
''' </summary>
Public Class clsStopwatch
    Private m_Stopwatch As New Stopwatch

    ''' <summary>
    ''' Shared by all instances, and each New replaces it, so the most recent construction decides
    ''' for every stopwatch whether Log writes anything.
    ''' </summary>
    Shared m_TraceCalls As BooleanSwitch
    Friend Sub New()
        Trace.AutoFlush = True

        ' Enable\disable following line to activate\deactivate calls and exit tracing.
        m_TraceCalls = New BooleanSwitch("TraceCalls", "Used for tracing procedure calls and exits")
    End Sub

    Private Sub Log(ByVal message As String)
        Dim output_stream As StreamWriter = Nothing
        If m_TraceCalls.Enabled Then
            Try
                ' The file is opened, written and closed for each message; a failure shows a
                ' message box and is not passed on to the caller.
                output_stream = File.AppendText("c:\vsnetcodeprint.log")
                output_stream.WriteLine(Now() & " " & message)
                output_stream.Flush()
            Catch ex As Exception
                MsgBox("File could not be opened or written to." & vbCrLf & _
                    "Please verify that the filename is correct, and that you " & _
                    "have read permissions for the desired directory." & vbCrLf _
                    & vbCrLf & "Exception: " & ex.Message)
            Finally
                If output_stream IsNot Nothing Then
                    output_stream.Close()
                End If
            End Try
        End If
    End Sub

    Public Sub Start()
        m_Stopwatch.Start()
    End Sub

    Public Sub LogElapsedTime(ByVal ComponentName As String, ByVal MemberName As String, ByVal TracePoint As String)
        m_Stopwatch.Stop()
        Dim sb As New StringBuilder
        With m_Stopwatch.Elapsed
            ' Milliseconds / 10 gives hundredths, rounded by the 00 format: 57 ms becomes 5.7 and
            ' prints as 06.
            sb.AppendFormat("{0:00}:{1:00}:{2:00}.{3:00}:  {4}  {5}   {6}", _
             .Hours, .Minutes, .Seconds, .Milliseconds / 10, _
             ComponentName, MemberName, TracePoint)
        End With
        Log(sb.ToString)
        ' Without the reset, the next Start would carry on from this section's total instead of
        ' from zero.
        m_Stopwatch.Reset()
    End Sub

End Class
