Namespace Sample

    ' The options dialog shows this sample.
    Public Class Greeter

        Public Function Greet(ByVal Name As String) As String
            If Name = "" Then
                Return "Hello, world"
            End If
            Return "Hello, " & Name
        End Function

    End Class

End Namespace
