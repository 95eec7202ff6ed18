' Builds and runs the fixed-asset reports as SQL Server text: a per-type cost and depreciation
' summary, an asset movement card, a list of stored assets, a disposal register and a
' register-to-journal reconciliation. Each Build function returns the query string. Each public
' Get function first calls FendaTraedAssetService.EnsureFixedAssetSchema(True), then reads through
' OBJ or SilaClassifiedStatementRows. ReadWithin runs the same builders inside a caller's
' Serializable transaction, picks one by report key and adds columns by text replacement. The
' shared IN lists class movement types as additions or removals, so every computed cost balance is
' additions minus removals.
Imports System.Data

Public Module FendaTraedAssetReportService
    ''' <summary>
    ''' Movement types that add cost. The computed balances give a type outside both lists no effect
    ''' on cost or released depreciation.
    ''' </summary>
    Const AddMovementTypesSql As String = "('AcquireDirect','AcquireFromInventory','Addition','ComponentAddition','ReplacementIn')"
    ''' <summary>
    ''' Movement types that remove cost; the summary and reconciliation also subtract their
    ''' AccumDepRelease from depreciation totals.
    ''' </summary>
    Const RemoveMovementTypesSql As String = "('ReplacementOut','PartialDisposal','FullDisposal','TransferToInventory','DirectSale')"
    ''' <summary>
    ''' The same removal types as N-prefixed literals, used only by the disposal query, so this list
    ''' has to stay in step with RemoveMovementTypesSql.
    ''' </summary>
    Const RemoveMovementTypesUnicodeSql As String = "(N'ReplacementOut',N'PartialDisposal',N'FullDisposal',N'TransferToInventory',N'DirectSale')"

    Public Function GetSummaryReport(ByVal fromDate As Date, ByVal toDate As Date) As DataTable
        FendaTraedAssetService.EnsureFixedAssetSchema(True)
        Return OBJ.GetDataTable(BuildSummarySql(fromDate, toDate))
    End Function

    ''' <summary>
    ''' Three CTEs each group non-deleted assets by type, with a null type mapped to 0, and are
    ''' left-joined on that key. So every type that has an asset yields one row, even with no
    ''' movements or depreciation lines. Opening figures use dates before fromDate, period figures
    ''' the inclusive range, and ending figures dates up to toDate.
    ''' </summary>
    Friend Function BuildSummarySql(ByVal fromDate As Date, ByVal toDate As Date) As String
        Dim f As String = FendaTraedAssetService.SqlDate(fromDate)
        Dim t As String = FendaTraedAssetService.SqlDate(toDate)
        ' Example: additions of 1000 and a disposal of 200 before fromDate give an opening cost of
        ' 800; a 300 addition in the period gives an ending cost of 1100; DepEnd 400 with
        ' ReleasedEnd 50 gives accumulated depreciation of 350 and a book value of 750. The rate
        ' shown per type is the highest DepRateAnnual among its assets.
        Return "
