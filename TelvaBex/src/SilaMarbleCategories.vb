Option Strict On

''' <summary>
''' The fixed list of marble service categories.  A category is a short
''' grouping name stored on a contract line.  Rows that carry no category
''' fall back to a name-based guess.
''' </summary>
Public NotInheritable Class SilaMarbleCategories

    ''' <summary>cutting</summary>
    Public Const Cut As String = "قص"
    ''' <summary>workmanship</summary>
    Public Const Workmanship As String = "مصنعيات"
    ''' <summary>outside work</summary>
    Public Const Outside As String = "خارجي"
    ''' <summary>delivery/transport</summary>
    Public Const Transport As String = "نقل"
    ''' <summary>unloading</summary>
    Public Const Unloading As String = "تنزيل"
    ''' <summary>fitting/assembly</summary>
    Public Const Fitting As String = "تركيب"

    ''' <summary>The longest category stored for a row.</summary>
    Public Const MaxLength As Integer = 40

    ''' <summary>
    ''' Only shared members are used, so instances cannot be created.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The default category list (order matters).
    ''' </summary>
    Public Shared ReadOnly Property Defaults() As String()
        Get
            ' A new array is built on each call, so a caller that changes it does not affect later
            ' callers.
            Return New String() {Cut, Workmanship, Outside, Transport, Unloading, Fitting}
        End Get
    End Property

    ''' <summary>
    ''' Best-effort guess of the category from a service's (Arabic) name,
    ''' used as a fallback for rows that carry no category of their own.
    ''' </summary>
    Public Shared Function Guess(serviceName As String) As String
        Dim n As String = Normalize(serviceName)
        ' A null, blank or separator-only name falls back to workmanship.
        If n.Length = 0 Then Return Workmanship

        ' Cutting is tested first and by word prefix, so it wins over every substring rule below.
        For Each w As String In n.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If w.StartsWith(Cut, StringComparison.Ordinal) OrElse
               w.StartsWith("تقطيع", StringComparison.Ordinal) Then
                Return Cut
            End If
        Next

        ' These are substring tests checked in this order, so a name mentioning both transport and
        ' fitting becomes transport.
        If n.Contains(Transport) OrElse n.Contains("توصيل") Then Return Transport
        If n.Contains(Unloading) Then Return Unloading
        If n.Contains(Fitting) Then Return Fitting
        If n.Contains("خارج") Then Return Outside

        Return Workmanship
    End Function

    ''' <summary>
    ''' The category a line effectively carries: the stored category if
    ''' present (capped at <see cref="MaxLength"/>), otherwise a name-based
    ''' <see cref="Guess"/>.
    ''' </summary>
    Public Shared Function Effective(stored As String, serviceName As String) As String
        ' A stored category is kept as typed: only trimmed and capped, never normalized or checked
        ' against the defaults.
        Dim s As String = If(stored, "").Trim()
        If s.Length = 0 Then Return Guess(serviceName)
        ' A 50-character category keeps its first 40 characters.
        Return If(s.Length > MaxLength, s.Substring(0, MaxLength), s)
    End Function

    ''' <summary>True when the category is the cutting bucket.</summary>
    Public Shared Function IsCut(category As String) As Boolean
        ' Both sides are normalized, so tatweel or diacritic variants still match, and null never
        ' does.
        Return String.Equals(Normalize(category), Normalize(Cut), StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Normalize Arabic text for tolerant matching: unify alef/ta-marbuta/alif-maqsura
    ''' variants, drop diacritics and the tatweel, turn separators into spaces and lower-case the rest.
    ''' </summary>
    Friend Shared Function Normalize(text As String) As String
        If String.IsNullOrWhiteSpace(text) Then Return ""
        Dim sb As New System.Text.StringBuilder(text.Length)
        Dim s As String = text.Trim()
        For i As Integer = 0 To s.Length - 1
            Dim ch As Char = s(i)
            Select Case ch
                Case "ـ"c
                    Continue For
                Case "آ"c, "أ"c, "إ"c, "ٱ"c
                    sb.Append("ا"c)
                Case "ة"c
                    sb.Append("ه"c)
                Case "ى"c
                    sb.Append("ي"c)
                Case Else
                    If ch >= ChrW(&H64B) AndAlso ch <= ChrW(&H65F) Then Continue For ' diacritics
                    If ch = ChrW(&H670) Then Continue For ' superscript alef
                    ' Runs of separators become several spaces, which Guess drops with
                    ' RemoveEmptyEntries.
                    If Char.IsWhiteSpace(ch) OrElse ch = "-"c OrElse ch = "_"c OrElse ch = "/"c Then
                        sb.Append(" "c)
                    Else
                        sb.Append(Char.ToLower(ch, Globalization.CultureInfo.InvariantCulture))
                    End If
            End Select
        Next
        ' A leading or trailing separator such as "-" survives the first Trim as a space.
        Return sb.ToString().Trim()
    End Function

End Class
