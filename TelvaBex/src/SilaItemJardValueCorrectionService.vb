' Finds stock-count lines whose recorded value equals quantity times a unit cost that already
' includes the UnitKmia factor, and treats quantity times the base cost as the correct value. It
' lists those lines for review and posts a balancing journal that reverses the excess.
' LoadAuditRows and CreateCorrection both build on the Suspect CTE from SuspectSql, so the audit
' grid and the posted amounts follow one rule. CreateCorrection does its checks, totals and
' inserts in one serializable transaction, then refreshes account balances after commit. A
' TblItemJardValueCorrection row marks a document as corrected; the audit status and the duplicate
' check both read it.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' Holds only Shared members; the private constructor keeps it from being instantiated.
''' </summary>
Public NotInheritable Class SilaItemJardValueCorrectionService
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Runs with no transaction and returns every suspect line, left-joined to any non-deleted
    ''' correction for its document. Because a correction is stored per document, all lines of a
    ''' corrected document show as corrected. The status CASE takes the first branch that matches,
    ''' in the same order CreateCorrection checks. Its account test only requires that both accounts
    ''' appear on the source entry; it is looser than ValidateOriginalAccounts.
    ''' </summary>
    Public Shared Function LoadAuditRows() As DataTable
        SilaItemJardMemoService.EnsureSchema()
        EnsurePermission(requireEnabled:=True)
        Using con As New SqlConnection(ConnectionString())
            con.Open()
            Return Query(con, Nothing,
                         SuspectSql() & vbLf &
                         "SELECT x.FatoraID,x.DocumentType,x.JardDocumentType,x.DocumentNo,x.DocumentDate,x.SheetName,x.StoreName,x.ItemID,x.ItemName,x.UnitName,x.UnitKmia," & vbLf &
                         "       x.BaseItemCost,x.RecordedItemCost,x.RecordedValue,x.CorrectValue,x.DifferenceValue,x.SourceQaidID," & vbLf &
                         "       ISNULL(c.CorrectionQaidID,0) CorrectionQaidID," & vbLf &
                         "       CASE WHEN c.JardValueCorrectionID IS NOT NULL THEN N'تم التصحيح'" & vbLf &
                         "            WHEN x.SourceQaidID<=0 THEN N'مراجعة يدوية - لا يوجد قيد أصلي'" & vbLf &
                         "            WHEN x.StoreTreeID<=0 OR x.AdjustmentTreeID<=0 THEN N'مراجعة يدوية - الحسابات ناقصة'" & vbLf &
                         "            WHEN x.AccountsMatched=0 THEN N'مراجعة يدوية - حسابات القيد لا تطابق المستند'" & vbLf &
                         "            ELSE N'جاهز للتصحيح' END CorrectionStatus" & vbLf &
                         "FROM Suspect x" & vbLf &
                         "LEFT JOIN dbo.TblItemJardValueCorrection c ON c.FatoraID=x.FatoraID AND c.DocumentType=x.DocumentType AND ISNULL(c.Del,0)<>1" & vbLf &
                         "ORDER BY x.DocumentDate DESC,x.FatoraID DESC,x.ItemName")
        End Using
    End Function

    Public Shared Function CreateCorrection(fatoraId As Long, documentType As Long) As VelratoItemJardValueCorrectionResult
        ' Non-positive keys are rejected before any schema, permission or database work.
        If fatoraId <= 0 OrElse documentType <= 0 Then Throw New Exception("اختر مستند جرد مشتبهاً أولاً.")
        SilaItemJardMemoService.EnsureSchema()
        EnsurePermission(requireEnabled:=True)

        Dim result As New VelratoItemJardValueCorrectionResult With {.FatoraID = fatoraId, .DocumentType = documentType}

        Using con As New SqlConnection(ConnectionString())
            con.Open()
            ' Serializable isolation together with UPDLOCK,HOLDLOCK on every read makes two users
            ' correcting the same document run one after the other. The second waits, then finds
            ' the first one's correction row and throws.
            Using tx As SqlTransaction = con.BeginTransaction(IsolationLevel.Serializable)
                Try
                    ' Correction rows marked Del=1 are ignored, so deleting a correction allows
                    ' the document to be corrected again.
                    If ToLong(Scalar(con, tx,
                                     "SELECT TOP(1) JardValueCorrectionID FROM dbo.TblItemJardValueCorrection WITH (UPDLOCK,HOLDLOCK) WHERE FatoraID=@fatora_id AND DocumentType=@document_type AND ISNULL(Del,0)<>1",
                                     New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = fatoraId},
                                     New SqlParameter("@document_type", SqlDbType.BigInt) With {.Value = documentType})) > 0 Then
                        Throw New Exception("تم تسجيل تصحيح مالي لهذا المستند مسبقاً، ولا يمكن تكراره.")
                    End If

                    ' Locks the document header. The inner join keeps only sheets whose
                    ' DocumentType is 7 or 24, so any other document reads as not found.
                    ' AdjustmentTreeID falls back to the first TblTreeStatic row when the sheet's
                    ' own account is 0 or NULL.
                    Dim fatoraDt As DataTable = Query(con, tx,
                        vbLf &
                        "SELECT TOP(1) f.FatoraID,f.DocumentType,ISNULL(f.DocumentNo,N'') DocumentNo,f.DocumentDate,ISNULL(f.QaidID,0) SourceQaidID," & vbLf &
                        "       ISNULL(f.TreeCostID,0) TreeCostID,ISNULL(f.StoreID,0) StoreID,ISNULL(s.SheetName,N'') SheetName," & vbLf &
                        "       ISNULL(st.StoreTreeID,0) StoreTreeID," & vbLf &
                        "       ISNULL(NULLIF(s.TreeID_AjezFaiedStore,0),(SELECT TOP(1) ISNULL(TreeID_AjezFaiedStore,0) FROM dbo.TblTreeStatic)) AdjustmentTreeID" & vbLf &
                        "FROM dbo.TblFatora f WITH (UPDLOCK,HOLDLOCK)" & vbLf &
                        "INNER JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType AND s.DocumentType IN(7,24)" & vbLf &
                        "LEFT JOIN dbo.TblStore st ON st.StoreID=f.StoreID" & vbLf &
                        "WHERE f.FatoraID=@fatora_id AND f.DocumentType=@document_type AND ISNULL(f.Del,0)<>1",
                        New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = fatoraId},
                        New SqlParameter("@document_type", SqlDbType.BigInt) With {.Value = documentType})
                    If fatoraDt.Rows.Count = 0 Then Throw New Exception("مستند الجرد غير موجود.")
                    Dim d As DataRow = fatoraDt.Rows(0)
                    result.SourceQaidID = DataLong(d, "SourceQaidID")
                    Dim storeTreeId As Long = DataLong(d, "StoreTreeID")
                    Dim adjustmentTreeId As Long = DataLong(d, "AdjustmentTreeID")
                    ' These refusals match the manual-review statuses in LoadAuditRows, so a
                    ' document shown as ready should pass them unless the data changed meanwhile.
                    If result.SourceQaidID <= 0 Then Throw New Exception("المستند لا يحتوي قيداً مالياً أصلياً؛ يتطلب مراجعة يدوية.")
                    If storeTreeId <= 0 OrElse adjustmentTreeId <= 0 Then Throw New Exception("تعذر تحديد حساب المخزن أو حساب العجز والفائض.")
                    ValidateOriginalAccounts(con, tx, result.SourceQaidID, storeTreeId, adjustmentTreeId)

                    ' Totals are recomputed inside the locked transaction rather than taken from
                    ' the grid, so a document edited since it was listed is caught. An aggregate
                    ' without GROUP BY always returns one row, with zeros when no line still
                    ' matches, so the difference threshold below is the test that actually
                    ' decides.
                    Dim totals As DataTable = Query(con, tx,
                        SuspectSql() & vbLf &
                        "SELECT ISNULL(SUM(RecordedValue),0) ActualValue,ISNULL(SUM(CorrectValue),0) CorrectValue," & vbLf &
                        "       ISNULL(SUM(DifferenceValue),0) DifferenceValue," & vbLf &
                        "       ISNULL(SUM(CASE WHEN KmiaPay>0 THEN DifferenceValue ELSE 0 END),0) ShortageDifference," & vbLf &
                        "       ISNULL(SUM(CASE WHEN KmiaShra>0 THEN DifferenceValue ELSE 0 END),0) SurplusDifference" & vbLf &
                        "FROM Suspect WHERE FatoraID=@fatora_id AND DocumentType=@document_type",
                        New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = fatoraId},
                        New SqlParameter("@document_type", SqlDbType.BigInt) With {.Value = documentType})
                    If totals.Rows.Count = 0 OrElse DataDecimal(totals.Rows(0), "DifferenceValue") <= 0.0001D Then
                        Throw New Exception("لم يعد المستند يطابق نمط تضخيم تكلفة الوحدة المعروف.")
                    End If
                    result.ActualValue = DataDecimal(totals.Rows(0), "ActualValue")
                    result.CorrectValue = DataDecimal(totals.Rows(0), "CorrectValue")
                    result.DifferenceValue = DataDecimal(totals.Rows(0), "DifferenceValue")
                    ' Lines are split by which quantity is positive. Example: CurrSar 2, CurrSarf
                    ' 0 (read as 1), UnitKmia 12, ItemCost 24, KmiaPay 5, KmiaShra 0, Sum 120
                    ' gives CorrectValue 5*2=10 and DifferenceValue 110, all of it counted as
                    ' shortage.
                    Dim shortageDifference As Decimal = DataDecimal(totals.Rows(0), "ShortageDifference")
                    Dim surplusDifference As Decimal = DataDecimal(totals.Rows(0), "SurplusDifference")

                    ' Now is taken once, so the header and the correction row carry the same date
                    ' and time.
                    Dim now As Date = DateTime.Now
                    ' The header's QaidID comes back through InsertRow's output column. The entry
                    ' is dated today rather than at the document date, and SaveTime is a 24-hour
                    ' invariant-culture string.
                    result.CorrectionQaidID = System.Convert.ToInt64(ToDecimal(InsertRow(con, tx, "TblQaidNo", New Dictionary(Of String, Object) From {
                        {"DocumentNo", System.Convert.ToString(d("DocumentNo"), CultureInfo.InvariantCulture)},
                        {"DocumentType", documentType},
                        {"DocumentID", fatoraId},
                        {"DocumentDate", now.Date},
                        {"QaidDate", now.Date},
                        {"QaidNote", "تصحيح قيمة " & System.Convert.ToString(d("SheetName"), CultureInfo.CurrentCulture) & " رقم " & System.Convert.ToString(d("DocumentNo"), CultureInfo.CurrentCulture)},
                        {"SaveUser", CurrentUserNo()},
                        {"SaveDate", now.Date},
                        {"SaveTime", now.ToString("HH:mm:ss", CultureInfo.InvariantCulture)},
                        {"DocumentWait", 0},
                        {"Del", 0},
                        {"QaidDon", 0}
                    }, "QaidID")))

                    ' Each pair writes the same amount to ma on one account and to da on the
                    ' other, so the journal balances. In the example above, 110 goes to ma on the
                    ' store account and 110 to da on the adjustment account.
                    If shortageDifference > 0D Then
                        InsertQaidRow(con, tx, result.CorrectionQaidID, documentType, fatoraId, storeTreeId, DataLong(d, "TreeCostID"), shortageDifference, 0D, "عكس تضخيم قيمة عجز الجرد")
                        InsertQaidRow(con, tx, result.CorrectionQaidID, documentType, fatoraId, adjustmentTreeId, DataLong(d, "TreeCostID"), 0D, shortageDifference, "عكس تضخيم قيمة عجز الجرد")
                    End If
                    ' Surplus runs in the opposite direction to shortage: ma on the adjustment
                    ' account and da on the store account.
                    If surplusDifference > 0D Then
                        InsertQaidRow(con, tx, result.CorrectionQaidID, documentType, fatoraId, adjustmentTreeId, DataLong(d, "TreeCostID"), surplusDifference, 0D, "عكس تضخيم قيمة زيادة الجرد")
                        InsertQaidRow(con, tx, result.CorrectionQaidID, documentType, fatoraId, storeTreeId, DataLong(d, "TreeCostID"), 0D, surplusDifference, "عكس تضخيم قيمة زيادة الجرد")
                    End If

                    ' This marker row is what later makes the duplicate check and the audit status
                    ' treat the document as corrected. The empty output column means no ID is read
                    ' back.
                    InsertRow(con, tx, "TblItemJardValueCorrection", New Dictionary(Of String, Object) From {
                        {"FatoraID", fatoraId},
                        {"DocumentType", documentType},
                        {"SourceQaidID", result.SourceQaidID},
                        {"CorrectionQaidID", result.CorrectionQaidID},
                        {"ActualValue", result.ActualValue},
                        {"CorrectValue", result.CorrectValue},
                        {"DifferenceValue", result.DifferenceValue},
                        {"CorrectionStatus", "Corrected"},
                        {"Note", "قيد مالي تصحيحي فقط دون تعديل حركة المخزون أو المستند التاريخي."},
                        {"SaveUser", CurrentUserNo()},
                        {"SaveDate", now.Date},
                        {"SaveTime", now.ToString("HH:mm:ss", CultureInfo.InvariantCulture)},
                        {"Del", 0}
                    }, "")

                    ' Nothing is committed until the header, all entry lines and the marker row
                    ' have been inserted.
                    tx.Commit()
                Catch ex As Exception
                    ' A failing rollback is swallowed so that Throw rethrows the original
                    ' exception with its stack.
                    Try : tx.Rollback() : Catch : End Try
                    Throw
                End Try
            End Using
        End Using

        ' The balance refresh runs after commit and outside the transaction. If it fails, the
        ' correction stays posted and the error is returned only as WarningMessage.
        Try
            TelvaBexModule.SetTreeMelsavelByQaidSync(result.CorrectionQaidID)
        Catch ex As Exception
            result.WarningMessage = "تم إنشاء قيد التصحيح بنجاح، لكن تعذر تحديث أرصدة الحسابات تلقائياً: " & ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns only a CTE. The leading semicolon lets it start a batch safely, and the caller must
    ''' append a SELECT that reads Suspect and supplies any parameters. A line qualifies when its
    ''' document is neither deleted nor waiting, JardCalcVersion is below 2 and UnitKmia exceeds 1.
    ''' ItemCost must be within 0.011 of base cost times UnitKmia, Sum within 0.011 of quantity
    ''' times ItemCost, and the rounded excess must be positive. A CurrSarf of zero or NULL counts
    ''' as 1.
    ''' </summary>
    Private Shared Function SuspectSql() As String
        Return ";WITH Suspect AS (" & vbLf &
               "SELECT h.FatoraID,h.DocumentType,s.DocumentType JardDocumentType,f.DocumentNo,f.DocumentDate,s.SheetName,st.StoreName,h.ItemID,h.ItemName," & vbLf &
               "       ISNULL(u.UnitName,N'') UnitName,ISNULL(NULLIF(h.UnitKmia,0),1) UnitKmia," & vbLf &
               "       CAST(ISNULL(h.CurrSar,0)*ISNULL(NULLIF(h.CurrSarf,0),1) AS decimal(18,3)) BaseItemCost," & vbLf &
               "       CAST(ISNULL(h.ItemCost,0) AS decimal(18,3)) RecordedItemCost," & vbLf &
               "       CAST(ISNULL(h.[Sum],0) AS decimal(18,3)) RecordedValue," & vbLf &
               "       CAST(ROUND(ABS(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0))*ISNULL(h.CurrSar,0)*ISNULL(NULLIF(h.CurrSarf,0),1),3) AS decimal(18,3)) CorrectValue," & vbLf &
               "       CAST(ROUND(ISNULL(h.[Sum],0)-ABS(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0))*ISNULL(h.CurrSar,0)*ISNULL(NULLIF(h.CurrSarf,0),1),3) AS decimal(18,3)) DifferenceValue," & vbLf &
               "       ISNULL(h.KmiaPay,0) KmiaPay,ISNULL(h.KmiaShra,0) KmiaShra,ISNULL(f.QaidID,0) SourceQaidID," & vbLf &
               "       ISNULL(st.StoreTreeID,0) StoreTreeID," & vbLf &
               "       ISNULL(NULLIF(s.TreeID_AjezFaiedStore,0),(SELECT TOP(1) ISNULL(TreeID_AjezFaiedStore,0) FROM dbo.TblTreeStatic)) AdjustmentTreeID," & vbLf &
               "       CASE WHEN ISNULL(f.QaidID,0)>0 AND EXISTS(SELECT 1 FROM dbo.TblQaid q WHERE q.QaidID=f.QaidID AND q.TreeID=st.StoreTreeID)" & vbLf &
               "                  AND EXISTS(SELECT 1 FROM dbo.TblQaid q WHERE q.QaidID=f.QaidID AND q.TreeID=ISNULL(NULLIF(s.TreeID_AjezFaiedStore,0),(SELECT TOP(1) ISNULL(TreeID_AjezFaiedStore,0) FROM dbo.TblTreeStatic)))" & vbLf &
               "            THEN 1 ELSE 0 END AccountsMatched" & vbLf &
               "FROM dbo.TblFatoraHaraka h" & vbLf &
               "INNER JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType" & vbLf &
               "INNER JOIN dbo.TblSheet s ON s.SheetID=h.DocumentType AND s.DocumentType IN(7,24)" & vbLf &
               "LEFT JOIN dbo.TblStore st ON st.StoreID=h.StoreID" & vbLf &
               "LEFT JOIN dbo.TblUnity u ON u.UnitID=h.UnitID" & vbLf &
               "WHERE ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,0)<>1" & vbLf &
               "  AND ISNULL(h.JardCalcVersion,0)<2 AND ISNULL(h.UnitKmia,1)>1.0001" & vbLf &
               "  AND ABS(ISNULL(h.ItemCost,0)-(ISNULL(h.CurrSar,0)*ISNULL(NULLIF(h.CurrSarf,0),1)*ISNULL(h.UnitKmia,1)))<=0.011" & vbLf &
               "  AND ABS(ISNULL(h.[Sum],0)-(ABS(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0))*ISNULL(h.ItemCost,0)))<=0.011" & vbLf &
               "  AND ROUND(ISNULL(h.[Sum],0)-ABS(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0))*ISNULL(h.CurrSar,0)*ISNULL(NULLIF(h.CurrSarf,0),1),3)>0.0001" & vbLf &
               ")"
    End Function
    ''' <summary>
    ''' Requires every non-deleted line of the source entry to sit on one of the two accounts and
    ''' both accounts to appear. If the store and adjustment accounts are the same, the distinct
    ''' count can be at most 1, so validation fails.
    ''' </summary>
    Private Shared Sub ValidateOriginalAccounts(con As SqlConnection, tx As SqlTransaction, qaidId As Long, storeTreeId As Long, adjustmentTreeId As Long)
        Dim invalidRows As Long = ToLong(Scalar(con, tx,
                                                "SELECT COUNT(1) FROM dbo.TblQaid WITH (UPDLOCK,HOLDLOCK) WHERE QaidID=@qaid_id AND ISNULL(Del,0)<>1 AND TreeID NOT IN(@store_tree,@adjustment_tree)",
                                                New SqlParameter("@qaid_id", SqlDbType.BigInt) With {.Value = qaidId},
                                                New SqlParameter("@store_tree", SqlDbType.BigInt) With {.Value = storeTreeId},
                                                New SqlParameter("@adjustment_tree", SqlDbType.BigInt) With {.Value = adjustmentTreeId}))
        Dim matchedRows As Long = ToLong(Scalar(con, tx,
                                                "SELECT COUNT(DISTINCT TreeID) FROM dbo.TblQaid WITH (UPDLOCK,HOLDLOCK) WHERE QaidID=@qaid_id AND ISNULL(Del,0)<>1 AND TreeID IN(@store_tree,@adjustment_tree)",
                                                New SqlParameter("@qaid_id", SqlDbType.BigInt) With {.Value = qaidId},
                                                New SqlParameter("@store_tree", SqlDbType.BigInt) With {.Value = storeTreeId},
                                                New SqlParameter("@adjustment_tree", SqlDbType.BigInt) With {.Value = adjustmentTreeId}))
        If invalidRows > 0 OrElse matchedRows <> 2 Then
            Throw New Exception("حسابات القيد الأصلي لا تطابق حساب المخزن وحساب العجز والفائض؛ تتطلب الحالة مراجعة يدوية.")
        End If
    End Sub
    ''' <summary>
    ''' Writes the same amounts to the currency and base columns with CurrSarf 1, in the program
    ''' currency.
    ''' </summary>
    Private Shared Sub InsertQaidRow(con As SqlConnection, tx As SqlTransaction, qaidId As Long, documentType As Long, documentId As Long,
                                     treeId As Long, treeCostId As Long, ma As Decimal, da As Decimal, note As String)
        InsertRow(con, tx, "TblQaid", New Dictionary(Of String, Object) From {
            {"QaidID", qaidId},
            {"DocumentType", documentType},
            {"DocumentID", documentId},
            {"TreeID", treeId},
            {"TreeCostID", treeCostId},
            {"Currma", ma},
            {"Currda", da},
            {"ma", ma},
            {"da", da},
            {"DocumentWait", 0},
            {"Note", note},
            {"RecNote", note},
            {"CurrID", CurrencyID()},
            {"CurrSarf", 1D},
            {"Del", 0}
        }, "")
    End Sub

    ''' <summary>
    ''' Only a stored value of exactly 1 passes. A missing user row, a missing column or a NULL
    ''' value all read as 0 and throw when requireEnabled is set.
    ''' </summary>
    Private Shared Sub EnsurePermission(requireEnabled As Boolean)
        Dim enabled As Long = 0
        If TelvaBexModule.UserDr IsNot Nothing AndAlso TelvaBexModule.UserDr.Table IsNot Nothing AndAlso TelvaBexModule.UserDr.Table.Columns.Contains("BarItemJardValueCorrection") Then
            enabled = ToLong(TelvaBexModule.UserDr("BarItemJardValueCorrection"))
        End If
        If requireEnabled AndAlso enabled <> 1 Then Throw New Exception("ليست لديك صلاحية إنشاء قيد تصحيح قيم الجرد.")
    End Sub

    ''' <summary>
    ''' Inserts only the dictionary keys that exist as columns in the target table; other keys are
    ''' dropped silently. The named output column's inserted value is returned, or Nothing when no
    ''' output column is requested or the table lacks it.
    ''' </summary>
    Private Shared Function InsertRow(con As SqlConnection, tx As SqlTransaction, tableName As String, values As IDictionary(Of String, Object), outputColumn As String) As Object
        Dim existingColumns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' Columns are looked up by TABLE_NAME alone, with no schema filter.
        Using cmd As New SqlCommand("SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@name", con, tx)
            cmd.Parameters.Add(New SqlParameter("@name", SqlDbType.NVarChar) With {.Value = tableName})
            Using reader As SqlDataReader = cmd.ExecuteReader()
                While reader.Read()
                    existingColumns.Add(System.Convert.ToString(reader(0), CultureInfo.InvariantCulture))
                End While
            End Using
        End Using
        Dim columns As New List(Of String)
        Dim parameters As New List(Of String)
        Dim sqlParameters As New List(Of SqlParameter)
        Dim index As Integer = 0
        For Each item In values
            If existingColumns.Contains(item.Key) Then
                Dim parameterName As String = "@p" & index.ToString(CultureInfo.InvariantCulture)
                columns.Add("[" & item.Key.Replace("]", "]]") & "]")
                parameters.Add(parameterName)
                ' Nothing becomes DBNull, and each parameter's SQL type is inferred from its .NET
                ' value.
                sqlParameters.Add(New SqlParameter(parameterName, If(item.Value Is Nothing, DBNull.Value, item.Value)))
                index += 1
            End If
        Next
        Dim outputRequested As Boolean = outputColumn <> "" AndAlso existingColumns.Contains(outputColumn)
        ' OUTPUT goes INTO a table variable, which SQL Server accepts even when the target table
        ' has triggers, unlike a bare OUTPUT clause.
        Dim sql As String = If(outputRequested, "DECLARE @silaInsertedIds TABLE([ID] bigint); ", "") &
                            "INSERT INTO [" & tableName & "](" & String.Join(",", columns.ToArray()) & ") "
        If outputRequested Then sql &= "OUTPUT INSERTED.[" & outputColumn.Replace("]", "]]") & "] INTO @silaInsertedIds([ID]) "
        sql &= "VALUES(" & String.Join(",", parameters.ToArray()) & ");"
        If outputRequested Then sql &= " SELECT [ID] FROM @silaInsertedIds;"
        Using cmd As New SqlCommand(sql, con, tx)
            cmd.Parameters.AddRange(sqlParameters.ToArray())
            ' ExecuteScalar returns the first column of the first row, which is the single
            ' inserted ID.
            If outputRequested Then Return cmd.ExecuteScalar()
            cmd.ExecuteNonQuery()
        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' Fills a DataTable from the command. The transaction may be Nothing, as in LoadAuditRows.
    ''' </summary>
    Private Shared Function Query(con As SqlConnection, tx As SqlTransaction, sql As String, ParamArray parameters() As SqlParameter) As DataTable
        Dim dt As New DataTable
        Using cmd As New SqlCommand(sql, con, tx)
            If parameters IsNot Nothing Then cmd.Parameters.AddRange(parameters)
            Using adp As New SqlDataAdapter(cmd)
                adp.Fill(dt)
            End Using
        End Using
        Return dt
    End Function

    Private Shared Function Scalar(con As SqlConnection, tx As SqlTransaction, sql As String, ParamArray parameters() As SqlParameter) As Object
        Using cmd As New SqlCommand(sql, con, tx)
            If parameters IsNot Nothing Then cmd.Parameters.AddRange(parameters)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Shared Function ConnectionString() As String
        Return TelvaBexModule.OBJ.SQLconn.ConnectionString
    End Function

    Private Shared Function CurrentUserNo() As Long
        ' The user value is converted through OBJ.ToDec, then CLng.
        Return CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.User, Nothing))
    End Function

    Private Shared Function CurrencyID() As Long
        ' Falls back to currency 1 when the program row or its CurrID column cannot be read.
        Try : Return ToLong(TelvaBexModule.ProgDr("CurrID")) : Catch : Return 1 : End Try
    End Function

    Private Shared Function DataLong(row As DataRow, name As String) As Long
        ' A missing column yields 0 instead of an exception, so the callers' <=0 checks treat it
        ' as absent.
        If Not row.Table.Columns.Contains(name) Then Return 0
        Return ToLong(row(name))
    End Function

    Private Shared Function DataDecimal(row As DataRow, name As String) As Decimal
        If Not row.Table.Columns.Contains(name) Then Return 0D
        Return ToDecimal(row(name))
    End Function

    Private Shared Function ToLong(value As Object) As Long
        ' Truncates toward zero, so 2.9 becomes 2 and -2.9 becomes -2; values beyond the Long
        ' range make Convert.ToInt64 throw.
        Return System.Convert.ToInt64(Math.Truncate(ToDecimal(value)))
    End Function

    ''' <summary>
    ''' Tries the invariant culture first, then the current culture. Null, DBNull and text that
    ''' neither culture can parse all give 0; a bit column's Boolean gives 1 or 0.
    ''' </summary>
    Private Shared Function ToDecimal(value As Object) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0D
        If TypeOf value Is Boolean Then Return If(CBool(value), 1D, 0D)
        Dim result As Decimal
        ' NumberStyles.Any also accepts thousands separators, currency symbols and parentheses.
        ' Under a culture using a comma as decimal separator, "1.5" still parses as 1.5 in this
        ' first pass.
        If Decimal.TryParse(System.Convert.ToString(value, CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, result) Then Return result
        If Decimal.TryParse(System.Convert.ToString(value, CultureInfo.CurrentCulture), NumberStyles.Any, CultureInfo.CurrentCulture, result) Then Return result
        Return 0D
    End Function
End Class