;WITH TypeAgg AS (
    SELECT ISNULL(a.FixedAssetTypeID,0) AS FixedAssetTypeID,
           ISNULL(MAX(t.TypeName), N'بدون نوع') AS TypeName,
           MAX(ISNULL(a.DepRateAnnual,0)) AS DepRateAnnual
    FROM TblFixedAsset a
    LEFT JOIN TblFixedAssetType t ON a.FixedAssetTypeID=t.FixedAssetTypeID
    WHERE ISNULL(a.Del,0)<>1
    GROUP BY ISNULL(a.FixedAssetTypeID,0)
),
MovAgg AS (
    SELECT ISNULL(a.FixedAssetTypeID,0) AS FixedAssetTypeID,
           SUM(CASE WHEN m.MovementDate < " & f & " AND m.MovementType IN " & AddMovementTypesSql & " THEN m.CostAmount ELSE 0 END) AS OpeningAdd,
           SUM(CASE WHEN m.MovementDate < " & f & " AND m.MovementType IN " & RemoveMovementTypesSql & " THEN m.CostAmount ELSE 0 END) AS OpeningRemove,
           SUM(CASE WHEN m.MovementDate BETWEEN " & f & " AND " & t & " AND m.MovementType IN " & AddMovementTypesSql & " THEN m.CostAmount ELSE 0 END) AS PeriodAdd,
           SUM(CASE WHEN m.MovementDate BETWEEN " & f & " AND " & t & " AND m.MovementType IN " & RemoveMovementTypesSql & " THEN m.CostAmount ELSE 0 END) AS PeriodRemove,
           SUM(CASE WHEN m.MovementDate <= " & t & " AND m.MovementType IN " & AddMovementTypesSql & " THEN m.CostAmount ELSE 0 END) AS EndingAdd,
           SUM(CASE WHEN m.MovementDate <= " & t & " AND m.MovementType IN " & RemoveMovementTypesSql & " THEN m.CostAmount ELSE 0 END) AS EndingRemove,
           SUM(CASE WHEN m.MovementDate < " & f & " AND m.MovementType IN " & RemoveMovementTypesSql & " THEN m.AccumDepRelease ELSE 0 END) AS ReleasedBefore,
           SUM(CASE WHEN m.MovementDate <= " & t & " AND m.MovementType IN " & RemoveMovementTypesSql & " THEN m.AccumDepRelease ELSE 0 END) AS ReleasedEnd
    FROM TblFixedAsset a
    LEFT JOIN TblFixedAssetMovement m ON a.FixedAssetID=m.FixedAssetID AND ISNULL(m.Del,0)<>1
    WHERE ISNULL(a.Del,0)<>1
    GROUP BY ISNULL(a.FixedAssetTypeID,0)
),
DepAgg AS (
    SELECT ISNULL(a.FixedAssetTypeID,0) AS FixedAssetTypeID,
           SUM(CASE WHEN l.PeriodEnd BETWEEN " & f & " AND " & t & " THEN l.DepAmount ELSE 0 END) AS DepPeriod,
           SUM(CASE WHEN l.PeriodEnd < " & f & " THEN l.DepAmount ELSE 0 END) AS DepBefore,
           SUM(CASE WHEN l.PeriodEnd <= " & t & " THEN l.DepAmount ELSE 0 END) AS DepEnd
    FROM TblFixedAsset a
    LEFT JOIN TblFixedAssetDepLine l ON a.FixedAssetID=l.FixedAssetID AND ISNULL(l.Del,0)<>1
    WHERE ISNULL(a.Del,0)<>1
    GROUP BY ISNULL(a.FixedAssetTypeID,0)
)
SELECT ROW_NUMBER() OVER(ORDER BY t.TypeName) AS [رقم],
       t.TypeName AS [نوع الأصل],
       CAST(ISNULL(m.OpeningAdd,0)-ISNULL(m.OpeningRemove,0) AS decimal(18,3)) AS [التكلفة أول الفترة],
       CAST(ISNULL(m.PeriodAdd,0) AS decimal(18,3)) AS [الإضافات خلال الفترة],
       CAST(ISNULL(m.PeriodRemove,0) AS decimal(18,3)) AS [الاستبعادات خلال الفترة],
       CAST(ISNULL(m.EndingAdd,0)-ISNULL(m.EndingRemove,0) AS decimal(18,3)) AS [التكلفة نهاية الفترة],
       CAST(ISNULL(t.DepRateAnnual,0) AS decimal(18,3)) AS [نسبة الإهلاك],
       CAST(ISNULL(d.DepPeriod,0) AS decimal(18,3)) AS [إهلاك الفترة],
       CAST(ISNULL(d.DepBefore,0)-ISNULL(m.ReleasedBefore,0) AS decimal(18,3)) AS [مجمع الإهلاك السابق],
       CAST(ISNULL(d.DepEnd,0)-ISNULL(m.ReleasedEnd,0) AS decimal(18,3)) AS [مجمع الإهلاك نهاية الفترة],
       CAST((ISNULL(m.EndingAdd,0)-ISNULL(m.EndingRemove,0))-(ISNULL(d.DepEnd,0)-ISNULL(m.ReleasedEnd,0)) AS decimal(18,3)) AS [القيمة الدفترية]
