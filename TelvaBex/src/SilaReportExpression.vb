' Expression nodes compute a nullable decimal from a DataRow: a fixed constant, a numeric read of
' one field, or arithmetic over two sub-expressions. A binary node evaluates Left and Right
' recursively and combines them. A missing, non-numeric or failed value becomes Nothing, never
' zero, so an empty result stays distinct from a real zero. Field reads and binary nodes append
' their explanations to the caller's shared notes list.
Imports System.Globalization

Public NotInheritable Class SilaReportLiteralExpression
    Inherits VelratoReportExpression

    Public ReadOnly Value As Decimal

    Public Sub New(value As Decimal)
        Me.Value = value
    End Sub

    Public Overrides Function Evaluate(row As DataRow, notes As List(Of String)) As Decimal?
        Return Value
    End Function
End Class

Public NotInheritable Class SilaReportFieldExpression
    Inherits VelratoReportExpression

    Public ReadOnly Field As String

    Public Sub New(field As String)
        Me.Field = field
    End Sub

    Public Overrides Function Evaluate(row As DataRow, notes As List(Of String)) As Decimal?
        ' A missing row, table or column gives Nothing without a note. Only a failed conversion
        ' writes a note, so notes must not be Nothing when that can happen.
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(Field) Then Return Nothing
        Dim value = row(Field)
        If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
        Try
            ' Invariant culture makes a text value such as "1.5" convert the same on any machine
            ' locale.
            Return Convert.ToDecimal(value, CultureInfo.InvariantCulture)
        Catch
            notes.Add("قيمة غير رقمية في حقل تعبير: " & Field)
            Return Nothing
        End Try
    End Function
End Class

Public NotInheritable Class SilaReportBinaryExpression
    Inherits VelratoReportExpression

    Public ReadOnly Op As String
    Public ReadOnly Left As VelratoReportExpression
    Public ReadOnly Right As VelratoReportExpression

    Public Sub New(op As String, left As VelratoReportExpression, right As VelratoReportExpression)
        Me.Op = op
        Me.Left = left
        Me.Right = right
    End Sub

    Public Overrides Function Evaluate(row As DataRow, notes As List(Of String)) As Decimal?
        ' Both sides are evaluated before the null check, so notes from the right side are still
        ' recorded when the left side is empty.
        Dim leftValue = Left.Evaluate(row, notes)
        Dim rightValue = Right.Evaluate(row, notes)
        If Not leftValue.HasValue OrElse Not rightValue.HasValue Then Return Nothing

        Try
            Select Case Op
                Case "add"
                    Return leftValue.Value + rightValue.Value
                Case "subtract"
                    Return leftValue.Value - rightValue.Value
                Case "multiply"
                    Return leftValue.Value * rightValue.Value
                Case "divide"
                    ' Decimal division by zero would throw, so zero is caught first: 10 / 0 gives
                    ' Nothing plus a note rather than 0.
                    If rightValue.Value = 0D Then
                        notes.Add("قسمة على صفر: النتيجة فارغة وليست صفرًا.")
                        Return Nothing
                    End If
                    Return leftValue.Value / rightValue.Value
                ' An unrecognised operator name yields Nothing without adding a note.
                Case Else
                    Return Nothing
            End Select
        Catch ex As OverflowException
            notes.Add("تجاوز حد الحساب في التعبير: النتيجة غير صالحة وليست صفرًا.")
            Return Nothing
        Catch ex As ArithmeticException
            notes.Add("حساب غير صالح في التعبير: النتيجة فارغة.")
            Return Nothing
        End Try
    End Function
End Class
