Option Explicit On
Imports System.Text.RegularExpressions

Module RPN
#Region "Tokens"
    ''' <summary>
    ''' Values are written as single bytes by Token.Serialize. They must stay within 0-255, and
    ''' renumbering changes the meaning of stored data.
    ''' </summary>
    Private Enum enTokenType
        'A somewhat naff approach to type detection, could be revised later:
        'Look at next character, then:
        '- If it matches [0-9], is a number.
        '- If it matches [*+-/^], is an operator.
        '- If it matches [A-z], is a function name.
        '- If it matches $, it's a variable name.
        NULL = 0
        TOKEN_WHITESPACE = 1
        TOKEN_NUMBER = 2
        TOKEN_OPERATOR = 3 'Mathematical operator.
        TOKEN_FUNCTION = 4
        TOKEN_FUNCTION_UNARY = 5 'Special function, like sqrt()
        TOKEN_CONSTANT = 6 ' Literal value, like pi
        TOKEN_VARIABLE = 7 'Variable, can be changed by user code
        TOKEN_VARIABLE_LITERAL = 8 'Variable name as an operand
    End Enum

    ''' <summary>
    ''' Stored as one byte by Token.Serialize, so the numbering is part of the byte format.
    ''' </summary>
    Private Enum enOperator
        NULL = 0
        OPER_ADD = 1
        OPER_SUBTRACT = 2
        OPER_MULTIPLY = 3
        OPER_DIVIDE = 4
        OPER_EXPONENT = 5
    End Enum

    ''' <summary>
    ''' Stored as one byte by Token.Serialize, so the numbering is part of the byte format.
    ''' </summary>
    Private Enum enFunction
        NULL = 0
        FUNCTION_ABS = 1
        FUNCTION_CEIL = 2
        FUNCTION_COS = 3
        FUNCTION_FLOOR = 4
        FUNCTION_SIN = 5
        FUNCTION_SQRT = 6
        FUNCTION_TAN = 7
        FUNCTION_E = 8
        FUNCTION_PI = 9
        FUNCTION_SET = 10
    End Enum

    ''' <summary>
    ''' One token of any kind. Which fields matter depends on Type: Oper for operators, Func for
    ''' functions and constants, dblData for numbers, and Data for names.
    ''' </summary>
    Private Structure Token
        Dim Type As enTokenType
        Dim Oper As enOperator
        Dim Data As String
        Dim dblData As Double
        Dim Func As enFunction

        ''' <summary>
        ''' Byte layout: type, operator, length of Data, Data in ASCII, length of the dblData text,
        ''' that text, function. For example, "+" becomes 3, 1, 1, "+", 1, "0", 0, which is seven
        ''' bytes. Each length is a single byte, so text longer than 255 characters makes CByte
        ''' throw.
        ''' </summary>
        Public Function Serialize() As Byte()
            Dim bytea As New List(Of Byte)
            bytea.Add(CByte(Type))
            bytea.Add(CByte(Oper))
            bytea.Add(CByte(Data.Length))
            bytea.AddRange(Text.Encoding.ASCII.GetBytes(Data))
            ' The number is written as ToString text and read back with Double.Parse, and both use
            ' the invariant culture, so the bytes read the same under any culture.
            Dim dblText As String = dblData.ToString(Globalization.CultureInfo.InvariantCulture)
            bytea.Add(CByte(dblText.Length))
            bytea.AddRange(Text.Encoding.ASCII.GetBytes(dblText))
            bytea.Add(CByte(Func))

            Return bytea.ToArray
        End Function

        ''' <summary>
        ''' Reads the layout written by Serialize. ptr lands on the second length byte; for Data "+"
        ''' that is ptr = 4.
        ''' </summary>
        Public Sub New(ByVal serialized As Byte())
            'Turn the serialized data held in a byte array into an unserialized token. 
            Type = CType(serialized(0), enTokenType)
            Oper = CType(serialized(1), enOperator)
            Dim DataLen As Integer = serialized(2)
            Dim ptr As Integer = DataLen + 3
            Data = Text.Encoding.ASCII.GetString(serialized, 3, DataLen)
            DataLen = serialized(ptr)
            dblData = Double.Parse(Text.Encoding.ASCII.GetString(serialized, ptr + 1, DataLen), Globalization.CultureInfo.InvariantCulture)
            ptr += DataLen + 1
            Func = CType(serialized(ptr), enFunction)
        End Sub

        Public Sub New(ByVal Type As enTokenType)
            Me.Type = Type
            Oper = enOperator.NULL
            Data = ""
            dblData = 0
            Func = enFunction.NULL
        End Sub

        Public Sub New(ByVal Type As enTokenType, ByVal Data As String)
            Me.Type = Type
            Oper = enOperator.NULL
            Me.Data = Data
            dblData = 0
            Func = enFunction.NULL
        End Sub

        Public Sub New(ByVal Type As enTokenType, ByVal Data As Double)
            Me.Type = Type
            Oper = enOperator.NULL
            Me.Data = Data.ToString
            dblData = Data
            Func = enFunction.NULL
        End Sub

        Public Sub New(ByVal Type As enTokenType, ByVal Oper As enOperator, ByVal Data As String)
            Me.Type = Type
            Me.Oper = Oper
            Me.Data = Data
            dblData = 0
            Func = enFunction.NULL
        End Sub

        Public Sub New(ByVal Type As enTokenType, ByVal Func As enFunction, ByVal Data As String)
            Me.Type = Type
            Oper = enOperator.NULL
            Me.Data = Data
            dblData = 0
            Me.Func = Func
        End Sub
    End Structure