FROM TypeAgg t
LEFT JOIN MovAgg m ON t.FixedAssetTypeID=m.FixedAssetTypeID
LEFT JOIN DepAgg d ON t.FixedAssetTypeID=d.FixedAssetTypeID
ORDER BY t.TypeName"
    End Function

    Public Function GetAssetCardReport(ByVal assetId As Long) As DataTable
        FendaTraedAssetService.EnsureFixedAssetSchema(True)
        ' ReadDetailRows receives the card query, the four amount column aliases, the note column
        ' alias and 60.
        Return SilaClassifiedStatementRows.ReadDetailRows(BuildAssetCardSql(assetId),
            New String() {"تكلفة", "مجمع مستبعد", "قيمة دفترية", "متحصلات"}, "البيان", 60)
    End Function

    Friend Function BuildAssetCardSql(ByVal assetId As Long) As String
        ' An assetId of 0 drops the filter and lists every non-deleted asset. The LEFT JOIN keeps
        ' an asset with no movements as one row with null movement columns, and MovementID orders
        ' movements that share a date.
        Dim w As String = If(assetId = 0, "", " AND a.FixedAssetID=" & assetId)
        Return "SELECT a.FixedAssetID AS [رقم الأصل], a.AssetCode AS [كود الأصل], a.AssetName AS [اسم الأصل], a.AssetStatus AS [الحالة], m.MovementDate AS [تاريخ الحركة], m.MovementType AS [نوع الحركة], m.CostAmount AS [تكلفة], m.AccumDepRelease AS [مجمع مستبعد], m.BookValueAmount AS [قيمة دفترية], m.ProceedsAmount AS [متحصلات], m.QaidID AS [رقم القيد], m.QaidDocumentType, m.QaidDocumentID, ISNULL(s.SheetName,N'') AS [دفتر القيد], m.FatoraID AS [رقم المستند], m.DocumentType AS [نوع المستند], m.MovementNote AS [البيان] FROM TblFixedAsset a LEFT JOIN TblFixedAssetMovement m ON a.FixedAssetID=m.FixedAssetID AND ISNULL(m.Del,0)<>1 LEFT JOIN TblSheet s ON s.SheetID=m.QaidDocumentType WHERE ISNULL(a.Del,0)<>1 " & w & " ORDER BY a.FixedAssetID, m.MovementDate, m.MovementID"
    End Function

    Public Function GetStoredAssetsReport() As DataTable
        FendaTraedAssetService.EnsureFixedAssetSchema(True)
        Return OBJ.GetDataTable(BuildStoredAssetsSql())
    End Function

    Friend Function BuildStoredAssetsSql() As String
        ' Only non-deleted assets in the two stored statuses are listed, grouped by status. Cost,
        ' accumulated depreciation and book value come from the columns stored on the asset, not
        ' from movements.
        Return "SELECT FixedAssetID AS [رقم الأصل], AssetCode AS [الكود], AssetName AS [اسم الأصل], AssetStatus AS [الحالة], AcquisitionDate AS [تاريخ الاقتناء], InServiceDate AS [تاريخ التشغيل], CapitalizedCost AS [التكلفة], AccumulatedDepreciation AS [مجمع الإهلاك], CurrentBookValue AS [القيمة الدفترية], StoreID AS [المخزن], CustodyName AS [العهدة] FROM TblFixedAsset WHERE ISNULL(Del,0)<>1 AND AssetStatus IN (N'InStoreNotInUse', N'TransferredToInventory') ORDER BY AssetStatus, FixedAssetID"
    End Function

    Public Function GetDisposalReport(ByVal fromDate As Date, ByVal toDate As Date) As DataTable
        FendaTraedAssetService.EnsureFixedAssetSchema(True)
        Return SilaClassifiedStatementRows.ReadDetailRows(BuildDisposalSql(fromDate, toDate),
            New String() {"تكلفة مستبعدة", "مجمع مستبعد", "قيمة دفترية", "متحصلات", "ربح/خسارة"}, "البيان", 60)
    End Function

    Friend Function BuildDisposalSql(ByVal fromDate As Date, ByVal toDate As Date) As String
        Dim f As String = FendaTraedAssetService.SqlDate(fromDate)
        Dim t As String = FendaTraedAssetService.SqlDate(toDate)
        ' Lists removal movements dated within the inclusive range. Gain or loss is proceeds minus
        ' book value, so proceeds of 500 against a book value of 650 give -150; a null in either
        ' amount leaves it null.
        Return "SELECT a.FixedAssetID AS [رقم الأصل], a.AssetName AS [اسم الأصل], m.MovementDate AS [تاريخ الحركة], m.MovementType AS [نوع الحركة], m.CostAmount AS [تكلفة مستبعدة], m.AccumDepRelease AS [مجمع مستبعد], m.BookValueAmount AS [قيمة دفترية], m.ProceedsAmount AS [متحصلات], CAST(m.ProceedsAmount-m.BookValueAmount AS decimal(18,3)) AS [ربح/خسارة], m.QaidID AS [رقم القيد], m.QaidDocumentType, m.QaidDocumentID, ISNULL(s.SheetName,N'') AS [دفتر القيد], m.FatoraID AS [رقم المستند], m.MovementNote AS [البيان] FROM TblFixedAssetMovement m JOIN TblFixedAsset a ON m.FixedAssetID=a.FixedAssetID LEFT JOIN TblSheet s ON s.SheetID=m.QaidDocumentType WHERE ISNULL(m.Del,0)<>1 AND m.MovementType IN " & RemoveMovementTypesUnicodeSql & " AND m.MovementDate BETWEEN " & f & " AND " & t & " ORDER BY m.MovementDate, m.MovementID"
    End Function

    Public Function GetReconciliationReport(ByVal toDate As Date) As DataTable
        FendaTraedAssetService.EnsureFixedAssetSchema(True)
        Return OBJ.GetDataTable(BuildReconciliationSql(toDate))
    End Function

    Friend Function BuildReconciliationSql(ByVal toDate As Date) As String
        ' toDate is cut to its date part. Movements and depreciation lines count up to that date,
        ' while journal lines use DocumentDate before the next day, so entries timed during toDate
        ' still count.
        Dim d As String = FendaTraedAssetService.SqlDate(toDate.Date)
        ' Journal balance of an asset cost account: the sum of ma minus da over live, non-pending
        ' lines whose header is also live and non-pending. It is correlated to the outer grouped
        ' row through a.AssetTreeID.
        Dim qaidCostSql As String = "SELECT SUM(q.ma-q.da) FROM TblQaid q JOIN TblQaidNo n ON q.QaidID=n.QaidID WHERE q.TreeID=a.AssetTreeID AND ISNULL(q.Del,0)<>1 AND ISNULL(q.DocumentWait,0)<>1 AND ISNULL(n.Del,0)<>1 AND ISNULL(n.DocumentWait,0)<>1 AND n.DocumentDate<DATEADD(day,1," & d & ")"
        ' The same balance for the accumulated depreciation account, correlated through
        ' a.AccumDepTreeID.
        Dim qaidDepSql As String = "SELECT SUM(q.ma-q.da) FROM TblQaid q JOIN TblQaidNo n ON q.QaidID=n.QaidID WHERE q.TreeID=a.AccumDepTreeID AND ISNULL(q.Del,0)<>1 AND ISNULL(q.DocumentWait,0)<>1 AND ISNULL(n.Del,0)<>1 AND ISNULL(n.DocumentWait,0)<>1 AND n.DocumentDate<DATEADD(day,1," & d & ")"

        ' Per asset, accumulated depreciation is depreciation lines minus released depreciation,
        ' floored at 0: 100 posted and 120 released gives 0, not -20. Each half of the UNION
        ' groups assets by account and skips a null or zero account. The register's depreciation
        ' total is negated before the journal sum is subtracted, and the last column is always
        ' register minus journal.
        Return "
