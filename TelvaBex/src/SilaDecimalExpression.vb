' Evaluates a typed arithmetic expression to a Decimal and reports a message instead of throwing.
' TryCalculate builds an ExpressionParser, which first normalizes Arabic digits and operator signs
' to ASCII, then calls Calculate. Calculate descends through ParseSum, ParseProduct and
' ParseUnary, which share one position cursor and one depth counter. Each level handles a
' tighter-binding operator, so * and / bind before + and -, and chains evaluate left to right.
' Only format, divide-by-zero and overflow exceptions become a False result; any other exception
' propagates.
Option Explicit On
Option Strict On
Imports System.Globalization

Public NotInheritable Class SilaDecimalExpression
    Private Sub New()
    End Sub

    ''' <summary>
    ''' On failure result stays 0 and errorMessage holds the exception text; for example "(1+2)*3"
    ''' returns True with 9, and "1/0" returns False.
    ''' </summary>
    Public Shared Function TryCalculate(expression As String, ByRef result As Decimal, ByRef errorMessage As String) As Boolean
        result = 0D
        errorMessage = String.Empty
        Try
            Dim parser As New ExpressionParser(expression)
            result = parser.Calculate()
            Return True
        Catch ex As FormatException
            errorMessage = ex.Message
            Return False
        Catch ex As DivideByZeroException
            errorMessage = ex.Message
            Return False
        Catch ex As OverflowException
            errorMessage = ex.Message
            Return False
        End Try
    End Function

    Private NotInheritable Class ExpressionParser
        Private ReadOnly source As String
        Private position As Integer
        Private depth As Integer

        Public Sub New(value As String)
            ' Length is tested before trimming, so 256 characters counts surrounding spaces too.
            If String.IsNullOrWhiteSpace(value) OrElse value.Length > 256 Then
                Throw New FormatException("أدخل رقماً أو معادلة حسابية صحيحة (بحد أقصى 256 حرفاً).")
            End If

            ' Maps the Arabic decimal separator, minus, times and divide signs to their ASCII
            ' forms, then maps both Arabic-Indic digit ranges (U+0660–0669 and U+06F0–06F9) to
            ' '0'–'9'. After this, the parser only needs to recognise ASCII.
            Me.source = value.Trim().
                Replace("٫", ".").Replace("−", "-").Replace("×", "*").Replace("÷", "/")
            For i As Integer = 0 To 9
                Me.source = Me.source.Replace(ChrW(&H660 + i), ChrW(&H30 + i)).
                    Replace(ChrW(&H6F0 + i), ChrW(&H30 + i))
            Next
        End Sub

        Public Function Calculate() As Decimal
            Dim value = ParseSum()
            SkipSpaces()
            ' Rejects leftover input that no rule consumed; in "2 3", ParseSum returns 2 with the
            ' cursor still on '3'.
            If Me.position <> Me.source.Length Then
                Throw New FormatException("تحتوي المعادلة على رمز غير صالح.")
            End If
            Return value
        End Function

        Private Function ParseSum() As Decimal
            Dim value = ParseProduct()
            ' Folding into value each time makes subtraction left-associative: "10-4-3" gives
            ' (10-4)-3 = 3.
            Do
                If Match("+"c) Then
                    value += ParseProduct()
                ElseIf Match("-"c) Then
                    value -= ParseProduct()
                Else
                    Return value
                End If
            Loop
        End Function

        Private Function ParseProduct() As Decimal
            Dim value = ParseUnary()
            Do
                If Match("*"c) Then
                    value *= ParseUnary()
                ElseIf Match("/"c) Then
                    Dim divisor = ParseUnary()
                    ' Zero is checked explicitly so the error carries this message; *= can still
                    ' raise OverflowException, which TryCalculate catches.
                    If divisor = 0D Then Throw New DivideByZeroException("لا يمكن القسمة على صفر.")
                    value /= divisor
                Else
                    Return value
                End If
            Loop
        End Function

        Private Function ParseUnary() As Decimal
            ' depth counts active ParseUnary frames, and each sign or parenthesis adds one. More
            ' than 32 nested levels, such as 33 leading minus signs, is rejected before the stack
            ' grows further.
            depth += 1
            If depth > 32 Then Throw New FormatException("المعادلة متداخلة أكثر من المسموح.")
            Try
                If Match("+"c) Then Return ParseUnary()
                If Match("-"c) Then Return -ParseUnary()
                If Match("("c) Then
                    Dim value = ParseSum()
                    If Not Match(")"c) Then Throw New FormatException("أقواس المعادلة غير مكتملة.")
                    Return value
                End If

                ' A literal is any run of digits and dots with no sign, exponent or group
                ' separator. ".5" passes because it has one digit and one dot, while "1.2.3" fails
                ' on the dot count.
                SkipSpaces()
                Dim start = position
                Dim digits = 0
                Dim dots = 0
                Do While position < source.Length
                    Dim ch = source(position)
                    If ch >= "0"c AndAlso ch <= "9"c Then
                        digits += 1
                    ElseIf ch = "."c Then
                        dots += 1
                    Else
                        Exit Do
                    End If
                    position += 1
                Loop

                If digits = 0 OrElse dots > 1 Then Throw New FormatException("أدخل رقماً أو معادلة صحيحة.")
                Return Decimal.Parse(
                    source.Substring(start, position - start),
                    NumberStyles.AllowDecimalPoint,
                    CultureInfo.InvariantCulture)
            Finally
                ' Runs on every exit so sibling operands don't accumulate; in "1+2+3" depth never
                ' exceeds 1.
                depth -= 1
            End Try
        End Function

        Private Sub SkipSpaces()
            Do While position < source.Length AndAlso Char.IsWhiteSpace(source(position))
                position += 1
            Loop
        End Sub

        ''' <summary>
        ''' Skips whitespace first, which lets spaces appear between any tokens, and consumes the
        ''' character only when it matches.
        ''' </summary>
        Private Function Match(c As Char) As Boolean
            SkipSpaces()
            If position < source.Length AndAlso source(position) = c Then
                position += 1
                Return True
            End If
            Return False
        End Function
    End Class
End Class
