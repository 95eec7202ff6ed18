Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Converts the RAW text of an imported cell into a typed value.  This is the
''' seam that makes importing predictable: every number, date and yes/no answer
''' flows through here, so the entire cleaning rule (see SilaImportTextNormalizer)
''' gets applied at exactly one place before any conversion.
''' </summary>
Public NotInheritable Class VelratoImportValueParser
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Checked before the decimal-comma form, so "1,234" reads as 1234 and "1,234.5" as 1234.5.
    ''' Only groups of exactly three digits qualify.
    ''' </summary>
    Private Shared ReadOnly ThousandsPattern As New Regex("^-?\d{1,3}(,\d{3})+(\.\d+)?$", RegexOptions.Compiled)
    ''' <summary>
    ''' A single comma with no dot is a decimal comma, so "12,5" becomes 12.5. "12,345" never
    ''' reaches this form because the thousands form claims it first.
    ''' </summary>
    Private Shared ReadOnly CommaDecimalPattern As New Regex("^-?\d+,\d+$", RegexOptions.Compiled)
    Private Shared ReadOnly PlainNumberPattern As New Regex("^-?(\d+(\.\d+)?|\.\d+)$", RegexOptions.Compiled)
    Private Shared ReadOnly CurrencyTokens As New Regex("(?i)(د\.?ل\.?|دينار|ليبي|ريال|جنيه|دولار|يورو|LYD|USD|EUR|LD|\$|€|£)", RegexOptions.Compiled)
    Private Shared ReadOnly YesWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "نعم", "اي", "أي", "ايوه", "صح", "صحيح", "مفعل", "1", "true", "yes", "y", "x", "✓", "✔", "☑"
    }
    Private Shared ReadOnly NoWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "لا", "خطأ", "خطا", "غير مفعل", "0", "false", "no", "n", "-", "✗", "✘", "☐"
    }
    ''' <summary>
    ''' CR and LF also separate values, so a multi-line cell yields one value per line.
    ''' </summary>
    Private Shared ReadOnly ListSeparators() As Char = {","c, ";"c, "|"c, "،"c, "؛"c, ControlChars.Cr, ControlChars.Lf}
    Private Shared ReadOnly DateFormats() As String = {
        "dd/MM/yyyy", "d/M/yyyy", "dd-MM-yyyy", "d-M-yyyy", "dd.MM.yyyy", "d.M.yyyy",
        "yyyy-MM-dd", "yyyy/MM/dd", "yyyy-M-d", "yyyy/M/d",
        "yyyy-MM-dd HH:mm:ss", "yyyy-MM-ddTHH:mm:ss",
        "dd/MM/yyyy HH:mm:ss", "d/M/yyyy H:mm:ss",
        "dd/MM/yyyy hh:mm:ss tt", "d/M/yyyy h:mm:ss tt"
    }

    ''' <summary>
    ''' Folds Eastern-Arabic and Persian digits (٠..٩ / ۰..۹) and Arabic
    ''' punctuation (٫ ٬ −) into their Western equivalents.  Writers love the
    ''' Arabic digit shapes; parsing must not care.
    ''' </summary>
    Public Shared Function NormalizeDigits(value As String) As String
        ' Nothing is treated as empty text.
        value = If(value, "")
        If value = "" Then Return ""
        Dim builder As New System.Text.StringBuilder(value.Length)
        For Each ch As Char In value
            Select Case AscW(ch)
                Case 1632 To 1641 ' Arabic-Indic digits ٠-٩
                    builder.Append(ChrW(48 + (AscW(ch) - 1632)))
                Case 1776 To 1785 ' Extended Arabic-Indic digits ۰-۹
                    builder.Append(ChrW(48 + (AscW(ch) - 1776)))
                Case 1643 ' ٫ arabic decimal separator
                    builder.Append("."c)
                Case 1644 ' ٬ arabic thousands separator
                    builder.Append(","c)
                Case 8722 ' − minus sign
                    builder.Append("-"c)
                Case Else
                    builder.Append(ch)
            End Select
        Next
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Parses a decimal from text, tolerant of thousands separators, decimal
    ''' commas, accounting parentheses, currency markers and trailing minus.
    ''' </summary>
    Public Shared Function TryParseDecimal(value As String, ByRef result As Decimal) As Boolean
        result = 0D
        ' Spaces are stripped after cleaning, so "1 234" parses as 1234.
        Dim text As String = NormalizeDigits(SilaImportTextNormalizer.Clean(value)).Replace(" ", "")
        If text = "" Then Return False

        ' Currency is removed before sign handling, so "(120 LYD)" still reaches the parentheses
        ' rule as "(120)".
        text = CurrencyTokens.Replace(text, "")
        text = text.Replace("،"c, ","c)

        ' Parentheses accounting convention: "(120)" => -120
        If text.Length > 2 AndAlso text.StartsWith("(", StringComparison.Ordinal) AndAlso text.EndsWith(")", StringComparison.Ordinal) Then
            ' The length test above keeps "()" from turning into a bare "-".
            text = "-" & text.Substring(1, text.Length - 2)
        ElseIf text.Length > 1 AndAlso text.EndsWith("-", StringComparison.Ordinal) AndAlso Not text.StartsWith("-", StringComparison.Ordinal) Then
            ' A trailing minus moves to the front, so "120-" becomes -120. "-120-" is left as it
            ' is and then fails the pattern.
            text = "-" & text.Substring(0, text.Length - 1)
        End If

        ' Text made only of a currency marker, such as "$", is empty by now.
        If text = "" Then Return False

        If ThousandsPattern.IsMatch(text) Then
            text = text.Replace(",", "")
        ElseIf CommaDecimalPattern.IsMatch(text) Then
            text = text.Replace(","c, "."c)
        End If

        ' Rejects exponents, stray letters and malformed groupings like "12,34,5". ".5" is
        ' accepted.
        If Not PlainNumberPattern.IsMatch(text) Then Return False
        ' This can still fail for digit strings too large for Decimal.
        Return Decimal.TryParse(text, NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint,
                                CultureInfo.InvariantCulture, result)
    End Function

    ''' <summary>
    ''' Parses a whole number (Long).  Rejects values that are not integral or
    ''' that fall outside the Long range instead of silently rounding or
    ''' overflowing.
    ''' </summary>
    Public Shared Function TryParseInteger(value As String, ByRef result As Long) As Boolean
        result = 0L
        Dim number As Decimal
        If Not TryParseDecimal(value, number) Then Return False
        ' "12.5" fails here, while "12.0" passes as 12.
        If number <> Decimal.Truncate(number) Then Return False
        ' The range is checked first because CLng would throw on overflow rather than return
        ' False.
        If number > CDec(Long.MaxValue) OrElse number < CDec(Long.MinValue) Then Return False
        result = CLng(number)
        Return True
    End Function

    ''' <summary>
    ''' Parses a date.  Tries an explicit preferred format first (the target
    ''' column's stored format), then the known pattern list, then the Excel
    ''' serial number (OADate) a cell can easily contain.  Results are always
    ''' the Date part only.
    ''' </summary>
    Public Shared Function TryParseDate(value As String, preferredFormat As String, ByRef result As Date) As Boolean
        result = Date.MinValue
        Dim text As String = NormalizeDigits(SilaImportTextNormalizer.Clean(value))
        If text = "" Then Return False

        Dim formats As New List(Of String)
        ' The preferred format is listed first, so it decides ambiguous text such as "03/04/2020".
        If Not String.IsNullOrWhiteSpace(preferredFormat) Then formats.Add(preferredFormat.Trim())
        formats.AddRange(DateFormats)

        Dim styles As DateTimeStyles = DateTimeStyles.AllowWhiteSpaces
        If Date.TryParseExact(text, formats.ToArray(), CultureInfo.InvariantCulture, styles, result) Then
            result = result.Date
            Return True
        End If

        ' Excel serial: a plain number in an acceptable OADate window.
        Dim serial As Decimal
        If TryParseDecimal(text, serial) Then
            ' Numbers below 10000 are not taken as serials. Larger values outside the window are
            ' rejected instead of reaching FromOADate.
            If serial >= 10000 AndAlso serial <= 2958465 Then
                ' Truncating drops any time fraction, so 45000.75 gives the same day as 45000.
                result = DateTime.FromOADate(CDbl(Decimal.Truncate(serial))).Date
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Year-or-date columns are stored as 1 January of the year when the cell
    ''' holds a bare year between 1900 and 2100 ("1978"), and as a date otherwise.
    ''' </summary>
    Public Shared Function TryParseYearOrDate(value As String, preferredFormat As String, ByRef result As Date) As Boolean
        result = Date.MinValue
        Dim yearValue As Long
        ' This check runs before date parsing, so "1,978" or "1978.0" also become 1 January 1978.
        ' Integers outside 1900 to 2100 fall through, where a large one may still be read as a
        ' serial.
        If TryParseInteger(value, yearValue) AndAlso yearValue >= 1900 AndAlso yearValue <= 2100 Then
            result = New Date(CInt(yearValue), 1, 1)
            Return True
        End If
        Return TryParseDate(value, preferredFormat, result)
    End Function

    ''' <summary>
    ''' Maps free-text yes/no answers and check marks onto the target boolean.
    ''' Empty text means "unknown" and is reported as failure so the caller can
    ''' apply the row's empty-handling policy.
    ''' </summary>
    Public Shared Function TryParseYesNo(value As String, ByRef result As Boolean) As Boolean
        result = False
        Dim text As String = NormalizeDigits(SilaImportTextNormalizer.Clean(value))
        If text = "" Then Return False
        ' Matching happens after digit folding and ignores case, so "١" and "YES" both count as
        ' yes.
        If YesWords.Contains(text) Then
            result = True
            Return True
        End If
        ' result keeps the False set above.
        If NoWords.Contains(text) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Splits a multi-value cell ("سباحة, جري; قراءة") into clean distinct
    ''' values.  A single value yields a one-element list.
    ''' </summary>
    Public Shared Function SplitMultiValues(value As String) As List(Of String)
        Dim result As New List(Of String)
        If String.IsNullOrEmpty(value) Then Return result
        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each part As String In value.Split(ListSeparators, StringSplitOptions.None)
            Dim item As String = SilaImportTextNormalizer.Clean(part)
            ' Empty pieces from adjacent separators are skipped. Duplicates compare
            ' case-insensitively, and the first spelling is kept.
            If item <> "" AndAlso seen.Add(item) Then result.Add(item)
        Next
        Return result
    End Function
End Class