;WITH MovementsAtDate AS (
    SELECT FixedAssetID,
           SUM(CASE WHEN MovementType IN " & AddMovementTypesSql & " THEN ISNULL(CostAmount,0) ELSE 0 END) AS CapitalizedCost,
           SUM(CASE WHEN MovementType IN " & RemoveMovementTypesSql & " THEN ISNULL(CostAmount,0) ELSE 0 END) AS DisposedCost,
           SUM(CASE WHEN MovementType IN " & RemoveMovementTypesSql & " THEN ISNULL(AccumDepRelease,0) ELSE 0 END) AS ReleasedDepreciation
    FROM TblFixedAssetMovement
    WHERE ISNULL(Del,0)<>1 AND MovementDate <= " & d & "
    GROUP BY FixedAssetID
), DepreciationAtDate AS (
    SELECT FixedAssetID, SUM(ISNULL(DepAmount,0)) AS DepreciationAmount
    FROM TblFixedAssetDepLine
    WHERE ISNULL(Del,0)<>1 AND PeriodEnd <= " & d & "
    GROUP BY FixedAssetID
), AssetsAtDate AS (
    SELECT a.FixedAssetID, a.AssetTreeID, a.AccumDepTreeID,
           ISNULL(m.CapitalizedCost,0) AS CapitalizedCost,
           ISNULL(m.DisposedCost,0) AS DisposedCost,
           CASE WHEN ISNULL(d.DepreciationAmount,0)-ISNULL(m.ReleasedDepreciation,0)<0 THEN 0
                ELSE ISNULL(d.DepreciationAmount,0)-ISNULL(m.ReleasedDepreciation,0) END AS AccumulatedDepreciation
    FROM TblFixedAsset a
    LEFT JOIN MovementsAtDate m ON m.FixedAssetID=a.FixedAssetID
    LEFT JOIN DepreciationAtDate d ON d.FixedAssetID=a.FixedAssetID
    WHERE ISNULL(a.Del,0)<>1
)
SELECT N'حساب تكلفة الأصل' AS [نوع المطابقة],
       a.AssetTreeID AS [رقم الحساب],
       (SELECT TreeNum + N'-' + TreeName FROM TblTree WHERE TreeID=a.AssetTreeID) AS [اسم الحساب],
       CAST(SUM(a.CapitalizedCost-a.DisposedCost) AS decimal(18,3)) AS [رصيد سجل الأصول],
       CAST(ISNULL((" & qaidCostSql & "),0) AS decimal(18,3)) AS [رصيد القيود],
       CAST(SUM(a.CapitalizedCost-a.DisposedCost)-ISNULL((" & qaidCostSql & "),0) AS decimal(18,3)) AS [الفرق]
