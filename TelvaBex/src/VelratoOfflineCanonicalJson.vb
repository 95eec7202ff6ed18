' Turns JSON text, or a token tree already in memory, into one canonical string, so the same data
' always yields the same characters. Canonicalize parses strictly with Newtonsoft.Json, rejecting
' duplicate keys, trailing content and excessive nesting, and then hands the tree to Write. Write
' recurses through WriteToken, which orders object names with CompareCodePoints and sends every
' string through WriteString. Each failure surfaces as the canonical exception with a short code.
' The two hash helpers do not use the writer and differ only in whether the text is hashed as
' UTF-16LE or UTF-8 bytes.
Imports System.Globalization
Imports System.IO
Imports System.Numerics
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
'''     Canonical JSON: object keys unique and sorted by Unicode code point,
'''     a minimal string escape set (", \ and 0x00-0x1F only, everything else
'''     raw), no whitespace, integers as decimal text, floats rejected, and
'''     the fixed true/false/null literals.
''' </summary>
Public NotInheritable Class VelratoOfflineCanonicalJson

    ''' <summary>Parser depth cap; also keeps the writer's recursion bounded.</summary>
    Private Const MaxDepth As Integer = 100

    Private Sub New()
    End Sub

    ''' <summary>Canonicalises JSON text.</summary>
    Public Shared Function Canonicalize(jsonText As String) As String
        If jsonText Is Nothing Then
            Throw New VelratoOfflineCanonicalException("null")
        End If

        Dim token As JToken
        Try
            Using reader As New JsonTextReader(New StringReader(jsonText))
                ' Keeps date-looking strings as String tokens. Otherwise they would load as Date
                ' tokens, WriteToken would reject them as "type", and their original text would be
                ' lost.
                reader.DateParseHandling = DateParseHandling.None
                ' Caps nesting while parsing; WriteToken checks the same limit again for trees
                ' passed straight to Write.
                reader.MaxDepth = MaxDepth
                ' A duplicate name fails during loading, so {"a":1,"a":2} ends up as "parse".
                ' Comments are skipped rather than rejected, so they never reach the output.
                token = JToken.Load(reader, New JsonLoadSettings() With {
                    .DuplicatePropertyNameHandling = DuplicatePropertyNameHandling.Error,
                    .CommentHandling = CommentHandling.Ignore
                })

                ' JToken.Load consumes only the first value. A further successful Read means more
                ' content followed, such as "1 2" or "{} []", and that is refused.
                If reader.Read() Then
                    Throw New VelratoOfflineCanonicalException("trailing")
                End If
            End Using

        Catch ex As VelratoOfflineCanonicalException
            ' Rethrows the trailing-content error unchanged so the general handler below does not
            ' relabel it as "parse".
            Throw

        Catch ex As Exception
            ' Every reader or loader failure, including depth and duplicate-name errors, collapses
            ' into the single "parse" code.
            Throw New VelratoOfflineCanonicalException("parse")
        End Try

        Return Write(token)
    End Function

    ''' <summary>
    '''     Emits an in-memory token tree in canonical form.
    ''' </summary>
    Public Shared Function Write(token As JToken) As String
        If token Is Nothing Then
            Throw New VelratoOfflineCanonicalException("null")
        End If

        Dim sb As New StringBuilder()
        WriteToken(sb, token, 0)
        Return sb.ToString()
    End Function

    Private Shared Sub WriteToken(sb As StringBuilder, token As JToken, depth As Integer)
        ' depth counts enclosing containers: the root is 0 and each object or array adds one for
        ' its children. Any value nested under more than 100 containers throws.
        If depth > MaxDepth Then
            Throw New VelratoOfflineCanonicalException("depth")
        End If

        Select Case token.Type
            Case JTokenType.[Object]
                ' Names are copied and sorted separately because the JObject keeps insertion
                ' order, and canonical output must not depend on it.
                Dim names As New List(Of String)()
                Dim obj = CType(token, JObject)
                For Each prop In obj.Properties()
                    names.Add(prop.Name)
                Next

                Try
                    ' Code-point order differs from UTF-16 ordinal above U+FFFF. U+FF01 sorts
                    ' before U+1F600 here, while comparing their first UTF-16 units (0xFF01
                    ' against 0xD83D) would put the emoji first. With a single name no comparison
                    ' runs, so a lone surrogate there is caught later by WriteString.
                    names.Sort(AddressOf CompareCodePoints)
                Catch ex As InvalidOperationException When TypeOf ex.InnerException Is ArgumentException
                    ' A lone surrogate in a name makes the comparer throw while sorting.
                    Throw New VelratoOfflineCanonicalException("surrogate")
                End Try

                sb.Append("{"c)
                For i = 0 To names.Count - 1
                    If i > 0 Then sb.Append(","c)
                    WriteString(sb, names(i))
                    sb.Append(":"c)
                    ' Values are fetched by name while walking the sorted list, so each pair is
                    ' written in key order.
                    WriteToken(sb, obj(names(i)), depth + 1)
                Next
                sb.Append("}"c)

            Case JTokenType.Array
                sb.Append("["c)
                Dim first = True
                ' Array elements keep their original order; only object names are reordered.
                For Each item As JToken In CType(token, JArray)
                    If Not first Then sb.Append(","c)
                    first = False
                    WriteToken(sb, item, depth + 1)
                Next
                sb.Append("]"c)

            Case JTokenType.[String]
                WriteString(sb, DirectCast(CType(token, JValue).Value, String))

            Case JTokenType.[Integer]
                ' An arbitrary-precision integer renders as its minimal
                ' decimal text, so whole numbers beyond IEEE double stay exact.
                Dim number As Object = CType(token, JValue).Value
                ' Newtonsoft.Json loads integer literals outside the Int64 range as BigInteger,
                ' e.g. 18446744073709551616. The invariant culture prints them with no separators
                ' or exponent.
                If TypeOf number Is BigInteger Then
                    sb.Append(CType(number, BigInteger).ToString(CultureInfo.InvariantCulture))
                ElseIf TypeOf number Is IFormattable Then
                    ' Covers the fixed-width integer types; a null format gives their plain
                    ' decimal form, such as -42.
                    sb.Append(CType(number, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture))
                Else
                    Throw New VelratoOfflineCanonicalException("integer")
                End If

            Case JTokenType.[Boolean]
                sb.Append(If(DirectCast(CType(token, JValue).Value, Boolean), "true", "false"))

            Case JTokenType.Null
                sb.Append("null")

            Case JTokenType.Float
                ' Any number written with a fraction or exponent, even 1.0 or 1e2, loads as Float
                ' and is refused rather than normalised.
                Throw New VelratoOfflineCanonicalException("float")

            Case Else
                ' Any other token kind, such as Date, Guid, Bytes or Undefined in a hand-built
                ' tree, is rejected.
                Throw New VelratoOfflineCanonicalException("type")
        End Select
    End Sub

    ''' <summary>
    '''     Emits one string value: escapes exactly ", \, \b \f \n \r \t and
    '''     other C0 controls (\u00xx lowercase) and emits everything else
    '''     raw.  A lone UTF-16 surrogate is rejected.
    ''' </summary>
    Private Shared Sub WriteString(sb As StringBuilder, text As String)
        If text Is Nothing Then
            Throw New VelratoOfflineCanonicalException("null")
        End If

        sb.Append(""""c)
        For i = 0 To text.Length - 1
            Dim ch As Char = text(i)

            Select Case ch
                Case """"c
                    sb.Append("\""")
                Case "\"c
                    sb.Append("\\")
                Case ControlChars.Back
                    sb.Append("\b")
                Case ControlChars.FormFeed
                    sb.Append("\f")
                Case ControlChars.Lf
                    sb.Append("\n")
                Case ControlChars.Cr
                    sb.Append("\r")
                Case ControlChars.Tab
                    sb.Append("\t")
                Case Else
                    If ch < " "c Then
                        sb.Append("\u").Append(AscW(ch).ToString("x4", CultureInfo.InvariantCulture))
                    ElseIf Char.IsHighSurrogate(ch) Then
                        ' A high surrogate must be directly followed by a low one; at the end of
                        ' the string, or before any other char, it throws.
                        If i + 1 >= text.Length OrElse Not Char.IsLowSurrogate(text(i + 1)) Then
                            Throw New VelratoOfflineCanonicalException("surrogate")
                        End If

                        sb.Append(ch).Append(text(i + 1))
                        ' Skips the low half already written; VB lets the For body advance its own
                        ' counter.
                        i += 1
                    ElseIf Char.IsLowSurrogate(ch) Then
                        ' A low surrogate that reaches this branch had no high surrogate before
                        ' it, because paired low halves are skipped above.
                        Throw New VelratoOfflineCanonicalException("surrogate")
                    Else
                        sb.Append(ch)
                    End If
            End Select
        Next
        sb.Append(""""c)
    End Sub

    ''' <summary>Orders two object names by Unicode code point.</summary>
    Friend Shared Function CompareCodePoints(a As String, b As String) As Integer
        Dim i = 0
        Dim j = 0

        While i < a.Length AndAlso j < b.Length
            ' ConvertToUtf32 joins a valid pair into one code point and throws ArgumentException
            ' on an unpaired surrogate. List.Sort wraps that in the InvalidOperationException
            ' caught in WriteToken.
            Dim ca = Char.ConvertToUtf32(a, i)
            Dim cb = Char.ConvertToUtf32(b, j)

            If ca <> cb Then
                Return If(ca < cb, -1, 1)
            End If

            ' Steps two UTF-16 units when the code point came from a pair, keeping i and j on
            ' character boundaries in each string independently.
            i += If(ca > &HFFFF, 2, 1)
            j += If(cb > &HFFFF, 2, 1)
        End While

        ' All compared code points matched, so the longer string sorts last: "ab" comes before
        ' "abc".
        If i < a.Length Then Return 1
        If j < b.Length Then Return -1
        Return 0
    End Function

    ''' <summary>
    '''     Computes SHA-256 over the text's UTF-16LE encoding, as lowercase hex.
    ''' </summary>
    Public Shared Function PayloadHashSql(text As String) As String
        If text Is Nothing Then
            Throw New VelratoOfflineCanonicalException("null")
        End If

        ' Encoding.Unicode is UTF-16LE, so "A" is hashed as the bytes 41 00. The digest therefore
        ' differs from Sha256Utf8Hex for the same text.
        Return VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(Encoding.Unicode.GetBytes(text)))
    End Function

    ''' <summary>
    '''     Computes SHA-256 over UTF-8 text as lowercase hex.
    ''' </summary>
    Public Shared Function Sha256Utf8Hex(text As String) As String
        If text Is Nothing Then
            Throw New VelratoOfflineCanonicalException("null")
        End If

        ' UTF-8 hashes "A" as the single byte 41. Unpaired surrogates are encoded as replacement
        ' bytes here instead of failing.
        Return VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(Encoding.UTF8.GetBytes(text)))
    End Function

End Class
