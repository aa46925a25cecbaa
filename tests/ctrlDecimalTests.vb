Imports System.Reflection

Public Class ctrlDecimalTests

    ''' <summary>What a keyboard edit does to the up-down box: new text, marked as the user's.</summary>
    Private Shared Sub TypeText(ByVal box As NumericUpDown, ByVal text As String)
        ' Setting Text alone does not count as a user edit, so the non-public UserEdit flag is set
        ' by reflection to make the box parse the text as typed input.
        box.Text = text
        GetType(UpDownBase).GetProperty("UserEdit", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(box, True, Nothing)
    End Sub

    Private Shared Function PressKey(ByVal box As NumericUpDown, ByVal key As Char) As Boolean
        Dim e As New KeyPressEventArgs(key)
        ' Invokes the box's key handling by reflection; Handled set to True means the key was
        ' refused.
        GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, New Object() {e})
        Return e.Handled
    End Function

    <Fact>
    Public Sub TypedValueIsKeptWithinLimitsAndReported()
        Using frm As New Form, other As New TextBox
            Dim box As New ctrlDecimal.ctrlDecimal
            Dim reported As New List(Of Decimal)
            AddHandler box.ValueChanged, Sub(v As Decimal) reported.Add(v)
            frm.Controls.Add(box)
            other.Top = 40
            frm.Controls.Add(other)
            frm.Show()
            box.Minimum = 1
            box.Maximum = 10
            box.DecimalPlaces = 2

            box.NumericUpDown.Focus()
            TypeText(box.NumericUpDown, "7.25")
            ' Moving focus to the other text box ends the edit, which commits the text and raises
            ' ValueChanged.
            other.Focus()
            Assert.Equal(7.25D, box.Value)
            Assert.Equal(7.25D, reported(reported.Count - 1))

            box.NumericUpDown.Focus()
            TypeText(box.NumericUpDown, "12")
            other.Focus()
            ' 12 is above the Maximum of 10, so the value is clamped to 10, and 10 is what gets
            ' reported.
            Assert.Equal(10D, box.Value)
            Assert.Equal(10D, reported(reported.Count - 1))

            ' The sign and the separator come from the current culture, so these checks hold under
            ' any locale.
            Assert.True(PressKey(box.NumericUpDown, Globalization.NumberFormatInfo.CurrentInfo.NegativeSign(0)))
            Assert.False(PressKey(box.NumericUpDown, "5"c))
            ' "10.00" holds a separator already, so a second one is refused.
            Assert.True(PressKey(box.NumericUpDown, Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator(0)))

            ' An out-of-range value that reaches the validation shows its error and keeps the focus.
            TypeText(box.NumericUpDown, "12")
            Dim e As New System.ComponentModel.CancelEventArgs
            ' OnValidating is raised directly while the text still reads 12, so the control's own
            ' check sees the out-of-range text, cancels and sets the error.
            GetType(Control).GetMethod("OnValidating", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box.NumericUpDown, New Object() {e})
            Assert.True(e.Cancel)
            Assert.Equal("Value > Expected maximum", box.ErrorProvider.GetError(box.NumericUpDown))
        End Using
    End Sub

End Class