#End Region

#Region "Solve RPN"
    ''' <summary>
    ''' Input must be the byte form from compileRPN, a sequence of length-prefixed token records.
    ''' </summary>
    Public Sub solveRPN(ByVal tokens() As Byte, Optional ByRef variables As Dictionary(Of String, Double) = Nothing)
        'Takes an RPN equation in the serialized form produced by compileRPN, tokenises it, solves it, and then yadda yadda yadda. The result is returned in `variables("ans")`.
        Dim tokenList As List(Of Token) = New List(Of Token)
        Dim ptr As Integer = 0
        Dim tokenLen As Integer
        Dim tokenData As Byte()

        ' Each record is a one-byte length followed by that many bytes of a serialized Token.
        While ptr < tokens.Length
            tokenLen = tokens(ptr)
            ptr += 1
            ' ReDim takes an upper bound, so the buffer holds tokenLen + 1 bytes. Only the first
            ' tokenLen are filled, and the constructor reads by its own length prefixes, never
            ' reaching the last byte.
            ReDim tokenData(tokenLen)
            Array.Copy(tokens, ptr, tokenData, 0, tokenLen)
            tokenList.Add(New Token(tokenData))
            ptr += tokenLen
        End While

        solveRPN(tokenList.ToArray(), variables)
    End Sub

    Public Sub solveRPN(ByVal Equation As String, Optional ByRef variables As Dictionary(Of String, Double) = Nothing)
        'Takes an RPN equation string, tokenises it, solves it, and then yadda yadda yadda. The result is returned in `variables("ans")`.
        Dim tokenList As List(Of Token) = New List(Of Token)

        While Equation.Length > 0
            tokenList.Add(nextToken(Equation))
        End While

        solveRPN(tokenList.ToArray(), variables)
    End Sub

    ''' <summary>
    ''' Evaluates left to right with a stack, and every result is pushed back as a TOKEN_NUMBER. The
    ''' single final value, or 0 for an empty stack, is stored in variables("ans").
    ''' </summary>
    Private Sub solveRPN(ByVal tokens() As Token, Optional ByRef variables As Dictionary(Of String, Double) = Nothing)
        'Takes an array of tokens, solves them, and then yadda yadda yadda.
        Dim Token, num1, num2 As Token
        Dim Stack As Stack = New Stack()
        Dim intLoop As Integer
        Dim dblLeft, dblResult As Double

        ' variables is ByRef, so a dictionary created here is handed back to the caller through
        ' the public overloads. That is how "ans" reaches a caller who passed nothing.
        If variables Is Nothing Then
            variables = New Dictionary(Of String, Double)
        End If

        intLoop = 0
        While intLoop < tokens.Length
            Token = tokens(intLoop)
            intLoop += 1
            Select Case Token.Type
                ' Any tokens after a NULL are ignored.
                Case enTokenType.NULL
                    'End of input.
                    Exit While
                Case enTokenType.TOKEN_WHITESPACE
                    ' nextToken never returns whitespace, so this is reached only by a type-1
                    ' token decoded from bytes.
                    Throw New Exception("nextToken returned whitespace. Something's b0rken.")
                Case enTokenType.TOKEN_NUMBER
                    Stack.Push(Token)
                Case enTokenType.TOKEN_OPERATOR
                    'Size check the stack.
                    If Stack.Count < 2 Then
                        Throw New Exception("Stack underflow.")
                    End If
                    num1 = CType(Stack.Pop(), Token)
                    num2 = CType(Stack.Pop(), Token)

                    'Type check to ensure we're good to run operation.
                    If Not (num1.Type = enTokenType.TOKEN_NUMBER And num2.Type = enTokenType.TOKEN_NUMBER) Then
                        Throw New Exception("Tokens on stack for operation are not numbers.")
                    End If

                    ' num2 was pushed first, so it is the left operand and num1 the right one.
                    ' For example, "5 3 -" gives 5 - 3 = 2, "2 3 ^" gives 2 ^ 3 = 8, and "6 3 /"
                    ' gives 6 / 3 = 2.
                    dblLeft = num2.dblData
                    dblResult = num1.dblData

                    'Run the operation.
                    Select Case Token.Oper
                        Case enOperator.OPER_ADD
                            dblResult = dblLeft + dblResult
                        Case enOperator.OPER_SUBTRACT
                            dblResult = dblLeft - dblResult
                        Case enOperator.OPER_MULTIPLY
                            dblResult = dblLeft * dblResult
                        Case enOperator.OPER_DIVIDE
                            ' The divisor is num1, the top value. It is checked explicitly so
                            ' that a zero divisor throws instead of producing an infinity or NaN.
                            If dblResult = 0 Then Throw New Exception("Divide by zero.")
                            dblResult = dblLeft / dblResult
                        Case enOperator.OPER_EXPONENT
                            dblResult = dblLeft ^ dblResult
                        Case Else
                            Throw New Exception("Internal parser error:" & vbCrLf & "I managed to tokenise an operator but I'm missing the code to actually perform the operation.")
                    End Select

                    Stack.Push(New Token(enTokenType.TOKEN_NUMBER, dblResult))
                Case enTokenType.TOKEN_FUNCTION
                    Select Case Token.Func
                        ' Expects "value $$name set", with a variable literal on top and a number
                        ' below it. Nothing is pushed back, so "5 $$x set" on its own stores x = 5
                        ' and leaves ans = 0.
                        Case enFunction.FUNCTION_SET
                            'Size check the stack.
                            If Stack.Count < 2 Then
                                Throw New Exception("Stack underflow.")
                            End If
                            num1 = CType(Stack.Pop(), Token)
                            num2 = CType(Stack.Pop(), Token)

                            'Type check to ensure we're good to save.
                            If Not (num1.Type = enTokenType.TOKEN_VARIABLE_LITERAL And num2.Type = enTokenType.TOKEN_NUMBER) Then
                                Throw New Exception("Tokens on stack for save function are not a variable and a number.")
                            End If

                            'Save the variable.
                            variables(num1.Data) = num2.dblData
                        Case Else
                            Throw New Exception("Internal parser error:" & vbCrLf & "I managed to tokenise a custom function but I'm missing the code to actually run it.")
                    End Select
                Case enTokenType.TOKEN_FUNCTION_UNARY
                    'Size check the stack.
                    If Stack.Count < 1 Then
                        Throw New Exception("Stack underflow.")
                    End If
                    num1 = CType(Stack.Pop(), Token)

                    'Type check to ensure we're good to run operation.
                    If Not num1.Type = enTokenType.TOKEN_NUMBER Then
                        Throw New Exception("Token on stack for function is not a number.")
                    End If

                    dblResult = num1.dblData

                    'Run the operation.
                    Select Case Token.Func
                        Case enFunction.FUNCTION_ABS
                            dblResult = Math.Abs(dblResult)
                        Case enFunction.FUNCTION_CEIL
                            dblResult = Math.Ceiling(dblResult)
                        Case enFunction.FUNCTION_COS
                            ' Input is in degrees, and dividing by 180/π converts it to radians.
                            ' For example, sin of 90 gives sin(π/2) = 1.
                            dblResult = Math.Cos(dblResult / (180 / Math.PI))
                        Case enFunction.FUNCTION_FLOOR
                            dblResult = Math.Floor(dblResult)
                        Case enFunction.FUNCTION_SIN
                            dblResult = Math.Sin(dblResult / (180 / Math.PI))
                        Case enFunction.FUNCTION_SQRT
                            dblResult = Math.Sqrt(dblResult)
                        Case enFunction.FUNCTION_TAN
                            dblResult = Math.Tan(dblResult / (180 / Math.PI))
                        Case Else
                            Throw New Exception("Internal parser error:" & vbCrLf & "I managed to tokenise a unary function but I'm missing the code to actually run it.")
                    End Select

                    Stack.Push(New Token(enTokenType.TOKEN_NUMBER, dblResult))
                Case enTokenType.TOKEN_CONSTANT
                    Select Case Token.Func
                        Case enFunction.FUNCTION_E
                            dblResult = Math.E
                        Case enFunction.FUNCTION_PI
                            dblResult = Math.PI
                        Case Else
                            Throw New Exception("Internal parser error:" & vbCrLf & "I managed to tokenise a constant but I'm missing the code to actually run it.")
                    End Select

                    Stack.Push(New Token(enTokenType.TOKEN_NUMBER, dblResult))
                Case enTokenType.TOKEN_VARIABLE
                    ' The "ans" from an earlier solve can be read as $ans when the same dictionary
                    ' is passed in again.
                    If Not variables.ContainsKey(Token.Data) Then
                        Throw New Exception("The variable referenced (""" & Token.Data & """) is not defined yet.")
                    End If

                    Stack.Push(New Token(enTokenType.TOKEN_NUMBER, variables(Token.Data)))
                Case enTokenType.TOKEN_VARIABLE_LITERAL
                    Stack.Push(Token)
            End Select
        End While

        ' "ans" is written last, so a value stored under "ans" by set is replaced by this result.
        ' A lone variable literal left on the stack gives ans = 0, because its dblData is 0.
        If Stack.Count > 1 Then
            Throw New Exception("Stack doesn't simplify down to a single value or empty.")
        ElseIf Stack.Count Then
            Token = CType(Stack.Pop(), Token)
            variables("ans") = Token.dblData
        Else
            variables("ans") = 0
        End If
    End Sub
#End Region

#Region "Compile RPN"
    ''' <summary>
    ''' The output is the token records read by the byte overload of solveRPN, which does not run
    ''' the string tokeniser again.
    ''' </summary>
    Public Function compileRPN(ByVal Equation As String) As Byte()
        'Takes an RPN equation string, tokenises it, then serialises[1] it for storage or internet transmission or whatever.
        '
        '[1] Serialise: Turn an unserialized object into a serialized[2] object.
        '[2] Serialized: An object that has been disassembled into a byte array suitable for storage or internet transmission or whatever. (e.g. A zipfile or a JPEG.)

        Dim Output As List(Of Byte) = New List(Of Byte)
        Dim Token As Byte()

        ' Trailing spaces make nextToken return a NULL token, and that token is stored too. For
        ' example, "1 2 + " ends with a NULL record, and solveRPN stops at it.
        While Equation.Length > 0
            Token = nextToken(Equation).Serialize

            ' The length prefix is one byte, so a token that serializes to more than 255 bytes
            ' throws an overflow.
            Output.Add(CType(Token.Length, Byte))
            Output.AddRange(Token)
        End While

        Return Output.ToArray()
    End Function
#End Region

#Region "Tokenise"
    ''' <summary>
    ''' Removes the token from the front of Equation (ByRef) and returns it. Every call except at
    ''' the end of input shortens Equation, so callers loop until it is empty.
    ''' </summary>
    Private Function nextToken(ByRef Equation As String) As Token
        'Grabs the next token in the string.

        'EBNF representation of this expression grammar:
        'single token>	= ws ( number | operator | function )

        '>{ws}<
        '>number<	= digit { digit | "." }
        '>operator<	= "+" | "-" | "*" | "/" | "^"
        '>function<	= letter { letter }

        '>digit< = "0" | "1" | "2" | "3" | "4" | "5" | "6" | "7" | "8" | "9"
        '>letter< = "A" | "B" | "C" | "D" | "E" | "F" | "G"
        '          | "H" | "I" | "J" | "K" | "L" | "M" | "N"
        '          | "O" | "P" | "Q" | "R" | "S" | "T" | "U"
        '          | "V" | "W" | "X" | "Y" | "Z" | "a" | "b"
        '          | "c" | "d" | "e" | "f" | "g" | "h" | "i"
        '          | "j" | "k" | "l" | "m" | "n" | "o" | "p"
        '          | "q" | "r" | "s" | "t" | "u" | "v" | "w"
        '          | "x" | "y" | "z"

        While Equation.Length > 0 AndAlso isWhitespace(Equation)
            nextWhitespace(Equation)
        End While

        If Equation.Length = 0 Then Return New Token(enTokenType.NULL)

        ' isNumber must run before isOperator so that a "-" directly followed by a digit starts a
        ' negative number. In "5 3 -2" the -2 is read as a number, and a "-" is subtraction only
        ' when anything but a digit follows it.
        If isNumber(Equation) Then Return nextNumber(Equation)
        If isOperator(Equation) Then Return nextOperator(Equation)
        ' The range [A-z] also covers "[", "\", "]", "^", "_" and "`". A leading "^" stays an
        ' operator only because isOperator is checked first.
        If isFunction(Equation) Then Return nextFunction(Equation)
        If isVariable(Equation) Then Return nextVariable(Equation)

        Throw New Exception("Invalid character in input stream:" & vbCrLf & "Found unrecognized character: """ & Equation.Substring(0, 1) & """")
    End Function

    Private Function isWhitespace(ByVal Equation As String) As Boolean
        'Searches for ASCII whitespace character.
        If Equation.Substring(0, 1) = " " Then
            Return True
        End If

        Return False
    End Function

    Private Function nextWhitespace(ByRef Equation As String) As Token
        'Searches for ASCII whitespace character.

        If Not isWhitespace(Equation) Then Throw New Exception("Expected: TOKEN_WHITESPACE" & vbCrLf & "Got: """ & Equation.Substring(0, 1) & """")
        Equation = Equation.Substring(1)
        Return New Token(enTokenType.TOKEN_WHITESPACE, " ")
    End Function

    Private Function isNumber(ByVal Equation As String) As Boolean
        'Searches for numeric digit 0-9 or the minus character (which can only appear at the start of a number.
        If Regex.IsMatch(Equation.Substring(0, 1), "[0-9]") Then
            Return True
        End If

        If Equation.Substring(0, 1) = "-" And Equation.Length > 1 Then
            If Regex.IsMatch(Equation.Substring(1, 1), "[0-9]") Then
                Return True
            End If
        End If

        Return False
    End Function

    Private Function nextNumber(ByRef Equation As String) As Token
        'Grabs the next token in the string, aka an uninterrupted string of digits 0-9 and or a period. As with other lexical analysers, the longest match is grabbed and returned as a token.

        'Digit	= "0" | "1" | "2" | "3" | "4" | "5" | "6" | "7" | "8" | "9"
        'Number	= ["-"] { digit | "." }

        If Not isNumber(Equation) Then Throw New Exception("Expected: TOKEN_NUMBER" & vbCrLf & "Got: """ & Equation.Substring(0, 1) & """")

        Dim Output As String = ""
        If Equation.Substring(0, 1) = "-" Then
            Output = "-"
            Equation = Equation.Substring(1)
        End If

        ' Only one "." is taken. A second one ends the number and is then rejected by nextToken as
        ' an invalid character, so "1.2.3" reads 1.2 and then fails on ".".
        While Regex.IsMatch(Equation.Substring(0, 1), "[0-9]") Or (Equation.Substring(0, 1) = "." And Not Output.Contains("."))
            Output += Equation.Substring(0, 1)
            Equation = Equation.Substring(1)
            ' Substring(0, 1) throws on an empty string, so the loop must stop as soon as the
            ' input runs out.
            If Equation.Length = 0 Then Exit While
        End While

        ' The "." is always the decimal point, whatever the current culture.
        Return New Token(enTokenType.TOKEN_NUMBER, Double.Parse(Output, Globalization.CultureInfo.InvariantCulture))
    End Function

    Private Function isOperator(ByVal Equation As String) As Boolean
        'Searches for valid operator to insert into equation.
        Select Case Equation.Substring(0, 1)
            Case "+"
                Return True
            Case "-"
                Return True
            Case "*"
                Return True
            Case "/"
                Return True
            Case "^"
                Return True
            Case Else
                Return False
        End Select
    End Function

    Private Function nextOperator(ByRef Equation As String) As Token
        'Returns the operator at the head of the equation.

        If Not isOperator(Equation) Then Throw New Exception("Expected: TOKEN_OPERATOR" & vbCrLf & "Got: """ & Equation.Substring(0, 1) & """")

        Dim Output As String = Equation.Substring(0, 1)
        Equation = Equation.Substring(1)

        Select Case Output
            Case "+"
                Return New Token(enTokenType.TOKEN_OPERATOR, enOperator.OPER_ADD, "+")
            Case "-"
                Return New Token(enTokenType.TOKEN_OPERATOR, enOperator.OPER_SUBTRACT, "-")
            Case "*"
                Return New Token(enTokenType.TOKEN_OPERATOR, enOperator.OPER_MULTIPLY, "*")
            Case "/"
                Return New Token(enTokenType.TOKEN_OPERATOR, enOperator.OPER_DIVIDE, "/")
            Case "^"
                Return New Token(enTokenType.TOKEN_OPERATOR, enOperator.OPER_EXPONENT, "^")
            Case Else
                Throw New Exception("Internal tokeniser error. You're fscked:" & vbCrLf & "Operator reported valid by isOperator is missing a handler in nextOperator: """ & Output & """")
        End Select
    End Function

    Private Function isFunction(ByVal Equation As String) As Boolean
        'Searches for alphabetic character.
        If Regex.IsMatch(Equation.Substring(0, 1), "[A-z]") Then
            Return True
        End If

        Return False
    End Function

    Private Function nextFunction(ByRef Equation As String) As Token
        'Grabs the next token in the string, aka an uninterrupted string of alphabetic characters.

        'EBNF representation of this function:
        'Function	= letter { letter }
        'Letter	= "A" | "B" | "C" | "D" | "E" | "F" | "G" |
        '          | "H" | "I" | "J" | "K" | "L" | "M" | "N" |
        '          | "O" | "P" | "Q" | "R" | "S" | "T" | "U" |
        '          | "V" | "W" | "X" | "Y" | "Z" | "a" | "b" |
        '          | "c" | "d" | "e" | "f" | "g" | "h" | "i" |
        '          | "j" | "k" | "l" | "m" | "n" | "o" | "p" |
        '          | "q" | "r" | "s" | "t" | "u" | "v" | "w" |
        '          | "x" | "y" | "z"

        If Not isFunction(Equation) Then Throw New Exception("Expected: TOKEN_FUNCTION" & vbCrLf & "Got: """ & Equation.Substring(0, 1) & """")

        Dim Output As String = ""
        While isFunction(Equation)
            Output += Equation.Substring(0, 1)
            Equation = Equation.Substring(1)
            If Equation.Length = 0 Then Exit While
        End While
        ' Function names are case-insensitive, so "SQRT" and "sqrt" give the same token.
        Output = Output.ToLower()

        Dim enOut As enFunction = enFunction.NULL
        Dim enType As enTokenType
        Select Case Output
            Case "abs"
                enType = enTokenType.TOKEN_FUNCTION_UNARY
                enOut = enFunction.FUNCTION_ABS
            Case "ceil"
                enType = enTokenType.TOKEN_FUNCTION_UNARY
                enOut = enFunction.FUNCTION_CEIL
            Case "cos"
                enType = enTokenType.TOKEN_FUNCTION_UNARY
                enOut = enFunction.FUNCTION_COS
            Case "floor"
                enType = enTokenType.TOKEN_FUNCTION_UNARY
                enOut = enFunction.FUNCTION_FLOOR
            Case "sin"
                enType = enTokenType.TOKEN_FUNCTION_UNARY
                enOut = enFunction.FUNCTION_SIN
            Case "sqrt"
                enType = enTokenType.TOKEN_FUNCTION_UNARY
                enOut = enFunction.FUNCTION_SQRT
            Case "tan"
                enType = enTokenType.TOKEN_FUNCTION_UNARY
                enOut = enFunction.FUNCTION_TAN
            Case "pi"
                enType = enTokenType.TOKEN_CONSTANT
                enOut = enFunction.FUNCTION_PI
            Case "e"
                enType = enTokenType.TOKEN_CONSTANT
                enOut = enFunction.FUNCTION_E
            Case "set"
                enType = enTokenType.TOKEN_FUNCTION
                enOut = enFunction.FUNCTION_SET
            Case Else
                Throw New Exception("Invalid function name:" & vbCrLf & "The function """ & Output & """ does not exist.")
        End Select

        Return New Token(enType, enOut, Output)
    End Function

    Private Function isVariable(ByVal Equation As String) As Boolean
        'Searches for variable symbol by checking for leading "$".
        If Equation.Substring(0, 1) = "$" Then
            Return True
        End If

        Return False
    End Function

    Private Function nextVariable(ByRef Equation As String) As Token
        'Grabs the next token in the string, aka an uninterrupted string of alphabetic characters starting with the $ character.

        'EBNF representation of this function:
        'Variable = "$" ["$"] { letter }
        '>letter< = "A" | "B" | "C" | "D" | "E" | "F" | "G" |
        '          | "H" | "I" | "J" | "K" | "L" | "M" | "N" |
        '          | "O" | "P" | "Q" | "R" | "S" | "T" | "U" |
        '          | "V" | "W" | "X" | "Y" | "Z" | "a" | "b" |
        '          | "c" | "d" | "e" | "f" | "g" | "h" | "i" |
        '          | "j" | "k" | "l" | "m" | "n" | "o" | "p" |
        '          | "q" | "r" | "s" | "t" | "u" | "v" | "w" |
        '          | "x" | "y" | "z"

        If Not isVariable(Equation) Then Throw New Exception("Expected: TOKEN_VARIABLE" & vbCrLf & "Got: """ & Equation.Substring(0, 1) & """")

        Dim Output As String = ""
        Dim Type As enTokenType = enTokenType.TOKEN_VARIABLE

        Equation = Equation.Substring(1)
        ' "$$name" gives a variable literal, which is the operand for set. "$name" is replaced by
        ' its stored value when solved.
        If Equation.Substring(0, 1) = "$" Then
            Type = enTokenType.TOKEN_VARIABLE_LITERAL
            Equation = Equation.Substring(1)
        End If

        While Regex.IsMatch(Equation.Substring(0, 1), "[A-z]")
            Output += Equation.Substring(0, 1)
            Equation = Equation.Substring(1)
            If Equation.Length = 0 Then Exit While
        End While
        ' Lowercased so that variable names are case-insensitive.
        Output = Output.ToLower()

        Return New Token(Type, Output)
    End Function
#End Region
End Module
