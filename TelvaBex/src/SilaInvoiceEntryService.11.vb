' Turns Arabic free-text invoice commands into fields on a VelratoInvoiceEntryDraft, computes its
' totals and saves pharmacy invoices that wait for processing. The keyword-driven extractors read
' store, cost center, currency, note, discount and price edits from the raw text, using
' NormalizeForMatch and NormalizeDigits so that Arabic-Indic digits and letter variants compare
' equally. Amounts are rounded to three decimals at every step, and ComputeTotal feeds both the
' net figure and the totals written to the database. Each save path validates the draft first,
' then does all of its reads and writes inside one SQL transaction. It commits on success; on any
' failure it rolls back and returns an Arabic message through the ByRef argument.
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaInvoiceEntryService
    ''' <summary>
    ''' Captures the shortest run of words after the store keyword. The capture stops at the next
    ''' known section keyword (items, cost center, currency, discount, note and similar) or at the
    ''' end of the text, so "مخزن الرئيسي خصم 5" yields "الرئيسي". StoreText is left unchanged when
    ''' nothing matches.
    ''' </summary>
    Private Shared Sub ExtractStoreText(ByVal draft As VelratoInvoiceEntryDraft, ByVal text As String)
        Dim pattern As String = "(?:مخزن|المخزن)\s+(.+?)(?=\s+(?:وفيها|فيها|بها|الأصناف|الاصناف|مركز|عملة|بالدينار|خصم|بيان)\b|$)"
        Dim found As Match = Regex.Match(text, pattern, RegexOptions.IgnoreCase)
        If found.Success Then draft.StoreText = found.Groups(1).Value.Trim
    End Sub
    ''' <summary>
    ''' Uses the same stop-at-next-keyword capture as ExtractStoreText, but its stop list includes
    ''' the store keyword and leaves out the cost-center one. The bare cost keyword on its own also
    ''' starts a capture.
    ''' </summary>
    Private Shared Sub ExtractCostCenterText(ByVal draft As VelratoInvoiceEntryDraft, ByVal text As String)
        Dim pattern As String = "(?:مركز\s+تكلفة|مركز\s+كلفة|تكلفة)\s+(.+?)(?=\s+(?:وفيها|فيها|بها|الأصناف|الاصناف|مخزن|عملة|بالدينار|خصم|بيان)\b|$)"
        Dim found As Match = Regex.Match(text, pattern, RegexOptions.IgnoreCase)
        If found.Success Then draft.CostCenterText = found.Groups(1).Value.Trim
    End Sub
    ''' <summary>
    ''' When the normalized text mentions the dinar anywhere, that wins before the regex runs.
    ''' Otherwise it takes the single token after a currency prefix, ending at whitespace or an
    ''' Arabic or Latin comma.
    ''' </summary>
    Private Shared Sub ExtractCurrencyText(ByVal draft As VelratoInvoiceEntryDraft, ByVal text As String)
        If NormalizeForMatch(text).Contains("دينار") Then
            draft.CurrencyText = "دينار"
            Return
        End If
        ' A failed match leaves any existing CurrencyText in place.
        Dim found As Match = Regex.Match(text, "(?:بعملة|عملة|بال)\s+([^\s،,]+)", RegexOptions.IgnoreCase)
        If found.Success Then draft.CurrencyText = found.Groups(1).Value.Trim
    End Sub
    ''' <summary>
    ''' Takes everything after the first note keyword up to the end of the text and passes it
    ''' through CleanNote. Returns "" when there is no keyword.
    ''' </summary>
    Private Shared Function ExtractNote(ByVal text As String) As String
        Dim found As Match = Regex.Match(text, "(?:بيان|ملاحظة|ملاحظه)\s+(.+)$", RegexOptions.IgnoreCase)
        Return If(found.Success, CleanNote(found.Groups(1).Value), "")
    End Function
    ''' <summary>
    ''' Applies a single edit message to an existing draft and picks exactly one branch. The
    ''' discount keyword is checked first, then the note keywords, then price, so a message that
    ''' mentions both discount and price only updates the discount.
    ''' </summary>
    Private Shared Sub ApplyDraftEditText(ByVal draft As VelratoInvoiceEntryDraft, ByVal text As String)
        Dim normalized As String = NormalizeForMatch(text)
        If normalized.Contains("خصم") Then
            ExtractDiscount(draft, text)
        ElseIf normalized.Contains("بيان") OrElse normalized.Contains("ملاحظه") OrElse normalized.Contains("ملاحظة") Then
            draft.Note = ExtractNote(text)
        ElseIf normalized.Contains("سعر") Then
            Dim value As Decimal
            ' The price branch needs a number somewhere in the text and at least one line;
            ' otherwise nothing changes.
            If TryParseFirstDecimal(text, value) AndAlso draft.Items IsNot Nothing AndAlso draft.Items.Count > 0 Then
                ' The index starts at 0, so "سعر 12.5" with no line reference sets the first
                ' line's price to 12.5.
                Dim index As Integer
                Dim found As Match = Regex.Match(NormalizeDigits(text), "(?:الصنف|سطر)\s*([0-9]+)", RegexOptions.IgnoreCase)
                If found.Success Then
                    ' Line references are 1-based in the text: "الصنف 2" becomes index 1. If the
                    ' digits fail to parse, the index becomes -1 and no line is touched.
                    Int32.TryParse(found.Groups(1).Value, index) : index -= 1
                    ' The line-number match is cut out before the price is parsed again, so in
                    ' "الصنف 2 سعر 7" the price is 7, not 2. When no other number remains, the
                    ' index is set to -1 and the edit is dropped.
                    If Not TryParseFirstDecimal(NormalizeDigits(text).Remove(found.Index, found.Length), value) Then index = -1
                End If
                ' An out-of-range line number, such as 5 on a three-line draft, is silently
                ' ignored.
                If index >= 0 AndAlso index < draft.Items.Count Then draft.Items(index).Price = Decimal.Round(value, 3)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Removes one leading Arabic preposition or "for customer/supplier" style prefix from an
    ''' account phrase. Internal whitespace is then collapsed to single spaces. Null input yields
    ''' "".
    ''' </summary>
    Private Shared Function CleanAccountPhrase(ByVal value As String) As String
        Return Regex.Replace(Regex.Replace((If(value, "")).Trim, "^(?:باسم|للعميل|لعميل|للزبون|لزبون|من\s+المورد|من)\s+", "", RegexOptions.IgnoreCase), "\s+", " ").Trim
    End Function
    Private Shared Function CleanNote(ByVal value As String) As String
        ' Commas and apostrophes become spaces before whitespace is collapsed, so "a,b'c" becomes
        ' "a b c".
        Return Regex.Replace((If(value, "")).Trim.Replace(",", " ").Replace("'", " "), "\s+", " ").Trim
    End Function
    ''' <summary>
    ''' Each line total is rounded to three decimals before it is added, and the sum is rounded
    ''' again. Null lines are skipped, and a null draft or item list gives 0.
    ''' </summary>
    Private Shared Function ComputeTotal(ByVal draft As VelratoInvoiceEntryDraft) As Decimal
        Dim total As Decimal = 0D
        If draft Is Nothing OrElse draft.Items Is Nothing Then Return total
        For Each line As VelratoInvoiceEntryLineDraft In draft.Items
            If line IsNot Nothing Then total += Decimal.Round(line.LineTotal, 3)
        Next
        Return Decimal.Round(total, 3)
    End Function
    Private Shared Function ComputeNet(ByVal draft As VelratoInvoiceEntryDraft) As Decimal
        ' Both the discount and the result are clamped at zero. A total of 100 with a discount of
        ' 120 gives 0, and a negative discount is treated as 0.
        Return Decimal.Round(Math.Max(0D, ComputeTotal(draft) - Math.Max(0D, draft.Discount)), 3)
    End Function
    ''' <summary>
    ''' Builds "code - name" when both parts are present, otherwise whichever part is non-empty, or
    ''' "" when neither is.
    ''' </summary>
    Private Shared Function FormatCodeName(ByVal code As String, ByVal name As String) As String
        Dim safeCode As String = If(code, "").Trim
        Dim safeName As String = If(name, "").Trim
        If safeCode <> "" AndAlso safeName <> "" Then Return safeCode & " - " & safeName
        If safeName <> "" Then Return safeName
        Return safeCode
    End Function
    Private Shared Function FormatAmount(ByVal value As Decimal) As String
        ' Always uses invariant grouping and three decimals, e.g. 1234.5 becomes "1,234.500",
        ' whatever the UI culture is.
        Return value.ToString("N3", Globalization.CultureInfo.InvariantCulture)
    End Function
    Private Shared Function NormalizeForMatch(ByVal value As String) As String
        ' Used for keyword detection only: the Arabic is normalized, digits are converted to
        ' Western, and the result is trimmed and lower-cased. The extractors still take their
        ' captured values from the original text.
        Return VelratoCanonicalTerms.NormalizeDigitsToWestern(VelratoCanonicalTerms.NormalizeArabic(If(value, ""))).Trim.ToLowerInvariant
    End Function
    Private Shared Function NormalizeDigits(ByVal value As String) As String
        Return VelratoCanonicalTerms.NormalizeDigitsToWestern(If(value, ""))
    End Function
    Private Shared Function IsDefaultCurrencyAlias(ByVal value As String) As Boolean
        Dim normalized As String = NormalizeForMatch(value)
        ' An empty or whitespace value counts as the default currency, as does any value that
        ' mentions the dinar.
        Return normalized = "" OrElse normalized.Contains("دينار")
    End Function
    ''' <summary>
    ''' Reads the flag only from the ProgDr row. A missing row or column, a non-numeric value or any
    ''' conversion error all mean "not required".
    ''' </summary>
    Private Shared Function IsCostCenterRequired() As Boolean
        Try
            If ProgDr IsNot Nothing AndAlso ProgDr.Table IsNot Nothing AndAlso ProgDr.Table.Columns.Contains("EnterTreeCost") Then
                Return Convert.ToInt32(ProgDr("EnterTreeCost"), Globalization.CultureInfo.InvariantCulture) = 1
            End If
        Catch
        End Try
        Return False
    End Function
    Private Shared Function IsProgramSkipSetItemOrHesabMelsavel() As Boolean
        Try
            ' A value present on ProgDr is final, even when it is 0. The database fallback below
            ' runs only when the row or column is missing or the conversion throws.
            If ProgDr IsNot Nothing AndAlso ProgDr.Table IsNot Nothing AndAlso ProgDr.Table.Columns.Contains("SkipSetItemOrHesabMelsavel") Then
                Return Convert.ToInt32(ProgDr("SkipSetItemOrHesabMelsavel"), Globalization.CultureInfo.InvariantCulture) = 1
            End If
        Catch
        End Try
        Try
            ' The fallback reads the lowest-IDNumber settings row, with NULL treated as 0. Query
            ' errors are swallowed and the result is False.
            Dim table As DataTable = SilaSqlExecutor.ExecuteLookup("SELECT TOP 1 ISNULL(SkipSetItemOrHesabMelsavel, 0) AS SkipSetItemOrHesabMelsavel FROM TblProgSetting ORDER BY IDNumber", New SqlParameter() {}, Nothing)
            If table IsNot Nothing AndAlso table.Rows.Count > 0 Then
                Return ToInt(table.Rows(0)("SkipSetItemOrHesabMelsavel")) = 1
            End If
        Catch
        End Try
        Return False
    End Function
    Private Shared Function SafeCurrentUserId() As Integer
        Try
            ' Any value of User that cannot convert to an integer gives 0, which is then stored as
            ' the saving user.
            Return Convert.ToInt32(User, Globalization.CultureInfo.InvariantCulture)
        Catch
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Increments the last digit and carries leftward through 9s; non-digit characters are kept in
    ''' place and skipped. So "A09" becomes "A10", "A1B9" becomes "A2B0", and "99" becomes "100". If
    ''' every digit overflows, or there are no digits, "1" is prefixed, e.g. "X9" becomes "1X0" and
    ''' "AB" becomes "1AB".
    ''' </summary>
    Private Shared Function GetNextSerialLocal(ByVal serial As String) As String
        Dim safe As String = If(serial, "").Trim
        If safe = "" Then Return ""
        Dim chars() As Char = safe.ToCharArray
        For i As Integer = chars.Length - 1 To 0 Step -1
            If Char.IsDigit(chars(i)) Then
                ' Subtracting 9 returns the character to the zero of its own digit block, so
                ' Arabic-Indic digits stay Arabic-Indic.
                If Globalization.CharUnicodeInfo.GetDecimalDigitValue(chars(i)) = 9 Then
                    chars(i) = ChrW(AscW(chars(i)) - 9)
                Else
                    chars(i) = ChrW(AscW(chars(i)) + 1)
                    Return New String(chars)
                End If
            End If
        Next
        Return "1" & New String(chars)
    End Function
    ''' <summary>
    ''' Guesses the separator convention after removing all whitespace. "1,234.5" and "1.234,5" both
    ''' give 1234.5, and a lone comma is read as a decimal point ("12,5" gives 12.5). A value shaped
    ''' like "1.234" matches the dot-grouping pattern and gives 1234.
    ''' </summary>
    Private Shared Function TryParseDecimal(ByVal value As String, ByRef result As Decimal) As Boolean
        Dim text As String = System.Text.RegularExpressions.Regex.Replace(NormalizeDigits(If(value, "")).Trim, "\s+", "")
        If System.Text.RegularExpressions.Regex.IsMatch(text, "^[0-9]{1,3}(,[0-9]{3})+(\.[0-9]+)?$") Then
            text = text.Replace(",", "")
        ElseIf System.Text.RegularExpressions.Regex.IsMatch(text, "^[0-9]{1,3}(\.[0-9]{3})+(,[0-9]+)?$") Then
            text = text.Replace(".", "").Replace(",", ".")
        Else
            text = text.Replace(",", ".")
        End If
        Return Decimal.TryParse(text, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, result)
    End Function
    Private Shared Function TryParseFirstDecimal(ByVal value As String, ByRef result As Decimal) As Boolean
        ' Finds the first number with at most one separator group, so in "1,234.5" only "1,234" is
        ' taken, and it parses as 1234.
        Dim found As Match = Regex.Match(NormalizeDigits(value), "[0-9]+(?:[.,][0-9]+)?")
        Return found.Success AndAlso TryParseDecimal(found.Value, result)
    End Function
    Private Shared Function ToInt(ByVal value As Object) As Integer
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0
        Dim number As Integer = 0
        ' Parses through the invariant string form, so a decimal value such as "12.5" fails and
        ' gives 0 instead of being truncated.
        Int32.TryParse(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), number)
        Return number
    End Function
    Private Shared Function ToDecimal(ByVal value As Object) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0D
        Dim number As Decimal = 0D
        Decimal.TryParse(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, number)
        Return number
    End Function
    Private Shared Function ReadInt(ByVal row As DataRow, ByVal columnName As String) As Integer
        ' A null row or an absent column returns 0 rather than throwing, so callers can read
        ' optional columns.
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return 0
        Return ToInt(row(columnName))
    End Function
    Private Shared Function ReadString(ByVal row As DataRow, ByVal columnName As String) As String
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return ""
        Return Convert.ToString(row(columnName)).Trim
    End Function
    ''' <summary>
    ''' Returns the first non-null line whose ItemId is 0 or less, or -1 when every line is
    ''' resolved, the list is empty or the draft is null.
    ''' </summary>
    Private Shared Function FindFirstUnresolvedItemIndex(ByVal draft As VelratoInvoiceEntryDraft) As Integer
        If draft Is Nothing OrElse draft.Items Is Nothing Then Return -1
        For i As Integer = 0 To draft.Items.Count - 1
            If draft.Items(i) IsNot Nothing AndAlso draft.Items(i).ItemId <= 0 Then Return i
        Next
        Return -1
    End Function
    Private Shared Function FindFirstMissingPriceIndex(ByVal draft As VelratoInvoiceEntryDraft) As Integer
        If draft Is Nothing OrElse draft.Items Is Nothing Then Return -1
        For i As Integer = 0 To draft.Items.Count - 1
            If draft.Items(i) IsNot Nothing AndAlso Not draft.Items(i).Price.HasValue Then Return i
        Next
        Return -1
    End Function
    Private Shared Function FindFirstMissingOrZeroPriceIndex(ByVal draft As VelratoInvoiceEntryDraft) As Integer
        If draft Is Nothing OrElse draft.Items Is Nothing Then Return -1
        For i As Integer = 0 To draft.Items.Count - 1
            Dim line As VelratoInvoiceEntryLineDraft = draft.Items(i)
            ' Unlike FindFirstMissingPriceIndex, this one also flags a price of zero or less and a
            ' non-positive LineTotal, so a priced line with zero quantity is reported too.
            If line IsNot Nothing AndAlso (Not line.Price.HasValue OrElse line.Price.Value <= 0D OrElse line.LineTotal <= 0D) Then Return i
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Creates a waiting pharmacy invoice for a prescription and returns the new FatoraID and
    ''' document number. It returns Nothing with message set on validation, connection or database
    ''' failure, or when the prescription already has a live invoice.
    ''' </summary>
    Friend Shared Function SavePharmacyPendingInvoice(ByVal draft As VelratoInvoiceEntryDraft, ByVal prescriptionId As Long, ByRef message As String) As VelratoInvoiceEntrySaveResult
        ' Totals are recomputed and the draft validated before any connection is opened.
        ' Validation failure returns Nothing with message as ValidateDraft left it.
        message = "" : ComputeTotals(draft, Nothing) : If Not ValidateDraft(draft, message, Nothing) Then Return Nothing
        Dim cs As String = SilaSqlExecutor.GetConnectionString
        If String.IsNullOrWhiteSpace(cs) Then message = "تعذر قراءة اتصال قاعدة البيانات." : Return Nothing
        Dim result As New VelratoInvoiceEntrySaveResult
        Dim userId As Integer = SafeCurrentUserId()
        Dim stamp As DateTime = DateTime.Now
        Dim total As Decimal = Decimal.Round(ComputeTotal(draft), 3)
        ' The header stores both the currency total and its local equivalent. For example, a total
        ' of 10.5 at CurrSarf 3 gives a local total of 31.5.
        Dim localTotal As Decimal = Decimal.Round(total * draft.CurrSarf, 3)
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using tx As SqlTransaction = cn.BeginTransaction()
                Try
                    ' UPDLOCK with HOLDLOCK keeps the looked-up key range locked until commit. A
                    ' concurrent save for the same prescription therefore waits here instead of
                    ' also inserting.
                    Using check As New SqlCommand("SELECT TOP(1) FatoraID FROM dbo.TblFatora WITH (UPDLOCK,HOLDLOCK) WHERE SourcePrescriptionID=@p AND ISNULL(Del,0)<>1", cn, tx)
                        check.Parameters.Add("@p", SqlDbType.BigInt).Value = prescriptionId
                        Dim existing As Object = check.ExecuteScalar
                        If existing IsNot Nothing AndAlso Not IsDBNull(existing) Then
                            tx.Rollback() : message = "توجد فاتورة صيدلية لهذه الوصفة برقم " & Convert.ToString(existing, Globalization.CultureInfo.InvariantCulture) & "." : Return Nothing
                        End If
                    End Using
                    Dim table As String = SafeSqlTableName(draft.SheetTblNoName)
                    If Not IsSafeInvoiceNoTable(table, cn, tx) Then Throw New Exception("جدول أرقام الفاتورة غير صالح.")
                    ' A row inserted into the per-sheet numbering table supplies the new FatoraID.
                    ' The table name is sanitized and checked inside the same transaction first.
                    result.FatoraID = CInt(InsertRow(cn, tx, table, New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"SaveUser", userId}}, "FatoraID"))
                    result.DocumentType = draft.SheetId
                    ' When no document number is produced, the FatoraID text is used as the number
                    ' instead.
                    Dim no As String = GetNextDocumentNo(cn, tx, draft.SheetId, result.FatoraID) : If no = "" Then no = result.FatoraID.ToString(Globalization.CultureInfo.InvariantCulture)
                    result.DocumentNo = no
                    ' The header is written as waiting (DocumentWait 1) and not busy. The paid and
                    ' remaining amounts are 0, and the discount fields are 0, so the net equals
                    ' the full total. SourcePrescriptionID ties it back to the lock check above.
                    Dim fatora As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"FatoraID", result.FatoraID}, {"QaidID", 0}, {"DocumentType", draft.SheetId}, {"DocumentNo", no}, {"DocumentDate", stamp.Date}, {"TreeID", draft.AccountId}, {"TreeCostID", draft.CostCenterId}, {"FromTreeCostID", 0}, {"ToTreeCostID", 0}, {"FatoraSarType", draft.FatoraSarType}, {"FatoraType", 0}, {"FatoraNote", CleanNote(draft.Note)}, {"FatoraTotal", localTotal}, {"FatoraAlkhasm", 0D}, {"FatoraAlsafy", localTotal}, {"FatoraAlmadfo", 0}, {"FatoraAlbaqy", 0}, {"CurrFatoraTotal", total}, {"CurrFatoraAlkhasm", 0D}, {"CurrFatoraAlsafy", total}, {"CurrFatoraAlmadfo", 0}, {"CurrFatoraAlbaqy", 0}, {"CurrID", draft.CurrID}, {"CurrSarf", draft.CurrSarf}, {"DocumentWait", 1}, {"StoreID", draft.StoreId}, {"FromStoreID", 0}, {"ToStoreID", 0}, {"ShippingComID", 0}, {"GarmetraAmalID", 0}, {"TreeID_Mandob", 0}, {"MandobSarNisba", ""}, {"SaveUser", userId}, {"SaveDate", stamp.Date}, {"SaveTime", stamp.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)}, {"FatoraBusy", 0}, {"Del", 0}, {"FatoraAlmadfoCard", 0}, {"CurrFatoraAlmadfoCard", 0}, {"TreeID_Card", 0}, {"SourcePrescriptionID", prescriptionId}}
                    InsertRow(cn, tx, "TblFatora", fatora, "")
                    ' Lines are inserted one by one with the same transaction and stamp. Any
                    ' exception rolls back the header and the numbering row together.
                    For Each line As VelratoInvoiceEntryLineDraft In draft.Items : InsertInvoiceLine(cn, tx, draft, result, line, stamp) : Next
                    tx.Commit()
                Catch ex As Exception
                    ' A second failure during rollback is swallowed so the original error message
                    ' is the one reported.
                    Try : tx.Rollback() : Catch : End Try
                    message = "تعذر حفظ فاتورة الصيدلية: " & ex.Message
                    Return Nothing
                End Try
            End Using
        End Using
        Return result
    End Function
    ''' <summary>
    ''' Rewrites all lines of an existing waiting pharmacy invoice, then updates its totals, note
    ''' and edit stamp. It returns False with message set whenever the invoice is no longer
    ''' editable.
    ''' </summary>
    Friend Shared Function ReplacePharmacyPendingLines(ByVal fatoraId As Long, ByVal documentType As Long, ByVal draft As VelratoInvoiceEntryDraft, ByRef message As String) As Boolean
        message = "" : ComputeTotals(draft, Nothing) : If Not ValidateDraft(draft, message, Nothing) Then Return False
        Dim cs As String = SilaSqlExecutor.GetConnectionString
        Dim userId As Integer = SafeCurrentUserId(), stamp As DateTime = DateTime.Now
        Dim total As Decimal = Decimal.Round(ComputeTotal(draft), 3), localTotal As Decimal = Decimal.Round(total * draft.CurrSarf, 3)
        Using cn As New SqlConnection(cs) : cn.Open()
            Using tx As SqlTransaction = cn.BeginTransaction()
                Try
                    ' Exactly one matching row must exist: the same ID and type, still waiting,
                    ' not busy and not deleted. It is locked, so another session cannot open or
                    ' change it before this transaction ends.
                    Using st As New SqlCommand("SELECT COUNT(*) FROM dbo.TblFatora WITH (UPDLOCK,HOLDLOCK) WHERE FatoraID=@f AND DocumentType=@t AND ISNULL(DocumentWait,0)=1 AND ISNULL(FatoraBusy,0)=0 AND ISNULL(Del,0)<>1", cn, tx)
                        st.Parameters.Add("@f", SqlDbType.BigInt).Value = fatoraId : st.Parameters.Add("@t", SqlDbType.BigInt).Value = documentType
                        If Convert.ToInt32(st.ExecuteScalar, Globalization.CultureInfo.InvariantCulture) <> 1 Then tx.Rollback() : message = "فاتورة الصيدلية لم تعد منتظرة أو مفتوحة الآن لدى الصيدلية." : Return False
                    End Using
                    ' A live journal entry that references the invoice blocks the edit, since the
                    ' lines would no longer agree with it.
                    Using gate As New SqlCommand("SELECT COUNT(*) FROM dbo.TblQaid WHERE DocumentType=@t AND DocumentID=@f AND ISNULL(Del,0)<>1", cn, tx)
                        gate.Parameters.Add("@f", SqlDbType.BigInt).Value = fatoraId : gate.Parameters.Add("@t", SqlDbType.BigInt).Value = documentType
                        If Convert.ToInt32(gate.ExecuteScalar, Globalization.CultureInfo.InvariantCulture) > 0 Then tx.Rollback() : message = "فاتورة الصيدلية لها قيد؛ لا تُعدَّل من الوصفة." : Return False
                    End Using
                    ' All old lines are deleted before the new set is inserted. A failure after
                    ' this point rolls the deletion back.
                    Using del As New SqlCommand("DELETE FROM dbo.TblFatoraHaraka WHERE FatoraID=@f AND DocumentType=@t", cn, tx)
                        del.Parameters.Add("@f", SqlDbType.BigInt).Value = fatoraId : del.Parameters.Add("@t", SqlDbType.BigInt).Value = documentType : del.ExecuteNonQuery()
                    End Using
                    ' The save result is only a carrier of the IDs for InsertInvoiceLine; the
                    ' narrowing CInt throws past Integer range and falls into the rollback path.
                    Dim result As New VelratoInvoiceEntrySaveResult With {.FatoraID = CInt(fatoraId), .DocumentType = CInt(documentType)}
                    For Each line As VelratoInvoiceEntryLineDraft In draft.Items : InsertInvoiceLine(cn, tx, draft, result, line, stamp) : Next
                    ' The header totals are rewritten from the new lines; the discount columns are
                    ' left as they are. The edit date and time come from the database clock, while
                    ' the lines use the local stamp.
                    Using up As New SqlCommand("UPDATE dbo.TblFatora SET FatoraTotal=@local,FatoraAlsafy=@local,CurrFatoraTotal=@total,CurrFatoraAlsafy=@total,FatoraNote=@note,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE FatoraID=@f AND DocumentType=@t", cn, tx)
                        up.Parameters.Add("@local", SqlDbType.Decimal).Value = localTotal : up.Parameters.Add("@total", SqlDbType.Decimal).Value = total : up.Parameters.Add("@note", SqlDbType.NVarChar, -1).Value = CleanNote(draft.Note) : up.Parameters.Add("@user", SqlDbType.BigInt).Value = userId : up.Parameters.Add("@f", SqlDbType.BigInt).Value = fatoraId : up.Parameters.Add("@t", SqlDbType.BigInt).Value = documentType : up.ExecuteNonQuery()
                    End Using
                    tx.Commit() : Return True
                Catch ex As Exception
                    Try : tx.Rollback() : Catch : End Try
                    message = "تعذر تحديث فاتورة الصيدلية: " & ex.Message
                    Return False
                End Try
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Builds a sales (1) or purchase (2) draft from pre-resolved IDs and hands it to
    ''' ContinueDraft. Any failure returns before the draft is used, so the partly filled draft is
    ''' discarded.
    ''' </summary>
    Public Shared Function StartStructuredDraft(ByVal chatId As Long, ByVal mainFormType As Integer, ByVal accountId As Integer, ByVal storeId As Integer, ByVal lines As IList(Of StructuredLine), ByVal discount As Decimal, ByVal note As String, ByVal logContext As SilaAiLogContext) As SilaProcessResult
        If mainFormType <> 1 AndAlso mainFormType <> 2 Then Return SilaProcessResult.CreateFailure("المساعد ينشئ فاتورة مبيعات أو مشتريات فقط.", "")
        If lines Is Nothing OrElse lines.Count = 0 Then Return SilaProcessResult.CreateFailure("الفاتورة تحتاج صنفًا واحدًا على الأقل.", "")
        ' The discount is rounded and clamped at zero, so -5 becomes 0. OriginalText is seeded
        ' with the document label plus the note.
        Dim draft As New VelratoInvoiceEntryDraft With {.ChatId = chatId, .MainFormType = mainFormType, .DocumentKind = DocumentKindFromMainFormType(mainFormType), .OriginalText = If(mainFormType = 1, "فاتورة مبيعات ", "فاتورة مشتريات ") & If(note, "").Trim, .Note = If(note, "").Trim, .Discount = Math.Max(0D, Decimal.Round(discount, 3))}
        ' An accountId of 0 or less leaves the account unset for ContinueDraft to handle.
        If accountId > 0 Then
            Dim account As SilaInvoiceAccountInfo = LoadAccountById(accountId, logContext)
            If account Is Nothing Then Return SilaProcessResult.CreateFailure("الحساب رقم " & accountId.ToString(Globalization.CultureInfo.InvariantCulture) & " غير موجود أو غير متاح لك.", "")
            ApplyAccount(draft, account, logContext)
        End If
        If storeId > 0 Then draft.StoreId = storeId
        For Each line As StructuredLine In lines
            ' Null entries are skipped, but a single non-positive quantity fails the whole
            ' request.
            If line Is Nothing Then Continue For
            If line.Quantity <= 0D Then Return SilaProcessResult.CreateFailure("كمية كل صنف يجب أن تكون أكبر من صفر.", "")
            Dim item As SilaInvoiceItemInfo = LoadItemById(line.ItemId, logContext)
            If item Is Nothing Then Return SilaProcessResult.CreateFailure("الصنف رقم " & line.ItemId.ToString(Globalization.CultureInfo.InvariantCulture) & " غير موجود أو غير متاح.", "")
            ' A missing or non-positive price is stored as Nothing, not 0, so the missing-price
            ' search can find the line later.
            draft.Items.Add(New VelratoInvoiceEntryLineDraft With {.FatoraKmia = Decimal.Round(line.Quantity, 3), .ItemText = item.ItemName, .Price = If(line.Price.HasValue AndAlso line.Price.Value > 0D, CType(Decimal.Round(line.Price.Value, 3), Decimal?), CType(Nothing, Decimal?))})
            ' ApplyItem gets the index of the line just added, which is always the last one.
            ApplyItem(draft, draft.Items.Count - 1, item, logContext)
        Next
        Return ContinueDraft(chatId, draft, logContext)
    End Function
End Class
