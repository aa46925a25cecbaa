Imports System.Globalization

Public Class ctrlDecimal

    Dim m_ControlEntered As Boolean = False
    ''' <summary>
    ''' Each culture string is cut to its first character and read once at construction, so a later
    ''' culture change is not picked up.
    ''' </summary>
    Dim m_DecimalSeparator As Char = NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
    Dim m_NegativeSign As Char = NumberFormatInfo.CurrentInfo.NegativeSign
    Dim m_GroupSeparator As Char = NumberFormatInfo.CurrentInfo.NumberGroupSeparator

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' With zero decimal places the text must parse as a Long, otherwise as a Decimal, both in the
    ''' current culture.
    ''' </summary>
    Private Sub ValidateInput()
        ' Raises an exception if input is invalid

        If NumericUpDown.Text.Length = 0 Then
            Throw New Exception("Field cannot be empty")
        End If

        Try
            If NumericUpDown.DecimalPlaces > 0 Then
                Dim value As Decimal
                value = Decimal.Parse(NumericUpDown.Text)
                If value < NumericUpDown.Minimum Then
                    Throw New Exception("Value < Expected minimum")
                End If
                If value > NumericUpDown.Maximum Then
                    Throw New Exception("Value > Expected maximum")
                End If
            Else
                Dim value As Long
                value = Long.Parse(NumericUpDown.Text)
                If value < NumericUpDown.Minimum Then
                    Throw New Exception("Value < Expected minimum")
                End If
                If value > NumericUpDown.Maximum Then
                    Throw New Exception("Value > Expected maximum")
                End If
            End If
        Catch ex As SystemException
            ' Only a failed parse (format or overflow) lands here; the range messages above pass on.
            Throw New Exception("Non numeric value")
        End Try
    End Sub

    Private Sub HandleValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles NumericUpDown.Validating
        Try
            ValidateInput()
        Catch ex As Exception
            ' The input stays in the box, with its error shown, until it is valid.
            e.Cancel = True
            ErrorProvider.SetError(NumericUpDown, ex.Message)
        End Try
    End Sub

    Private Sub HandleValidated(ByVal sender As Object, ByVal e As EventArgs) Handles NumericUpDown.Validated
        ErrorProvider.SetError(NumericUpDown, "")
        If NumericUpDown.DecimalPlaces > 0 Then
            NumericUpDown.Text = String.Format("{0:F" + NumericUpDown.DecimalPlaces.ToString() + "}", NumericUpDown.Value)
            m_ControlEntered = False
        End If
    End Sub

    Private Sub NumericUpDown_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles NumericUpDown.KeyPress
        ErrorProvider.SetError(NumericUpDown, "")
        Dim idx As Integer

        Select Case e.KeyChar
            ' Negative and grouped input cannot be typed. This case comes first, so a group sign
            ' equal to the decimal sign is always blocked.
            Case m_NegativeSign, m_GroupSeparator
                ' Boucle qui supprime les signes '-' et '.' Entering key
                e.Handled = True
            Case m_DecimalSeparator
                If NumericUpDown.DecimalPlaces > 0 Then
                    idx = NumericUpDown.Text.IndexOf(m_DecimalSeparator)
                    ' Essaye de sélectionner quand tout est éfacé
                    If idx >= 0 Then
                        ' The flag is set only between Enter and the first separator key, while
                        ' the whole text is still selected. DEL clears that selection so the typed
                        ' separator can start a new value.
                        If m_ControlEntered Then
                            ' My changes
                            ' e.Handled don't work !!!!
                            SendKeys.Send("{DEL}")
                        Else
                            ' Otherwise a second decimal separator is refused, so the text never
                            ' holds more than one.
                            e.Handled = True
                        End If
                    End If
                    ' Any later separator key is now checked against the text instead of the entry
                    ' selection.
                    m_ControlEntered = False
                End If
        End Select
    End Sub
    Private Sub NumericUpDown_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDown.Enter
        ' if field is empty select value to automatically replace it
        ' enables also easy overwriting using keyboard
        ' does not work for mouse selection
        NumericUpDown.Select(0, NumericUpDown.Text.Length)

        ' My changes try to select the whole text when you entered
        ' it selects even at the we push key
        m_ControlEntered = True
    End Sub

    Public Property DecimalPlaces() As Integer
        Get
            DecimalPlaces = NumericUpDown.DecimalPlaces
        End Get
        Set(ByVal Value As Integer)
            NumericUpDown.DecimalPlaces = Value
        End Set
    End Property

    Public Property Increment() As Decimal
        Get
            Increment = NumericUpDown.Increment
        End Get
        Set(ByVal Value As Decimal)
            NumericUpDown.Increment = Value
        End Set
    End Property

    Public Property Maximum() As Decimal
        Get
            Maximum = NumericUpDown.Maximum
        End Get
        Set(ByVal Value As Decimal)
            NumericUpDown.Maximum = Value
        End Set
    End Property

    Public Property Minimum() As Decimal
        Get
            Minimum = NumericUpDown.Minimum
        End Get
        Set(ByVal Value As Decimal)
            NumericUpDown.Minimum = Value
        End Set
    End Property

    ''' <summary>
    ''' NumericUpDown rejects a value outside Minimum..Maximum, so set the range before the value.
    ''' </summary>
    Public Property Value() As Decimal
        Get
            Value = NumericUpDown.Value
        End Get
        Set(ByVal Value As Decimal)
            NumericUpDown.Value = Value
        End Set
    End Property

    ''' <summary>
    ''' Raised on Leave and Click rather than on every change, so the host may receive an unchanged
    ''' value.
    ''' </summary>
    Public Event ValueChanged(ByVal Value As Decimal)
    Private Sub NumericUpDown_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles NumericUpDown.Leave
        RaiseEvent ValueChanged(NumericUpDown.Value)
    End Sub

    Private Sub NumericUpDown_Click(ByVal sender As Object, ByVal e As EventArgs) Handles NumericUpDown.Click
        RaiseEvent ValueChanged(NumericUpDown.Value)
    End Sub

    Private Sub NumericUpDown_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDown.ValueChanged

    End Sub
End Class
