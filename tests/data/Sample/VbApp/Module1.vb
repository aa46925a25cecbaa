Namespace Tools
    ' Entry point of the sample.
    Module Module1
        Sub Main()
            Dim s As String = "Hello"
            ' Prints Hello followed by 42, since Twice(21) returns 21 * 2.
            Console.WriteLine(s & Twice(21))
        End Sub

        Function Twice(ByVal n As Integer) As Integer
            Return n * 2
        End Function
    End Module
End Namespace
