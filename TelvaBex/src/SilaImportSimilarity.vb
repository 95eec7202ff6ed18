''' <summary>
''' اقتراح «تقارب إملائي» للأسماء غير المطابقة من قاموس أسماء قائمة.
''' </summary>
Public NotInheritable Class SilaImportSimilarity
    Private Sub New()
    End Sub

    ''' <summary>
    ''' يعيد مرشحين إملائيين مرتّبين من الأقرب إلى الأبعد من القاموس
    ''' المُمرَّر (أسماء الأصناف أو الحسابات القائمة) — وكلها اقتراحات
    ''' تصحيح إملائي موضعي لا توحيد.
    ''' </summary>
    Public Shared Function Suggest(ByVal name As String,
                                   ByVal candidates As IEnumerable(Of String),
                                   Optional ByVal max As Integer = 3) As List(Of String)
        Dim result As New List(Of String)
        Dim key = SilaImportTextNormalizer.TolerantKey(name)
        If key = "" OrElse candidates Is Nothing Then Return result

        Dim nameWords = WordsOf(name)
        Dim scored As New List(Of Tuple(Of Integer, String))
        ' Ordinal de-duplication on the cleaned text means a repeated dictionary entry is
        ' suggested only once.
        Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
        For Each raw In candidates
            Dim candidate = SilaImportTextNormalizer.Clean(raw)
            If candidate = "" OrElse Not seen.Add(candidate) Then Continue For
            Dim candidateKey = SilaImportTextNormalizer.TolerantKey(candidate)
            If candidateKey = "" Then Continue For
            Dim score As Integer
            If candidateKey = key Then
                score = 0
            Else
                Dim candidateWords = WordsOf(candidate)
                ' The edit allowance is a quarter of the key length, clamped to 1..3. For example,
                ' length 6 gives 1, length 10 gives 2, and length 20 gives 3.
                Dim allowed = Math.Max(1, Math.Min(3, key.Length \ 4))
                ' Passing the allowance as the limit lets Levenshtein stop early and return
                ' allowed+1, which then fails the check below.
                Dim distance = Levenshtein(key, candidateKey, allowed)
                If distance <= allowed Then
                    score = 10 + distance
                ElseIf nameWords.Count > 0 AndAlso nameWords.All(Function(w) candidateWords.Contains(w)) Then
                    score = 20 + Math.Abs(candidateWords.Count - nameWords.Count)
                ElseIf key.Length >= 4 AndAlso
                   (candidateKey.Contains(key) OrElse key.Contains(candidateKey)) Then
                    score = 30 + Math.Abs(candidateKey.Length - key.Length)
                Else
                    Continue For
                End If
            End If
            scored.Add(Tuple.Create(score, candidate))
        Next
        ' The sort is by score, then by shorter candidate. Math.Max(1, max) means a zero or
        ' negative max still returns one suggestion when any candidate scored.
        For Each item In scored.OrderBy(Function(x) x.Item1) _
                               .ThenBy(Function(x) x.Item2.Length) _
                               .Take(Math.Max(1, max))
            result.Add(item.Item2)
        Next
        Return result
    End Function

    ''' <summary>
    ''' مطابقة متسامحة تُعتمد فقط إن أعطت مرشحاً وحيداً بلا غموض.
    ''' </summary>
    Public Shared Function UniqueTolerantMatch(ByVal name As String,
                                               ByVal candidates As IEnumerable(Of String)) As String
        Dim key = SilaImportTextNormalizer.TolerantKey(name)
        If key = "" OrElse candidates Is Nothing Then Return Nothing
        Dim match As String = Nothing
        Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
        For Each raw In candidates
            Dim candidate = SilaImportTextNormalizer.Clean(raw)
            If candidate = "" OrElse Not seen.Add(candidate) Then Continue For
            If SilaImportTextNormalizer.TolerantKey(candidate) <> key Then Continue For
            If match IsNot Nothing Then Return Nothing
            match = candidate
        Next
        Return match
    End Function

    ''' <summary>
    ''' Computes a two-row edit distance, treating null as empty. Any result above the limit is
    ''' reported as limit+1 rather than the exact value.
    ''' </summary>
    Public Shared Function Levenshtein(ByVal left As String,
                                       ByVal right As String,
                                       Optional ByVal limit As Integer = Integer.MaxValue) As Integer
        Dim a = If(left, "")
        Dim b = If(right, "")
        If a = b Then Return 0
        If a.Length = 0 Then Return b.Length
        If b.Length = 0 Then Return a.Length
        ' The length difference is a lower bound on the distance. For example, "abc" against
        ' "abcdef" with limit 2 returns 3 before any row is built.
        If Math.Abs(a.Length - b.Length) > limit Then Return limit + 1
        Dim previous(b.Length) As Integer
        Dim current(b.Length) As Integer
        For j = 0 To b.Length : previous(j) = j : Next
        For i = 1 To a.Length
            current(0) = i
            Dim rowMin = current(0)
            For j = 1 To b.Length
                Dim cost = If(a(i - 1) = b(j - 1), 0, 1)
                current(j) = Math.Min(Math.Min(previous(j) + 1, current(j - 1) + 1),
                                      previous(j - 1) + cost)
                If current(j) < rowMin Then rowMin = current(j)
            Next
            ' Values in later rows can never drop below this row's minimum, so once that minimum
            ' exceeds the limit the final distance must too.
            If rowMin > limit Then Return limit + 1
            ' Swapping reuses both arrays, so after the loop previous holds the last computed row.
            Dim swap = previous : previous = current : current = swap
        Next
        Return previous(b.Length)
    End Function

    ''' <summary>
    ''' Splits the cleaned text on spaces and keeps the tolerant keys of words with at least 2
    ''' characters, in an ordinal set.
    ''' </summary>
    Private Shared Function WordsOf(ByVal text As String) As HashSet(Of String)
        Dim words As New HashSet(Of String)(StringComparer.Ordinal)
        For Each word In SilaImportTextNormalizer.Clean(text).Split(" "c)
            Dim key = SilaImportTextNormalizer.TolerantKey(word)
            If key.Length >= 2 Then words.Add(key)
        Next
        Return words
    End Function
End Class
