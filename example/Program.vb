' Solves each argument as text and as its compiled bytes, each form with its own variables.
Module Program
    Sub Main(args As String())
        Dim rpn As New RPNAccessor
        Dim textVariables As New Dictionary(Of String, Double)
        Dim byteVariables As New Dictionary(Of String, Double)

        For Each equation As String In args
            Try
                rpn.solveRPN(equation, textVariables)
                Dim bytes As Byte() = rpn.compileRPN(equation)
                rpn.solveRPN(bytes, byteVariables)
                Console.WriteLine("{0}: text ans {1}, {2} bytes, bytes ans {3}", equation, textVariables("ans"), bytes.Length, byteVariables("ans"))
            Catch ex As Exception
                Console.WriteLine("{0}: {1}", equation, ex.Message.Replace(vbCrLf, " "))
            End Try
        Next
    End Sub
End Module
