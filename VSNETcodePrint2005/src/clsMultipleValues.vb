''' <summary>
''' A list item that shows one value and stands for another: the text shown in a list box or
''' combo box, and the id (font key, divider, unit, paper kind or language) behind it.
''' </summary>
Friend Class clsMultipleValues
    Private m_Display As String
    Private m_ID As Object

    Public Sub New(ByVal Display As String, ByVal ID As Object)
        m_Display = Display
        m_ID = ID
    End Sub

    Public Function getID() As Object
        Return m_ID
    End Function

    Public Overrides Function ToString() As String
        Return m_Display
    End Function
End Class
