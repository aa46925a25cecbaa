Option Compare Text

'Modules to be compiled with Option Text on
Imports System.Collections.ObjectModel

Namespace Outlining
    ''' <summary>
    ''' Contains information about single outline.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> Public Class Outline

#Region "Private Fields"

        Private _StartLine As Integer
        Private _StartLineOffset As Integer
        Private _EndLine As Integer
        Private _EndLineOffset As Integer
        Private _IsExpanded As Boolean
        Private _IsEditorControlled As Boolean
        Private _BannerText As String
        Private _SpanText As String

#End Region

#Region "Public constructor"

        ''' <summary>
        ''' Values are stored as given, with no range checks. When DocumentOutlines builds an
        ''' instance, lines are one-based and offsets are the native values.
        ''' </summary>
        Public Sub New(ByVal StartLine As Integer, ByVal StartLineOffset As Integer, _
                    ByVal EndLine As Integer, ByVal EndLineOffset As Integer, ByVal IsExpanded As Boolean, _
                    ByVal IsEditorControlled As Boolean, ByVal BannerText As String, ByVal SpanText As String)
            _StartLine = StartLine
            _StartLineOffset = StartLineOffset
            _EndLine = EndLine
            _EndLineOffset = EndLineOffset
            _IsExpanded = IsExpanded

            _IsEditorControlled = IsEditorControlled
            _BannerText = BannerText
            _SpanText = SpanText
        End Sub

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' The starting line of the outline (this line will always be visible).
        ''' </summary>
        Public ReadOnly Property StartLine() As Integer
            Get
                StartLine = _StartLine
            End Get
        End Property

        ''' <summary>
        ''' The character offset on the starting line at which the outline begins.
        ''' </summary>
        Public ReadOnly Property StartLineOffset() As Integer
            Get
                StartLineOffset = _StartLineOffset
            End Get
        End Property

        ''' <summary>
        ''' The end line of the outline (this line will always be visible).
        ''' </summary>
        Public ReadOnly Property EndLine() As Integer
            Get
                EndLine = _EndLine
            End Get
        End Property

        ''' <summary>
        ''' The character offset on the end line at which the outline ends.
        ''' </summary>
        Public ReadOnly Property EndLineOffset() As Integer
            Get
                EndLineOffset = _EndLineOffset
            End Get
        End Property

        ''' <summary>
        ''' True if the outline is currently expanded; otherwise, 
        '''   it returns False, indicating that the outline is collapsed.
        ''' </summary>
        Public ReadOnly Property IsExpanded() As Boolean
            Get
                IsExpanded = _IsExpanded
            End Get
        End Property

        ''' <summary>
        ''' True if the outline is currently collapsed; otherwise, it returns False.
        ''' </summary>
        Public ReadOnly Property IsCollapsed() As Boolean
            Get
                ' Always the inverse of IsExpanded; both come from one stored flag.
                IsCollapsed = Not _IsExpanded
            End Get
        End Property

        ''' <summary>
        ''' True if the outline is currently an outlining region; otherwise, 
        '''   it returns False, indicating that the outline is managed by the client.
        ''' </summary>
        Public ReadOnly Property IsEditorControlled() As Boolean
            Get
                IsEditorControlled = _IsEditorControlled
            End Get
        End Property

        ''' <summary>
        ''' True if the outline is managed by the client; otherwise, 
        '''   it returns False, indicating that the outline is an outlining region.
        ''' </summary>
        Public ReadOnly Property IsClientControlled() As Boolean
            Get
                ' Always the inverse of IsEditorControlled; both come from one stored flag.
                IsClientControlled = Not _IsEditorControlled
            End Get
        End Property

        ''' <summary>
        ''' The banner text of the outline.
        ''' </summary>
        Public ReadOnly Property BannerText() As String
            Get
                BannerText = _BannerText
            End Get
        End Property

        ''' <summary>
        ''' The span text of the outline.
        ''' </summary>
        Public ReadOnly Property SpanText() As String
            Get
                SpanText = _SpanText
            End Get
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Contains collection of Outline.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> Public Class DocumentOutlines

        Private Const COMPONENT_NAME As String = "DocumentOutlines"

#Region "Low Level Snapshot Outlining API"

#Region "Low Level Snapshot Outlining"

        'Take a snapshot of the outlining state of the open document.
        <System.Runtime.InteropServices.DllImport("SpOutlinesInfoLowLevel.dll", EntryPoint:="MakeSnapshot")> _
        Private Shared Function MakeSnapshot(<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)> FileName As String) As Integer
        End Function

        'After the NextSnapshot call is done, we have to clean list.
        <System.Runtime.InteropServices.DllImport("SpOutlinesInfoLowLevel.dll", EntryPoint:="ClearSnapshot")> _
        Private Shared Sub ClearSnapshot()
        End Sub

        'return collections count
        <System.Runtime.InteropServices.DllImport("SpOutlinesInfoLowLevel.dll", EntryPoint:="GetOutlinesCount")> _
        Private Shared Function GetOutlinesCount() As Integer
        End Function

        'return StartLine that have Index = Index
        <System.Runtime.InteropServices.DllImport("SpOutlinesInfoLowLevel.dll", EntryPoint:="GetStartLine")> _
        Private Shared Function GetStartLine(Index As Integer) As Integer
        End Function

        'return StartLineOffset that have Index = Index
        <System.Runtime.InteropServices.DllImport("SpOutlinesInfoLowLevel.dll", EntryPoint:="GetStartLineOffset")> _
     Private Shared Function GetStartLineOffset(Index As Integer) As Integer
        End Function

        'return EndLine that have Index = Index
        <System.Runtime.InteropServices.DllImport("SpOutlinesInfoLowLevel.dll", EntryPoint:="GetEndLine")> _
     Private Shared Function GetEndLine(Index As Integer) As Integer
        End Function

        'return EndLineOffset that have Index = Index
        <System.Runtime.InteropServices.DllImport("SpOutlinesInfoLowLevel.dll", EntryPoint:="GetEndLineOffset")> _
     Private Shared Function GetEndLineOffset(Index As Integer) As Integer
        End Function

        'returns 1 if region is ClientControlled (that is controlled without VS.NET outlining) and 0 in any other case
        <System.Runtime.InteropServices.DllImport("SpOutlinesInfoLowLevel.dll", EntryPoint:="IsClientControlled")> _
     Private Shared Function IsClientControlled(Index As Integer) As Integer
        End Function

        'returns 0 if region is ClientControlled (that is controlled without VS.NET outlining) and 1 in any other case
        <System.Runtime.InteropServices.DllImport("SpOutlinesInfoLowLevel.dll", EntryPoint:="IsEditorControlled")> _
     Private Shared Function IsEditorControlled(Index As Integer) As Integer
        End Function

        'returns 1 if region is Collapsed and 0 in any other case
        <System.Runtime.InteropServices.DllImport("SpOutlinesInfoLowLevel.dll", EntryPoint:="IsCollapsed")> _
     Private Shared Function IsCollapsed(Index As Integer) As Integer
        End Function

        'returns 0 if region is Collapsed and 1 in any other case
        <System.Runtime.InteropServices.DllImport("SpOutlinesInfoLowLevel.dll", EntryPoint:="IsExpanded")> _
     Private Shared Function IsExpanded(Index As Integer) As Integer
        End Function

        'returns banner length in chars, including tailing zero-char
        <System.Runtime.InteropServices.DllImport("SpOutlinesInfoLowLevel.dll", EntryPoint:="GetBannerLength")> _
     Private Shared Function GetBannerLength(Index As Integer) As Integer
        End Function

        'returns spanned text length in chars, including tailing zero-char
        <System.Runtime.InteropServices.DllImport("SpOutlinesInfoLowLevel.dll", EntryPoint:="GetSpannedTextLength")> _
     Private Shared Function GetSpannedTextLength(Index As Integer) As Integer
        End Function

        'takes StringBuilder sb into which banner will be taken from object
        'with index=Index from SpOutlinesInfoLowLevel.dll internal collection.
        'Parameter sb must have correct length, i.e. GetBannerLength(Index) is returned value.
        <System.Runtime.InteropServices.DllImport("SpOutlinesInfoLowLevel.dll", EntryPoint:="GetBanner")> _
     Private Shared Function GetBanner(Index As Integer, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)> Banner As System.Text.StringBuilder) As Integer
        End Function

        '* GetSpannedText takes StringBuilder sb into which spanned text will be taken
        'from object with index=Index from SpOutlinesInfoLowLevel.dll internal collection.
        'Parameter sb must have correct length, i.e. GetSpannedTextLength(Index) is
        'returned value.
        <System.Runtime.InteropServices.DllImport("SpOutlinesInfoLowLevel.dll", EntryPoint:="GetSpannedText")> _
     Private Shared Function GetSpannedText(Index As Integer, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)> SpannedText As System.Text.StringBuilder) As Integer
        End Function

#End Region

#End Region

#Region "Private Fields"

        Private ReadOnly _DocumentName As String
        ''' <summary>
        ''' Sorted by one-based start line, so enumeration runs from the top of the document down.
        ''' </summary>
        Dim OutlineList As SortedList = New SortedList

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' This returns the internal list itself, so changes made by a caller show up in this
        ''' instance.
        ''' </summary>
        Public ReadOnly Property getOutlines() As SortedList
            Get
                Return OutlineList
            End Get
        End Property

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Initialize collection of instances of type Outline for given Document.
        ''' </summary>
        Public Sub New(ByVal DocumentFullName As String)
            Try
                ' The trace context is set before any native call, so LogTrace entries from the
                ' loop are attributed to this component.
                g_objTrace.SetContext(COMPONENT_NAME, "New", "")
                Dim outlinesCnt As Integer, i As Integer, retcode As Integer
                Dim localStartLine As Integer
                Dim localEndLine As Integer, bIsExpanded As Boolean, bIsControlledByEditor As Boolean
                Dim localBanner As String
                Dim sb As System.Text.StringBuilder
                Dim localStartLineOffset As Integer, localEndLineOffset As Integer

                ' A null name is rejected here, before it is passed to native code.
                If DocumentFullName Is Nothing Then Throw New ArgumentNullException("DocumentFullName")
                retcode = MakeSnapshot(DocumentFullName)
                If retcode <> 0 Then
                    Select Case retcode
                        Case -1
                            Throw New System.ArgumentNullException("DocumentFullName")
                        Case -1010
                            Throw New System.ArgumentException("Length of paramater can not be 0.", "DocumentFullName")
                        Case -1100
                            Throw New System.ApplicationException("IServiceProvider is not initialized.")
                        Case -1101
                            Throw New System.ApplicationException("iHidTxtMgr is not initialized.")
                        Case -1102
                            Throw New System.ApplicationException("iRDT is not initialized")
                        Case -1150
                            Throw New System.ArgumentException("No such document is opened.", "DocumentFullName")
                        Case -1160
                            Throw New System.ApplicationException("Failed to obtain iTxtBufProvider.")
                        Case -1161
                            Throw New System.ApplicationException("Failed to obtain iTxtLines.")
                        Case -1200
                            Throw New System.ApplicationException("Failed to create hidden text session.")
                        Case -1210
                            Throw New System.ApplicationException("Failed to obtain iHidTxtSess.")
                        Case -1211
                            Throw New System.ApplicationException("Failed to obtain iEnumHidRegs.")
                    End Select
                End If

                ' The name is stored only once the snapshot call has returned.
                _DocumentName = DocumentFullName

                ' With a count of zero the loop does not run and the list stays empty.
                outlinesCnt = GetOutlinesCount()

                For i = 0 To (outlinesCnt - 1)
                    localStartLine = GetStartLine(i) + 1
                    If localStartLine = -1 Then Throw New System.IndexOutOfRangeException

                    localStartLineOffset = GetStartLineOffset(i)
                    If localStartLineOffset = -1 Then Throw New System.IndexOutOfRangeException

                    ' The same shift applies to the end line, so StartLine and EndLine share one
                    ' numbering; the offsets are stored as returned, without a shift.
                    localEndLine = GetEndLine(i) + 1
                    If localEndLine = -1 Then Throw New System.IndexOutOfRangeException

                    localEndLineOffset = GetEndLineOffset(i)
                    If localEndLineOffset = -1 Then Throw New System.IndexOutOfRangeException

                    bIsExpanded = False
                    ' The native call returns 1, 0 or -1 for a bad index; only 1 sets the flag, so
                    ' any other non-negative value leaves the region collapsed.
                    retcode = IsExpanded(i)
                    If retcode = -1 Then Throw New System.IndexOutOfRangeException
                    If retcode = 1 Then
                        bIsExpanded = True
                    End If

                    bIsControlledByEditor = False
                    ' Same rule as for IsExpanded: only 1 counts as editor controlled.
                    retcode = IsEditorControlled(i)
                    If retcode = -1 Then Throw New System.IndexOutOfRangeException
                    If retcode = 1 Then
                        bIsControlledByEditor = True
                    End If

                    retcode = GetBannerLength(i)
                    If retcode = -1 Then Throw New System.IndexOutOfRangeException
                    sb = New System.Text.StringBuilder()
                    ' The native call writes into this buffer, so its capacity must cover the
                    ' length reported for this index.
                    sb.EnsureCapacity(retcode + 1)

                    retcode = GetBanner(i, sb)
                    ' For both text calls, -1 is reported as a null buffer and -2 as a bad index.
                    If retcode = -1 Then Throw New System.ArgumentNullException("sb")
                    If retcode = -2 Then Throw New System.IndexOutOfRangeException

                    ' The banner must be copied into a string now, because the same builder is
                    ' reused below to receive the spanned text.
                    localBanner = sb.ToString

                    retcode = GetSpannedTextLength(i)
                    If retcode = -1 Then Throw New System.IndexOutOfRangeException

                    ' Only the capacity is grown here; GetSpannedText fills the builder, and its
                    ' result is read directly in the Add below.
                    sb.EnsureCapacity(retcode + 1)

                    retcode = GetSpannedText(i, sb)
                    If retcode = -1 Then Throw New System.ArgumentNullException("sb")
                    If retcode = -2 Then Throw New System.IndexOutOfRangeException

                    Try
                        ' The list is keyed by start line, so a second region starting on the same
                        ' line makes Add throw. The catch logs it and keeps the first one, and the
                        ' loop goes on with the next index.
                        OutlineList.Add(localStartLine, New Outline(localStartLine, localStartLineOffset, localEndLine, localEndLineOffset, bIsExpanded, bIsControlledByEditor, localBanner, sb.ToString))
                    Catch ex As Exception
                        g_objTrace.LogTrace(String.Format("StartLine={0} EndLine={1} has duplicate Outline", localStartLine, localEndLine))
                    End Try

                Next i

                ' The native getters index into the current snapshot, so it is released only after
                ' every region has been read.
                ClearSnapshot()
            Catch ex As Exception
                ' Errors are shown here and not rethrown, so the caller always receives an
                ' instance, and its list may be empty or only partly filled.
                Main.ShowError(ex, "")
            End Try
        End Sub

#End Region
    End Class

    <System.Runtime.InteropServices.ComVisible(False)> Public Class LowLevel
        <System.Runtime.InteropServices.DllImport("SpOutlinesInfoLowLevel.dll", EntryPoint:="Initialize")> _
        Private Shared Function _Initialize(ByVal AppObj As EnvDTE.DTE) As Integer
        End Function

        <System.Runtime.InteropServices.DllImport("SpOutlinesInfoLowLevel.dll", EntryPoint:="UnInitialize")> _
        Public Shared Sub UnInitialize()
        End Sub

        <CLSCompliant(False)> _
        Public Shared Sub Initialize(ByVal AppObj As EnvDTE.DTE)
            If AppObj Is Nothing Then Throw New System.ArgumentNullException("AppObj")
            ' The native entry point is private, so this wrapper is the only route in, and it
            ' rejects a null DTE first.
            Dim retcode As Integer = _Initialize(AppObj)
            If retcode <> 0 Then
                ' Any nonzero code is wrapped so that the Message property can turn it into
                ' readable text.
                Throw New LowLevelInitializationException(retcode)
            End If
        End Sub

    End Class

    <System.Runtime.InteropServices.ComVisible(False)> Public Class LowLevelInitializationException
        Inherits Exception

        Public Sub New(ByVal ErrorCode As Integer)
            MyBase.New("Unexpected error occured while initializing low-level outlining routines.")
            ' HResult holds the native return code; Message reads it back to choose the detail
            ' text.
            MyBase.HResult = ErrorCode
        End Sub

        Public Overrides ReadOnly Property Message() As String
            Get
                ' Codes -1, -2 and -3 get a specific detail line and anything else gets "Unknown
                ' error." The base text comes first, followed by a blank line.
                Select Case MyBase.HResult
                    Case -1
                        Return MyBase.Message & Environment.NewLine & Environment.NewLine & "Failed to obtain IServiceProvider."
                    Case -2
                        Return MyBase.Message & Environment.NewLine & Environment.NewLine & "Failed to obtain iHidTxtMgr."
                    Case -3
                        Return MyBase.Message & Environment.NewLine & Environment.NewLine & "Failed to obtain iRTD."
                    Case Else
                        Return MyBase.Message & Environment.NewLine & Environment.NewLine & "Unknown error."
                End Select
            End Get
        End Property
    End Class
End Namespace
