' Loads one invoice (TblFatora) and its sheet (TblSheet) settings into a
' SilaInvoiceApprovalContext, decides from that context whether a qaid should be posted, and makes
' sure a TblQaidNo header exists for it. Every query runs on the caller's connection and
' transaction. The UPDLOCK, HOLDLOCK hint keeps the invoice row locked until that transaction
' ends. EnsureApprovalQaidNo works from the context built by LoadApprovalContextForUpdate. It
' either refreshes the header the invoice already points to, or deletes stale rows, inserts a new
' header and writes its id back to TblFatora. Both paths then copy the invoice's ShiftID onto the
' header when the schema has that column.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaInvoiceEntryService

    ''' <summary>
    ''' Returns Nothing when no invoice matches the id and sheet, or when the match is marked Del=1.
    ''' Otherwise it fills a context with amounts in the invoice currency, the local cost total,
    ''' posting accounts and the flags that ShouldCreateInvoiceQaid reads.
    ''' </summary>
    Private Shared Function LoadApprovalContextForUpdate(con As SqlConnection, tx As SqlTransaction, draft As SilaInvoiceApprovalDraft) As SilaInvoiceApprovalContext
        ' ISNULL defaults mean most columns arrive as 0 rather than DBNull. NULLIF turns a zero
        ' CurrSarf into 1, so the later divisions by the rate cannot divide by zero. The
        ' subqueries look only at lines where HideRow is not set. The last two also skip lines
        ' with IsEntajRow=1 and count or take the minimum of each line's store account, falling
        ' back to the header store's account and then to 0.
        Dim sql As String = "SELECT TOP 1
  f.FatoraID,
  f.DocumentNo,
  f.DocumentType,
  ISNULL(f.DocumentWait, 0) AS DocumentWait,
  ISNULL(f.QaidID, 0) AS QaidID,
  f.DocumentDate,
  ISNULL(f.TreeID, 0) AS TreeID,
  ISNULL(f.TreeCostID, 0) AS TreeCostID,
  ISNULL(f.TreeID_2, 0) AS TreeID_2,
  ISNULL(f.StoreID, 0) AS StoreID,
  ISNULL(st.StoreTreeID, 0) AS StoreTreeID,
  ISNULL(f.CurrID, 1) AS CurrID,
  ISNULL(NULLIF(f.CurrSarf, 0), 1) AS CurrSarf,
  ISNULL(f.CurrFatoraTotal, 0) AS CurrFatoraTotal,
  ISNULL(f.CurrFatoraAlkhasm, 0) AS CurrFatoraAlkhasm,
  ISNULL(f.CurrFatoraAlsafy, 0) AS CurrFatoraAlsafy,
  ISNULL(f.FatoraTotal, 0) AS FatoraTotal,
  ISNULL(f.FatoraAlkhasm, 0) AS FatoraAlkhasm,
  ISNULL(f.FatoraAlsafy, 0) AS FatoraAlsafy,
  ISNULL(f.FatoraNote, N'') AS FatoraNote,
  s.SheetName,
  s.DocumentType AS MainFormType,
  ISNULL(s.StopFatoraQaid, 0) AS StopFatoraQaid,
  ISNULL(s.StopFatoraCostSale, 0) AS StopFatoraCostSale,
  ISNULL(s.Fatora_Masrof, 0) AS Fatora_Masrof,
  ISNULL(s.SkipSetItemOrHesabMelsavel, 0) AS SkipSetItemOrHesabMelsavel,
  ISNULL(s.TreeID_TotalPay, 0) AS TreeID_TotalPay,
  ISNULL(s.TreeID_AlKhasmAlMasmoh, 0) AS TreeID_AlKhasmAlMasmoh,
  ISNULL(s.TreeID_CostSale, 0) AS TreeID_CostSale,
  ISNULL(s.TreeID_TotalShra, 0) AS TreeID_TotalShra,
  ISNULL(s.TreeID_AlKhasmAlMoktasab, 0) AS TreeID_AlKhasmAlMoktasab,
  ISNULL(s.TreeID_AlKhasmAlMoktasab1, 0) AS TreeID_AlKhasmAlMoktasab1,
  ISNULL(s.TreeID_MardodPay, 0) AS TreeID_MardodPay,
  ISNULL(s.TreeID_MardodShra, 0) AS TreeID_MardodShra,
  ISNULL(fst.StoreTreeID, 0) AS FromStoreTreeID,
  ISNULL(tst.StoreTreeID, 0) AS ToStoreTreeID,
  (SELECT ISNULL(SUM(ISNULL(h.ItemCost, 0) * ISNULL(h.Kmia, 0)), 0)
     FROM TblFatoraHaraka h
     WHERE h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType AND ISNULL(h.HideRow, 0) = 0) AS FatoraTotalCost,
  (SELECT COUNT(DISTINCT ISNULL(COALESCE(ls.StoreTreeID, hs.StoreTreeID), 0))
     FROM TblFatoraHaraka h
     LEFT JOIN TblStore ls ON ls.StoreID = h.StoreID
     LEFT JOIN TblStore hs ON hs.StoreID = f.StoreID
     WHERE h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType AND ISNULL(h.HideRow, 0) = 0 AND ISNULL(h.IsEntajRow, 0) <> 1) AS StockAccountCount,
  (SELECT MIN(ISNULL(COALESCE(ls.StoreTreeID, hs.StoreTreeID), 0))
     FROM TblFatoraHaraka h
     LEFT JOIN TblStore ls ON ls.StoreID = h.StoreID
     LEFT JOIN TblStore hs ON hs.StoreID = f.StoreID
     WHERE h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType AND ISNULL(h.HideRow, 0) = 0 AND ISNULL(h.IsEntajRow, 0) <> 1) AS StockAccountMin
FROM TblFatora f WITH (UPDLOCK, HOLDLOCK)
JOIN TblSheet s ON f.DocumentType = s.SheetID
LEFT JOIN TblStore st ON f.StoreID = st.StoreID
LEFT JOIN TblStore fst ON f.FromStoreID = fst.StoreID
LEFT JOIN TblStore tst ON f.ToStoreID = tst.StoreID
WHERE f.FatoraID = @fatora_id
  AND f.DocumentType = @document_type
  AND ISNULL(f.Del, 0) <> 1"

        Dim dt = ExecuteDataTable(con, tx, sql,
            New SqlParameter("@fatora_id", SqlDbType.Int) With {.Value = draft.FatoraID},
            New SqlParameter("@document_type", SqlDbType.Int) With {.Value = draft.SheetId})

        ' A missing or deleted invoice yields Nothing, and no further queries run.
        If dt.Rows.Count = 0 Then Return Nothing
        Dim r = dt.Rows(0)
        ' This row is passed, together with the invoice row, to ReadTreeSetting for each sheet
        ' account id below.
        Dim treeStatic As DataRow = LoadTreeStaticRow(con, tx)

        Dim ctx As New SilaInvoiceApprovalContext()
        ctx.FatoraID = ReadInt(r, "FatoraID")
        ctx.DocumentNo = ReadString(r, "DocumentNo")
        ctx.SheetId = ReadInt(r, "DocumentType")
        ctx.SheetName = ReadString(r, "SheetName")
        ctx.MainFormType = ReadInt(r, "MainFormType")
        ctx.DocumentWait = ReadInt(r, "DocumentWait")
        ctx.QaidID = ReadInt(r, "QaidID")
        ctx.AccountId = ReadInt(r, "TreeID")
        ctx.TreeCostID = ReadInt(r, "TreeCostID")
        ctx.StoreId = ReadInt(r, "StoreID")
        ctx.StoreTreeID = ReadInt(r, "StoreTreeID")
        ctx.StockAccountCount = ReadInt(r, "StockAccountCount")
        ctx.StockAccountMin = ReadInt(r, "StockAccountMin")
        ctx.CurrID = ReadInt(r, "CurrID")
        ' The SQL only replaces NULL, so a stored zero or negative currency id is forced to 1
        ' here.
        If ctx.CurrID <= 0 Then ctx.CurrID = 1
        ctx.CurrSarf = ToDecimal(r("CurrSarf"))
        ' A negative rate survives the SQL's NULLIF, so any rate at or below zero is reset to 1
        ' here.
        If ctx.CurrSarf <= 0D Then ctx.CurrSarf = 1D

        ' Currency-side amounts come first. When one is zero, the local amount is divided by the
        ' rate and rounded to 3 places. For example, FatoraTotal 150 at CurrSarf 3.75 gives Total
        ' 40.000.
        ctx.Total = ToDecimal(r("CurrFatoraTotal"))
        ctx.Discount = ToDecimal(r("CurrFatoraAlkhasm"))
        ctx.Net = ToDecimal(r("CurrFatoraAlsafy"))
        If ctx.Total = 0D Then
            Dim localTotal As Decimal = ToDecimal(r("FatoraTotal"))
            If localTotal > 0D Then ctx.Total = Decimal.Round(localTotal / ctx.CurrSarf, 3)
        End If
        If ctx.Discount = 0D Then
            Dim localDiscount As Decimal = ToDecimal(r("FatoraAlkhasm"))
            If localDiscount > 0D Then ctx.Discount = Decimal.Round(localDiscount / ctx.CurrSarf, 3)
        End If
        If ctx.Net = 0D Then
            Dim localNet As Decimal = ToDecimal(r("FatoraAlsafy"))
            If localNet > 0D Then ctx.Net = Decimal.Round(localNet / ctx.CurrSarf, 3)
        End If
        ' Net is derived only when it is still zero and the discount is below the total. For
        ' example, Total 40 and Discount 5 give Net 35. When the discount is equal to or above the
        ' total, Net stays 0.
        If ctx.Net = 0D AndAlso ctx.Total > 0D AndAlso ctx.Discount < ctx.Total Then
            ctx.Net = Decimal.Round(ctx.Total - ctx.Discount, 3)
        End If

        ctx.Note = CleanNote(ReadString(r, "FatoraNote"))
        ' Cost stays in local currency and is not divided by CurrSarf, unlike the three amounts
        ' above.
        ctx.CostTotalLocal = Decimal.Round(ToDecimal(r("FatoraTotalCost")), 3)
        ' When the date is NULL or the column is absent, DocumentDate stays at Date.MinValue and
        ' the next line replaces it with today.
        If r.Table.Columns.Contains("DocumentDate") AndAlso r("DocumentDate") IsNot DBNull.Value Then
            ctx.DocumentDate = Convert.ToDateTime(r("DocumentDate"), CultureInfo.InvariantCulture)
        End If
        If ctx.DocumentDate = Date.MinValue Then ctx.DocumentDate = Date.Now.Date

        ' Each of these sheet switches counts as on only when its stored value is exactly 1.
        ctx.StopFatoraQaid = ReadInt(r, "StopFatoraQaid") = 1
        ctx.StopFatoraCostSale = ReadInt(r, "StopFatoraCostSale") = 1
        ctx.FatoraMasrof = ReadInt(r, "Fatora_Masrof") = 1
        ctx.TreeJardType = LoadProgramSettingInt(con, tx, "TreeJardType", 0)
        ' The skip flag is on when either the program setting or the sheet's own column equals 1.
        ctx.SkipSetItemOrHesabMelsavel = LoadProgramSettingInt(con, tx, "SkipSetItemOrHesabMelsavel", 0) = 1 OrElse ReadInt(r, "SkipSetItemOrHesabMelsavel") = 1
        ctx.TreeID_TotalPay = ReadTreeSetting(r, treeStatic, "TreeID_TotalPay")
        ctx.TreeID_AlKhasmAlMasmoh = ReadTreeSetting(r, treeStatic, "TreeID_AlKhasmAlMasmoh")
        ctx.TreeID_CostSale = ReadTreeSetting(r, treeStatic, "TreeID_CostSale")
        ctx.TreeID_TotalShra = ReadTreeSetting(r, treeStatic, "TreeID_TotalShra")
        ctx.TreeID_AlKhasmAlMoktasab = ReadTreeSetting(r, treeStatic, "TreeID_AlKhasmAlMoktasab")
        ctx.TreeID_AlKhasmAlMoktasab1 = ReadTreeSetting(r, treeStatic, "TreeID_AlKhasmAlMoktasab1")
        ctx.TreeID_MardodPay = ReadTreeSetting(r, treeStatic, "TreeID_MardodPay")
        ctx.TreeID_MardodShra = ReadTreeSetting(r, treeStatic, "TreeID_MardodShra")
        ctx.FromStoreTreeID = ReadInt(r, "FromStoreTreeID")
        ctx.ToStoreTreeID = ReadInt(r, "ToStoreTreeID")

        ' Replace only the main TreeID of expense/sales adjustment rows.
        Dim linkedMainTreeId As Integer = ReadInt(r, "TreeID_2")
        ' For sheets with Fatora_Masrof set and a nonzero TreeID_2, that account replaces one main
        ' account, chosen by form type. Type 1 replaces TotalPay and type 3 replaces MardodPay.
        ' Type 2 replaces TotalShra when TreeJardType is 0, and type 4 replaces MardodShra in that
        ' case. Otherwise types 2 and 4 replace the store account. Other form types keep the sheet
        ' accounts.
        If ctx.FatoraMasrof AndAlso linkedMainTreeId <> 0 Then
            Select Case ctx.MainFormType
                Case 1
                    ctx.TreeID_TotalPay = linkedMainTreeId
                Case 3
                    ctx.TreeID_MardodPay = linkedMainTreeId
                Case 2
                    If ctx.TreeJardType = 0 Then
                        ctx.TreeID_TotalShra = linkedMainTreeId
                    Else
                        ctx.StoreTreeID = linkedMainTreeId
                    End If
                Case 4
                    If ctx.TreeJardType = 0 Then
                        ctx.TreeID_MardodShra = linkedMainTreeId
                    Else
                        ctx.StoreTreeID = linkedMainTreeId
                    End If
            End Select
        End If

        ' Stock shares are built only when the lines' stock accounts differ from the single header
        ' store account. For example, lines on store accounts 501 and 502 give a count of 2. All
        ' lines on 501 with a header StoreTreeID of 500 gives Min 501, which is not 500. When
        ' every line resolves to account 0, the count is 1 and the Min is 0, so no shares are
        ' built.
        If Not ctx.FatoraMasrof AndAlso ctx.TreeJardType = 1 AndAlso
           (ctx.MainFormType = 1 OrElse ctx.MainFormType = 2 OrElse ctx.MainFormType = 3 OrElse
            ctx.MainFormType = 4 OrElse ctx.MainFormType = 6 OrElse ctx.MainFormType = 15 OrElse
            ctx.MainFormType = 16) AndAlso
           (ctx.StockAccountCount > 1 OrElse (ctx.StockAccountMin <> 0 AndAlso ctx.StockAccountMin <> ctx.StoreTreeID)) Then
            ' Types 1 and 3 weigh shares against the local cost total. Types 6, 15 and 16 pass
            ' True and the invoice total converted back to local currency, Total times CurrSarf
            ' rounded to 3 places. Types 2 and 4 use the journal-based split instead. Any other
            ' type leaves StockShares untouched.
            Select Case ctx.MainFormType
                Case 1, 3
                    ctx.StockShares = SilaInvoiceDocumentPostingService.StockAccountSharesByWeight(con, tx, ctx.FatoraID, ctx.SheetId, ctx.StoreId, False, ctx.CostTotalLocal, ctx.CurrSarf)
                Case 6, 15, 16
                    ctx.StockShares = SilaInvoiceDocumentPostingService.StockAccountSharesByWeight(con, tx, ctx.FatoraID, ctx.SheetId, ctx.StoreId, True, Decimal.Round(ctx.Total * ctx.CurrSarf, 3), ctx.CurrSarf)
                Case 2, 4
                    ctx.StockShares = SilaInvoiceDocumentPostingService.StockJournalShares(con, tx, ctx.FatoraID, ctx.SheetId, ctx.MainFormType, ctx.CurrSarf, Decimal.Round(ctx.Total * ctx.CurrSarf, 3))
            End Select
        End If

        ' The permit lookups run only for form types 15/16 and 16 respectively. Every other type
        ' gets False without a query.
        ctx.OrderLinkedPermit = (ctx.MainFormType = 15 OrElse ctx.MainFormType = 16) AndAlso SilaOrderPermitPosting.IsQuantityOnly(con, tx, ctx.SheetId, ctx.FatoraID)
        ctx.AwaitingPricingReceipt = ctx.MainFormType = 16 AndAlso SilaOrderPermitPosting.IsAwaitingPricingReceipt(con, tx, ctx.SheetId, ctx.FatoraID)
        Return ctx
    End Function

    ''' <summary>
    ''' Returns False for a missing context or when the sheet stops qaid posting. Form types 5, 13,
    ''' 17 and 18 never post. Types 6, 10, 15 and 16 post only when TreeJardType is not 0. Every
    ''' remaining case returns True.
    ''' </summary>
    Private Shared Function ShouldCreateInvoiceQaid(ctx As SilaInvoiceApprovalContext) As Boolean
        If ctx Is Nothing Then Return False
        If ctx.StopFatoraQaid Then Return False
        ' Quantity-only permits (15/16) have no price, and a permit left
        ' awaiting amounts has none yet: neither posts a qaid.
        If ctx.OrderLinkedPermit Then Return False
        If ctx.AwaitingPricingReceipt Then Return False
        If ctx.MainFormType = 5 OrElse ctx.MainFormType = 17 OrElse ctx.MainFormType = 13 OrElse ctx.MainFormType = 18 Then Return False
        If ctx.TreeJardType = 0 AndAlso
           (ctx.MainFormType = 6 OrElse ctx.MainFormType = 10 OrElse
            ctx.MainFormType = 15 OrElse ctx.MainFormType = 16) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns the QaidID to post under. An existing header is reused in place. Without one, rows
    ''' linked to this invoice are cleared and a new header is inserted.
    ''' </summary>
    Private Shared Function EnsureApprovalQaidNo(con As SqlConnection, tx As SqlTransaction, ctx As SilaInvoiceApprovalContext, userId As Integer, nowValue As Date) As Integer
        Dim qaidId As Integer = ctx.QaidID
        ' Reuse needs both a positive stored id and a TblQaidNo row that still has it. A stored id
        ' whose row is gone takes the rebuild path below.
        If qaidId > 0 AndAlso QaidNoExists(con, tx, qaidId) Then
            ' QaidDate is set only if the column exists in this database. The reused header is
            ' revived by resetting DocumentWait, Del and QaidDon to 0.
            Dim qaidDateSet As String = If(LoadTableColumns(con, tx, "TblQaidNo").Contains("QaidDate"), "QaidDate=@document_date, ", "")
            ExecuteNonQuery(con, tx,
                "UPDATE TblQaidNo
SET DocumentNo=@document_no,
    DocumentType=@document_type,
    DocumentID=@document_id,
    DocumentDate=@document_date,
    " & qaidDateSet & "QaidNote=@qaid_note,
    SaveDate=@save_date,
    SaveTime=@save_time,
    SaveUser=@save_user,
    DocumentWait=0,
    Del=0,
    QaidDon=0
WHERE QaidID=@qaid_id",
                New SqlParameter("@document_no", SqlDbType.NVarChar, 100) With {.Value = If(ctx.DocumentNo, "")},
                New SqlParameter("@document_type", SqlDbType.Int) With {.Value = ctx.SheetId},
                New SqlParameter("@document_id", SqlDbType.Int) With {.Value = ctx.FatoraID},
                New SqlParameter("@document_date", SqlDbType.[Date]) With {.Value = ctx.DocumentDate.Date},
                New SqlParameter("@qaid_note", SqlDbType.NVarChar, 500) With {.Value = ctx.SheetName & " رقم: " & ctx.FatoraID.ToString(CultureInfo.InvariantCulture)},
                New SqlParameter("@save_date", SqlDbType.[Date]) With {.Value = nowValue.Date},
                New SqlParameter("@save_time", SqlDbType.NVarChar, 20) With {.Value = nowValue.ToString("HH:mm:ss", CultureInfo.InvariantCulture)},
                New SqlParameter("@save_user", SqlDbType.Int) With {.Value = userId},
                New SqlParameter("@qaid_id", SqlDbType.Int) With {.Value = qaidId})
            ' The shift is copied after the header update, so both paths finish with the invoice's
            ' ShiftID on the header.
            CopyInvoiceShiftToQaidNo(con, tx, qaidId, ctx.FatoraID, ctx.SheetId)
            Return qaidId
        End If

        ' This clears TblQaid lines and TblQaidNo headers tied to this invoice by DocumentID and
        ' DocumentType. When the stored id is positive but dangling, it also clears anything still
        ' carrying that id.
        DeleteInvoiceQaidRows(con, tx, ctx.FatoraID, ctx.SheetId, qaidId, True)
        ' The dictionary ignores key case, so column names match however InsertRow spells them.
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        values("DocumentNo") = If(ctx.DocumentNo, "")
        values("DocumentType") = ctx.SheetId
        values("DocumentID") = ctx.FatoraID
        values("DocumentDate") = ctx.DocumentDate.Date
        values("QaidDate") = ctx.DocumentDate.Date
        values("QaidNote") = ctx.SheetName & " رقم: " & ctx.FatoraID.ToString(CultureInfo.InvariantCulture)
        values("SaveDate") = nowValue.Date
        values("SaveTime") = nowValue.ToString("HH:mm:ss", CultureInfo.InvariantCulture)
        values("SaveUser") = userId
        values("DocumentWait") = 0
        values("Del") = 0
        values("QaidDon") = 0

        ' The new id is written back to TblFatora, so a later approval of the same invoice finds
        ' it through the reuse branch.
        qaidId = CInt(InsertRow(con, tx, "TblQaidNo", values, "QaidID"))
        ExecuteNonQuery(con, tx, "UPDATE TblFatora SET QaidID=@qaid_id WHERE FatoraID=@fatora_id AND DocumentType=@document_type",
                        New SqlParameter("@qaid_id", SqlDbType.Int) With {.Value = qaidId},
                        New SqlParameter("@fatora_id", SqlDbType.Int) With {.Value = ctx.FatoraID},
                        New SqlParameter("@document_type", SqlDbType.Int) With {.Value = ctx.SheetId})
        CopyInvoiceShiftToQaidNo(con, tx, qaidId, ctx.FatoraID, ctx.SheetId)
        Return qaidId
    End Function

    ''' <summary>
    ''' The ShiftID update sits inside sp_executesql, so it is compiled only after COL_LENGTH
    ''' confirms both columns exist. A direct reference to a missing column would fail the whole
    ''' batch at compile time. When either column is absent, nothing is updated.
    ''' </summary>
    Private Shared Sub CopyInvoiceShiftToQaidNo(con As SqlConnection, tx As SqlTransaction, qaidId As Integer, fatoraId As Integer, sheetId As Integer)
        ExecuteNonQuery(con, tx,
                        "IF COL_LENGTH(N'dbo.TblQaidNo',N'ShiftID') IS NOT NULL AND COL_LENGTH(N'dbo.TblFatora',N'ShiftID') IS NOT NULL
    EXEC sys.sp_executesql N'UPDATE q SET ShiftID=f.ShiftID FROM dbo.TblQaidNo q JOIN dbo.TblFatora f ON f.FatoraID=@fatora_id AND f.DocumentType=@document_type WHERE q.QaidID=@qaid_id',
        N'@qaid_id int,@fatora_id int,@document_type int', @qaid_id=@qaid_id, @fatora_id=@fatora_id, @document_type=@document_type",
                        New SqlParameter("@qaid_id", SqlDbType.Int) With {.Value = qaidId},
                        New SqlParameter("@fatora_id", SqlDbType.Int) With {.Value = fatoraId},
                        New SqlParameter("@document_type", SqlDbType.Int) With {.Value = sheetId})
    End Sub

    ''' <summary>
    ''' Returns False for zero or negative ids without querying. Otherwise ExecuteScalar yields
    ''' Nothing when no row matches, which also gives False.
    ''' </summary>
    Private Shared Function QaidNoExists(con As SqlConnection, tx As SqlTransaction, qaidId As Integer) As Boolean
        If qaidId <= 0 Then Return False
        Using cmd As New SqlCommand("SELECT TOP 1 1 FROM TblQaidNo WHERE QaidID=@qaid_id", con, tx)
            cmd.Parameters.Add(New SqlParameter("@qaid_id", SqlDbType.Int) With {.Value = qaidId})
            Dim value = cmd.ExecuteScalar()
            Return value IsNot Nothing AndAlso value IsNot DBNull.Value
        End Using
    End Function

    Private Shared Sub DeleteInvoiceQaidRows(con As SqlConnection, tx As SqlTransaction, fatoraId As Integer, documentType As Integer, qaidId As Integer, includeQaidNo As Boolean)
        Dim extraWhere As String = If(qaidId > 0, " OR QaidID=@qaid_id", "")
        ExecuteNonQuery(con, tx,
            "DELETE FROM TblQaid WHERE (DocumentID=@document_id AND DocumentType=@document_type)" & extraWhere,
            New SqlParameter("@document_id", SqlDbType.Int) With {.Value = fatoraId},
            New SqlParameter("@document_type", SqlDbType.Int) With {.Value = documentType},
            New SqlParameter("@qaid_id", SqlDbType.Int) With {.Value = qaidId})

        If includeQaidNo Then
            ExecuteNonQuery(con, tx,
                "DELETE FROM TblQaidNo WHERE (DocumentID=@document_id AND DocumentType=@document_type)" & extraWhere,
                New SqlParameter("@document_id", SqlDbType.Int) With {.Value = fatoraId},
                New SqlParameter("@document_type", SqlDbType.Int) With {.Value = documentType},
                New SqlParameter("@qaid_id", SqlDbType.Int) With {.Value = qaidId})
        End If
    End Sub

End Class
