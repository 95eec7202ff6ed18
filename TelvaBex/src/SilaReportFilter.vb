' Parses one JSON filter object into a key, an operator and its raw operand tokens, checking that
' the operands fit that operator. Problems are appended to the caller's errors list. Only a blank
' key returns Nothing; every other problem still returns a filter, so callers must check errors
' before using it. FilterText holds the shared rule for text operands.
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Public NotInheritable Class SilaReportFilter
    ''' <summary>
    ''' in and not_in lists must hold from 1 to 50 values inclusive.
    ''' </summary>
    Public Const MaxInValues As Integer = 50
    Public Const MaxTextLength As Integer = 200

    ''' <summary>
    ''' These names match the operators that the Select Case in Parse accepts.
    ''' </summary>
    Public Shared ReadOnly Operators As String() =
        {"eq", "ne", "gt", "ge", "lt", "le", "between", "in", "not_in",
        "contains", "not_contains", "starts_with", "ends_with",
        "is_empty", "not_empty"}

    Public Property Key As String
    Public Property Op As String
    Public Property Value As JToken
    Public Property Value2 As JToken
    Public ReadOnly Property Values As New List(Of JToken)

    Public Shared Function Parse(token As JObject, errors As List(Of String)) As SilaReportFilter
        Dim keyText = VelratoReportText.TrimTo(token.Value(Of String)("key"), 80)
        Dim opText = VelratoReportText.TrimTo(token.Value(Of String)("op"), 12)
        ' A blank key is the only case that stops parsing.
        If String.IsNullOrWhiteSpace(keyText) Then
            errors.Add("مرشح بلا حقل.")
            Return Nothing
        End If

        Select Case opText
            Case "eq", "ne", "gt", "ge", "lt", "le"
                ' The checks only test whether a property is present. An explicit JSON null comes
                ' back as a null-typed token, not Nothing, so it passes.
                If token("value") Is Nothing Then errors.Add("المرشح """ & keyText & """ يحتاج قيمة value.")
                If token("value2") IsNot Nothing OrElse token("values") IsNot Nothing Then errors.Add("المرشح """ & keyText & """ لا يقبل value2 ولا values مع هذه العملية.")
            Case "between"
                If token("value") Is Nothing OrElse token("value2") Is Nothing Then errors.Add("المرشح """ & keyText & """ يحتاج value و value2 معًا.")
                If token("values") IsNot Nothing Then errors.Add("المرشح """ & keyText & """ لا يقبل values مع between.")
            Case "in", "not_in"
                Dim list = TryCast(token("values"), JArray)
                ' An empty array, 51 values, or a "values" property that is not an array all fail
                ' this check.
                If list Is Nothing OrElse list.Count < 1 OrElse list.Count > MaxInValues Then
                    errors.Add("المرشح """ & keyText & """ يحتاج قائمة values من قيمة واحدة إلى " & MaxInValues.ToString(CultureInfo.InvariantCulture) & " قيمة.")
                End If
                If token("value") IsNot Nothing OrElse token("value2") IsNot Nothing Then errors.Add("المرشح """ & keyText & """ لا يقبل value ولا value2 مع قائمة values.")
            Case "contains", "not_contains", "starts_with", "ends_with"
                ' Text operators need a string token, so a number such as 5 is rejected.
                Dim text = FilterText(token("value"))
                If text Is Nothing Then errors.Add("تصفية النص """ & keyText & """ تحتاج value نصية غير فارغة.")
                ' The length limit applies to the trimmed text.
                If text IsNot Nothing AndAlso text.Length > MaxTextLength Then errors.Add("قيمة نص التصفية أطول من الحد (" & MaxTextLength.ToString(CultureInfo.InvariantCulture) & "): " & keyText)
                If token("value2") IsNot Nothing OrElse token("values") IsNot Nothing Then errors.Add("المرشح """ & keyText & """ لا يقبل value2 ولا values مع هذه العملية.")
            Case "is_empty", "not_empty"
                If token("value") IsNot Nothing OrElse token("value2") IsNot Nothing OrElse token("values") IsNot Nothing Then errors.Add("العمليتان is_empty و not_empty لا تأخذان قيمة: " & keyText)
            ' In VB string comparison Nothing equals "", so this case catches both an absent op
            ' and an empty one.
            Case Nothing
                errors.Add("المرشح """ & keyText & """ يحتاج op.")
            Case Else
                errors.Add("عملية تصفية غير معروفة: " & opText)
        End Select

        ' Tokens are copied as they are, with no conversion, even after errors were recorded.
        Dim filter = New SilaReportFilter With {.Key = keyText, .Op = opText}
        filter.Value = token("value")
        filter.Value2 = token("value2")
        ' A "values" property that is not an array is skipped here and leaves Values empty.
        Dim valueList = TryCast(token("values"), JArray)
        If valueList IsNot Nothing Then
            For Each item In valueList
                filter.Values.Add(item)
            Next
        End If
        Return filter
    End Function

    Friend Shared Function FilterText(valueToken As JToken) As String
        ' Returns the trimmed text, or Nothing when the token is absent, not a string, or only
        ' whitespace. For example, "  abc " becomes "abc".
        If valueToken Is Nothing OrElse valueToken.Type <> JTokenType.String Then Return Nothing
        Dim rawText = Convert.ToString(valueToken, CultureInfo.InvariantCulture)
        If String.IsNullOrWhiteSpace(rawText) Then Return Nothing
        Return rawText.Trim()
    End Function
End Class