FROM AssetsAtDate a
WHERE ISNULL(a.AssetTreeID,0)<>0
GROUP BY a.AssetTreeID
UNION ALL
SELECT N'حساب مجمع الإهلاك' AS [نوع المطابقة],
       a.AccumDepTreeID AS [رقم الحساب],
       (SELECT TreeNum + N'-' + TreeName FROM TblTree WHERE TreeID=a.AccumDepTreeID) AS [اسم الحساب],
       CAST(SUM(a.AccumulatedDepreciation) * -1 AS decimal(18,3)) AS [رصيد سجل الأصول],
       CAST(ISNULL((" & qaidDepSql & "),0) AS decimal(18,3)) AS [رصيد القيود],
       CAST((SUM(a.AccumulatedDepreciation) * -1)-ISNULL((" & qaidDepSql & "),0) AS decimal(18,3)) AS [الفرق]
FROM AssetsAtDate a
WHERE ISNULL(a.AccumDepTreeID,0)<>0
GROUP BY a.AccumDepTreeID"
    End Function

    ''' <summary>
    ''' Runs one report, chosen by key, on the caller's connection and Serializable transaction, so
    ''' the identity check and the report query run under the same transaction. Reports that take no
    ''' range or asset ignore fromDate, toDate or assetID.
    ''' </summary>
    Friend Function ReadWithin(ByVal connection As SqlClient.SqlConnection, ByVal transaction As SqlClient.SqlTransaction, ByVal reportKey As String, ByVal fromDate As Date, ByVal toDate As Date, Optional ByVal assetID As Long = 0) As DataTable
        If connection Is Nothing OrElse transaction Is Nothing OrElse transaction.Connection IsNot connection OrElse transaction.IsolationLevel <> IsolationLevel.Serializable Then Throw New ArgumentException("A captured Serializable read transaction is required.")
        ' fromDate may not follow toDate even for reports without a range. Rejecting the last
        ' representable day keeps DATEADD(day,1,...) in the reconciliation queries within range. A
        ' negative assetID is rejected, while 0 still means all assets.
        If fromDate.Date > toDate.Date OrElse toDate.Date = Date.MaxValue.Date OrElse assetID < 0 Then Throw New ArgumentException("Invalid native asset report selection.")
        Dim sql As String
        Select Case reportKey
            Case "fixed_asset_summary" : sql = BuildSummarySql(fromDate, toDate)
            Case "fixed_asset_card_report" : sql = BuildAssetCardSql(assetID)
            Case "fixed_asset_stored" : sql = BuildStoredAssetsSql()
            Case "fixed_asset_disposals" : sql = BuildDisposalSql(fromDate, toDate)
            Case "fixed_asset_reconciliation"
                ' The identity check runs first and throws before any reconciliation rows are
                ' read.
                DemandReconciliationIdentities(connection, transaction, toDate)
                sql = BuildReconciliationSql(toDate)
            Case Else : Throw New ArgumentException("The native fixed asset report is not registered.")
        End Select
        ' These replacements rely on the exact SELECT prefix the builders emit. If that leading
        ' text changes, Replace matches nothing and the extra column silently disappears. Card and
        ' disposal rows gain MovementID as their first column.
        If reportKey = "fixed_asset_card_report" OrElse reportKey = "fixed_asset_disposals" Then
            sql = sql.Replace("SELECT a.FixedAssetID AS", "SELECT m.MovementID AS [MovementID], a.FixedAssetID AS")
        ElseIf reportKey = "fixed_asset_stored" Then
            ' Stored assets gain a StoreName looked up in TblStore by the asset's StoreID; it is
            ' null when no store matches.
            sql = sql.Replace("SELECT FixedAssetID AS", "SELECT (SELECT TOP(1) st.StoreName FROM dbo.TblStore st WHERE st.StoreID=TblFixedAsset.StoreID) AS [StoreName], FixedAssetID AS")
        End If
        ' The adapter fills a table named after the report key, with a command timeout of 120
        ' seconds.
        Using command As New SqlClient.SqlCommand(sql, connection, transaction) With {.CommandTimeout = 120}, adapter As New SqlClient.SqlDataAdapter(command)
            Dim table As New DataTable(reportKey) : adapter.Fill(table) : Return table
        End Using
    End Function

    Private Sub DemandReconciliationIdentities(ByVal connection As SqlClient.SqlConnection, ByVal transaction As SqlClient.SqlTransaction, ByVal toDate As Date)
        ' Counts live, non-pending journal lines on any account linked to a non-deleted asset,
        ' dated through toDate or lacking a header date. A line is counted if its header is
        ' missing, undated, deleted or pending (a null wait flag counts as pending). It is also
        ' counted if the header lacks a valid save user, document type or ID, or disagrees with
        ' the line's document type and ID.
        Const Sql As String = "SELECT COUNT_BIG(*) FROM dbo.TblQaid q LEFT JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID WHERE ISNULL(q.Del,0)<>1 AND ISNULL(q.DocumentWait,0)<>1 AND EXISTS(SELECT 1 FROM dbo.TblFixedAsset a WHERE ISNULL(a.Del,0)<>1 AND (a.AssetTreeID=q.TreeID OR a.AccumDepTreeID=q.TreeID)) AND (n.DocumentDate IS NULL OR n.DocumentDate<DATEADD(day,1,@ToDate)) AND (n.QaidID IS NULL OR n.DocumentDate IS NULL OR ISNULL(n.Del,0)=1 OR ISNULL(n.DocumentWait,1)=1 OR n.SaveUser IS NULL OR n.SaveUser<0 OR n.DocumentType IS NULL OR n.DocumentType<=0 OR n.DocumentID IS NULL OR n.DocumentID<=0 OR q.DocumentType IS NULL OR q.DocumentID IS NULL OR q.DocumentType<>n.DocumentType OR q.DocumentID<>n.DocumentID)"
        Using command As New SqlClient.SqlCommand(Sql, connection, transaction) With {.CommandTimeout = 120}
            command.Parameters.Add("@ToDate", SqlDbType.Date).Value = toDate.Date
            ' Any such line stops the report, because the reconciliation's inner join and header
            ' filters would otherwise leave it out of the journal balance without notice.
            If Convert.ToInt64(command.ExecuteScalar()) <> 0 Then Throw New InvalidOperationException("Native asset reconciliation has incomplete journal identities.")
        End Using
    End Sub
End Module
