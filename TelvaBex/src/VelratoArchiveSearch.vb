' Prepares archive search text and runs archive SQL. Normalize folds Arabic letter variants,
' Arabic-Indic digits, diacritics, case and whitespace so stored and typed text compare alike.
' Terms splits normalized input into words and quoted phrases, FullTextQuery turns those terms
' into a full-text condition, and Snippet uses the same terms to cut a preview around the earliest
' match. The module builds parameterized commands and reads DataRow values with defaults for
' absent columns or nulls.
Imports System.Data
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient

Public NotInheritable Class VelratoArchiveSearchText
    Private Sub New()
    End Sub

    Public Shared Function Normalize(value As String) As String
        Dim result As New StringBuilder

        For Each c In If(value, "").Normalize(System.Text.NormalizationForm.FormKC).ToLowerInvariant
            Select Case c
                ' Tatweel, the Arabic diacritic marks and superscript alef are dropped by
                ' appending nothing.
                Case ChrW(&H640), ChrW(&H64B) To ChrW(&H65F), ChrW(&H670)
                Case "آ"c, "أ"c, "إ"c, "ٱ"c
                    result.Append("ا"c)
                Case "ى"c
                    result.Append("ي"c)
                Case Else
                    Dim code = AscW(c)

                    ' Arabic-Indic and extended Arabic-Indic digits become ASCII by their offset
                    ' from the zero of their range, so the fourth digit of either range becomes 3.
                    If code >= AscW("٠"c) AndAlso code <= AscW("٩"c) Then
                        result.Append(ChrW(AscW("0"c) + (code - AscW("٠"c))))
                    ElseIf code >= AscW("۰"c) AndAlso code <= AscW("۹"c) Then
                        result.Append(ChrW(AscW("0"c) + (code - AscW("۰"c))))
                    Else
                        result.Append(c)
                    End If
            End Select
        Next

        Return Regex.Replace(result.ToString, "\s+", " ").Trim
    End Function

    Public Shared Function Terms(value As String) As String()
        If If(value, "").Length > 500 Then Throw New ArgumentException("البحث لا يتجاوز 500 حرف.")

        ' Quoted text counts as one term without its quotes and anything else splits on spaces, so
        ' say "big cat" dog gives three terms; the 500-character limit is checked on the raw input
        ' before normalizing.
        Dim matches = From m As Match In Regex.Matches(Normalize(value), """([^""]+)""|([^\s""]+)")
                      Select If(m.Groups(1).Success, m.Groups(1).Value, m.Groups(2).Value)
        Dim result = matches.Where(Function(x) x.Length > 0).ToArray

        If result.Length > 20 Then Throw New ArgumentException("استخدم حتى 20 كلمة أو عبارة في البحث.")

        Return result
    End Function

    Public Shared Function FullTextQuery(value As String) As String
        Dim operatorName = " AND "

        Return String.Join(
            operatorName,
            From term In Terms(value)
            Select term = Regex.Replace(term, "[^\p{L}\p{N}\s]", " ").Trim
            Where term.Length > 0
            Select """" & term & """")
    End Function

    Public Shared Function Snippet(text As String, query As String) As String
        If String.IsNullOrEmpty(text) Then Return ""

        Dim normalized As New StringBuilder
        Dim offsets As New List(Of Integer)

        ' offsets maps every character of the normalized text, each joining space included, to the
        ' start index of its original token, because normalizing can change a token's length.
        For Each match As Match In Regex.Matches(text, "\S+")
            Dim value = Normalize(match.Value)

            If value.Length = 0 Then Continue For

            If normalized.Length > 0 Then
                normalized.Append(" "c)
                offsets.Add(match.Index)
            End If

            normalized.Append(value)

            For i = 1 To value.Length
                offsets.Add(match.Index)
            Next
        Next

        Dim normalizedText = normalized.ToString
        Dim found = (From term In Terms(query)
                     Select index = normalizedText.IndexOf(term, StringComparison.Ordinal)
                     Where index >= 0).ToArray
        ' A match at normalized index 120 inside a token starting at original index 130 gives
        ' start 75 and up to 210 original characters; with no match the preview starts at 0.
        Dim first = If(found.Length = 0, 0, offsets(found.Min))
        Dim start = Math.Max(0, first - 55)

        Return If(start > 0, "…", "") & text.Substring(start, Math.Min(210, text.Length - start)).Replace(vbCr, " ").Replace(vbLf, " ") & If(start + 210 < text.Length, "…", "")
    End Function

End Class

Module VelratoArchiveSql
    Friend Function ArchiveCommand(c As SqlConnection, tx As SqlTransaction, sql As String, ParamArray values() As Object) As SqlCommand
        Dim result As New SqlCommand(sql, c, tx) With {.CommandTimeout = 30}

        For i = 0 To values.Length - 1 Step 2
            ' values is read as alternating name and value, and a Nothing value is sent as DBNull.
            result.Parameters.AddWithValue(CStr(values(i)), If(values(i + 1), DBNull.Value))
        Next

        Return result
    End Function

    Friend Function ArchiveTable(c As SqlConnection, tx As SqlTransaction, sql As String, ParamArray values() As Object) As DataTable
        Using command = ArchiveCommand(c, tx, sql, values), adapter As New SqlDataAdapter(command)
            Dim result As New DataTable

            adapter.Fill(result)

            Return result
        End Using
    End Function

    Friend Function ArchiveNumber(row As DataRow, name As String, Optional fallback As Long = 0) As Long
        ' Returns fallback when the row is Nothing, lacks the column or holds DBNull.
        Return If(row IsNot Nothing AndAlso row.Table.Columns.Contains(name) AndAlso Not row.IsNull(name), Convert.ToInt64(row(name)), fallback)
    End Function

    Friend Function ArchiveString(row As DataRow, name As String) As String
        Return If(row IsNot Nothing AndAlso row.Table.Columns.Contains(name) AndAlso Not row.IsNull(name), Convert.ToString(row(name)), "")
    End Function

End Module
