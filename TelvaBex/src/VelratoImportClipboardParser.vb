''' <summary>
''' RFC4180-style parser for text that comes from the clipboard or an untyped
''' source.  Handles tabs, commas and semicolons as delimiters, double-quoted
''' cells containing newlines or delimiters, and escaped quotes ("").  Rows
''' whose cells are all empty after SilaImportTextNormalizer.Clean are dropped.
''' </summary>
Public NotInheritable Class VelratoImportClipboardParser
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Guesses the delimiter of a text block from its first few lines.  Tabs
    ''' win immediately (Excel copy), then semicolons, then commas.
    ''' </summary>
    Public Shared Function DetectDelimiter(text As String) As Char
        Dim source As String = If(text, "")
        ' Any tab anywhere, even inside quotes, selects tab.
        If source.IndexOf(ControlChars.Tab) >= 0 Then Return ControlChars.Tab
        ' Blank lines are dropped so they don't use up the five-line sample. Quotes spanning lines
        ' are not tracked here.
        Dim lines() As String = source.Split({vbCrLf, vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries)
        Dim semicolons As Integer = 0
        Dim commas As Integer = 0
        For i As Integer = 0 To Math.Min(lines.Length, 5) - 1
            semicolons += CountOutsideQuotes(lines(i), ";"c)
            commas += CountOutsideQuotes(lines(i), ","c)
        Next
        ' Ties go to semicolon. Text with neither falls back to tab, so each line becomes one
        ' cell.
        If semicolons > 0 AndAlso semicolons >= commas Then Return ";"c
        If commas > 0 Then Return ","c
        Return ControlChars.Tab
    End Function

    ''' <summary>
    ''' Parses a text block into a grid of cells using the detected delimiter.
    ''' </summary>
    Public Shared Function Parse(text As String) As List(Of String())
        Return Parse(text, DetectDelimiter(text))
    End Function

    ''' <summary>
    ''' Parses a text block into a grid of cells using the given delimiter.
    ''' Fully blank rows are removed.
    ''' </summary>
    Public Shared Function Parse(text As String, delimiter As Char) As List(Of String())
        Dim rows As New List(Of String())
        Dim source As String = If(text, "")
        If source = "" Then Return rows

        Dim currentRow As New List(Of String)
        Dim builder As New System.Text.StringBuilder()
        Dim inQuotes As Boolean = False
        Dim atCellStart As Boolean = True

        Dim i As Integer = 0
        While i < source.Length
            Dim ch As Char = source(i)
            If inQuotes Then
                If ch = """"c Then
                    ' A doubled quote inside a quoted cell is one literal quote.
                    If i + 1 < source.Length AndAlso source(i + 1) = """"c Then
                        builder.Append(""""c)
                        i += 1
                    Else
                        inQuotes = False
                    End If
                Else
                    builder.Append(ch)
                End If
            Else
                ' A quote opens quoting only at the start of a cell; elsewhere it is literal. Text
                ' after a closing quote is appended, so "ab"c gives abc.
                If ch = """"c AndAlso atCellStart Then
                    inQuotes = True
                    atCellStart = False
                ElseIf ch = delimiter Then
                    currentRow.Add(builder.ToString())
                    builder.Clear()
                    atCellStart = True
                ElseIf ch = ControlChars.Cr OrElse ch = ControlChars.Lf Then
                    ' CRLF counts as one line break.
                    If ch = ControlChars.Cr AndAlso i + 1 < source.Length AndAlso source(i + 1) = ControlChars.Lf Then i += 1
                    currentRow.Add(builder.ToString())
                    builder.Clear()
                    rows.Add(currentRow.ToArray())
                    currentRow.Clear()
                    atCellStart = True
                Else
                    builder.Append(ch)
                    atCellStart = False
                End If
            End If
            i += 1
        End While

        ' Keeps a last row that has no trailing newline, and gives "a," a trailing empty cell. An
        ' unclosed quote puts the rest of the text into this cell.
        If builder.Length > 0 OrElse currentRow.Count > 0 Then
            currentRow.Add(builder.ToString())
            rows.Add(currentRow.ToArray())
        End If

        ' Empty lines produce rows with one empty cell, and those rows are removed here. Rows are
        ' not padded to equal length.
        rows.RemoveAll(AddressOf IsBlankRow)
        Return rows
    End Function

    Public Shared Function IsBlankRow(cells() As String) As Boolean
        If cells Is Nothing Then Return True
        For Each cell As String In cells
            If SilaImportTextNormalizer.Clean(cell) <> "" Then Return False
        Next
        Return True
    End Function

    Private Shared Function CountOutsideQuotes(line As String, target As Char) As Integer
        Dim count As Integer = 0
        Dim inQuotes As Boolean = False
        For Each ch As Char In line
            If ch = """"c Then
                inQuotes = Not inQuotes
            ElseIf ch = target AndAlso Not inQuotes Then
                count += 1
            End If
        Next
        Return count
    End Function
End Class
