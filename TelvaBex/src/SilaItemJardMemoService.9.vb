' Unapproval checks, cost restoration, approval warnings and count-account resolution for
' inventory count memos, all running on a caller-supplied connection and transaction.
' ValidateUnapproveDependencies must pass before RestorePreviousItemCosts rewrites item card
' costs. Many of its queries use UPDLOCK,HOLDLOCK, so the rows they read stay locked until the
' shared transaction ends. RecalculateLine rolls a counted line forward to a current book balance
' that GetCurrentBookKmia supplies. BuildApprovalWarningText, HasValuedAdjustmentLines,
' ShouldCreateInventoryQaid and CaptureCountAccountProof read the recalculated lines and settings
' to decide on warnings and on the financial entry.
Option Strict On

Partial Public NotInheritable Class SilaItemJardMemoService

    ''' <summary>
    ''' Throws on the first broken rule and returns normally only when the memo's movement, entry
    ''' and later activity are consistent with reversing it. It does not change data.
    ''' </summary>
    Private Shared Sub ValidateUnapproveDependencies(con As SqlClient.SqlConnection,
                                              tx As SqlClient.SqlTransaction,
                                              header As JardSessionHeader,
                                              lines As DataTable)
        ' The later-activity queries compare against ApprovalDate, so a MinValue date would make
        ' almost every movement look later. It is rejected outright instead.
        If header.ApprovalDate = Date.MinValue Then Throw New Exception("لا يمكن تحديد وقت اعتماد هذه المذكرة بدقة؛ راجعها إدارياً قبل إلغاء الاعتماد.")
        If lines Is Nothing OrElse lines.Rows.Count = 0 Then Throw New Exception("المذكرة المعتمدة لا تحتوي سطور عد محفوظة؛ لا يمكن إلغاء اعتمادها آلياً.")
        ' Counts lines whose shortage or surplus exceeds 0.0001 in absolute value. For example, a
        ' shortage of 0.00005 does not count as a variance.
        Dim varianceLines As Integer = 0
        For Each line As DataRow In lines.Rows
            If Math.Abs(SafeDec(line(FilterAjez))) > 0.0001D OrElse Math.Abs(SafeDec(line(FilterZyada))) > 0.0001D Then varianceLines += 1
        Next

        Dim fatoraRows As DataTable
        ' With no linked movement there must be nothing to reverse: no variance lines, no saved
        ' entry id and no non-blank document number.
        If header.FatoraID <= 0 Then
            If varianceLines > 0 OrElse header.QaidID > 0 OrElse header.DocumentNo.Trim() <> "" Then
                Throw New Exception("بيانات اعتماد المذكرة غير مكتملة؛ لا توجد حركة مرتبطة رغم وجود فروقات أو أرقام ترحيل.")
            End If
        Else
            ' Reads the linked movement header with update and range locks held for the rest of
            ' tx. It matches on both FatoraID and the memo's SheetID and skips rows flagged Del=1.
            fatoraRows = ExecuteDataTable(con, tx, "
SELECT TOP(1) StoreID,ISNULL(QaidID,0) AS QaidID,ISNULL(DocumentNo,N'') AS DocumentNo
FROM dbo.TblFatora WITH (UPDLOCK,HOLDLOCK)
WHERE FatoraID=@fatora_id AND DocumentType=@sheet_id AND ISNULL(Del,0)<>1",
                New SqlClient.SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = header.FatoraID},
                New SqlClient.SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = header.SheetID})
            If fatoraRows.Rows.Count = 0 Then Throw New Exception("رأس حركة مذكرة الجرد المرتبط غير موجود؛ تم إيقاف إلغاء الاعتماد.")
            Dim fatora = fatoraRows.Rows(0)
            ' StoreID and QaidID are read through SafeDec and then converted to Int64 so they
            ' compare numerically with the header's Long fields.
            If Convert.ToInt64(SafeDec(fatora("StoreID"))) <> header.StoreID Then Throw New Exception("مخزن الحركة المرتبطة لا يطابق مخزن مذكرة الجرد.")
            If Convert.ToInt64(SafeDec(fatora("QaidID"))) <> header.QaidID Then Throw New Exception("رقم القيد في الحركة لا يطابق رقم القيد المحفوظ في مذكرة الجرد.")
            ' The memo's document number must be non-blank, and it must equal the movement's
            ' number after trimming, ignoring case.
            If header.DocumentNo.Trim() = "" OrElse Not String.Equals(SafeString(fatora("DocumentNo")).Trim(), header.DocumentNo.Trim(), StringComparison.OrdinalIgnoreCase) Then
                Throw New Exception("رقم مستند حركة الجرد مفقود أو لا يطابق المذكرة.")
            End If
            ' A linked movement implies that posted differences exist, so a memo with no variance
            ' lines but a movement is treated as an anomaly and is not reversed.
            If varianceLines = 0 Then
                Throw New Exception("المذكرة لا تحتوي فروقات، لكنها مرتبطة بحركة مخزنية؛ يلزم فحصها إدارياً قبل الإلغاء.")
            End If
            ' The movement must also have at least one detail row under the same FatoraID and
            ' DocumentType pair.
            Using cmd As New SqlClient.SqlCommand("
SELECT COUNT(1) FROM dbo.TblFatoraHaraka WITH (UPDLOCK,HOLDLOCK)
WHERE FatoraID=@fatora_id AND DocumentType=@sheet_id", con, tx)
                cmd.Parameters.Add(New SqlClient.SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = header.FatoraID})
                cmd.Parameters.Add(New SqlClient.SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = header.SheetID})
                If SafeInt(cmd.ExecuteScalar()) = 0 Then Throw New Exception("سطور حركة الجرد المرتبطة غير موجودة؛ تم إيقاف إلغاء الاعتماد.")
            End Using
            ' When an entry id is saved, both the entry header table and the entry line table must
            ' hold non-deleted rows tied to this QaidID, movement and sheet.
            If header.QaidID > 0 Then
                Using cmd As New SqlClient.SqlCommand("
SELECT COUNT(1) FROM dbo.TblQaidNo WITH (UPDLOCK,HOLDLOCK)
WHERE QaidID=@qaid_id AND DocumentID=@fatora_id AND DocumentType=@sheet_id AND ISNULL(Del,0)<>1", con, tx)
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@qaid_id", SqlDbType.BigInt) With {.Value = header.QaidID})
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = header.FatoraID})
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = header.SheetID})
                    If SafeInt(cmd.ExecuteScalar()) = 0 Then Throw New Exception("رأس القيد المالي المرتبط بمذكرة الجرد غير موجود.")
                End Using
                Using cmd As New SqlClient.SqlCommand("
SELECT COUNT(1) FROM dbo.TblQaid WITH (UPDLOCK,HOLDLOCK)
WHERE QaidID=@qaid_id AND DocumentID=@fatora_id AND DocumentType=@sheet_id AND ISNULL(Del,0)<>1", con, tx)
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@qaid_id", SqlDbType.BigInt) With {.Value = header.QaidID})
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = header.FatoraID})
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = header.SheetID})
                    If SafeInt(cmd.ExecuteScalar()) = 0 Then Throw New Exception("سطور القيد المالي المرتبط بمذكرة الجرد غير موجودة.")
                End Using
            Else
                ' With no saved entry id, any entry header or line row tied to the movement blocks
                ' unapproval. These counts do not filter on Del.
                Using cmd As New SqlClient.SqlCommand("
SELECT (SELECT COUNT(1) FROM dbo.TblQaidNo WITH (UPDLOCK,HOLDLOCK) WHERE DocumentID=@fatora_id AND DocumentType=@sheet_id) +
       (SELECT COUNT(1) FROM dbo.TblQaid WITH (UPDLOCK,HOLDLOCK) WHERE DocumentID=@fatora_id AND DocumentType=@sheet_id)", con, tx)
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = header.FatoraID})
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = header.SheetID})
                    If SafeInt(cmd.ExecuteScalar()) > 0 Then Throw New Exception("توجد بيانات قيد مرتبطة بالحركة دون رقم قيد محفوظ في المذكرة؛ يلزم فحصها إدارياً.")
                End Using
            End If
        End If

        ' Blocks reversal when a value-correction row for this movement has a correction entry or
        ' any non-empty status.
        If header.FatoraID > 0 Then
            Using cmd As New SqlClient.SqlCommand("
SELECT COUNT(1) FROM dbo.TblItemJardValueCorrection WITH (UPDLOCK,HOLDLOCK)
WHERE FatoraID=@fatora_id AND DocumentType=@sheet_id
  AND (ISNULL(CorrectionQaidID,0)>0 OR ISNULL(CorrectionStatus,N'')<>N'')", con, tx)
                cmd.Parameters.Add(New SqlClient.SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = header.FatoraID})
                cmd.Parameters.Add(New SqlClient.SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = header.SheetID})
                If SafeInt(cmd.ExecuteScalar()) > 0 Then Throw New Exception("لا يمكن إلغاء اعتماد المذكرة لوجود قيد تصحيح تاريخي مرتبط بها.")
            End Using
        End If

        ' For each distinct item, the first query looks for stock movement after approval in other
        ' non-deleted, non-waiting movements. It excludes sheets with StopFatoraHaraka and the
        ' listed sheet document types. When ApprovalMovementID is positive, "after" means a larger
        ' IDNumber. When it is zero, "after" uses the save date (falling back to the document
        ' date) and then the save time.
        For Each itemId As Long In DistinctItemIds(lines)
            Using cmd As New SqlClient.SqlCommand("
SELECT COUNT(1)
FROM dbo.TblFatoraHaraka h WITH (UPDLOCK,HOLDLOCK)
INNER JOIN dbo.TblFatora f WITH (UPDLOCK,HOLDLOCK) ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType
INNER JOIN dbo.TblSheet s WITH (UPDLOCK,HOLDLOCK) ON s.SheetID=h.DocumentType
WHERE h.ItemID=@item_id
  AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,0)<>1
  AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN (5,13,17,18)
  AND NOT(f.FatoraID=@fatora_id AND f.DocumentType=@sheet_id)
  AND ((@approval_movement_id>0 AND ISNULL(h.IDNumber,0)>@approval_movement_id) OR
       (@approval_movement_id=0 AND (ISNULL(f.SaveDate,f.DocumentDate)>@approval_date OR
        (ISNULL(f.SaveDate,f.DocumentDate)=@approval_date AND ISNULL(TRY_CONVERT(time(7),f.SaveTime),'00:00:00')>@approval_time))))", con, tx)
                cmd.Parameters.Add(New SqlClient.SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId})
                cmd.Parameters.Add(New SqlClient.SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = header.FatoraID})
                cmd.Parameters.Add(New SqlClient.SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = header.SheetID})
                cmd.Parameters.Add(New SqlClient.SqlParameter("@approval_movement_id", SqlDbType.BigInt) With {.Value = header.ApprovalMovementID})
                ' The date and time go in separate Date and Time parameters because the SQL
                ' compares the date first and uses the time only to break ties on the same day.
                cmd.Parameters.Add(New SqlClient.SqlParameter("@approval_date", SqlDbType.Date) With {.Value = header.ApprovalDate})
                cmd.Parameters.Add(New SqlClient.SqlParameter("@approval_time", SqlDbType.Time) With {.Value = header.ApprovalTime})
                If SafeInt(cmd.ExecuteScalar()) > 0 Then Throw New Exception("لا يمكن إلغاء الاعتماد لأن الصنف رقم " & itemId.ToString(System.Globalization.CultureInfo.InvariantCulture) & " لديه حركة مخزنية بعد وقت اعتماد المذكرة.")
            End Using

            ' The second query finds other approved, non-deleted memos with a non-deleted line for
            ' the item that were approved later. A missing ApprovalDate falls back to EditDate and
            ' then SaveDate. A missing ApprovalTime falls back to EditTime, then midnight.
            Using cmd As New SqlClient.SqlCommand("
SELECT COUNT(1)
FROM dbo.TblItemJardMemo m WITH (UPDLOCK,HOLDLOCK)
INNER JOIN dbo.TblItemJardMemoLine l WITH (UPDLOCK,HOLDLOCK) ON l.SessionID=m.JardSessionID
WHERE m.JardSessionID<>@session_id AND ISNULL(m.Del,0)<>1 AND ISNULL(l.Del,0)<>1
  AND m.SessionStatus=N'Approved' AND l.ItemID=@item_id
  AND (ISNULL(m.ApprovalDate,ISNULL(m.EditDate,m.SaveDate))>@approval_date OR
       (ISNULL(m.ApprovalDate,ISNULL(m.EditDate,m.SaveDate))=@approval_date AND
        ISNULL(m.ApprovalTime,ISNULL(TRY_CONVERT(time(7),m.EditTime),'00:00:00'))>@approval_time))", con, tx)
                cmd.Parameters.Add(New SqlClient.SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = header.SessionID})
                cmd.Parameters.Add(New SqlClient.SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId})
                cmd.Parameters.Add(New SqlClient.SqlParameter("@approval_date", SqlDbType.Date) With {.Value = header.ApprovalDate})
                cmd.Parameters.Add(New SqlClient.SqlParameter("@approval_time", SqlDbType.Time) With {.Value = header.ApprovalTime})
                If SafeInt(cmd.ExecuteScalar()) > 0 Then Throw New Exception("لا يمكن إلغاء الاعتماد لوجود مذكرة تكلفة لاحقة للصنف رقم " & itemId.ToString(System.Globalization.CultureInfo.InvariantCulture) & ".")
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Puts each memo item's card cost back to its pre-approval value. It returns how many distinct
    ''' items had no stored previous cost and were recalculated instead. sessionId is not read here.
    ''' </summary>
    Private Shared Function RestorePreviousItemCosts(con As SqlClient.SqlConnection,
                                              tx As SqlClient.SqlTransaction,
                                              lines As DataTable,
                                              sessionId As Long) As Integer
        ' First pass: group the rounded previous costs by item. An item whose lines lack the
        ' column, or hold DBNull, goes to missing.
        Dim previousCosts As New Dictionary(Of Long, Decimal)()
        Dim missing As New HashSet(Of Long)()
        Dim inconsistent As New HashSet(Of Long)()
        For Each line As DataRow In lines.Rows
            Dim itemId As Long = Convert.ToInt64(SafeDec(line("ItemID")))
            If Not line.Table.Columns.Contains("PreviousItemCost") OrElse line("PreviousItemCost") Is DBNull.Value Then
                missing.Add(itemId)
                Continue For
            End If
            Dim previousCost As Decimal = VelratoInventoryCountCalculator.RoundUnitCost(SafeDec(line("PreviousItemCost")))
            ' Two lines of one item are inconsistent when their rounded costs differ by more than
            ' 0.0000005. For example, 4.25 and 4.250001 differ by 0.000001, which is over that
            ' limit.
            If previousCosts.ContainsKey(itemId) AndAlso Math.Abs(previousCosts(itemId) - previousCost) > 0.0000005D Then
                inconsistent.Add(itemId)
            End If
            previousCosts(itemId) = previousCost
        Next

        Dim resolvedCosts As New Dictionary(Of Long, Decimal)()
        ' Missing wins over the other sets. An item with one DBNull line and one valued line is
        ' recalculated rather than restored from the valued line.
        For Each itemId As Long In DistinctItemIds(lines)
            If missing.Contains(itemId) Then
                ' The CostAsSarShra program setting, defaulting to 0, picks the cost basis passed
                ' to SilaItemCostService.Calculate. A failed calculation aborts the restore with
                ' its error message.
                Dim useItemCost As Boolean = LoadProgramSettingInt(con, tx, "CostAsSarShra", 0) = 1
                Dim calc = SilaItemCostService.Calculate(con, tx, itemId, useItemCost)
                If Not calc.Success Then Throw New Exception("تعذر استعادة تكلفة الصنف رقم " & itemId.ToString(System.Globalization.CultureInfo.InvariantCulture) & ": " & calc.ErrorMessage)
                ' A successful calculation with no cost source restores the card to zero.
                resolvedCosts(itemId) = If(calc.HasCostSource, calc.Cost, 0D)
            ElseIf inconsistent.Contains(itemId) Then
                Throw New Exception("تكلفة ما قبل الاعتماد غير موحدة للصنف رقم " & itemId.ToString(System.Globalization.CultureInfo.InvariantCulture) & ".")
            ElseIf previousCosts.ContainsKey(itemId) Then
                resolvedCosts(itemId) = previousCosts(itemId)
            Else
                Throw New Exception("تعذر تحديد تكلفة الصنف السابقة رقم " & itemId.ToString(System.Globalization.CultureInfo.InvariantCulture) & ".")
            End If
        Next

        ' The item card remains the single current-cost source, so unapproval
        ' restores that card once per item instead of depending on memo
        ' "costing" rows.
        For Each pair In resolvedCosts
            ' Deleted items are left untouched. The parameter is declared decimal(21,6), so values
            ' are stored at six decimal places.
            ExecuteNonQuery(con, tx, "UPDATE dbo.TblItem SET ItemCost=@item_cost WHERE ItemID=@item_id AND ISNULL(Del,0)<>1",
                New SqlClient.SqlParameter("@item_cost", SqlDbType.Decimal) With {.Precision = 21, .Scale = 6, .Value = pair.Value},
                New SqlClient.SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = pair.Key})
        Next

        ' missing is a set, so an item with several DBNull lines counts once.
        Return missing.Count
    End Function

    ''' <summary>
    ''' Joins warning texts with a newline, trimming each part. For example, ("A ", " B") gives "A"
    ''' + NewLine + "B", and ("A", "  ") returns "A" unchanged.
    ''' </summary>
    Private Shared Function MergeWarning(currentWarning As String, newWarning As String) As String
        ' A blank new warning returns the current text as it is, untrimmed. Nothing becomes "".
        If String.IsNullOrWhiteSpace(newWarning) Then Return If(currentWarning, "")
        If String.IsNullOrWhiteSpace(currentWarning) Then Return newWarning.Trim()
        Return currentWarning.Trim() & Environment.NewLine & newWarning.Trim()
    End Function

    ''' <summary>
    ''' Returns the item's book quantity in the store, rounded to three decimals. Decimal.Round
    ''' rounds midpoints to even, so 2.0005 becomes 2.000 and 2.0015 becomes 2.002.
    ''' </summary>
    Private Shared Function GetCurrentBookKmia(con As SqlClient.SqlConnection,
                                        tx As SqlClient.SqlTransaction,
                                        itemId As Long,
                                        storeId As Long,
                                        slahiaValue As Object) As Decimal
        ' A date-like slahiaValue switches to the date-bounded balance query, using only its date
        ' part. CDate throws if the value cannot be converted.
        If slahiaValue IsNot Nothing AndAlso slahiaValue IsNot DBNull.Value Then
            Using cmd As New SqlClient.SqlCommand(SlahiaBookBalanceSql, con, tx)
                cmd.Parameters.Add(New SqlClient.SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId})
                cmd.Parameters.Add(New SqlClient.SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId})
                cmd.Parameters.Add(New SqlClient.SqlParameter("@slahia_date", SqlDbType.Date) With {.Value = CDate(slahiaValue).Date})
                Return Decimal.Round(SafeDec(cmd.ExecuteScalar()), 3)
            End Using
        End If

        ' Without a usable date, the store's overall book balance query is used.
        Using cmd As New SqlClient.SqlCommand(StoreBookBalanceSql, con, tx)
            cmd.Parameters.Add(New SqlClient.SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId})
            cmd.Parameters.Add(New SqlClient.SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId})
            Return Decimal.Round(SafeDec(cmd.ExecuteScalar()), 3)
        End Using
    End Function

    ''' <summary>
    ''' Returns the highest movement detail IDNumber, or 0 when the table is empty. This is the same
    ''' column the later-movement check compares against ApprovalMovementID.
    ''' </summary>
    Private Shared Function GetMovementWatermark(con As SqlClient.SqlConnection,
                                          tx As SqlClient.SqlTransaction) As Long
        ' HOLDLOCK keeps the locks taken by this read until tx ends, so the maximum stays current
        ' for the rest of the transaction.
        Using cmd As New SqlClient.SqlCommand("SELECT ISNULL(MAX(IDNumber),0) FROM dbo.TblFatoraHaraka WITH (HOLDLOCK)", con, tx)
            Return Convert.ToInt64(SafeDec(cmd.ExecuteScalar()))
        End Using
    End Function

    Private Shared Function GetMovementWatermarkUnlocked(con As SqlClient.SqlConnection,
                                                  tx As SqlClient.SqlTransaction) As Long
        ' Same read under READCOMMITTED: its locks are released after the statement, so the value
        ' can be passed by concurrent inserts.
        Using cmd As New SqlClient.SqlCommand("SELECT ISNULL(MAX(IDNumber),0) FROM dbo.TblFatoraHaraka WITH (READCOMMITTED)", con, tx)
            Return Convert.ToInt64(SafeDec(cmd.ExecuteScalar()))
        End Using
    End Function

    ''' <summary>
    ''' Recomputes one memo line against currentBook and saves the result through
    ''' RecalculateLineSql, keyed by JardSessionLineID.
    ''' </summary>
    Private Shared Sub RecalculateLine(con As SqlClient.SqlConnection,
                                tx As SqlClient.SqlTransaction,
                                line As DataRow,
                                currentBook As Decimal,
                                changedFlag As Integer,
                                Optional incrementRefresh As Integer = 0)

        ' RollForward takes the line's stored book and counted quantities, the current book
        ' balance and the unit cost. It yields the movement since the count, the rolled physical
        ' quantity, shortage, surplus, adjustment value and status name.
        Dim result As VelratoItemJardRollForwardResult = VelratoInventoryCountCalculator.RollForward(
            SafeDec(line("BookKmia")),
            SafeDec(line("KmiaJard")),
            currentBook,
            SafeDec(line("ItemCost")))
        ' One DateTime.Now feeds both the edit date and edit time parameters, so the two always
        ' come from the same instant.
        Dim editDate As DateTime = DateTime.Now

        ExecuteNonQuery(con, tx, RecalculateLineSql,
            New SqlClient.SqlParameter("@movement_after_count", SqlDbType.Decimal) With {.Value = result.MovementAfterCount},
            New SqlClient.SqlParameter("@rolled_physical", SqlDbType.Decimal) With {.Value = result.RolledPhysicalQuantity},
            New SqlClient.SqlParameter("@ajez", SqlDbType.Decimal) With {.Value = result.ShortageQuantity},
            New SqlClient.SqlParameter("@zyada", SqlDbType.Decimal) With {.Value = result.SurplusQuantity},
            New SqlClient.SqlParameter("@aljard_qema", SqlDbType.Decimal) With {.Value = result.AdjustmentValue},
            New SqlClient.SqlParameter("@kmia_type", SqlDbType.NVarChar) With {.Value = result.StatusName},
            New SqlClient.SqlParameter("@changed", SqlDbType.BigInt) With {.Value = changedFlag},
            New SqlClient.SqlParameter("@refresh_increment", SqlDbType.BigInt) With {.Value = incrementRefresh},
            New SqlClient.SqlParameter("@edit_user", SqlDbType.BigInt) With {.Value = CurrentUserNo()},
            New SqlClient.SqlParameter("@edit_date", SqlDbType.Date) With {.Value = editDate.Date},
            New SqlClient.SqlParameter("@edit_time", SqlDbType.Time) With {.Value = editDate.TimeOfDay},
            New SqlClient.SqlParameter("@line_id", SqlDbType.BigInt) With {.Value = Convert.ToInt64(SafeDec(line("JardSessionLineID")))})
    End Sub

    ''' <summary>
    ''' Builds up to three warning sentences, joined by newlines, or returns "" when no condition
    ''' applies.
    ''' </summary>
    Private Shared Function BuildApprovalWarningText(lines As DataTable) As String
        Dim zeroCost As Integer
        Dim changedAfterCount As Integer
        Dim valuelessAdjustments As Integer
        Dim zeroCostItems As New List(Of String)()
        Dim zeroCostItemIds As New HashSet(Of Long)()

        For Each line As DataRow In lines.Rows
            Dim itemCost As Decimal = SafeDec(line("ItemCost"))
            Dim itemId As Long = Convert.ToInt64(SafeDec(line("ItemID")))
            ' A zero or negative cost counts per line, while names are collected per distinct
            ' item, up to eight. Add runs before the Count test, so ids keep being tracked after
            ' the name list is full. For example, 10 zero-cost lines across 3 items report 10
            ' lines and 3 names.
            If itemCost <= 0D Then
                zeroCost += 1
                If zeroCostItemIds.Add(itemId) AndAlso zeroCostItems.Count < 8 Then
                    zeroCostItems.Add(SafeString(line("ItemName")))
                End If
            End If
            If Math.Abs(SafeDec(line("MovementAfterCount"))) > 0.0001D Then changedAfterCount += 1
            ' A line with a positive shortage or surplus but a non-positive AljardQema is a
            ' difference that will be posted with no financial value.
            If SafeDec(line(FilterAjez)) > 0D OrElse SafeDec(line(FilterZyada)) > 0D Then
                If SafeDec(line("AljardQema")) <= 0D Then valuelessAdjustments += 1
            End If
        Next

        Dim warnings As New List(Of String)()
        ' Names are joined with the Arabic comma. If no names were collected, the sentence ends
        ' with a period instead of a list.
        If zeroCost > 0 Then
            Dim itemNames As String = String.Join("، ", zeroCostItems.ToArray())
            warnings.Add("تكلفة صفرية في " & zeroCost.ToString(System.Globalization.CultureInfo.InvariantCulture) &
                         " سطر" & If(itemNames = "", ".", ": " & itemNames & "."))
        End If
        If valuelessAdjustments > 0 Then warnings.Add("سيتم ترحيل " & valuelessAdjustments.ToString(System.Globalization.CultureInfo.InvariantCulture) & " فرق مخزني بلا قيمة مالية.")
        If changedAfterCount > 0 Then warnings.Add("توجد حركة مخزنية بعد العد في " & changedAfterCount.ToString(System.Globalization.CultureInfo.InvariantCulture) & " سطر، وقد تم ترحيل العد إلى الرصيد الحالي.")
        Return String.Join(Environment.NewLine, warnings.ToArray())
    End Function

    ''' <summary>
    ''' True as soon as any line has a positive shortage or surplus together with a positive
    ''' AljardQema. These are the same criteria the warning builder uses for valueless differences,
    ''' with the value test reversed.
    ''' </summary>
    Private Shared Function HasValuedAdjustmentLines(lines As DataTable) As Boolean
        For Each line As DataRow In lines.Rows
            If SafeDec(line(FilterAjez)) > 0D OrElse SafeDec(line(FilterZyada)) > 0D Then
                If SafeDec(line("AljardQema")) > 0D Then Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' A header with StopFatoraQaid = 1 always suppresses the entry. Otherwise the TreeJardType
    ''' program setting must be exactly 1, and a missing setting counts as 0.
    ''' </summary>
    Private Shared Function ShouldCreateInventoryQaid(con As SqlClient.SqlConnection,
                                               tx As SqlClient.SqlTransaction,
                                               header As JardSessionHeader) As Boolean
        If header.StopFatoraQaid = 1 Then Return False
        Return LoadProgramSettingInt(con, tx, "TreeJardType", 0) = 1
    End Function

    ''' <summary>
    ''' Sets the inventory account, variance account and currency all together or not at all.
    ''' Callers can treat inventoryTreeId = 0 as "no entry accounts".
    ''' </summary>
    Private Shared Sub CaptureCountAccountProof(con As SqlClient.SqlConnection,
                                         tx As SqlClient.SqlTransaction,
                                         header As JardSessionHeader,
                                         ByRef inventoryTreeId As Long,
                                         ByRef varianceTreeId As Long,
                                         ByRef currId As Long)

        ' Outputs are zeroed first so that every early Return below leaves all three at zero.
        inventoryTreeId = 0L
        varianceTreeId = 0L
        currId = 0L

        ' Treat zero/missing/invalid account settings as "unselected" so saving
        ' the memo is not blocked. If an account is selected, it must resolve to
        ' a real tree account.
        Try
            If Not ShouldCreateInventoryQaid(con, tx, header) Then Return
            Dim newTreeId As Long = ResolveAdjustmentAccountId(con, tx, header)
            Dim storeTreeId As Long = LoadStoreTreeId(con, tx, CInt(header.StoreID))
            ' The adjustment account must be positive and different from the store's account, and
            ' both must exist in the account tree. Otherwise no accounts are captured.
            If newTreeId <= 0 OrElse storeTreeId <= 0 OrElse newTreeId = storeTreeId Then Return
            If Not TreeAccountExists(con, tx, newTreeId) OrElse Not TreeAccountExists(con, tx, storeTreeId) Then Return

            ' A non-positive default currency also leaves all outputs at zero.
            Dim newCurrId As Integer = GetDefaultCurrencyId()
            If newCurrId <= 0 Then Return
            ' The store's account becomes the inventory side and the resolved adjustment account
            ' becomes the variance side.
            inventoryTreeId = storeTreeId
            varianceTreeId = newTreeId
            currId = newCurrId
        Catch
            ' Any exception during resolution is absorbed and reported as "no accounts" rather
            ' than propagated.
            inventoryTreeId = 0L
            varianceTreeId = 0L
            currId = 0L
        End Try
    End Sub

End Class
