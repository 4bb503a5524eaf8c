''' <summary>
''' Checks RPNAccessor through two helpers, one solving the equation text directly and one compiling
''' it to bytes and solving those bytes, so each behaviour can be asserted on both paths. Every
''' result is read from the "ans" entry of the variables dictionary. Other tests pass their own
''' dictionary so that variables carry over between calls.
''' </summary>
Public Class RPNAccessorTests
    Private ReadOnly rpn As New RPNAccessor

    Private Function Solve(equation As String) As Double
        ' Starts as Nothing, so the helper relies on solveRPN to supply the dictionary that holds
        ' "ans".
        Dim variables As Dictionary(Of String, Double) = Nothing
        rpn.solveRPN(equation, variables)
        Return variables("ans")
    End Function

    Private Function SolveCompiled(equation As String) As Double
        Dim variables As Dictionary(Of String, Double) = Nothing
        rpn.solveRPN(rpn.compileRPN(equation), variables)
        Return variables("ans")
    End Function

    <Fact>
    Sub SolvesTextIntoAns()
        Assert.Equal(5.0, Solve("1 2 3 + *"))
        Assert.Equal(1.0, Solve("90 sin"), 12)
        Assert.Equal(Math.PI, Solve("pi"))
        ' An empty equation still yields an answer of zero rather than throwing.
        Assert.Equal(0.0, Solve(""))
    End Sub

    <Fact>
    Sub KeepsVariablesAcrossSolves()
        Dim variables As New Dictionary(Of String, Double)
        rpn.solveRPN("5 $$X set", variables)
        ' Defined as "$$X" but read as "$x", so variable names are expected to match regardless of
        ' case.
        rpn.solveRPN("$x 2 *", variables)
        Assert.Equal(10.0, variables("ans"))
        rpn.solveRPN("$ans 1 +", variables)
        Assert.Equal(11.0, variables("ans"))
    End Sub

    <Fact>
    Sub CompilesToTokenRecords()
        Assert.Equal(New Byte() {7, 3, 1, 1, 43, 1, 48, 0}, rpn.compileRPN("+"))
    End Sub

    <Theory>
    <InlineData("1 2 + ")>
    <InlineData("-1.5 abs ceil e * 90 cos + $$v set $v")>
    Sub SolvesBytesAsText(equation As String)
        Assert.Equal(Solve(equation), SolveCompiled(equation))
    End Sub

    <Fact>
    Sub ReadsNumbersAlikeUnderAnyCulture()
        Dim culture As Globalization.CultureInfo = Globalization.CultureInfo.CurrentCulture
        ' Swedish formatting uses a comma as the decimal separator, so "-1.5" must not be parsed
        ' with the current culture.
        Globalization.CultureInfo.CurrentCulture = New Globalization.CultureInfo("sv-SE")
        Try
            Assert.Equal(-0.5, Solve("-1.5 1 +"))
            Assert.Equal(-0.5, SolveCompiled("-1.5 1 +"))
        Finally
            ' Restored in Finally so a failed assertion cannot leave other tests on the changed
            ' culture.
            Globalization.CultureInfo.CurrentCulture = culture
        End Try
    End Sub

    <Theory>
    <InlineData("5 3 -", 2.0)>
    <InlineData("6 3 /", 2.0)>
    <InlineData("2 3 ^", 8.0)>
    Sub TakesTheLowerValueAsLeftOperand(equation As String, expected As Double)
        ' The operand pushed first is the left one: 5 - 3 = 2, 6 / 3 = 2, 2 ^ 3 = 8.
        Assert.Equal(expected, SolveCompiled(equation))
        Assert.Equal(expected, Solve(equation))
    End Sub

    <Theory>
    <InlineData("5 0 /", "Divide by zero.")>
    <InlineData("1 +", "Stack underflow.")>
    <InlineData("2 foo", "Invalid function name")>
    <InlineData("$y", "not defined yet")>
    <InlineData("2 #", "Invalid character")>
    <InlineData("1 2", "doesn't simplify")>
    <InlineData("5 3 set", "not a variable and a number")>
    Sub RefusesBadInput(equation As String, reason As String)
        ' ThrowsAny accepts derived exception types, and only part of each message is matched.
        Assert.Contains(reason, Assert.ThrowsAny(Of Exception)(Sub() Solve(equation)).Message)
    End Sub
End Class
