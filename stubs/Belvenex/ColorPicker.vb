' A plain stand-in for the ColorPicker control library (Belvenex.ColorPicker): a box that shows the
' colour and its name, lets the user pick another with the standard ColorDialog when clicked, and
' raises ColorChanged with the new colour. Written for this project, not that library's code.

Namespace ColorPicker

    ''' <summary>The colour that ColorChanged hands to its handlers.</summary>
    Public Class ColorEventArgs
        Inherits EventArgs

        Private ReadOnly m_Color As Color

        Public Sub New(ByVal Color As Color)
            m_Color = Color
        End Sub

        Public ReadOnly Property Color() As Color
            Get
                Return m_Color
            End Get
        End Property

    End Class

    Public Delegate Sub ColorChangedEventHandler(ByVal sender As Object, ByVal e As ColorEventArgs)

    ''' <summary>
    ''' Shows a swatch of Color with its name. A click (or Space/Enter) opens a ColorDialog; a new
    ''' colour chosen there, like any new value set from code, raises ColorChanged.
    ''' </summary>
    Public Class ColorPicker
        Inherits Control

        Private m_Color As Color = Color.Black

        Public Event ColorChanged As ColorChangedEventHandler

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            Size = New Size(75, 23)
            Cursor = Cursors.Hand
        End Sub

        Public Property Color() As Color
            Get
                Return m_Color
            End Get
            Set(ByVal value As Color)
                If value.ToArgb = m_Color.ToArgb AndAlso value.Name = m_Color.Name Then Exit Property
                m_Color = value
                Invalidate()
                RaiseEvent ColorChanged(Me, New ColorEventArgs(value))
            End Set
        End Property

        ''' <summary>Lets the user choose a colour; True when a new one was taken.</summary>
        Public Function PickColor() As Boolean
            Using dlg As New ColorDialog
                dlg.Color = m_Color
                dlg.FullOpen = True
                If dlg.ShowDialog(FindForm) <> DialogResult.OK Then Return False
                Color = dlg.Color
            End Using
            Return True
        End Function

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            If Enabled Then PickColor()
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.KeyCode = Keys.Space OrElse e.KeyCode = Keys.Enter Then PickColor()
        End Sub

        Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
            MyBase.OnEnabledChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            MyBase.OnLostFocus(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            Dim rc As Rectangle = ClientRectangle
            g.Clear(BackColor)
            ControlPaint.DrawBorder3D(g, rc, Border3DStyle.Sunken)
            rc.Inflate(-3, -3)
            Dim swatch As New Rectangle(rc.X, rc.Y, Math.Min(rc.Height * 2, rc.Width), rc.Height)
            Using br As New SolidBrush(If(Enabled, m_Color, ControlPaint.LightLight(m_Color)))
                g.FillRectangle(br, swatch)
            End Using
            g.DrawRectangle(SystemPens.ControlDark, swatch)
            Dim rcText As New Rectangle(swatch.Right + 3, rc.Y, rc.Width - swatch.Width - 3, rc.Height)
            If rcText.Width > 0 Then
                Dim name As String = If(m_Color.IsNamedColor, m_Color.Name, ColorTranslator.ToHtml(m_Color))
                TextRenderer.DrawText(g, name, Font, rcText, If(Enabled, ForeColor, SystemColors.GrayText), TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis)
            End If
            If Focused AndAlso ShowFocusCues Then ControlPaint.DrawFocusRectangle(g, ClientRectangle)
        End Sub

    End Class

End Namespace
