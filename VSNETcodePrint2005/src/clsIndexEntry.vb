Imports S1PrintPreviewControl

''' <summary>
''' Field holder for one index canvas: its page count, the pages before it, and the entries it
''' prints.
''' </summary>
Friend Class clsIndexEntry

    Friend IndexCanvas As S1RenderCanvas                ' Canvas to hold the index
    Friend ThisIndexPageCount As Integer                ' Pages on the Canvas
    Friend PagesBeforeThisIndex As Integer              ' Pages before the index
    Friend IndexList As Collections.SortedList          ' List of indexed entries
    Friend Name As String
    Friend Key As String

End Class
