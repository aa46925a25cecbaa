''' <summary>
''' Shared addition function, an empty method and a two-value nested enum.
''' </summary>
Public Class Util
	Public Shared Function Add(ByVal a As Integer, ByVal b As Integer) As Integer
		Return a + b
	End Function

	Public Shared Sub zeta()
	End Sub

	Public Enum Shade
		Light
		Dark
	End Enum
End Class
