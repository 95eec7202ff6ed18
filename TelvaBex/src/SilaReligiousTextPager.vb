' Splits reader text into pages that each fit within a given width and number of lines when drawn
' right-to-left with the given font. CreatePages repeatedly measures the remaining text. When it
' does not fit, a binary search finds the longest prefix that does, and the page is then cut at
' the best boundary inside that prefix: sentence or stop mark first, then clause punctuation, then
' whitespace. Each cut also absorbs the whitespace after it. Every page is at least one character
' long, and joining the pages in order gives back the original text.
Imports System.Drawing

''' <summary>
''' Builds line-safe reader pages limited to a maximum number of lines.
''' </summary>
Public NotInheritable Class SilaReligiousTextPager
    Private Const QuranStopStart As Integer = &H6D6
    Private Const QuranStopEnd As Integer = &H6DC

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Empty or null text returns no pages before the font is checked. The width is raised to at
    ''' least 1, and the height limit is the single-line height times maxLines.
    ''' </summary>
    Public Shared Function CreatePages(text As String, availableWidth As Integer, font As Font, maxLines As Integer) As IReadOnlyList(Of String)
        Dim pages As New List(Of String)()
        If String.IsNullOrEmpty(text) Then
            Return pages.AsReadOnly()
        End If

        If font Is Nothing Then
            Throw New ArgumentNullException(NameOf(font))
        End If

        If maxLines <= 0 Then
            Throw New ArgumentOutOfRangeException(NameOf(maxLines))
        End If

        Dim safeWidth As Integer = Math.Max(1, availableWidth)
        Dim maximumHeight As Integer = MeasureLineHeight(font) * maxLines
        Dim offset As Integer = 0

        Do While offset < text.Length
            Dim remaining As String = text.Substring(offset)
            If Fits(remaining, safeWidth, maximumHeight, font) Then
                pages.Add(remaining)
                Exit Do
            End If

            Dim fittingLength As Integer = FindLargestFittingLength(remaining, safeWidth, maximumHeight, font)
            Dim pageLength As Integer = FindPreferredBreakLength(remaining, fittingLength)
            ' The whitespace fallback may search past fittingLength, so a page can measure taller
            ' than the limit rather than split a word. The final fallback forces at least one
            ' character so the loop always moves forward.
            If pageLength <= 0 Then pageLength = FindSafeWordBreakLength(remaining, fittingLength)
            If pageLength <= 0 Then pageLength = Math.Max(1, fittingLength)
            pageLength = IncludeFollowingWhitespace(remaining, pageLength)

            pages.Add(remaining.Substring(0, pageLength))
            offset += pageLength
        Loop

        Return pages.AsReadOnly()
    End Function

    ''' <summary>
    ''' Binary search over prefix lengths 1 to text.Length, assuming a longer prefix never fits
    ''' where a shorter one does not. For 100 characters it tries 50, then 75 or 25, and so on,
    ''' needing about seven measurements. Returns 0 when not even one character fits.
    ''' </summary>
    Private Shared Function FindLargestFittingLength(text As String, availableWidth As Integer, maximumHeight As Integer, font As Font) As Integer
        Dim lowerBound As Integer = 1
        Dim upperBound As Integer = text.Length
        Dim value As Integer = 0

        Do While lowerBound <= upperBound
            Dim candidate As Integer = lowerBound + (upperBound - lowerBound) \ 2
            If Fits(text.Substring(0, candidate), availableWidth, maximumHeight, font) Then
                value = candidate
                lowerBound = candidate + 1
            Else
                upperBound = candidate - 1
            End If
        Loop

        Return value
    End Function

    ''' <summary>
    ''' Returns 0 when neither kind of boundary appears inside the fitting prefix.
    ''' </summary>
    Private Shared Function FindPreferredBreakLength(text As String, fittingLength As Integer) As Integer
        Dim sentenceBreak As Integer = FindLastBoundary(text, fittingLength, AddressOf IsHighestPriorityBoundary)
        If sentenceBreak > 0 Then
            Return sentenceBreak
        End If

        Return FindLastBoundary(text, fittingLength, AddressOf IsSecondaryBoundary)
    End Function

    ''' <summary>
    ''' Scans backward from the last fitting character and returns the length that includes the
    ''' boundary, so the punctuation stays on the current page. For "Hello. World" with
    ''' fittingLength 9, the '.' at index 5 gives 6. A fittingLength of 0 returns 0.
    ''' </summary>
    Private Shared Function FindLastBoundary(text As String, fittingLength As Integer, predicate As Func(Of Char, Boolean)) As Integer
        Dim searchStart As Integer = Math.Min(text.Length, fittingLength) - 1

        For index As Integer = searchStart To 0 Step -1
            If predicate(text(index)) Then
                Return index + 1
            End If
        Next

        Return 0
    End Function

    Private Shared Function FindSafeWordBreakLength(text As String, fittingLength As Integer) As Integer
        Dim searchStart As Integer = Math.Min(text.Length, fittingLength) - 1
        For index As Integer = searchStart To 0 Step -1
            If Char.IsWhiteSpace(text(index)) Then
                Return index + 1
            End If
        Next

        ' If no whitespace exists before the fitting point, the search continues forward to the
        ' next whitespace. If there is none at all, the rest of the text becomes one page.
        Dim continuationStart As Integer = Math.Max(0, fittingLength)
        For index As Integer = continuationStart To text.Length - 1
            If Char.IsWhiteSpace(text(index)) Then
                Return index + 1
            End If
        Next

        Return text.Length
    End Function

    Private Shared Function IncludeFollowingWhitespace(text As String, pageLength As Integer) As Integer
        ' The length is first clamped to the range 1 to text.Length, then extended over any run of
        ' whitespace, so the next page does not start with spaces.
        Dim length As Integer = Math.Min(text.Length, Math.Max(1, pageLength))
        Do While length < text.Length AndAlso Char.IsWhiteSpace(text(length))
            length += 1
        Loop

        Return length
    End Function

    Private Shared Function IsHighestPriorityBoundary(value As Char) As Boolean
        ' The stop-mark range QuranStopStart to QuranStopEnd and three more code points count as
        ' sentence-level boundaries, alongside '.', '!', '?' and one further code point.
        Select Case AscW(value)
            Case QuranStopStart To QuranStopEnd, &H6DD, &H6DE, &H6E9
                Return True
        End Select

        Return value = "."c OrElse value = "!"c OrElse value = "?"c OrElse value = ChrW(&H61F)
    End Function

    Private Shared Function IsSecondaryBoundary(value As Char) As Boolean
        Select Case value
            Case ","c, ";"c, ChrW(&H60C)
                Return True
        End Select

        Return value = ChrW(&H61B)
    End Function

    ''' <summary>
    ''' Measures with a width limit and unlimited height, so word wrapping decides the height. Only
    ''' the height is compared with the limit.
    ''' </summary>
    Private Shared Function Fits(value As String, availableWidth As Integer, maximumHeight As Integer, font As Font) As Boolean
        If String.IsNullOrEmpty(value) Then
            Return True
        End If

        Dim flags As TextFormatFlags = TextFormatFlags.RightToLeft Or TextFormatFlags.WordBreak Or TextFormatFlags.NoPadding
        Dim size As Size = TextRenderer.MeasureText(value, font, New Size(availableWidth, Integer.MaxValue), flags)
        Return size.Height <= maximumHeight
    End Function

    Private Shared Function MeasureLineHeight(font As Font) As Integer
        ' Uses the single-line height of a sample with an ascender and a descender, at least 1, so
        ' maximumHeight is never zero.
        Dim size As Size = TextRenderer.MeasureText("Ag", font, New Size(Integer.MaxValue, Integer.MaxValue), TextFormatFlags.SingleLine Or TextFormatFlags.NoPadding)
        Return Math.Max(1, size.Height)
    End Function
End Class
