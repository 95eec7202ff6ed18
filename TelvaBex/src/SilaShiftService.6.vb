' Closes an open shift from a caller-supplied table of treasury and bank account rows. It first
' checks permission, the shift's state and each row's counted amounts, and writes each row's
' difference and Ajez/Faied split back into a private copy of the table. From that copy it builds
' one T-SQL batch, run in a single transaction, that locks the shift, picks a journal sheet and
' document number, writes settlement entries and one close row per account, and updates the shift
' and its members. Only after the batch commits does it refresh settlement balances and write user
' history; failures there are traced and do not change the Success result.
Imports System.Text

Partial Public Module SilaShiftService
    ''' <summary>
    ''' Validation problems come back as a Failure result carrying an Arabic message, not as
    ''' exceptions. An already closed shift comes back as the separate AlreadyClosed outcome.
    ''' </summary>
    Public Async Function CloseShiftByAccountsAsync(shiftID As Long, accountRows As DataTable, closeNote As String, Optional journalSheetId As Long = 0, Optional carriedNumbers As IDictionary(Of String, String) = Nothing) As Task(Of SilaShiftCloseResult)
        If accountRows IsNot Nothing Then
            ' The row values written below (RemainingAmount, DifferenceAmount, Ajez/Faied,
            ' SettlementTreeName) go to this copy, so the caller's table is left unchanged.
            accountRows = accountRows.Copy()
        End If
        ' The schema is ensured on a thread-pool thread before any shift table is read or written.
        Await Task.Run(Sub() EnsureShiftSchema()).ConfigureAwait(False)

        Dim err As String = ""
        Dim total_Sw = Stopwatch.StartNew()
        ' Permission is checked before the shift is looked up, so a user without rights learns
        ' nothing about the shift.
        If Not CanCurrentUserCloseShift(False) Then
            err = "عذراً... ليس لديك صلاحية إقفال وردية."
            Return SilaShiftCloseResult.Failure(CLng(OBJ.ToDec(shiftID)), err)
        End If

        ' A zero ID after conversion is treated as no shift selected.
        Dim realShiftID = CLng(OBJ.ToDec(shiftID))
        If realShiftID = 0 Then
            err = "الرجاء اختيار وردية صحيحة للإقفال"
            Return SilaShiftCloseResult.Failure(realShiftID, err)
        End If

        Dim shiftRow As DataRow = GetShiftRow(realShiftID)
        If shiftRow Is Nothing Then
            err = "الوردية المحددة غير موجودة"
            Return SilaShiftCloseResult.Failure(realShiftID, err)
        End If

        ' A nonzero status gives the AlreadyClosed outcome rather than Failure, so callers can
        ' tell the two apart. The check is skipped if the column is absent, and the SQL batch
        ' checks status again under a lock.
        If shiftRow.Table.Columns.Contains("ShiftStatus") AndAlso OBJ.ToDec(shiftRow("ShiftStatus")) <> 0 Then
            Return New SilaShiftCloseResult With {
                .Outcome = SilaShiftCloseOutcome.AlreadyClosed,
                .Message = "هذه الوردية مقفلة بالفعل",
                .ShiftID = realShiftID
            }
        End If

        ' A null or empty table is rejected; closing requires at least one account row.
        If accountRows Is Nothing OrElse accountRows.Rows.Count = 0 Then
            err = "لا توجد حسابات خزائن أو مصارف لإقفال الوردية"
            Return SilaShiftCloseResult.Failure(realShiftID, err)
        End If

        ' Totals are kept separately per account type, and any type other than exactly "Bank" is
        ' summed as cash.
        Dim openingCash As Decimal = 0D
        Dim openingBank As Decimal = 0D
        Dim expectedCash As Decimal = 0D
        Dim expectedBank As Decimal = 0D
        Dim actualCash As Decimal = 0D
        Dim actualBank As Decimal = 0D
        Dim remainingCash As Decimal = 0D
        Dim remainingBank As Decimal = 0D
        Dim differenceCash As Decimal = 0D
        Dim differenceBank As Decimal = 0D
        Dim hasSettlement As Boolean = False
        Dim hasAccountDifference As Boolean = False
        For Each row As DataRow In accountRows.Rows
            ' A blank ActualAmount stops the whole close, even when the intended value is zero. A
            ' blank RemainingAmount is instead stored as 0.
            If IsDataRowValueBlank(row, "ActualAmount") Then
                err = "يجب إدخال الفعلي لكل خزينة/مصرف في الإقفال، حتى لو كانت القيمة صفر."
                Return SilaShiftCloseResult.Failure(realShiftID, err)
            End If
            If IsDataRowValueBlank(row, "RemainingAmount") Then
                row("RemainingAmount") = 0D
            End If

            Dim actualAmount = OBJ.ToDec(row("ActualAmount"))
            Dim remainingAmount = OBJ.ToDec(row("RemainingAmount"))
            Dim bookBalance = OBJ.ToDec(row("BookBalance"))
            ' Example: actual 90, remaining 5, book 100 gives a difference of -5, so AjezAmount is
            ' 5 and FaiedAmount is 0. A difference of +3 would give FaiedAmount 3 instead.
            Dim difference = actualAmount + remainingAmount - bookBalance
            If actualAmount < 0 OrElse remainingAmount < 0 Then
                err = "لا يمكن إدخال قيم سالبة في الفعلي أو الباقي"
                Return SilaShiftCloseResult.Failure(realShiftID, err)
            End If
            ' These stored values are what the second pass and the generated SQL read later, not
            ' recomputed figures.
            row("DifferenceAmount") = difference
            row("AjezAmount") = If(difference < 0, Math.Abs(difference), 0D)
            row("FaiedAmount") = If(difference > 0, difference, 0D)

            If difference <> 0 Then hasSettlement = True

            If Convert.ToString(row("AccountType")) = "Bank" Then
                openingBank += OBJ.ToDec(row("OpeningBalance"))
                expectedBank += bookBalance
                actualBank += actualAmount
                remainingBank += remainingAmount
                differenceBank += difference
            Else
                openingCash += OBJ.ToDec(row("OpeningBalance"))
                expectedCash += bookBalance
                actualCash += actualAmount
                remainingCash += remainingAmount
                differenceCash += difference
            End If
        Next

        ' Any nonzero difference requires either a close note or at least one row AccountNote.
        ' When only row notes exist, the shift's note is replaced with fixed text pointing to
        ' them.
        If hasSettlement AndAlso closeNote.Trim = "" Then
            Dim hasAccountNote As Boolean = False
            For Each row As DataRow In accountRows.Rows
                If Convert.ToString(row("AccountNote")).Trim <> "" Then
                    hasAccountNote = True
                    Exit For
                End If
            Next
            If Not hasAccountNote Then
                err = "يجب كتابة ملاحظة عند وجود فرق في الوردية"
                Return SilaShiftCloseResult.Failure(realShiftID, err)
            End If
            closeNote = "ملاحظات الإقفال داخل صفوف الحسابات"
        End If

        Dim ajezTreeID = CLng(OBJ.ToDec(GetAjezFaiedTreeID()))
        ' The Ajez/Faied account is checked whenever any row has a difference, even when the
        ' row differences of one type sum to zero.
        If hasSettlement Then
            If ajezTreeID = 0 Then
                err = "حساب العجز والزيادة غير محدد في شجرة الحسابات"
                Return SilaShiftCloseResult.Failure(realShiftID, err)
            End If

        End If

        ' Settlement metadata is fetched once for all rows and then matched per row by type, tree
        ' and settlement tree.
        Dim settlementValidation As DataTable = GetShiftSettlementMetadata(accountRows)
        Dim ShiftNo As String = GetShiftNo(realShiftID)

        For Each row As DataRow In accountRows.Rows
            Dim accountType As String = Convert.ToString(row("AccountType"))
            Dim actual = OBJ.ToDec(row("ActualAmount"))
            Dim difference = OBJ.ToDec(row("DifferenceAmount"))
            Dim treeID As Long = CLng(OBJ.ToDec(row("TreeID")))
            Dim settlementTreeID As Long = If(row.Table.Columns.Contains("SettlementTreeID"), CLng(OBJ.ToDec(row("SettlementTreeID"))), 0L)
            ' Only rows for which ShouldCreateSettlement is true must have a TreeID. For those
            ' rows, any chosen settlement account must match metadata flagged IsValid.
            If ShouldCreateSettlement(CDec(actual), CDec(difference)) Then
                If treeID = 0 Then
                    err = "يوجد سطر إقفال بدون حساب"
                    Return SilaShiftCloseResult.Failure(realShiftID, err)
                End If
                If settlementTreeID <> 0 Then
                    Dim metadata As DataRow = FindShiftSettlementMetadata(settlementValidation, accountType, treeID, settlementTreeID)
                    If metadata Is Nothing OrElse OBJ.ToDec(metadata("IsValid")) = 0 Then
                        err = "حساب التسوية المحدد لا يتبع نفس نوع حساب الإقفال"
                        Return SilaShiftCloseResult.Failure(realShiftID, err)
                    End If
                    If row.Table.Columns.Contains("SettlementTreeName") Then
                        ' The name from the validated metadata overwrites the row's name, so the
                        ' close row stores the validated name.
                        row("SettlementTreeName") = Convert.ToString(metadata("SettlementTreeName"))
                    End If
                End If
            End If
            ' Example: actual 50, difference 0, settlement tree 12 still counts, because the
            ' actual amount is moved to another account. This flag decides whether the journal
            ' variables are declared.
            If (actual <> 0 AndAlso settlementTreeID <> 0) OrElse difference <> 0 Then
                hasAccountDifference = True
            End If
        Next

        Dim sql As New StringBuilder
        ' XACT_ABORT together with TRY makes any runtime error abort the transaction. The matching
        ' CATCH is appended by AppendShiftCloseCatchSql.
        sql.AppendLine("SET XACT_ABORT ON")
        sql.AppendLine("BEGIN TRY")
        sql.AppendLine("BEGIN TRAN")
        ' UPDLOCK and HOLDLOCK hold the shift row until commit, so a second close running at the
        ' same time waits. It then fails here once it sees the status already set.
        sql.AppendLine("IF NOT EXISTS (SELECT 1 FROM TblUserShift WITH (UPDLOCK, HOLDLOCK) WHERE ShiftID=" & SqlNumber(realShiftID) & " AND ISNULL(ShiftStatus,0)=0)")
        sql.AppendLine("    RAISERROR(N'هذه الوردية مقفلة بالفعل أو لم تعد متاحة للإقفال.', 16, 1)")
        ' This branch numbering call runs in .NET while the batch is being built and is not given
        ' the SQL builder. It runs only on branch databases when no journal sheet was passed in.
        If hasAccountDifference AndAlso journalSheetId <= 0 AndAlso SilaBranchMode.IsBranchDatabase Then
            BranchCloseNumbering(accountRows, journalSheetId, carriedNumbers)
        End If
        If hasAccountDifference Then
            sql.AppendLine("DECLARE @ShiftQaidSheetID bigint")
            sql.AppendLine("DECLARE @ShiftNextDocumentNo bigint")
            ' A sheet ID passed in must exist, must not be deleted and must have DocumentType 11.
            ' Otherwise the lowest such SheetID is used, and the batch raises an error if none
            ' exists.
            If journalSheetId > 0 Then
                sql.AppendLine("SELECT TOP(1) @ShiftQaidSheetID=SheetID FROM TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=11 AND SheetID=" & SqlNumber(journalSheetId))
            Else
                sql.AppendLine("SELECT TOP(1) @ShiftQaidSheetID=SheetID FROM TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=11 ORDER BY SheetID")
            End If
            sql.AppendLine("IF ISNULL(@ShiftQaidSheetID,0)=0 RAISERROR(N'لا يوجد دفتر قيد مالي لإنشاء تسوية الوردية.', 16, 1)")
            ' The next number is the largest purely numeric trimmed DocumentNo plus one; blank or
            ' non-numeric numbers count as 0. Example: '7', ' 12 ' and 'A3' give 13. It is
            ' computed once per batch under lock and shared by all rows' settlement SQL.
            sql.AppendLine("SELECT @ShiftNextDocumentNo=ISNULL(MAX(CASE WHEN LTRIM(RTRIM(DocumentNo))<>'' AND LTRIM(RTRIM(DocumentNo)) NOT LIKE '%[^0-9]%' THEN CONVERT(bigint, LTRIM(RTRIM(DocumentNo))) ELSE 0 END),0)+1 FROM TblQaidNo WITH (UPDLOCK, HOLDLOCK) WHERE DocumentType=@ShiftQaidSheetID")
        End If

        ' The alias A1, A2, ... keeps each row's T-SQL variable name unique, because the same
        ' variable cannot be declared twice in one batch.
        Dim accountIndex As Integer = 0
        For Each row As DataRow In accountRows.Rows
            accountIndex += 1
            Dim alias_ As String = "A" & accountIndex.ToString()
            Dim accountType As String = Convert.ToString(row("AccountType"))
            Dim treeID As Long = CLng(OBJ.ToDec(row("TreeID")))
            Dim settlementTreeID As Long = If(row.Table.Columns.Contains("SettlementTreeID"), CLng(OBJ.ToDec(row("SettlementTreeID"))), 0L)
            Dim settlementTreeName As String = If(row.Table.Columns.Contains("SettlementTreeName"), Convert.ToString(row("SettlementTreeName")), "")
            Dim sheetName As String = If(accountType = "Bank", "تسوية مصرف", "تسوية خزينة")
            ' One close row is matched per shift, tree and account type; the IF EXISTS/UPDATE/ELSE
            ' INSERT below works as an upsert on this predicate.
            Dim closePredicate As String = "ShiftID=" & SqlNumber(realShiftID) & " AND TreeID=" & SqlNumber(treeID) & " AND AccountType=N'" & SqlText(accountType) & "'"
            ' Any existing SettlementQaidID is read under lock, or 0 if there is none.
            ' BuildSettlementSql receives the alias, so its SQL can refer to this variable.
            Dim readQaid As String = "DECLARE @" & alias_ & "SettlementQaidID bigint = ISNULL((SELECT TOP(1) SettlementQaidID FROM TblUserShiftAccountClose WITH (UPDLOCK, HOLDLOCK) WHERE " & closePredicate & "),0)"
            sql.AppendLine(readQaid)
            ' When no account has a difference, the journal variables are not declared, so empty
            ' strings are passed in their place.
            sql.AppendLine(BuildSettlementSql(
                alias_, sheetName, realShiftID, treeID, settlementTreeID,
                CDec(OBJ.ToDec(row("ActualAmount"))),
                CDec(OBJ.ToDec(row("DifferenceAmount"))),
                accountType = "Bank", closeNote,
                If(hasAccountDifference, "@ShiftQaidSheetID", ""),
                If(hasAccountDifference, "@ShiftNextDocumentNo", ""),
                ShiftNo, CarriedSettlementNumber(carriedNumbers, accountType, treeID)))
            Dim existsClause As String = "IF EXISTS (SELECT 1 FROM TblUserShiftAccountClose WHERE " & closePredicate & ")"
            sql.AppendLine(existsClause)
            ' The NULLIF/ISNULL pair keeps the stored SettlementQaidID whenever the variable is 0,
            ' so an update never clears an existing entry link.
            Dim updateClause As String = "UPDATE TblUserShiftAccountClose SET UserNo=" & SqlNumber(row("UserNo")) &
                    ", UserName=N'" & SqlText(row("UserName")) & "'" &
                    ", TreeName=N'" & SqlText(row("TreeName")) & "'" &
                    ", SettlementTreeID=" & SqlNumber(settlementTreeID) &
                    ", SettlementTreeName=N'" & SqlText(settlementTreeName) & "'" &
                    ", OpeningBalance=" & SqlNumber(row("OpeningBalance")) &
                    ", OperatingDebit=" & SqlNumber(row("OperatingDebit")) &
                    ", OperatingCredit=" & SqlNumber(row("OperatingCredit")) &
                    ", BookBalance=" & SqlNumber(row("BookBalance")) &
                    ", ActualAmount=" & SqlNumber(row("ActualAmount")) &
                    ", RemainingAmount=" & SqlNumber(row("RemainingAmount")) &
                    ", DifferenceAmount=" & SqlNumber(row("DifferenceAmount")) &
                    ", AjezAmount=" & SqlNumber(row("AjezAmount")) &
                    ", FaiedAmount=" & SqlNumber(row("FaiedAmount")) &
                    ", SettlementQaidID=ISNULL(NULLIF(@" & alias_ & "SettlementQaidID,0), SettlementQaidID)" &
                    ", AccountNote=N'" & SqlText(row("AccountNote")) & "'" &
                    ", CloseStatus=1" &
                    ", EditUser=" & SqlNumber(TelvaBexModule.User) &
                    ", EditDate='" & Now.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & "'" &
                    ", EditTime='" & Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'" &
                    " WHERE " & closePredicate
            sql.AppendLine(updateClause)
            sql.AppendLine("ELSE")
            ' New rows store the variable or 0, with save fields set instead of edit fields.
            Dim insertClause As String = "INSERT INTO TblUserShiftAccountClose (ShiftID, UserNo, UserName, AccountType, TreeID, TreeName, SettlementTreeID, SettlementTreeName, OpeningBalance, OperatingDebit, OperatingCredit, BookBalance, ActualAmount, RemainingAmount, DifferenceAmount, AjezAmount, FaiedAmount, SettlementQaidID, AccountNote, CloseStatus, SaveUser, SaveDate, SaveTime) VALUES (" &
                    SqlNumber(realShiftID) & ", " & SqlNumber(row("UserNo")) & ", N'" & SqlText(row("UserName")) & "', N'" & SqlText(accountType) & "', " & SqlNumber(treeID) & ", N'" & SqlText(row("TreeName")) & "', " &
                    SqlNumber(settlementTreeID) & ", N'" & SqlText(settlementTreeName) & "', " &
                    SqlNumber(row("OpeningBalance")) & ", " & SqlNumber(row("OperatingDebit")) & ", " & SqlNumber(row("OperatingCredit")) & ", " & SqlNumber(row("BookBalance")) & ", " &
                    SqlNumber(row("ActualAmount")) & ", " & SqlNumber(row("RemainingAmount")) & ", " & SqlNumber(row("DifferenceAmount")) & ", " & SqlNumber(row("AjezAmount")) & ", " & SqlNumber(row("FaiedAmount")) & ", " &
                    "ISNULL(@" & alias_ & "SettlementQaidID,0), N'" & SqlText(row("AccountNote")) & "', 1, " & SqlNumber(TelvaBexModule.User) & ", '" & Now.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & "', '" & Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "')"
            sql.AppendLine(insertClause)
        Next

        ' Shift documents are marked done inside the same transaction, before the shift row itself
        ' is closed.
        AppendMarkShiftDocumentsDoneSql(sql, realShiftID)

        ' Example: cash actual 90 and remaining 5 give ActualBeforeSettlement 95, while
        ' ExpectedCash and ActualCash both become the remaining 5. The settlement entry IDs come
        ' from the first close row of each type with a nonzero ID, read after the upserts above.
        Dim updateShiftSql As String =
                "UPDATE TblUserShift SET" &
                " CloseDate='" & Now.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & "', CloseTime='" & Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'" &
                ", OpeningCash=" & SqlNumber(openingCash) &
                ", OpeningBank=" & SqlNumber(openingBank) &
                ", ExpectedBeforeSettlement=" & SqlNumber(expectedCash) &
                ", ActualBeforeSettlement=" & SqlNumber(actualCash + remainingCash) &
                ", DifferenceBeforeSettlement=" & SqlNumber(differenceCash) &
                ", SettlementDelivered=" & SqlNumber(actualCash) &
                ", SettlementReceived=0" &
                ", ExpectedCash=" & SqlNumber(remainingCash) &
                ", ActualCash=" & SqlNumber(remainingCash) &
                ", ShiftDifference=" & SqlNumber(differenceCash) &
                ", CashActualBeforeSettlement=" & SqlNumber(actualCash) &
                ", CashRemainingAfterSettlement=" & SqlNumber(remainingCash) &
                ", CashDifferenceBeforeSettlement=" & SqlNumber(differenceCash) &
                ", BankExpectedBeforeSettlement=" & SqlNumber(expectedBank) &
                ", BankActualBeforeSettlement=" & SqlNumber(actualBank) &
                ", BankRemainingAfterSettlement=" & SqlNumber(remainingBank) &
                ", BankDifferenceBeforeSettlement=" & SqlNumber(differenceBank) &
                ", CashSettlementQaidID=ISNULL((SELECT TOP(1) SettlementQaidID FROM TblUserShiftAccountClose WHERE ShiftID=" & SqlNumber(realShiftID) & " AND AccountType=N'Cash' AND ISNULL(SettlementQaidID,0)<>0 ORDER BY ShiftAccountCloseID),0)" &
                ", BankSettlementQaidID=ISNULL((SELECT TOP(1) SettlementQaidID FROM TblUserShiftAccountClose WHERE ShiftID=" & SqlNumber(realShiftID) & " AND AccountType=N'Bank' AND ISNULL(SettlementQaidID,0)<>0 ORDER BY ShiftAccountCloseID),0)" &
                ", ShiftStatus=1" &
                ", CloseNote=N'" & SqlText(closeNote) & "'" &
                ", EditUser=" & SqlNumber(TelvaBexModule.User) &
                ", EditDate='" & Now.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & "'" &
                ", EditTime='" & Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'" &
                " WHERE ShiftID=" & SqlNumber(realShiftID) & " AND ISNULL(ShiftStatus,0)=0"
        sql.AppendLine(updateShiftSql)
        ' @@ROWCOUNT must be read directly after the UPDATE. Zero rows means the shift was closed
        ' meanwhile, and raising the error sends control to CATCH, which undoes the whole batch.
        sql.AppendLine("IF @@ROWCOUNT=0 RAISERROR(N'لم يتم إقفال الوردية، ربما تم إقفالها مسبقاً.', 16, 1)")
        ' Only members still open are marked as left, using the same close time.
        Dim updateMemberSql As String =
                "UPDATE TblUserShiftMember SET" &
                " MemberStatus=1" &
                ", LeaveDate='" & Now.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & "'" &
                ", LeaveTime='" & Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'" &
                ", EditUser=" & SqlNumber(TelvaBexModule.User) &
                ", EditDate='" & Now.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & "'" &
                ", EditTime='" & Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'" &
                " WHERE ShiftID=" & SqlNumber(realShiftID) & " AND ISNULL(MemberStatus,0)=0"
        sql.AppendLine(updateMemberSql)
        sql.AppendLine("COMMIT")
        AppendShiftCloseCatchSql(sql)
        ' The elapsed time covers validation and SQL building only, not execution.
        Trace.WriteLine("Shift close prepared. ShiftID=" & realShiftID.ToString() & "; rows=" & accountRows.Rows.Count.ToString() & "; elapsedMs=" & total_Sw.ElapsedMilliseconds.ToString())

        ' A failed execution result is returned unchanged to the caller.
        Dim result = Await ExecuteShiftCloseCommandAsync(sql.ToString(), realShiftID).ConfigureAwait(False)
        If Not result.IsSuccess Then
            Return result
        End If
        ' The close is already committed at this point, so errors in the refresh or history step
        ' are only traced and the result stays Success.
        Try
            RefreshSettlementTreeBalances(realShiftID)
            ' The history text records both differences in n3 format.
            SetUserHistory(0, realShiftID, "إقفال وردية", "إقفال وردية رقم [ " & ShiftNo & " ] فرق الخزائن [ " & OBJ.ToDec(differenceCash, "n3") & " ] فرق المصارف [ " & OBJ.ToDec(differenceBank, "n3") & " ] عند الساعة: " & Now)
        Catch ex As Exception
            Trace.WriteLine("Shift close post-commit work failed. ShiftID=" & realShiftID.ToString() & "; " & ex.ToString())
        End Try
        Return SilaShiftCloseResult.Success(realShiftID, result.Message)
    End Function
End Module
