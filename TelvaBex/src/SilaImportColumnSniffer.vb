''' <summary>
''' يُخمِّن أدوار الأعمدة من محتوى الصفوف. التخمين لا يكتب قيمة.
''' </summary>
Public NotInheritable Class SilaImportColumnSniffer
    Private Const Threshold As Double = 0.8

    ''' <summary>
    ''' Private constructor, so the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' أدوار الأعمدة المرادة للتخمين. الأدوار التالية تُخمَّن من المحتوى:
    ''' حساب الترحيل، مدين، دائن، مبلغ، التاريخ، أطول عمود نصي.
    ''' </summary>
    Public NotInheritable Class Roles
        ''' <summary>
        ''' An empty role name turns that role off; a non-empty name becomes the value stored
        ''' against the chosen column index in the result of Sniff.
        ''' </summary>
        Public Property AccountField As String = ""
        Public Property DebitField As String = ""
        Public Property CreditField As String = ""
        Public Property AmountField As String = ""
        Public Property DateField As String = ""
        Public Property TextField As String = ""
    End Class

    ''' <summary>
    ''' Returns a map from zero-based column index to role name, or an empty map for null or empty
    ''' input. Roles are claimed in a fixed order: date, then the debit/credit pair, then account,
    ''' amount and text. Each claimed column goes into the used set, so a later role cannot take it.
    ''' </summary>
    Public Shared Function Sniff(ByVal cells As IList(Of String()),
                                 ByVal roles As Roles) As Dictionary(Of Int32, String)
        Dim result As New Dictionary(Of Int32, String)
        If cells Is Nothing OrElse cells.Count = 0 OrElse roles Is Nothing Then Return result

        ' Rows may be ragged. The widest row sets how many columns are measured, and a shorter row
        ' simply has no cell for the extra columns.
        Dim columnCount = 0
        For Each row In cells
            columnCount = Math.Max(columnCount, If(row Is Nothing, 0, row.Length))
        Next
        Dim columnStats As New List(Of Stats)
        For columnIndex = 0 To columnCount - 1
            columnStats.Add(Measure(cells, columnIndex))
        Next

        Dim used As New HashSet(Of Int32)
        ' التاريخ: عمود غلبت فيه قيم التاريخ
        If roles.DateField <> "" Then
            ' The first column by index wins when at least 80% of its non-empty cells parse as
            ' dates. For example, 10 filled cells with 8 dates qualify, but 7 dates do not.
            Dim dateStats = columnStats.FirstOrDefault(
                Function(c) c.NonEmpty > 0 AndAlso c.Dates >= c.NonEmpty * 0.8)
            If dateStats IsNot Nothing Then
                result(dateStats.Index) = roles.DateField
                used.Add(dateStats.Index)
            End If
        End If

        ' A numeric column needs at least 80% of its non-empty cells to parse as decimals and at
        ' least one nonzero value, so an all-zero column is left out. The list keeps column order,
        ' and the date column is already excluded.
        Dim decimalStats = columnStats.Where(
            Function(c) Not used.Contains(c.Index) AndAlso c.NonEmpty > 0 _
                        AndAlso c.Decimals >= c.NonEmpty * 0.8 AndAlso c.NonZero > 0).ToList
        ' مدين ودائن: عمودا أرقام لا يملآن أبداً معاً في صف واحد.
        If roles.DebitField <> "" AndAlso roles.CreditField <> "" _
                AndAlso decimalStats.Count >= 2 Then
            ' Pairs are tried in index order. The first exclusive pair found is taken, with the
            ' lower-index column as debit and the higher as credit, and the search then stops.
            For i = 0 To decimalStats.Count - 2
                Dim paired = False
                For j = i + 1 To decimalStats.Count - 1
                    If Exclusive(cells, decimalStats(i).Index, decimalStats(j).Index) Then
                        result(decimalStats(i).Index) = roles.DebitField
                        result(decimalStats(j).Index) = roles.CreditField
                        used.Add(decimalStats(i).Index)
                        used.Add(decimalStats(j).Index)
                        paired = True
                        Exit For
                    End If
                Next
                If paired Then Exit For
            Next
        End If

        ' الحساب: رموز أو رمز مع اسم في ٨٠٪ من الصفوف على الأقل
        If roles.AccountField <> "" Then
            ' The account column must be filled in at least 80% of all rows, not just its
            ' non-empty ones. For example, 20 rows need 16 filled cells, and at least 80% of those
            ' must be bare codes or code-plus-name. Ties prefer more code-plus-name cells, then
            ' the lower index.
            Dim accountStats = columnStats.Where(
                Function(c) Not used.Contains(c.Index) AndAlso
                            c.NonEmpty >= cells.Count * 0.8 AndAlso
                            c.CodeLike + c.CodeName >= c.NonEmpty * 0.8) _
                .OrderByDescending(Function(c) c.CodeName) _
                .ThenBy(Function(c) c.Index).FirstOrDefault
            If accountStats IsNot Nothing Then
                result(accountStats.Index) = roles.AccountField
                used.Add(accountStats.Index)
            End If
        End If

        ' المبلغ: أول عمود رقمي متبقٍ إن لم يُكتشف زوج مدين/دائن
        If roles.AmountField <> "" AndAlso Not result.ContainsValue(roles.DebitField) Then
            ' Because decimalStats is in index order, the leftmost numeric column not already used
            ' is chosen.
            Dim amountStats = decimalStats.FirstOrDefault(
                Function(c) Not used.Contains(c.Index))
            If amountStats IsNot Nothing Then
                result(amountStats.Index) = roles.AmountField
                used.Add(amountStats.Index)
            End If
        End If

        ' النصي: أطول عمود نصي غير مصنَّف
        If roles.TextField <> "" Then
            ' The text column is non-empty and under 80% numeric, and it has the highest average
            ' cell length. OrderByDescending is stable, so a tie keeps the lower index.
            Dim textStats = columnStats.Where(
                Function(c) Not used.Contains(c.Index) AndAlso c.NonEmpty > 0 _
                            AndAlso c.Decimals < c.NonEmpty * 0.8) _
                .OrderByDescending(Function(c) c.TextLength).FirstOrDefault
            If textStats IsNot Nothing Then result(textStats.Index) = roles.TextField
        End If
        Return result
    End Function

    Private Shared Function Measure(ByVal cells As IList(Of String()),
                                    ByVal index As Int32) As Stats
        Dim measured As New Stats With {.Index = index}
        Dim totalLength = 0
        For Each row In cells
            If row Is Nothing OrElse index >= row.Length Then Continue For
            Dim cell = SilaImportTextNormalizer.Clean(row(index))
            If cell = "" Then Continue For
            measured.NonEmpty += 1
            totalLength += cell.Length
            Dim digits = VelratoImportValueParser.NormalizeDigits(cell)
            Dim code As String = Nothing
            Dim namePart As String = Nothing
            ' A cell of 2 to 12 characters that is all digits after normalization counts as a bare
            ' code. Only otherwise is a code-plus-name split tried, so a cell adds to at most one
            ' of the two counts.
            If digits.Length >= 2 AndAlso digits.Length <= 12 AndAlso
               digits.All(AddressOf Char.IsDigit) Then
                measured.CodeLike += 1
            ElseIf SilaImportTextNormalizer.SplitNumberAndName(cell, code, namePart) Then
                measured.CodeName += 1
            End If
            Dim decimalValue As Decimal
            ' The decimal and date tallies are independent of the code tallies, so a cell like
            ' "1001" counts as both code-like and decimal.
            If VelratoImportValueParser.TryParseDecimal(cell, decimalValue) Then
                measured.Decimals += 1
                If decimalValue <> 0 Then measured.NonZero += 1
            End If
            Dim dateValue As DateTime
            ' A date parse is tried only when a slash or hyphen is present, so a plain digit
            ' string never counts as a date.
            If (cell.Contains("/") OrElse cell.Contains("-")) AndAlso
               VelratoImportValueParser.TryParseDate(cell, "", dateValue) Then
                measured.Dates += 1
            End If
        Next
        ' The average uses integer division: 3 cells totalling 20 characters give 6.
        measured.TextLength = If(measured.NonEmpty = 0, 0, totalLength \ measured.NonEmpty)
        Return measured
    End Function

    ''' <summary>
    ''' Returns True only when no row has both columns nonzero and each column is nonzero in at
    ''' least one row. Missing or unparseable cells count as zero.
    ''' </summary>
    Private Shared Function Exclusive(ByVal cells As IList(Of String()),
                                      ByVal left As Int32,
                                      ByVal right As Int32) As Boolean
        Dim leftRows = 0
        Dim rightRows = 0
        For Each row In cells
            Dim leftValue = ValueAt(row, left)
            Dim rightValue = ValueAt(row, right)
            ' A single row with both sides filled rejects the pair at once.
            If leftValue <> 0D AndAlso rightValue <> 0D Then Return False
            If leftValue <> 0D Then leftRows += 1
            If rightValue <> 0D Then rightRows += 1
        Next
        Return leftRows > 0 AndAlso rightRows > 0
    End Function

    Private Shared Function ValueAt(ByVal row As String(), ByVal index As Int32) As Decimal
        If row Is Nothing OrElse index >= row.Length Then Return 0D
        Dim value As Decimal
        Return If(VelratoImportValueParser.TryParseDecimal(row(index), value), value, 0D)
    End Function

    ''' <summary>
    ''' Holds the per-column tallies filled by Measure. The counts are over non-empty cleaned cells,
    ''' and TextLength is their mean length.
    ''' </summary>
    Private NotInheritable Class Stats
        Public Index As Int32
        Public NonEmpty As Int32
        Public CodeLike As Int32
        Public CodeName As Int32
        Public Decimals As Int32
        Public NonZero As Int32
        Public Dates As Int32
        Public TextLength As Int32
    End Class
End Class
