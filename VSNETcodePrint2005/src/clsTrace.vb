' Keeps the current component, member and context for tracing, and appends lines to a fixed log
' file while the TraceCalls switch is enabled. Callers name the running routine with SetContext.
' TraceMemberEntry and TraceMemberExit then write enter and exit lines that carry that name, and
' LogTrace writes any other message under it.
Option Compare Text
Option Strict On
Imports System.Diagnostics
Imports System.IO
''' <summary>
''' All state lives in Shared fields, so every instance writes the same switches and context. Each
''' New replaces the switch for the whole program.
''' </summary>
Class clsTrace
    Shared m_TraceCalls As BooleanSwitch
    Shared m_ComponentName As String
    Shared m_MemberName As String
    Shared m_Context As String

    Friend Sub New()
        m_TraceCalls = New BooleanSwitch("TraceCalls", "Used for tracing procedure calls and exits")
    End Sub

    Friend Property Trace() As Boolean
        Get
            Return m_TraceCalls.Enabled
        End Get
        Set(ByVal Value As Boolean)
            m_TraceCalls.Enabled = Value
        End Set
    End Property

    Friend Sub SetContext(ByVal Component As String, ByVal Member As String, Optional ByVal Context As String = "")
        m_ComponentName = Component
        m_MemberName = Member
        m_Context = Context
        ' Even with an empty Context this writes a line while tracing is on: the time, then
        ' clsTOC, two tabs and "Render: " with nothing after it.
        LogTrace(Context)
    End Sub

    Friend Sub TraceMemberEntry(ByVal msg As String)
        If m_TraceCalls.Enabled Then
            LogTrace(m_ComponentName + " Enter " + m_MemberName + " " + msg)
        End If
    End Sub

    Friend Sub TraceMemberExit(ByVal msg As String)
        If m_TraceCalls.Enabled Then
            LogTrace(m_ComponentName + " Exit  " + m_MemberName + " " + msg)
        End If
    End Sub

    Friend Sub LogTrace(ByVal msg As String)
        ' m_Context is updated whether or not tracing is on, so Context returns the last message
        ' passed here or set.
        m_Context = msg
        Dim swLog As StreamWriter = Nothing
        If m_TraceCalls.Enabled Then
            Try
                ' The file is opened, written and closed for each line; a failure shows a message
                ' box and is not rethrown.
                swLog = File.AppendText("c:\vsnetcodeprint.log")
                swLog.WriteLine(Now() & " " & m_ComponentName & vbTab & vbTab & m_MemberName & ": " & msg)
                swLog.Flush()
            Catch ex As Exception
                MsgBox("File could not be opened or written to." & vbCrLf & _
                    "Please verify that the filename is correct, and that you " & _
                    "have read permissions for the desired directory." & vbCrLf _
                    & vbCrLf & "Exception: " & ex.Message)
            Finally
                If swLog IsNot Nothing Then
                    swLog.Close()
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Sets the same switch as the Trace property, so either one turns logging on or off for every
    ''' instance.
    ''' </summary>
    Public WriteOnly Property SetTrace() As Boolean
        Set(ByVal value As Boolean)
            m_TraceCalls.Enabled = value
        End Set
    End Property

    Public Property Context() As String
        Get
            Return m_Context
        End Get
        Set(ByVal value As String)
            m_Context = value
            ' Context reads back m_Context, so the value just assigned is the one logged.
            LogTrace(Context)
        End Set
    End Property
End Class
