' Cleans imported cell text and derives keys for matching headings and values. Clean collapses
' whitespace and line breaks into single spaces and strips invisible marks, and every other
' function runs its input through it first. The header, similarity and tolerant keys add Arabic
' normalization, punctuation removal, definite-article stripping and case folding to different
' degrees. The class also splits "number name" cells and category paths, and joins path segments
' for storage or display.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' محرك تنظيف النصوص المستوردة من Excel ومعالجتها.
''' يزيل العلامات غير المرئية ويوحّد المسافات وفواصل الأسطر.
''' </summary>
Public NotInheritable Class SilaImportTextNormalizer

    ''' <summary>
    ''' SplitCategoryPath accepts both "/" and "\", so a path joined with either separator splits
    ''' back into its segments; JoinStoragePath({"A","B"}) gives "A / B".
    ''' </summary>
    Public Const StorageSeparator As String = " / "
    Public Const DisplaySeparator As String = " \ "

    ''' <summary>
    ''' Matches zero-width and bidirectional control characters plus the byte-order mark; Clean
    ''' deletes them rather than turning them into spaces.
    ''' </summary>
    Private Shared ReadOnly InvisibleMarks As New Regex("[" & ChrW(&H200B) & "-" & ChrW(&H200F) & ChrW(&H202A) & "-" & ChrW(&H202E) & ChrW(&H2066) & "-" & ChrW(&H2069) & ChrW(&HFEFF) & "]", RegexOptions.Compiled)
    Private Shared ReadOnly Spaces As New Regex("\s+", RegexOptions.Compiled)
    Private Shared ReadOnly PathSeparators() As Char = New Char() {"/"c, "\"c}
    Private Shared ReadOnly LineBreaks() As Char = New Char() {ChrW(13), ChrW(10)}
    ''' <summary>
    ''' Strips a leading "ال" only when at least two non-space characters follow it, and $1 keeps
    ''' the preceding space, so "ال" followed by "اسم" becomes "اسم" while a word with one letter
    ''' after "ال" is kept.
    ''' </summary>
    Private Shared ReadOnly DefiniteArticle As New Regex("(^|\s)ال(?=\S{2,})", RegexOptions.Compiled)
    Private Shared ReadOnly HeaderPunctuation As New Regex("[()\[\]{}/\\.,،؛;«»""'`]", RegexOptions.Compiled)
    ''' <summary>
    ''' Needs a digit-led number, then a dash, colon, bar, slash or whitespace, then a non-digit.
    ''' "12 - Tea" and "1.2.3 Drinks" match, but "12Tea" does not.
    ''' </summary>
    Private Shared ReadOnly NumberAndName As New Regex("^\s*(\d[\d.]*)\s*(?:[-–—:|/]\s*|\s+)(\D.*)$", RegexOptions.Compiled)

    Private Sub New()
    End Sub

    Public Shared Function Clean(ByVal value As String) As String
        Dim result As String = If(value, "")
        If result = "" Then Return ""

        ' Non-breaking space, tab, CR and LF become spaces before collapsing, so "  a\t\r\nb "
        ' becomes "a b".
        result = result.Replace(ChrW(&HA0), " "c)
        result = result.Replace(ChrW(9), " "c)
        result = result.Replace(ChrW(13), " "c)
        result = result.Replace(ChrW(10), " "c)
        result = InvisibleMarks.Replace(result, "")
        result = Spaces.Replace(result, " ")
        Return result.Trim()
    End Function

    Public Shared Function FirstLine(ByVal value As String) As String
        Dim result As String = If(value, "")
        Dim index As Integer = result.IndexOfAny(LineBreaks)
        ' Cuts at the first CR or LF before cleaning, because Clean would otherwise turn the break
        ' into a space and keep the later lines.
        If index >= 0 Then result = result.Substring(0, index)
        Return Clean(result)
    End Function

    Public Shared Function HeaderKey(ByVal value As String) As String
        ' Unlike LegacyHeaderKey, this also blanks out brackets and punctuation and strips the
        ' definite article before spaces, underscores, dashes and colons are removed.
        Dim result As String = VelratoCanonicalTerms.NormalizeArabic(LegacyTrim(Clean(value)))
        result = HeaderPunctuation.Replace(result, " ")
        result = DefiniteArticle.Replace(result, "$1")
        result = result.Replace(" ", "").Replace("_", "").Replace("-", "").Replace(":", "")
        Return result.ToLowerInvariant()
    End Function

    Public Shared Function LegacyHeaderKey(ByVal value As String) As String
        Return VelratoCanonicalTerms.NormalizeArabic(LegacyTrim(Clean(value))) _
            .Replace(" ", "").Replace("_", "").Replace("-", "").Replace(":", "") _
            .ToLowerInvariant()
    End Function

    Private Shared Function LegacyTrim(ByVal text As String) As String
        ' Trims trailing colons, asterisks, spaces, periods and Arabic semicolons, and leading
        ' asterisks and spaces; "*Price:" becomes "Price".
        Return text.TrimEnd(":"c, "*"c, " "c, "."c, "؛"c).TrimStart("*"c, " "c)
    End Function

    Public Shared Function SimilarityKey(ByVal value As String) As String
        ' Only removes spaces after normalizing, so punctuation and the article still tell values
        ' apart.
        Return VelratoCanonicalTerms.NormalizeArabic(Clean(value)).Replace(" ", "").ToLowerInvariant()
    End Function

    ''' <summary>
    ''' Like HeaderKey but without LegacyTrim and without removing ":", so colons that punctuation
    ''' removal skips stay in the key.
    ''' </summary>
    Public Shared Function TolerantKey(ByVal value As String) As String
        Dim text As String = VelratoCanonicalTerms.NormalizeArabic(Clean(value))
        text = HeaderPunctuation.Replace(text, " ")
        text = DefiniteArticle.Replace(text, "$1")
        Return text.Replace(" ", "").Replace("-", "").Replace("_", "").ToLowerInvariant()
    End Function

    Public Shared Function SplitNumberAndName(ByVal value As String, ByRef number As String, ByRef name As String) As Boolean
        number = ""
        name = ""

        ' Digits are normalized before matching, so the pattern only has to recognise \d.
        Dim normalized As String = VelratoImportValueParser.NormalizeDigits(Clean(value))
        If normalized = "" Then Return False

        Dim match As Match = NumberAndName.Match(normalized)
        If Not match.Success Then Return False

        number = match.Groups(1).Value.Trim()
        name = Clean(match.Groups(2).Value)
        ' False whenever either part is empty after cleaning; both out values are reset to "" up
        ' front.
        Return number <> "" AndAlso name <> ""
    End Function

    Public Shared Function SplitCategoryPath(ByVal value As String) As List(Of String)
        Dim result As New List(Of String)()
        Dim text As String = Clean(value)
        If text = "" Then Return result

        ' Empty segments from doubled or trailing separators are dropped, so "A // B \" gives "A"
        ' and "B".
        Dim rawParts As String() = text.Split(PathSeparators, StringSplitOptions.None)
        For Each rawPart As String In rawParts
            Dim part As String = Clean(rawPart)
            If part <> "" Then result.Add(part)
        Next

        Return result
    End Function

    Public Shared Function JoinStoragePath(ByVal segments As IEnumerable(Of String)) As String
        Return String.Join(StorageSeparator, New List(Of String)(segments).ToArray())
    End Function

    Public Shared Function JoinDisplayPath(ByVal segments As IEnumerable(Of String)) As String
        Return String.Join(DisplaySeparator, New List(Of String)(segments).ToArray())
    End Function

    Public Shared Function KeyOf(ByVal value As String) As String
        ' Only cleans and uppercases with the invariant culture, with no Arabic normalization.
        Return Clean(value).ToUpper(CultureInfo.InvariantCulture)
    End Function

End Class
