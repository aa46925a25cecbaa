' Subclassing AxHost gives access to its protected shared color converters, which the two shared
' functions expose publicly to convert between System.Drawing.Color and OLE color values held as
' UInt32.
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

Class cStdOle
   Inherits AxHost

   Public Sub New()
      MyBase.New("59EE46BA-677D-4D20-BF10-8D8067CB8B33")
   End Sub

   Public Shared Function ConvertFrom_OleColor(ByVal intColor As UInt32) As Color
         On Error Resume Next
         Return GetColorFromOleColor(intColor)
         Err.Clear()
         Exit Function
   End Function

   Public Shared Function ConvertTo_OleColor(ByVal objColor As Color) As UInt32
         On Error Resume Next
         Return GetOleColorFromColor(objColor)
         Err.Clear()
         Exit Function
   End Function
End Class
