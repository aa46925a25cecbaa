' A plain stand-in for Visual Studio (part of the host), not Visual Studio's code.
'
' DTE.Windows: tool windows an add-in creates with CreateToolWindow2 (its user control hosted
' in a form of the host) and the windows of opened documents.
Imports EnvDTE

''' <summary>DTE.Windows (Windows and Windows2).</summary>
Public Class HostWindows
    Inherits StandIn

    Private ReadOnly m_Dte As HostDTE
    Friend ReadOnly List As New List(Of HostWindow)
    ''' <summary>The host's main form, owner of the tool windows (may be Nothing).</summary>
    Public Property OwnerForm As Form

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(Windows), GetType(EnvDTE80.Windows2)}
    End Function

    Friend Sub New(dte As HostDTE)
        m_Dte = dte
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    ''' <summary>By 1-based index or caption.</summary>
    Public Function Item(index As Object) As HostWindow
        If TypeOf index Is String Then
            For Each w As HostWindow In List
                If String.Equals(w.Caption, CStr(index), StringComparison.OrdinalIgnoreCase) Then Return w
            Next
            Throw New ArgumentException("There is no window '" & CStr(index) & "'.")
        End If
        Return List(CInt(index) - 1)
    End Function

    Public Function GetEnumerator() As IEnumerator
        Return List.ToArray().GetEnumerator()
    End Function

    Public ReadOnly Property DTE As HostDTE
        Get
            Return m_Dte
        End Get
    End Property

    Public ReadOnly Property Parent As HostDTE
        Get
            Return m_Dte
        End Get
    End Property

    ''' <summary>Creates the user control Class of the assembly in a (hidden) tool window.</summary>
    Public Function CreateToolWindow2(Addin As Object, Assembly As String, [Class] As String, Caption As String,
                                      GuidPosition As String, ByRef ControlObject As Object) As HostWindow
        ' Addin and GuidPosition are never read in this stub, whereas Visual Studio uses
        ' GuidPosition as the identity of the tool window it creates.
        Dim asm As System.Reflection.Assembly = Nothing
        Dim wanted As String = System.IO.Path.GetFileName(Assembly.Replace("\"c, "/"c))
        For Each a As System.Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
            If Not a.IsDynamic AndAlso String.Equals(System.IO.Path.GetFileName(a.Location), wanted, StringComparison.OrdinalIgnoreCase) Then asm = a : Exit For
        Next
        If asm Is Nothing Then asm = System.Reflection.Assembly.LoadFrom(Assembly)
        Dim t As System.Type = asm.GetType([Class], True)
        Dim control As Control = DirectCast(Activator.CreateInstance(t), Control)
        Dim form As New Form()
        form.Text = Caption
        form.ClientSize = New Size(Math.Max(300, control.Width), Math.Max(400, control.Height))
        form.StartPosition = FormStartPosition.CenterScreen
        form.ShowInTaskbar = False
        control.Dock = DockStyle.Fill
        form.Controls.Add(control)
        Dim w As New HostWindow(Me, Caption, Nothing)
        w.Form = form
        w.Object = control
        List.Add(w)
        ControlObject = control
        Return w
    End Function

    Friend Sub Removed(w As HostWindow)
        List.Remove(w)
    End Sub
End Class

''' <summary>A tool window or a document window.</summary>
Public Class HostWindow
    Inherits StandIn

    Private ReadOnly m_Windows As HostWindows
    Private ReadOnly m_Document As HostDocument
    Private m_Form As Form
    Private m_Caption As String

    Protected Overrides Function Interfaces() As System.Type()
        Return {GetType(Window), GetType(EnvDTE80.Window2)}
    End Function

    Friend Sub New(windows As HostWindows, caption As String, document As HostDocument)
        m_Windows = windows
        m_Caption = caption
        m_Document = document
    End Sub

    ''' <summary>The form showing a tool window (Nothing for a document window).</summary>
    Public Property Form As Form
        Get
            Return m_Form
        End Get
        Friend Set(value As Form)
            m_Form = value
            ' Closing the form by hand only hides the tool window, as in the IDE.
            AddHandler m_Form.FormClosing, Sub(s, e)
                                               If e.CloseReason = CloseReason.UserClosing Then
                                                   e.Cancel = True
                                                   m_Form.Hide()
                                               End If
                                           End Sub
        End Set
    End Property

    ''' <summary>The user control of a tool window.</summary>
    Public Property [Object] As Object

    Public Property Caption As String
        Get
            Return m_Caption
        End Get
        Set(value As String)
            m_Caption = value
            If m_Form IsNot Nothing Then m_Form.Text = value
        End Set
    End Property

    Public Property Visible As Boolean
        Get
            If m_Form IsNot Nothing Then Return m_Form.Visible
            Return m_Document IsNot Nothing AndAlso m_Document.IsOpen
        End Get
        Set(value As Boolean)
            If m_Form Is Nothing Then Return
            If value Then
                If Not m_Form.Visible Then
                    If m_Windows.OwnerForm IsNot Nothing AndAlso Not m_Windows.OwnerForm.IsDisposed Then
                        m_Form.Show(m_Windows.OwnerForm)
                    Else
                        m_Form.Show()
                    End If
                End If
            Else
                m_Form.Hide()
            End If
        End Set
    End Property

    Public ReadOnly Property Document As HostDocument
        Get
            Return m_Document
        End Get
    End Property

    Public ReadOnly Property ProjectItem As HostProjectItem
        Get
            Return If(m_Document Is Nothing, Nothing, m_Document.ProjectItem)
        End Get
    End Property

    Public ReadOnly Property Selection As Object
        Get
            Return If(m_Document Is Nothing, Nothing, m_Document.Selection)
        End Get
    End Property

    Public ReadOnly Property Kind As String
        Get
            Return If(m_Document Is Nothing, "Tool", "Document")
        End Get
    End Property

    Public ReadOnly Property Type As vsWindowType
        Get
            Return If(m_Document Is Nothing, vsWindowType.vsWindowTypeToolWindow, vsWindowType.vsWindowTypeDocument)
        End Get
    End Property

    Public ReadOnly Property Collection As HostWindows
        Get
            Return m_Windows
        End Get
    End Property

    Public ReadOnly Property DTE As HostDTE
        Get
            Return m_Windows.DTE
        End Get
    End Property

    Public Property IsFloating As Boolean = True
    Public Property Linkable As Boolean

    Public Property Width As Integer
        Get
            Return If(m_Form Is Nothing, 0, m_Form.Width)
        End Get
        Set(value As Integer)
            If m_Form IsNot Nothing Then m_Form.Width = value
        End Set
    End Property

    Public Property Height As Integer
        Get
            Return If(m_Form Is Nothing, 0, m_Form.Height)
        End Get
        Set(value As Integer)
            If m_Form IsNot Nothing Then m_Form.Height = value
        End Set
    End Property

    Public Sub Activate()
        If m_Document IsNot Nothing Then m_Document.Activate()
        If m_Form IsNot Nothing Then
            Visible = True
            m_Form.Activate()
        End If
    End Sub

    Public Sub SetFocus()
        Activate()
    End Sub

    ''' <summary>
    ''' SaveChanges is ignored here, whereas Visual Studio uses it to decide whether a document
    ''' window's changes are saved on closing.
    ''' </summary>
    Public Sub Close(Optional SaveChanges As vsSaveChanges = vsSaveChanges.vsSaveChangesNo)
        If m_Form IsNot Nothing Then
            m_Form.Dispose()
            m_Form = Nothing
        End If
        If m_Document IsNot Nothing Then m_Document.Close()
        m_Windows.Removed(Me)
    End Sub
End Class
