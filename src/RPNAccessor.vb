''' <summary>
''' Exposes RPN's solving and compiling routines through instance methods, forwarding each call and
''' its arguments unchanged, including the optional by-reference variables dictionary.
''' </summary>
Public Class RPNAccessor

    Sub solveRPN(ByVal tokens() As Byte, Optional ByRef variables As Dictionary(Of String, Double) = Nothing)
        RPN.solveRPN(tokens, variables)
    End Sub
    Sub solveRPN(ByVal equation As String, Optional ByRef variables As Dictionary(Of String, Double) = Nothing)
        RPN.solveRPN(equation, variables)
    End Sub
    Function compileRPN(ByVal equation As String) As Byte()
        Return RPN.compileRPN(equation)
    End Function
End Class
