''' <summary>
''' Stand-in for the Windows Script Control (MSScriptControl.ScriptControl), a COM component that
''' can't be had here. Eval works out the VBScript arithmetic that CodeLine.ParseAddressFormula
''' builds: decimal numbers, + - * / \, parentheses, unary minus, and AND, OR, NOT bit by bit on
''' whole numbers, in VBScript's order. Anything else throws.
''' </summary>
Public Class ScriptControl

    Public Property Language As String

    Private Tokens As List(Of String)
    Private Position As Integer

    Public Function Eval(Expression As String) As Object
        Tokens = New List(Of String)
        For Each Match As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(Expression, "\d*\.?\d+|[A-Za-z]+|\S")
            Tokens.Add(Match.Value.ToUpper)
        Next
        Position = 0
        Dim Value As Double = ParseOr()
        If Position < Tokens.Count Then Throw New InvalidOperationException("Syntax error at '" & Tokens(Position) & "'")
        Return Value
    End Function

    ''' <summary>
    ''' Takes the next token when it is one of Operators and returns it, else returns "".
    ''' </summary>
    Private Function Take(ParamArray Operators() As String) As String
        If Position < Tokens.Count AndAlso Array.IndexOf(Operators, Tokens(Position)) >= 0 Then
            Position += 1
            Return Tokens(Position - 1)
        End If
        Return ""
    End Function

    ' VBScript rounds to a whole number (half to even) before a bitwise or integer operation.
    Private Function Whole(Value As Double) As Long
        If Math.Abs(Value) > Integer.MaxValue Then Throw New OverflowException("Overflow")
        Return CLng(Math.Round(Value, MidpointRounding.ToEven))
    End Function

    Private Function ParseOr() As Double
        Dim Value As Double = ParseAnd()
        Do While Take("OR") <> ""
            Value = Whole(Value) Or Whole(ParseAnd())
        Loop
        Return Value
    End Function

    Private Function ParseAnd() As Double
        Dim Value As Double = ParseNot()
        Do While Take("AND") <> ""
            Value = Whole(Value) And Whole(ParseNot())
        Loop
        Return Value
    End Function

    Private Function ParseNot() As Double
        If Take("NOT") <> "" Then Return Not Whole(ParseNot())
        Return ParseAdd()
    End Function

    Private Function ParseAdd() As Double
        Dim Value As Double = ParseIntegerDivide()
        Do
            Select Case Take("+", "-")
                Case "+" : Value += ParseIntegerDivide()
                Case "-" : Value -= ParseIntegerDivide()
                Case Else : Return Value
            End Select
        Loop
    End Function

    Private Function ParseIntegerDivide() As Double
        Dim Value As Double = ParseMultiply()
        Do While Take("\") <> ""
            Dim Divisor As Long = Whole(ParseMultiply())
            If Divisor = 0 Then Throw New DivideByZeroException("Division by zero")
            Value = Whole(Value) \ Divisor
        Loop
        Return Value
    End Function

    Private Function ParseMultiply() As Double
        Dim Value As Double = ParseUnary()
        Do
            Select Case Take("*", "/")
                Case "*" : Value *= ParseUnary()
                Case "/"
                    Dim Divisor As Double = ParseUnary()
                    If Divisor = 0 Then Throw New DivideByZeroException("Division by zero")
                    Value /= Divisor
                Case Else : Return Value
            End Select
        Loop
    End Function

    Private Function ParseUnary() As Double
        If Take("-") <> "" Then Return -ParseUnary()
        If Take("(") <> "" Then
            Dim Value As Double = ParseOr()
            If Take(")") = "" Then Throw New InvalidOperationException("Expected ')'")
            Return Value
        End If
        Dim Number As Double
        If Position < Tokens.Count AndAlso Double.TryParse(Tokens(Position), Globalization.NumberStyles.AllowDecimalPoint, Globalization.CultureInfo.InvariantCulture, Number) Then
            Position += 1
            Return Number
        End If
        Throw New InvalidOperationException("Syntax error" & If(Position < Tokens.Count, " at '" & Tokens(Position) & "'", " at the end"))
    End Function

End Class
