''' <summary>
''' Posts fixed-asset accounting entries (monthly depreciation, single-asset depreciation
''' adjustments and direct sales) as balanced journals and records the matching asset run, line and
''' movement rows. Every public posting entry point funnels into a Core routine that first re-enters
''' itself through FendaTraedAssetUnitOfWork.RunPost when no unit of work is active, so all inserts
''' share that unit of work's connection and transaction. Each Core routine validates its input,
''' builds a list of journal lines, and hands it to PostJournal. PostJournal resolves the permitted
''' journal sheet, allocates a sequence number and document number, and writes the header and lines.
''' Only after PostJournal succeeds does the caller write its own records and recalculate asset
''' balances.
''' </summary>
Public Module FendaTraedAssetPostingService

    ''' <summary>
    ''' Builds a SQL fragment that limits a sheet-id column to the current user's permitted sheets.
    ''' It always begins with " AND", so it must follow an existing WHERE clause. A negative user
    ''' number yields " AND 1=0 " and so matches no rows. Zero yields a single space and applies no
    ''' restriction. Any positive number restricts the column to SheetIDs linked in TblGroupAndSheet
    ''' to the groups returned by RoleGroupNumbersSql.
    ''' </summary>
    Friend Function AllowedBookFilter(column As String) As String
        Dim userNo = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        If userNo < 0 Then Return " AND 1=0 "
        If userNo = 0 Then Return " "
        ' The fragment ends with a space so callers can append "ORDER BY" directly, as
        ' QaidSheetsTable does.
        Return " AND " & column & " IN(SELECT gs.SheetID FROM dbo.TblGroupAndSheet gs WHERE gs.GroupNo IN(" & VelratoWorkspaceAuthorizationService.RoleGroupNumbersSql(userNo) & ")) "
    End Function

    ''' <summary>
    ''' Lists the non-deleted sheets with DocumentType 11 that have a non-blank TblNoName and that
    ''' the user may use, ordered by SheetID. ResolveQaidSheet relies on that ordering, so the first
    ''' row is the lowest permitted SheetID.
    ''' </summary>
    Public Function QaidSheetsTable() As DataTable
        Return FendaTraedAssetUnitOfWork.Query("SELECT SheetID, SheetName, TblNoName, QaidCurrID, QaidTreeCostID " &
                                              "FROM TblSheet " &
                                              "WHERE ISNULL(Del,0)<>1 AND DocumentType=11 AND ISNULL(TblNoName,'')<>'' " & AllowedBookFilter("SheetID") & "ORDER BY SheetID")
    End Function

    ''' <summary>
    ''' Returns 0 when the query yields Nothing. PostJournal uses this count only to tell an
    ''' ambiguous choice apart from a missing sheet.
    ''' </summary>
    Private Function QaidSheetCount() As Integer
        Dim table = QaidSheetsTable()
        Return If(table Is Nothing, 0, table.Rows.Count)
    End Function

    ''' <summary>
    ''' Picks the sheet row a journal is posted to. A non-zero id is looked up directly, still under
    ''' the same deletion, type, sequence-table and permission filters, so an id the user may not
    ''' use gives Nothing. A zero id takes the first permitted sheet, unless several exist and
    ''' auto-selection is disallowed, in which case it returns Nothing.
    ''' </summary>
    Private Function ResolveQaidSheet(Optional qaidSheetID As Long = 0, Optional allowAutoWhenMultiple As Boolean = True) As DataRow
        Dim table As DataTable
        If qaidSheetID <> 0 Then
            table = FendaTraedAssetUnitOfWork.Query("SELECT TOP(1) SheetID, SheetName, TblNoName, QaidCurrID, QaidTreeCostID FROM TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=11 AND ISNULL(TblNoName,'')<>'' AND SheetID=" & qaidSheetID & AllowedBookFilter("SheetID"))
        Else
            table = QaidSheetsTable()
        End If
        If table Is Nothing OrElse table.Rows.Count = 0 Then Return Nothing
        ' Example: with qaidSheetID 0, allowAutoWhenMultiple False and three permitted sheets,
        ' this returns Nothing. With one sheet it returns that sheet even when auto-selection is
        ' off.
        If qaidSheetID = 0 AndAlso Not allowAutoWhenMultiple AndAlso table.Rows.Count > 1 Then Return Nothing
        Return table.Rows(0)
    End Function

    ''' <summary>
    ''' Creates the per-sheet sequence table on first use, holding an identity QaidMalyID and a
    ''' SaveUser column. It returns the string from Execute, and callers treat a non-blank result as
    ''' an error message. A blank table name returns an error text without touching the database.
    ''' </summary>
    Private Function EnsureNoTable(tableName As String) As String
        If String.IsNullOrWhiteSpace(tableName) Then Return "لا يوجد جدول تسلسل لدفتر القيود المالية."
        ' Closing brackets are doubled for the bracketed identifier, while the OBJECT_ID literal
        ' below doubles single quotes instead. Each form of the name needs its own escaping.
        Dim safeName = tableName.Replace("]", "]]")
        Return FendaTraedAssetUnitOfWork.Execute("IF OBJECT_ID(N'dbo." & tableName.Replace("'", "''") & "', N'U') IS NULL" & vbCrLf &
                                                "CREATE TABLE [dbo].[" & safeName & "](" & vbCrLf &
                                                "    [QaidMalyID] [bigint] IDENTITY(1,1) NOT NULL," & vbCrLf &
                                                "    [SaveUser] [bigint] NULL," & vbCrLf &
                                                "    CONSTRAINT [PK_" & safeName & "] PRIMARY KEY CLUSTERED ([QaidMalyID] ASC)" & vbCrLf &
                                                ")")
    End Function

    ''' <summary>
    ''' Posts a balanced journal and returns the new header id, sequence number and sheet id in the
    ''' result. Validation runs before any insert, and every later failure returns immediately with
    ''' ErrorMessage set and Success still False. The optional sheet arguments are passed straight
    ''' to ResolveQaidSheet.
    ''' </summary>
    Public Function PostJournal(lines As List(Of FendaTraedAssetJournalLine), documentDate As Date, note As String, Optional documentWait As Integer = 0, Optional qaidSheetID As Long = 0, Optional allowAutoQaidSheetWhenMultiple As Boolean = True) As FendaTraedAssetPostResult
        ' RunPost is handed a lambda that repeats this same call, so the body below runs only
        ' while a unit of work is active. Nested calls from the Core routines skip this branch and
        ' join the caller's unit of work.
        If Not FendaTraedAssetUnitOfWork.IsActive Then
            Return FendaTraedAssetUnitOfWork.RunPost(Function() PostJournal(lines, documentDate, note, documentWait, qaidSheetID, allowAutoQaidSheetWhenMultiple))
        End If

        FendaTraedAssetService.EnsureFixedAssetSchema(True)
        Dim result As New FendaTraedAssetPostResult With {.Success = False}
        If lines Is Nothing OrElse lines.Count = 0 Then
            result.ErrorMessage = "لا توجد سطور قيد للترحيل."
            Return result
        End If

        Dim debitTotal As Decimal = 0D
        Dim creditTotal As Decimal = 0D
        ' A Nothing line or one with TreeID 0 rejects the whole journal. Negative amounts are
        ' refused, so each side of a line is zero or positive.
        For Each line In lines
            If line Is Nothing OrElse line.TreeID = 0 Then
                result.ErrorMessage = "يوجد سطر قيد بدون حساب."
                Return result
            End If
            If line.Debit < 0D OrElse line.Credit < 0D Then
                result.ErrorMessage = "لا يمكن ترحيل قيمة مدين أو دائن سالبة."
                Return result
            End If
            ' Amounts are rounded to three places before summing, and the same rounding is applied
            ' again when lines are inserted, so the balance check matches what is stored.
            ' Math.Round uses banker's rounding here, so 1.0005 becomes 1.000 and 1.0015 becomes
            ' 1.002.
            debitTotal += Math.Round(line.Debit, 3)
            creditTotal += Math.Round(line.Credit, 3)
        Next
        ' Example: debits 100.0004 and 50 round to 150.000, and a single credit of 150 balances. A
        ' debit of 150.001 against a credit of 150 is rejected.
        If Math.Round(debitTotal - creditTotal, 3) <> 0D Then
            result.ErrorMessage = "القيد غير متوازن. المدين: " & debitTotal.ToString("n3") & " / الدائن: " & creditTotal.ToString("n3")
            Return result
        End If

        Dim qaidSheet As DataRow = ResolveQaidSheet(qaidSheetID, allowAutoQaidSheetWhenMultiple)
        If qaidSheet Is Nothing Then
            ' ResolveQaidSheet returns Nothing for both "none" and "ambiguous", so the count is
            ' queried again to choose the right message.
            If qaidSheetID = 0 AndAlso Not allowAutoQaidSheetWhenMultiple AndAlso QaidSheetCount() > 1 Then
                result.ErrorMessage = "يوجد أكثر من دفتر قيود، ويجب اختيار دفتر القيد قبل الترحيل."
            Else
                result.ErrorMessage = "لا يوجد دفتر قيود مالية. الرجاء إنشاء دفتر قيد من شاشة الدفاتر أولاً."
            End If
            Return result
        End If

        ' The sheet's own SheetID becomes the DocumentType written to the header and lines, and
        ' that number is also returned to callers.
        Dim documentType = FendaTraedAssetService.ToLong(qaidSheet("SheetID"))
        Dim qaidNoTable = Convert.ToString(qaidSheet("TblNoName"))
        ' SysCurrID is the currency stored on every line. A zero or negative value stops the post
        ' before any row is written.
        Dim currID = FendaTraedAssetService.ToLong(SysCurrID)
        If currID <= 0 Then
            result.ErrorMessage = "العملة الأساسية غير محددة."
            Return result
        End If

        Dim no = EnsureNoTable(qaidNoTable)
        If no.Trim <> "" Then
            result.ErrorMessage = no
            Return result
        End If

        Dim safeQaidNoTable = qaidNoTable.Replace("]", "]]")
        Dim qaidSaveUser = FendaTraedAssetService.ToLong(User)
        ' Inserting a row into the per-sheet sequence table yields the identity value used as
        ' DocumentID on the header and lines. A zero result is treated as a failed allocation.
        Dim qaidNo = FendaTraedAssetUnitOfWork.InsertIdentity("INSERT INTO [dbo].[" & safeQaidNoTable & "](SaveUser) VALUES(@saveUser)", "QaidMalyID", New SqlClient.SqlParameter("@saveUser", SqlDbType.BigInt) With {.Value = qaidSaveUser})
        If qaidNo = 0 Then
            result.ErrorMessage = "لم يتم إنشاء رقم تسلسل القيد."
            Return result
        End If

        ' The latest non-deleted DocumentNo for this DocumentType, taken by descending QaidID, is
        ' passed through GetNextSerial. The result is handed to NextOrClassic as its fallback
        ' candidate, together with the active connection and transaction.
        Dim preview = "SELECT TOP(1) DocumentNo FROM TblQaidNo WHERE DocumentType=" & documentType & " AND ISNULL(Del,0)<>1 ORDER BY QaidID DESC"
        Dim saveNum As String = VelratoDocumentNumbering.NextOrClassic(FendaTraedAssetUnitOfWork.Connection, FendaTraedAssetUnitOfWork.Transaction, documentType, GetNextSerial(Convert.ToString(FendaTraedAssetUnitOfWork.Value(preview, "DocumentNo"))), Nothing)
        ' A blank number from NextOrClassic falls back to the sequence identity, so DocumentNo is
        ' never left blank.
        If saveNum.Trim = "" Then saveNum = qaidNo.ToString

        ' SaveDate and SaveTime record when the post ran. DocumentDate instead comes from the
        ' caller's documentDate.
        Dim nowText = Date.Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        Dim todayText = FendaTraedAssetService.SqlDate(Date.Today)
        ' The header carries the sheet id, sequence id, document number, note and DocumentWait,
        ' with Del 0. Its QaidID identity links every line below.
        Dim headerId = FendaTraedAssetUnitOfWork.InsertIdentity("INSERT INTO TblQaidNo(DocumentType, DocumentID, DocumentDate, DocumentNo, QaidNote, DocumentWait, SaveUser, SaveDate, SaveTime, Del) " &
                                                               "VALUES(" & documentType & ", " & qaidNo & ", " & FendaTraedAssetService.SqlDate(documentDate) & ", " & FendaTraedAssetService.SqlText(saveNum) & ", " & FendaTraedAssetService.SqlText(note) & ", " & documentWait & ", " & qaidSaveUser & ", " & todayText & ", '" & nowText & "', 0)",
                                                               "QaidID")
        If headerId = 0 Then
            result.ErrorMessage = "لم يتم إنشاء رأس القيد."
            Return result
        End If

        For Each line In lines
            ' A line with a blank note inherits the header note.
            Dim lineNote = If(String.IsNullOrWhiteSpace(line.Note), note, line.Note)
            Dim debitAmount = Math.Round(line.Debit, 3)
            Dim creditAmount = Math.Round(line.Credit, 3)
            ' Invariant culture keeps '.' as the decimal separator in the SQL text whatever the
            ' machine locale is.
            Dim debitText = debitAmount.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim creditText = creditAmount.ToString(Globalization.CultureInfo.InvariantCulture)
            ' Debit is written to both Currma and ma, and credit to both Currda and da, with
            ' CurrSarf 1. Each line is therefore recorded in the base currency at a rate of one.
            no = FendaTraedAssetUnitOfWork.Execute("INSERT INTO TblQaid(QaidID, DocumentType, DocumentID, TreeID, TreeCostID, Currma, Currda, ma, da, DocumentWait, Note, CurrID, CurrSarf, Del) " &
                                                  "VALUES(" & headerId & ", " & documentType & ", " & qaidNo & ", " & line.TreeID & ", " & line.TreeCostID & ", " & debitText & ", " & creditText & ", " & debitText & ", " & creditText & ", " & documentWait & ", " & FendaTraedAssetService.SqlText(lineNote) & ", " & currID & ", 1, 0)")
            ' The first failing line insert ends the post and returns its message. Later lines are
            ' not attempted.
            If no.Trim <> "" Then
                result.ErrorMessage = no
                Return result
            End If
        Next

        ' Runs after every line is inserted, on the same connection and transaction, keyed by the
        ' new header id. Its outcome does not affect Success.
        SetTreeMelsavelByQaidSync(headerId, FendaTraedAssetUnitOfWork.Connection, FendaTraedAssetUnitOfWork.Transaction)

        result.Success = True
        result.QaidID = headerId
        result.DocumentID = qaidNo
        result.DocumentType = documentType
        Return result
    End Function

    ''' <summary>
    ''' Applies a document classification level to a record. A level of -1 is a no-op returning an
    ''' empty string, which is what the overloads without a classification pass. Otherwise
    ''' HeaderLevelSql runs first, and RaiseJournalSql runs only if that returned no message. A
    ''' non-empty return is an error.
    ''' </summary>
    Friend Function ApplyHeaderLevel(table As String, keyColumn As String, keyValue As Long, level As Integer) As String
        If level = -1 Then Return ""
        Dim turnAt As String = FendaTraedAssetUnitOfWork.Execute(VelratoDocumentClassificationFamilies.HeaderLevelSql(table, keyColumn, keyValue, level))
        If turnAt.Trim <> "" Then Return turnAt
        Return FendaTraedAssetUnitOfWork.Execute(VelratoDocumentClassificationFamilies.RaiseJournalSql(table, keyColumn, keyValue))
    End Function

    Private Function TableHasColumn(table As DataTable, columnName As String) As Boolean
        Return table IsNot Nothing AndAlso table.Columns.Contains(columnName)
    End Function

    ''' <summary>
    ''' Returns the first row whose FixedAssetID equals assetId. It returns Nothing when the table
    ''' is absent or lacks that column, and the caller then keeps the engine's amount.
    ''' </summary>
    Private Function FindPreviewRow(table As DataTable, assetId As Long) As DataRow
        If table Is Nothing OrElse Not table.Columns.Contains("FixedAssetID") Then Return Nothing
        For Each row As DataRow In table.Rows
            If FendaTraedAssetService.ToLong(row("FixedAssetID")) = assetId Then Return row
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Convenience overload with optional arguments, which passes a classification of -1 so no
    ''' header level is applied.
    ''' </summary>
    Public Function PostDepreciation(yearNo As Integer, monthNo As Integer, Optional note As String = "", Optional previewTable As DataTable = Nothing, Optional runSource As String = "", Optional showSchemaMessage As Boolean = True, Optional qaidSheetID As Long = 0, Optional allowAutoQaidSheetWhenMultiple As Boolean = True) As FendaTraedAssetPostResult
        Return PostDepreciationCore(yearNo, monthNo, note, previewTable, runSource, showSchemaMessage, qaidSheetID, allowAutoQaidSheetWhenMultiple, -1)
    End Function

    Public Function PostDepreciation(yearNo As Integer, monthNo As Integer, note As String, previewTable As DataTable, runSource As String, showSchemaMessage As Boolean, qaidSheetID As Long, allowAutoQaidSheetWhenMultiple As Boolean, documentClassification As Integer) As FendaTraedAssetPostResult
        Return PostDepreciationCore(yearNo, monthNo, note, previewTable, runSource, showSchemaMessage, qaidSheetID, allowAutoQaidSheetWhenMultiple, documentClassification)
    End Function

    ''' <summary>
    ''' Posts one month's depreciation. It rejects an already-posted month, takes engine amounts
    ''' from PreviewDepreciation, and overlays grid edits with their checks. It then drops zero
    ''' lines, groups the amounts into a journal, and posts it. Afterwards it writes a
    ''' TblFixedAssetDepRun header, one TblFixedAssetDepLine per posted asset, recalculates balances
    ''' and records history.
    ''' </summary>
    Private Function PostDepreciationCore(yearNo As Integer, monthNo As Integer, note As String, previewTable As DataTable, runSource As String, showSchemaMessage As Boolean, qaidSheetID As Long, allowAutoQaidSheetWhenMultiple As Boolean, documentClassification As Integer) As FendaTraedAssetPostResult
        If Not FendaTraedAssetUnitOfWork.IsActive Then
            Return FendaTraedAssetUnitOfWork.RunPost(Function() PostDepreciationCore(yearNo, monthNo, note, previewTable, runSource, showSchemaMessage, qaidSheetID, allowAutoQaidSheetWhenMultiple, documentClassification))
        End If

        Dim result As New FendaTraedAssetPostResult With {.Success = False}
        Dim classificationMessage = VelratoDocumentClassificationFamilies.Validate(documentClassification)
        If classificationMessage <> "" Then
            result.ErrorMessage = classificationMessage
            Return result
        End If
        If Not FendaTraedAssetService.EnsureFixedAssetSchemaReady(showSchemaMessage) Then
            result.ErrorMessage = "لم يتم تجهيز جداول الأصول الثابتة."
            Return result
        End If
        ' An empty runSource is stored as "Manual". Only "Automatic" changes the default journal
        ' note further down.
        If String.IsNullOrWhiteSpace(runSource) Then runSource = "Manual"
        ' This month-level check runs before the preview is computed. A per-asset check for the
        ' same period follows after the edits are applied.
        If FendaTraedAssetService.HasPostedDepreciation(yearNo, monthNo) Then
            result.ErrorMessage = "تم ترحيل إهلاك هذا الشهر مسبقاً."
            Return result
        End If

        Dim preview As List(Of FendaTraedAssetDepreciationLine) = FendaTraedAssetService.PreviewDepreciation(yearNo, monthNo, showSchemaMessage)
        If preview.Count = 0 Then
            result.ErrorMessage = "لا توجد أصول مؤهلة للإهلاك في هذا الشهر."
            Return result
        End If

        ' New Date throws if yearNo or monthNo is out of range, so invalid periods fail here
        ' rather than returning an error result.
        Dim periodStart = New Date(yearNo, monthNo, 1)
        Dim periodEnd As Date = FendaTraedAssetService.EndOfMonth(yearNo, monthNo)

        '-- Apply the user edits captured on the preview grid -----------------
        '-- before running the legality checks so that ALL the guards below --
        '-- validate the amounts the user actually wants posted (including --
        '-- any manual override) rather than the engine's recomputed value. --
        Dim reason As String
        For Each line In preview
            ' Each line is first reset to the engine amount rounded to three places, recorded as
            ' both original and manual, with LineType "Monthly". Assets without a matching grid
            ' row keep these values.
            Dim originalDep As Decimal = Math.Round(line.DepreciationAmount, 3)
            line.OriginalDepreciationAmount = originalDep
            line.ManualDepreciationAmount = originalDep
            line.LineType = "Monthly"
            line.DepreciationAmount = originalDep
            line.AccumulatedAfter = line.AccumulatedBefore + originalDep
            line.BookValueAfter = line.CostAmount - line.AccumulatedAfter

            Dim previewRow = FindPreviewRow(previewTable, line.FixedAssetID)
            If previewRow IsNot Nothing Then
                Dim editedDepreciation As Decimal = originalDep
                ' ManualDepreciationAmount takes precedence over DepreciationAmount. If the grid
                ' has neither column, the edited value stays equal to the engine amount, and no
                ' reason is needed.
                If TableHasColumn(previewTable, "ManualDepreciationAmount") Then
                    editedDepreciation = Math.Round(FendaTraedAssetService.ToDecimalSafe(previewRow("ManualDepreciationAmount")), 3)
                ElseIf TableHasColumn(previewTable, "DepreciationAmount") Then
                    editedDepreciation = Math.Round(FendaTraedAssetService.ToDecimalSafe(previewRow("DepreciationAmount")), 3)
                End If

                reason = ""
                If TableHasColumn(previewTable, "ManualReason") Then
                    reason = Convert.ToString(previewRow("ManualReason")).Trim()
                End If

                If editedDepreciation < 0D Then
                    result.ErrorMessage = "قسط الإهلاك اليدوي لا يكون سالباً."
                    Return result
                End If

                ' The cap is what remains depreciable above salvage, floored at zero. Example:
                ' cost 10,000, salvage 1,000 and accumulated 8,500 leave 500, so an edited 600 is
                ' rejected while 500 is accepted.
                Dim remainingOptional As Decimal = Math.Max(line.CostAmount - line.SalvageValue - line.AccumulatedBefore, 0D)
                If editedDepreciation > remainingOptional Then
                    result.ErrorMessage = "قسط الإهلاك اليدوي يتجاوز القيمة القابلة للإهلاك للأصل: " & line.AssetName
                    Return result
                End If

                ' A reason is required only when the rounded edit differs from the engine amount.
                ' Example: original 250.000 edited to 240.000 needs a reason, while 250.0004
                ' rounds back to 250.000 and does not.
                If Math.Round(editedDepreciation - originalDep, 3) <> 0D AndAlso reason.Trim = "" Then
                    result.ErrorMessage = "يجب إدخال سبب تعديل قسط الإهلاك للأصل: " & line.AssetName
                    Return result
                End If

                ' Zero is a valid edit. Such a line passes these checks but is excluded from
                ' posting below.
                line.ManualDepreciationAmount = editedDepreciation
                line.ManualReason = reason
                line.DepreciationAmount = editedDepreciation
                line.AccumulatedAfter = line.AccumulatedBefore + editedDepreciation
                line.BookValueAfter = line.CostAmount - line.AccumulatedAfter
            End If
        Next

        '-- Legality / duplicate-posting checks against the FINAL amounts ----
        Dim postableLines As New List(Of FendaTraedAssetDepreciationLine)
        For Each line In preview
            ' Only positive amounts are posted, and each is checked against an existing monthly
            ' line for the same asset within periodStart..periodEnd. One conflict aborts the whole
            ' run.
            If line.DepreciationAmount > 0D Then
                If FendaTraedAssetService.HasPostedAssetMonthlyDepreciation(line.FixedAssetID, periodStart, periodEnd) Then
                    result.ErrorMessage = "يوجد سطر إهلاك مرحل مسبقاً لنفس الأصل والشهر: " & line.AssetName
                    Return result
                End If
                postableLines.Add(line)
            End If
        Next
        If postableLines.Count = 0 Then
            result.ErrorMessage = "لا توجد سطور إهلاك للترحيل."
            Return result
        End If

        Dim journal As New List(Of FendaTraedAssetJournalLine)
        Dim groups As New Dictionary(Of String, Decimal)
        ' Example: two assets sharing expense tree 501 and cost center 7 with amounts 100 and 50
        ' give one debit of 150. If their accumulated trees are 601 and 602, they give two credits
        ' of 100 and 50. Each amount is added to a debit key and a credit key, so the journal
        ' balances by construction.
        For Each line In postableLines
            ' Monthly run groups by expense tree and accumulated tree per cost center.
            Dim expKey = "D|" & line.DepExpenseTreeID & "|" & line.TreeCostID
            Dim accKey = "C|" & line.AccumDepTreeID & "|" & line.TreeCostID
            If Not groups.ContainsKey(expKey) Then groups(expKey) = 0D
            If Not groups.ContainsKey(accKey) Then groups(accKey) = 0D
            groups(expKey) += line.DepreciationAmount
            groups(accKey) += line.DepreciationAmount
        Next
        For Each item In groups
            ' Keys are "D" or "C", then tree id, then cost center id. Because the ids are numeric,
            ' splitting on '|' always yields exactly three parts.
            Dim parts = item.Key.Split("|"c)
            Dim treeID As Long = CLng(parts(1))
            Dim groupCostTreeID As Long = CLng(parts(2))
            ' Line amounts were already rounded to three places, so group sums are exact and this
            ' rounding leaves them unchanged.
            Dim amount As Decimal = Math.Round(item.Value, 3)
            If parts(0) = "D" Then
                Dim note2 As String = "إهلاك أصول ثابتة " & monthNo & "/" & yearNo
                journal.Add(New FendaTraedAssetJournalLine With {.TreeID = treeID, .TreeCostID = groupCostTreeID, .Debit = amount, .Credit = 0D, .Note = note2})
            Else
                Dim note2 As String = "مجمع إهلاك أصول ثابتة " & monthNo & "/" & yearNo
                journal.Add(New FendaTraedAssetJournalLine With {.TreeID = treeID, .TreeCostID = groupCostTreeID, .Debit = 0D, .Credit = amount, .Note = note2})
            End If
        Next

        Dim periodStartDate As Date = New Date(yearNo, monthNo, 1)
        Dim periodEndDate As Date = FendaTraedAssetService.EndOfMonth(yearNo, monthNo)
        Dim qaidNote As String
        ' A caller's note always wins. Otherwise an Automatic run gets its own default text in
        ' place of the manual default.
        If String.IsNullOrWhiteSpace(note) Then
            qaidNote = "قيد إهلاك الأصول الثابتة عن شهر " & monthNo & "/" & yearNo
        Else
            qaidNote = note
        End If
        If runSource = "Automatic" AndAlso String.IsNullOrWhiteSpace(note) Then
            qaidNote = "ترحيل تلقائي لإهلاك الأصول عن شهر " & monthNo & "/" & yearNo
        End If

        ' The journal is dated at the month end. PostJournal joins the active unit of work instead
        ' of starting its own, and its result object, carrying QaidID, DocumentType and
        ' DocumentID, becomes this method's result.
        result = PostJournal(journal, periodEndDate, qaidNote, 0, qaidSheetID, allowAutoQaidSheetWhenMultiple)
        If Not result.Success Then Return result

        ' The run total sums the posted line amounts, which is the same figure as the journal's
        ' total debit.
        Dim totalDepreciation As Decimal = 0D
        For Each line In postableLines
            totalDepreciation += line.DepreciationAmount
        Next

        Dim periodStartText = FendaTraedAssetService.SqlDate(periodStartDate)
        Dim periodEndText = FendaTraedAssetService.SqlDate(periodEndDate)
        Dim todayText As String = FendaTraedAssetService.SqlDate(Date.Today)
        Dim userNo = FendaTraedAssetService.ToLong(User)
        Dim nowText = Date.Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        Dim depreciationTotalText = totalDepreciation.ToString(Globalization.CultureInfo.InvariantCulture)
        ' The run header links back to the journal through QaidID, DocumentType and DocumentID,
        ' with status 'Posted' and DocumentWait 0.
        Dim runID As Long = FendaTraedAssetUnitOfWork.InsertIdentity("INSERT INTO TblFixedAssetDepRun(DepYear, DepMonth, PeriodStart, PeriodEnd, RunDate, RunSource, RunStatus, QaidID, QaidDocumentType, QaidDocumentID, TotalDepreciation, DocumentWait, RunNote, SaveUser, SaveDate, SaveTime, Del) " & "VALUES(" & yearNo & ", " & monthNo & ", " & periodStartText & ", " & periodEndText & ", " & todayText & ", " & FendaTraedAssetService.SqlText(runSource) & ", N'Posted', " & result.QaidID & ", " & result.DocumentType & ", " & result.DocumentID & ", " & depreciationTotalText & ", 0, " & FendaTraedAssetService.SqlText(qaidNote) & ", " & userNo & ", " & todayText & ", '" & nowText & "', 0)", "DepRunID")
        Dim message As String = ""
        ' DepRunID is set before the classification step, so a failing result still reports the
        ' run id that was inserted.
        result.DepRunID = runID
        message = ApplyHeaderLevel("TblFixedAssetDepRun", "DepRunID", runID, documentClassification)
        If message.Trim <> "" Then
            result.Success = False
            result.ErrorMessage = message
            Return result
        End If

        ' Each posted asset gets a snapshot line holding its cost, salvage, accumulated and book
        ' values before and after, the original and manual amounts and reason, and its accounts
        ' and journal ids.
        For Each line In postableLines
            Dim costAmt As String = line.CostAmount.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim salAmt As String = line.SalvageValue.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim accBefAmt As String = line.AccumulatedBefore.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim bvBefAmt As String = line.BookValueBefore.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim depAmt As String = line.DepreciationAmount.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim origAmt As String = line.OriginalDepreciationAmount.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim manDepAmt As String = line.ManualDepreciationAmount.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim accAftAmt As String = line.AccumulatedAfter.ToString(Globalization.CultureInfo.InvariantCulture)
            Dim bvAftAmt As String = line.BookValueAfter.ToString(Globalization.CultureInfo.InvariantCulture)
            message = FendaTraedAssetUnitOfWork.Execute("INSERT INTO TblFixedAssetDepLine(DepRunID, FixedAssetID, PeriodStart, PeriodEnd, CostAmount, SalvageValue, AccumulatedBefore, BookValueBefore, DepAmount, LineType, OriginalDepAmount, ManualDepAmount, ManualReason, AccumulatedAfter, BookValueAfter, TreeCostID, DepExpenseTreeID, AccumDepTreeID, QaidID, QaidDocumentType, QaidDocumentID, Del) " & "VALUES(" & runID & ", " & line.FixedAssetID & ", " & periodStartText & ", " & periodEndText & ", " & costAmt & ", " & salAmt & ", " & accBefAmt & ", " & bvBefAmt & ", " & depAmt & ", " & FendaTraedAssetService.SqlText(line.LineType) & ", " & origAmt & ", " & manDepAmt & ", " & FendaTraedAssetService.SqlText(line.ManualReason) & ", " & accAftAmt & ", " & bvAftAmt & ", " & line.TreeCostID & ", " & line.DepExpenseTreeID & ", " & line.AccumDepTreeID & ", " & result.QaidID & ", " & result.DocumentType & ", " & result.DocumentID & ", 0)")
            If message.Trim <> "" Then
                result.Success = False
                result.ErrorMessage = message
                Return result
            End If
        Next

        ' Balances are recalculated only after every line row is written, one asset at a time. The
        ' first error stops the loop.
        For Each line In postableLines
            message = FendaTraedAssetService.RecalculateAssetBalances(line.FixedAssetID)
            If message.Trim <> "" Then
                result.Success = False
                result.ErrorMessage = message
                Return result
            End If
        Next

        ' History is keyed by the run id, with 0 as the first argument, and its summary shows the
        ' total formatted to three decimals.
        FendaTraedAssetUnitOfWork.CaptureHistory(0, runID, "ترحيل إهلاك أصول", "ترحيل إهلاك الأصول الثابتة لشهر " & monthNo & "/" & yearNo & " بقيمة " & totalDepreciation.ToString("n3"))
        Return result
    End Function

    ''' <summary>
    ''' Convenience overload that passes a classification of -1, so no header level is applied.
    ''' </summary>
    Public Function PostDepreciationAdjustment(assetId As Long, adjustmentDate As Date, adjustmentAmount As Decimal, Optional note As String = "", Optional qaidSheetID As Long = 0, Optional allowAutoQaidSheetWhenMultiple As Boolean = True) As FendaTraedAssetPostResult
        Return PostDepreciationAdjustmentCore(assetId, adjustmentDate, adjustmentAmount, note, qaidSheetID, allowAutoQaidSheetWhenMultiple, -1)
    End Function

    Public Function PostDepreciationAdjustment(assetId As Long, adjustmentDate As Date, adjustmentAmount As Decimal, note As String, qaidSheetID As Long, allowAutoQaidSheetWhenMultiple As Boolean, documentClassification As Integer) As FendaTraedAssetPostResult
        Return PostDepreciationAdjustmentCore(assetId, adjustmentDate, adjustmentAmount, note, qaidSheetID, allowAutoQaidSheetWhenMultiple, documentClassification)
    End Function

    ''' <summary>
    ''' Posts a one-off change to one asset's accumulated depreciation. A positive amount adds
    ''' depreciation and a negative amount reverses it. The note is mandatory, and it is stored as
    ''' the line's ManualReason.
    ''' </summary>
    Private Function PostDepreciationAdjustmentCore(assetId As Long, adjustmentDate As Date, adjustmentAmount As Decimal, note As String, qaidSheetID As Long, allowAutoQaidSheetWhenMultiple As Boolean, documentClassification As Integer) As FendaTraedAssetPostResult
        If Not FendaTraedAssetUnitOfWork.IsActive Then
            Return FendaTraedAssetUnitOfWork.RunPost(Function() PostDepreciationAdjustmentCore(assetId, adjustmentDate, adjustmentAmount, note, qaidSheetID, allowAutoQaidSheetWhenMultiple, documentClassification))
        End If

        FendaTraedAssetService.EnsureFixedAssetSchema(True)
        Dim result As New FendaTraedAssetPostResult With {.Success = False}
        Dim classificationMessage = VelratoDocumentClassificationFamilies.Validate(documentClassification)
        If classificationMessage <> "" Then
            result.ErrorMessage = classificationMessage
            Return result
        End If
        ' Unlike PostJournal's banker's rounding, this uses away-from-zero: 0.0005 becomes 0.001,
        ' while 0.0004 becomes 0 and is then rejected as a zero adjustment.
        adjustmentAmount = Decimal.Round(adjustmentAmount, 3, MidpointRounding.AwayFromZero)
        If assetId = 0 Then
            result.ErrorMessage = "لم يتم اختيار الأصل."
            Return result
        End If
        If adjustmentAmount = 0D Then
            result.ErrorMessage = "قيمة تسوية الإهلاك يجب ألا تكون صفراً."
            Return result
        End If
        If String.IsNullOrWhiteSpace(note) Then
            result.ErrorMessage = "يجب إدخال سبب تسوية الإهلاك."
            Return result
        End If

        Dim row As DataRow = FendaTraedAssetService.GetAssetRow(assetId)
        If row Is Nothing Then
            result.ErrorMessage = "الأصل غير موجود."
            Return result
        End If

        Dim depExpenseTreeID As Long = FendaTraedAssetService.ToLong(row("DepExpenseTreeID"))
        Dim accumDepTreeID As Long = FendaTraedAssetService.ToLong(row("AccumDepTreeID"))
        Dim treeCostId As Long = FendaTraedAssetService.ToLong(row("TreeCostID"))
        If depExpenseTreeID = 0 OrElse accumDepTreeID = 0 Then
            result.ErrorMessage = "حساب مصروف الإهلاك أو مجمع الإهلاك غير مكتمل."
            Return result
        End If

        Dim capitalizedCost As Decimal = FendaTraedAssetService.ToDecimalSafe(row("CapitalizedCost"))
        Dim disposedCost As Decimal = FendaTraedAssetService.ToDecimalSafe(row("DisposedCost"))
        ' Cost net of disposals is the base for book value and the depreciable ceiling here,
        ' matching the cost used by PostDirectSale.
        Dim costAmount As Decimal = capitalizedCost - disposedCost
        Dim salvageValue As Decimal = FendaTraedAssetService.ToDecimalSafe(row("SalvageValue"))
        Dim oldAccumulated As Decimal = FendaTraedAssetService.ToDecimalSafe(row("AccumulatedDepreciation"))
        Dim oldBookValue As Decimal = costAmount - oldAccumulated
        Dim newAccumulated As Decimal = oldAccumulated + adjustmentAmount
        ' Negative adjustments are bounded only by this floor. Example: accumulated 300 with an
        ' adjustment of -350 would give -50, so it is rejected, while -300 is allowed.
        If newAccumulated < 0D Then
            result.ErrorMessage = "تسوية الإهلاك تخفض مجمع الإهلاك عن الصفر."
            Return result
        End If
        ' Positive adjustments share the monthly run's cap. Example: cost 5,000, salvage 500 and
        ' accumulated 4,200 leave 300, so +300 passes and +301 fails.
        If adjustmentAmount > 0D AndAlso adjustmentAmount > Math.Max(costAmount - salvageValue - oldAccumulated, 0D) Then
            result.ErrorMessage = "تسوية الإهلاك تتجاوز القيمة القابلة للإهلاك المتبقية."
            Return result
        End If

        Dim absAmount As Decimal = Math.Abs(adjustmentAmount)
        Dim journal As New List(Of FendaTraedAssetJournalLine)
        ' A positive amount debits expense and credits accumulated depreciation. A negative amount
        ' swaps the two accounts using the absolute value, so both lines stay non-negative as
        ' PostJournal requires.
        If adjustmentAmount > 0D Then
            journal.Add(New FendaTraedAssetJournalLine With {.TreeID = depExpenseTreeID, .TreeCostID = treeCostId, .Debit = absAmount, .Credit = 0D, .Note = note})
            journal.Add(New FendaTraedAssetJournalLine With {.TreeID = accumDepTreeID, .TreeCostID = treeCostId, .Debit = 0D, .Credit = absAmount, .Note = note})
        Else
            journal.Add(New FendaTraedAssetJournalLine With {.TreeID = accumDepTreeID, .TreeCostID = treeCostId, .Debit = absAmount, .Credit = 0D, .Note = note})
            journal.Add(New FendaTraedAssetJournalLine With {.TreeID = depExpenseTreeID, .TreeCostID = treeCostId, .Debit = 0D, .Credit = absAmount, .Note = note})
        End If

        Dim qaidNote As String = "تسوية إهلاك أصل ثابت: " & Convert.ToString(row("AssetName")) & " - " & note
        ' No DocumentWait is passed (0), and the sheet arguments are forwarded so the adjustment
        ' can go to a chosen journal sheet.
        result = PostJournal(journal, adjustmentDate, qaidNote, 0, qaidSheetID, allowAutoQaidSheetWhenMultiple)
        If Not result.Success Then Return result

        ' The adjustment is recorded as a one-day period, with start and end both on the
        ' adjustment date. Its year and month fill DepYear and DepMonth.
        Dim adjustmentStartDate As Date = adjustmentDate.Date
        Dim adjustmentEndDate As Date = adjustmentDate.Date
        Dim periodStartText = FendaTraedAssetService.SqlDate(adjustmentStartDate)
        Dim periodEndText = FendaTraedAssetService.SqlDate(adjustmentEndDate)
        Dim todayText As String = FendaTraedAssetService.SqlDate(Date.Today)
        Dim userNo = FendaTraedAssetService.ToLong(User)
        Dim nowText = Date.Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        Dim adjustmentText As String = adjustmentAmount.ToString(Globalization.CultureInfo.InvariantCulture)
        ' RunSource "Adjustment" marks these runs. TotalDepreciation holds the signed adjustment,
        ' so it can be negative.
        Dim runID As Long = FendaTraedAssetUnitOfWork.InsertIdentity("INSERT INTO TblFixedAssetDepRun(DepYear, DepMonth, PeriodStart, PeriodEnd, RunDate, RunSource, RunStatus, QaidID, QaidDocumentType, QaidDocumentID, TotalDepreciation, DocumentWait, RunNote, SaveUser, SaveDate, SaveTime, Del) " & "VALUES(" & adjustmentDate.Year & ", " & adjustmentDate.Month & ", " & periodStartText & ", " & periodEndText & ", " & todayText & ", " & FendaTraedAssetService.SqlText("Adjustment") & ", N'Posted', " & result.QaidID & ", " & result.DocumentType & ", " & result.DocumentID & ", " & adjustmentText & ", 0, " & FendaTraedAssetService.SqlText(qaidNote) & ", " & userNo & ", " & todayText & ", '" & nowText & "', 0)", "DepRunID")
        Dim message As String = ""
        result.DepRunID = runID
        message = ApplyHeaderLevel("TblFixedAssetDepRun", "DepRunID", runID, documentClassification)
        If message.Trim <> "" Then
            result.Success = False
            result.ErrorMessage = message
            Return result
        End If

        Dim costAmountText As String = costAmount.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim salvageValueText As String = salvageValue.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim oldAccumulatedText As String = oldAccumulated.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim oldBookValueText As String = oldBookValue.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim newAccumulatedText As String = newAccumulated.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim newBookValueText As String = (costAmount - newAccumulated).ToString(Globalization.CultureInfo.InvariantCulture)
        ' OriginalDepAmount is 0 and both DepAmount and ManualDepAmount hold the signed
        ' adjustment. The before and after values are computed above from the asset row as read
        ' before posting.
        message = FendaTraedAssetUnitOfWork.Execute("INSERT INTO TblFixedAssetDepLine(DepRunID, FixedAssetID, PeriodStart, PeriodEnd, CostAmount, SalvageValue, AccumulatedBefore, BookValueBefore, DepAmount, LineType, OriginalDepAmount, ManualDepAmount, ManualReason, AccumulatedAfter, BookValueAfter, TreeCostID, DepExpenseTreeID, AccumDepTreeID, QaidID, QaidDocumentType, QaidDocumentID, Del) " & "VALUES(" & runID & ", " & assetId & ", " & periodStartText & ", " & periodEndText & ", " & costAmountText & ", " & salvageValueText & ", " & oldAccumulatedText & ", " & oldBookValueText & ", " & adjustmentText & ", " & FendaTraedAssetService.SqlText("Adjustment") & ", 0, " & adjustmentText & ", " & FendaTraedAssetService.SqlText(note) & ", " & newAccumulatedText & ", " & newBookValueText & ", " & treeCostId & ", " & depExpenseTreeID & ", " & accumDepTreeID & ", " & result.QaidID & ", " & result.DocumentType & ", " & result.DocumentID & ", 0)")
        If message.Trim <> "" Then
            result.Success = False
            result.ErrorMessage = message
            Return result
        End If

        ' Recalculation runs after the line is written, and any message it returns fails the
        ' result.
        message = FendaTraedAssetService.RecalculateAssetBalances(assetId)
        If message.Trim <> "" Then
            result.Success = False
            result.ErrorMessage = message
            Return result
        End If

        FendaTraedAssetUnitOfWork.CaptureHistory(0, runID, "تسوية إهلاك أصل", qaidNote)
        Return result
    End Function

    ''' <summary>
    ''' Convenience overload that passes a classification of -1.
    ''' </summary>
    Public Function PostDirectSale(assetId As Long, saleDate As Date, proceedsAmount As Decimal, proceedsTreeId As Long, Optional note As String = "") As FendaTraedAssetPostResult
        Return PostDirectSaleCore(assetId, saleDate, proceedsAmount, proceedsTreeId, note, -1)
    End Function

    Public Function PostDirectSale(assetId As Long, saleDate As Date, proceedsAmount As Decimal, proceedsTreeId As Long, note As String, documentClassification As Integer) As FendaTraedAssetPostResult
        Return PostDirectSaleCore(assetId, saleDate, proceedsAmount, proceedsTreeId, note, documentClassification)
    End Function

    ''' <summary>
    ''' Sells an asset outright. It posts one journal that removes its cost and accumulated
    ''' depreciation, books the proceeds, and records any gain or loss, then adds a "DirectSale"
    ''' movement. Assets with an unapproved movement, or already sold, disposed or transferred to
    ''' inventory, are refused.
    ''' </summary>
    Private Function PostDirectSaleCore(assetId As Long, saleDate As Date, proceedsAmount As Decimal, proceedsTreeId As Long, note As String, documentClassification As Integer) As FendaTraedAssetPostResult
        If Not FendaTraedAssetUnitOfWork.IsActive Then
            Return FendaTraedAssetUnitOfWork.RunPost(Function() PostDirectSaleCore(assetId, saleDate, proceedsAmount, proceedsTreeId, note, documentClassification))
        End If

        FendaTraedAssetService.EnsureFixedAssetSchema(True)
        Dim result As New FendaTraedAssetPostResult With {.Success = False}
        Dim classificationMessage = VelratoDocumentClassificationFamilies.Validate(documentClassification)
        If classificationMessage <> "" Then
            result.ErrorMessage = classificationMessage
            Return result
        End If
        If assetId = 0 Then
            result.ErrorMessage = "لم يتم اختيار الأصل."
            Return result
        End If
        If FendaTraedAssetService.HasUnapprovedMovement(assetId) Then
            result.ErrorMessage = "يوجد حركة غير معتمدة على الأصل."
            Return result
        End If

        Dim row As DataRow = FendaTraedAssetService.GetAssetRow(assetId)
        If row Is Nothing Then
            result.ErrorMessage = "الأصل غير موجود."
            Return result
        End If

        Dim currentStatus As String = Convert.ToString(row("AssetStatus"))
        If currentStatus = "Sold" OrElse currentStatus = "Disposed" OrElse currentStatus = "TransferredToInventory" Then
            result.ErrorMessage = "الأصل مباع أو مستبعد أو محول إلى المخزون مسبقاً."
            Return result
        End If

        Dim costAmount As Decimal = FendaTraedAssetService.ToDecimalSafe(row("CapitalizedCost")) - FendaTraedAssetService.ToDecimalSafe(row("DisposedCost"))
        Dim accumulated As Decimal = FendaTraedAssetService.ToDecimalSafe(row("AccumulatedDepreciation"))
        ' Example: cost 10,000 with 6,000 accumulated gives a book value of 4,000. Proceeds above
        ' that are a gain and proceeds below it are a loss.
        Dim bookValue As Decimal = costAmount - accumulated
        Dim assetTreeId As Long = FendaTraedAssetService.ToLong(row("AssetTreeID"))
        Dim accumTreeId As Long = FendaTraedAssetService.ToLong(row("AccumDepTreeID"))
        Dim gainTreeId As Long = FendaTraedAssetService.ToLong(row("GainTreeID"))
        Dim lossTreeId As Long = FendaTraedAssetService.ToLong(row("LossTreeID"))
        Dim treeCostId As Long = FendaTraedAssetService.ToLong(row("TreeCostID"))
        ' Gain and loss accounts are not required here, because a sale at exactly book value needs
        ' neither.
        If proceedsTreeId = 0 OrElse assetTreeId = 0 OrElse accumTreeId = 0 Then
            result.ErrorMessage = "حسابات البيع/الأصل/مجمع الإهلاك غير مكتملة."
            Return result
        End If

        Dim journal As New List(Of FendaTraedAssetJournalLine)
        Dim hasGain As Boolean = proceedsAmount > bookValue
        Dim hasLoss As Boolean = proceedsAmount < bookValue
        ' Zero proceeds and zero accumulated depreciation add no lines, so a fully depreciated
        ' asset scrapped for nothing credits its cost against the accumulated line alone.
        If proceedsAmount > 0D Then journal.Add(New FendaTraedAssetJournalLine With {.TreeID = proceedsTreeId, .TreeCostID = treeCostId, .Debit = proceedsAmount, .Credit = 0D, .Note = note})
        If accumulated > 0D Then journal.Add(New FendaTraedAssetJournalLine With {.TreeID = accumTreeId, .TreeCostID = treeCostId, .Debit = accumulated, .Credit = 0D, .Note = note})
        ' Example loss: proceeds 3,500 on book value 4,000 debit 500 to loss. The debits are 3,500
        ' + 6,000 + 500 = 10,000, which equals the cost credit.
        If hasLoss AndAlso lossTreeId <> 0 Then
            Dim lossAmount As Decimal = bookValue - proceedsAmount
            journal.Add(New FendaTraedAssetJournalLine With {.TreeID = lossTreeId, .TreeCostID = treeCostId, .Debit = lossAmount, .Credit = 0D, .Note = "خسارة بيع أصل"})
        End If
        journal.Add(New FendaTraedAssetJournalLine With {.TreeID = assetTreeId, .TreeCostID = treeCostId, .Debit = 0D, .Credit = costAmount, .Note = note})
        ' Example gain: proceeds 4,500 on book value 4,000 credit 500 to gain. The debits are
        ' 10,500, which equals the 10,000 cost plus the 500 gain.
        If hasGain AndAlso gainTreeId <> 0 Then
            Dim gainAmount As Decimal = proceedsAmount - bookValue
            journal.Add(New FendaTraedAssetJournalLine With {.TreeID = gainTreeId, .TreeCostID = treeCostId, .Debit = 0D, .Credit = gainAmount, .Note = "ربح بيع أصل"})
        End If
        Dim missingGainAccount As Boolean = hasGain AndAlso gainTreeId = 0
        Dim missingLossAccount As Boolean = hasLoss AndAlso lossTreeId = 0
        ' The journal is built first and then discarded here if the needed gain or loss account is
        ' missing, so nothing has been posted yet.
        If proceedsAmount <> bookValue AndAlso (missingGainAccount OrElse missingLossAccount) Then
            result.ErrorMessage = "حساب ربح/خسارة بيع الأصل غير مكتمل."
            Return result
        End If

        Dim qaidNote As String = If(String.IsNullOrWhiteSpace(note), "بيع أصل ثابت: " & Convert.ToString(row("AssetName")), note)
        ' Uses PostJournal's sheet defaults, sheet id 0 with auto-selection allowed, so the lowest
        ' permitted sheet is chosen.
        result = PostJournal(journal, saleDate, qaidNote)
        If Not result.Success Then Return result

        ' The movement stores the pre-sale cost, accumulated depreciation, book value and proceeds
        ' with the journal ids, and passes the classification on to AddMovement instead of calling
        ' ApplyHeaderLevel here.
        Dim message As String = FendaTraedAssetService.AddMovement(assetId, "DirectSale", saleDate, costAmount, accumulated, bookValue, proceedsAmount, 1D, result.QaidID, 0, 0, 0, 0, 0, treeCostId, True, qaidNote, result.DocumentType, result.DocumentID, documentClassification)
        If message.Trim <> "" Then
            result.Success = False
            result.ErrorMessage = message
            Return result
        End If

        ' History for a sale is keyed by the asset id, whereas the depreciation routines key it by
        ' run id.
        FendaTraedAssetUnitOfWork.CaptureHistory(0, assetId, "بيع أصل ثابت", qaidNote)
        Return result
    End Function
End Module
