Imports System.Drawing
Imports System.Drawing.Text
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing

''' <summary>
''' Paints multi-currency balance lines inside GridControl cells
''' (full-width coloured bands, one per currency, value + currency name).
''' Falls back to the caller's text rendering when the value has
''' at most one currency line.
''' </summary>
Friend NotInheritable Class SilaAccountBalanceCellPainter
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Currency lines to render, ordered with the base currency first and
    ''' skipping zero amounts.
    ''' </summary>
    Friend Shared Function VisualLines(lines As IReadOnlyList(Of SilaScopedAccountCurrencyLine),
                                       baseCurrencyID As Long) As IReadOnlyList(Of SilaScopedAccountCurrencyLine)
        ' A Nothing list stays Nothing, and Draw counts it as zero lines.
        If lines Is Nothing Then Return Nothing

        Return lines.
            Where(Function(line) line.Amount <> 0D).
            OrderBy(Function(line) If(line.CurrencyID = baseCurrencyID, 0, 1)).
            ThenBy(Function(line) line.CurrencyID).
            ToArray
    End Function

    Friend Shared Function RowHeightFor(lineCount As Integer, font As Font) As Integer
        ' Each line takes font height plus 4 px, plus 4 px in total. Zero lines still reserves one
        ' line, e.g. font height 13 and 3 lines gives 3 * 17 + 4 = 55.
        Return Math.Max(1, lineCount) * (font.Height + 4) + 4
    End Function

    ''' <summary>
    ''' Draws the multi-currency lines when there are at least two currencies.
    ''' Returns True when handled (the caller should then skip the default
    ''' draw); False to let the caller render the cell normally (single
    ''' currency / no value).
    ''' </summary>
    Friend Shared Function Draw(cache As GraphicsCache, bounds As Rectangle, appearance As AppearanceObject,
                                lines As IReadOnlyList(Of SilaScopedAccountCurrencyLine),
                                singleValue As Object, displayText As String,
                                rightToLeft As Boolean) As Boolean
        ' Empty text or a zero-size cell leaves all drawing to the caller.
        If String.IsNullOrEmpty(displayText) OrElse bounds.Width <= 0 OrElse bounds.Height <= 0 Then Return False

        Dim lineCount As Integer = If(lines Is Nothing, 0, lines.Count)
        If lineCount <= 1 Then
            Dim amount As Decimal
            If lineCount = 1 Then
                amount = lines(0).Amount
            ElseIf TypeOf singleValue Is Decimal Then
                amount = CDec(singleValue)
            End If
            ' A zero amount leaves the appearance untouched. A nonzero single amount only tints
            ' the back colour, and the caller still draws the text.
            If amount = 0D Then Return False

            SetSingleLineAppearance(appearance, amount)
            Return False
        End If

        Dim fallbackBack As Color = If(appearance.BackColor.IsEmpty, VelratoWorkspaceThemeHelper.WindowColor, appearance.BackColor)
        Dim previousHint As TextRenderingHint = cache.Graphics.TextRenderingHint
        cache.Graphics.TextRenderingHint = TextRenderingHint.ClearTypeGridFit

        Using lineFormat As New StringFormat() With
            {.Alignment = StringAlignment.Center,
             .LineAlignment = StringAlignment.Center,
             .Trimming = StringTrimming.EllipsisCharacter}
            lineFormat.FormatFlags = StringFormatFlags.NoWrap Or If(rightToLeft, StringFormatFlags.DirectionRightToLeft, CType(0, StringFormatFlags))

            For index As Integer = 0 To lineCount - 1
                Dim line As SilaScopedAccountCurrencyLine = lines(index)
                ' The multiply is done in Long before the integer division, so the bands tile the
                ' cell with no gaps, e.g. height 50 and 3 lines gives edges 0, 16, 33, 50.
                Dim top As Integer = bounds.Top + CInt(bounds.Height * CLng(index) \ lineCount)
                Dim bottom As Integer = bounds.Top + CInt(bounds.Height * CLng(index + 1) \ lineCount)
                Dim lineRect As New Rectangle(bounds.Left, top, bounds.Width, bottom - top)

                ' 0.5882353 is 150/255, the same strength as the alpha 150 used for the
                ' single-line tint.
                Dim fill As Color = VelratoWorkspaceThemeHelper.Blend(fallbackBack, BalanceAccent(line.Amount), 0.5882353F)
                cache.FillRectangle(fill, lineRect)

                Dim foreColor As Color = VelratoWorkspaceThemeHelper.GetTextColor(fill)
                ' Invariant culture with three decimals, so 1234.5 always shows as "1,234.500"
                ' whatever the user culture.
                Dim text As String = line.Amount.ToString("n3", System.Globalization.CultureInfo.InvariantCulture) & " " & line.CurrencyName
                cache.DrawString(text, appearance.Font, cache.GetSolidBrush(foreColor), lineRect, lineFormat)
            Next
        End Using

        ' The Graphics object is shared with the rest of the grid paint, so the hint it came with
        ' is put back.
        cache.Graphics.TextRenderingHint = previousHint
        Return True
    End Function

    Private Shared Sub SetSingleLineAppearance(appearance As AppearanceObject, amount As Decimal)
        appearance.BackColor = Color.FromArgb(150, BalanceAccent(amount))
        appearance.Options.UseBackColor = True

        VelratoWorkspaceThemeHelper.ApplySemanticAppearance(appearance)
    End Sub

    Private Shared Function BalanceAccent(amount As Decimal) As Color
        ' Zero and positive amounts get LightCoral, and negative amounts get LightGreen.
        If amount >= 0D Then
            Return Color.LightCoral
        End If

        Return Color.LightGreen
    End Function
End Class
