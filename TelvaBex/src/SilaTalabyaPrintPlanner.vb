' Plans order-ticket printing for one invoice, identified by FatoraID and DocumentType, by
' grouping its lines into buckets and then fetching the lines of each bucket. A caller first gets
' bucket rows, either by effective print group and order-ticket printer or by bar printer. It then
' passes each bucket's group ID and printer name back to the matching details function, and can
' split the result into one-row tables. ShouldPrintTicket decides from a bucket's printer name
' whether a ticket is produced, and the printer-map helpers look up both effective printers per
' item. Every database read in the planner goes through Query. A separate builder class assembles
' the SQL text for invoice printing and preview.
Option Strict On
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' مخطط طباعة الطلبية: بناء مجموعات الطباعة عبر (مجموعة طباعة فعّالة + طابعة طلبية فعّالة) كما تحددها
''' dbo.ViewItemEffectivePrintGroup و dbo.ViewItemEffectivePrinter.
'''   «بدون» = لا يُطبع للصف إيصال طلبية. «لا تطبع» = لا فاتورة طلبية ولا إيصال يدوي.
''' لوحات الطباعة تقرأ هذه النتائج كمصدر واحد للقرار، ولا تحسم أي لوحة الطابعة لنفسها.
''' </summary>
Public NotInheritable Class SilaTalabyaPrintPlanner

    ''' <summary>
    ''' ShouldPrintTicket compares against this value after trimming, so a bucket whose printer is
    ''' this name yields no ticket.
    ''' </summary>
    Public Const DisabledPrinterName As String = "بدون"

    ''' <summary>لا تطبع: لا فاتورة طلبية ولا إيصال يدوي.</summary>
    Public Const NoPrintPrinterName As String = "لا تطبع"

    ''' <summary>
    ''' Correlated subquery that needs the outer item table to be aliased c; ISNULL turns a missing
    ''' view row into N'', which is the same text the bucket and detail queries emit and compare.
    ''' </summary>
    Private Const EffectiveTalabyaPrinterSql As String =
        "ISNULL((SELECT ep.TalabyaPrinter FROM dbo.ViewItemEffectivePrinter ep WHERE ep.ItemID=c.ItemID),N'')"

    ''' <summary>
    ''' Same pattern as the order-ticket fragment, reading the bar printer column of the same view.
    ''' </summary>
    Private Const EffectiveBarPrinterSql As String =
        "ISNULL((SELECT ep.BarPrinter FROM dbo.ViewItemEffectivePrinter ep WHERE ep.ItemID=c.ItemID),N'')"

    ''' <summary>
    ''' The class holds only shared members, so it cannot be instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Nothing and whitespace-only names become "" and return False, as do both reserved names even
    ''' when padded with spaces; any other non-empty text returns True.
    ''' </summary>
    Public Shared Function ShouldPrintTicket(printerName As String) As Boolean
        Dim value As String = (If(printerName, "")).Trim
        Return value <> "" AndAlso value <> DisabledPrinterName AndAlso value <> NoPrintPrinterName
    End Function
    ''' <summary>
    ''' Columns are ItemCategoryID (the group ID), ItemAltasnef (the group name) and ItemPrinter.
    ''' These are the values a caller passes to FetchGroupDetails as groupID and printerName, and
    ''' a.Del&lt;&gt;1 leaves deleted invoices out.
    ''' </summary>
    Public Shared Function FetchGroupBuckets(sourceConnection As SqlConnection, fatoraID As Decimal, documentType As Decimal, Optional transaction As SqlTransaction = Nothing) As DataTable
        ' Each row of dbo.ViewItemEffectivePrintGroup for an item gives its own bucket, and an
        ' item with no effective group gives a NULL group. DISTINCT yields
        ' one row per (group, printer) pair. A missing printer becomes N'' so it can be matched by
        ' the details query.
        Return Query(sourceConnection, "SELECT DISTINCT pg.GroupID " &
                     "AS ItemCategoryID," &
                     "pg.GroupName " &
                     "AS ItemAltasnef," &
                     "ISNULL((SELECT ep.TalabyaPrinter FROM dbo.ViewItemEffectivePrinter ep WHERE ep.ItemID=c.ItemID),N'') AS ItemPrinter " &
                     "FROM TblFatora a JOIN TblFatoraHaraka b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType ) JOIN TblItem c ON b.ItemID=c.ItemID LEFT JOIN TblItemCategory cat ON cat.CategoryID=c.ItemCategoryID LEFT JOIN ViewItemCategoryPath categoryPath ON categoryPath.CategoryID=c.ItemCategoryID LEFT JOIN TblItemLegacyTaxonomy legacy ON legacy.ItemID=c.ItemID LEFT JOIN dbo.ViewItemEffectivePrintGroup pg ON pg.ItemID=c.ItemID WHERE a.Del<>1 AND a.FatoraID=@FatoraID AND a.DocumentType=@DocumentType OPTION(MAXRECURSION 32767)",
                     transaction, New SqlParameter("@FatoraID", SqlDbType.BigInt) With {.Value = IDValue(fatoraID)},
                     New SqlParameter("@DocumentType", SqlDbType.BigInt) With {.Value = IDValue(documentType)})
    End Function

    ''' <summary>
    ''' An item qualifies when any of its effective group rows equals groupID (EXISTS), so an item
    ''' in two groups appears under both buckets. Its effective order-ticket printer must also equal
    ''' printerName exactly, and Nothing becomes "" to match items that have no printer. The named
    ''' aliases come before *, so they keep the plain column names and the adapter renames the
    ''' duplicates that * brings in. Rows follow b.IDNumber, the line entry order.
    ''' </summary>
    Public Shared Function FetchGroupDetails(sourceConnection As SqlConnection, fatoraID As Decimal, documentType As Decimal, groupID As Decimal, printerName As String, Optional transaction As SqlTransaction = Nothing) As DataTable
        Return Query(sourceConnection, "SELECT ISNULL(b.ItemName, c.ItemName) AS ItemName, " &
                     "(SELECT UnitName FROM TblUnity WHERE UnitID=b.UnitID) AS UnitName, ISNULL(legacy.LegacyGroupName,N'') AS ItemGroup, ISNULL(legacy.LegacyClassificationName,N'') AS ItemAltasnef, c.ItemCode, REPLACE(ISNULL(categoryPath.FullPath,N''),N' / ',N' \ ') AS ItemCategory, * " &
                     "FROM TblFatora a JOIN TblFatoraHaraka b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType ) JOIN TblItem c ON b.ItemID=c.ItemID LEFT JOIN TblItemCategory cat ON cat.CategoryID=c.ItemCategoryID LEFT JOIN ViewItemCategoryPath categoryPath ON categoryPath.CategoryID=c.ItemCategoryID LEFT JOIN TblItemLegacyTaxonomy legacy ON legacy.ItemID=c.ItemID WHERE EXISTS(SELECT 1 FROM dbo.ViewItemEffectivePrintGroup pg WHERE pg.ItemID=c.ItemID AND pg.GroupID=@CategoryID) AND ISNULL((SELECT ep.TalabyaPrinter FROM dbo.ViewItemEffectivePrinter ep WHERE ep.ItemID=c.ItemID),N'')=@Printer AND a.Del<>1 AND a.FatoraID=@FatoraID AND a.DocumentType=@DocumentType ORDER BY b.IDNumber ASC OPTION(MAXRECURSION 32767)",
                     transaction, New SqlParameter("@CategoryID", SqlDbType.BigInt) With {.Value = IDValue(groupID)}, New SqlParameter("@Printer", SqlDbType.NVarChar, -1) With {.Value = If(printerName, "")}, New SqlParameter("@FatoraID", SqlDbType.BigInt) With {.Value = IDValue(fatoraID)}, New SqlParameter("@DocumentType", SqlDbType.BigInt) With {.Value = IDValue(documentType)})
    End Function

    ''' <summary>
    ''' Gives one row per distinct bar printer among the invoice lines, without splitting by group;
    ''' items with no bar printer collapse into a single N'' row.
    ''' </summary>
    Public Shared Function FetchBarPrinterBuckets(sourceConnection As SqlConnection, fatoraID As Decimal, documentType As Decimal, Optional transaction As SqlTransaction = Nothing) As DataTable
        Return Query(sourceConnection, "SELECT DISTINCT ISNULL((SELECT ep.BarPrinter FROM dbo.ViewItemEffectivePrinter ep WHERE ep.ItemID=c.ItemID),N'') AS ItemBarPrinter FROM TblFatora a JOIN TblFatoraHaraka b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType ) JOIN TblItem c ON b.ItemID=c.ItemID WHERE a.Del<>1 AND a.FatoraID=@FatoraID AND a.DocumentType=@DocumentType OPTION(MAXRECURSION 32767)",
                     transaction, New SqlParameter("@FatoraID", SqlDbType.BigInt) With {.Value = IDValue(fatoraID)},
                     New SqlParameter("@DocumentType", SqlDbType.BigInt) With {.Value = IDValue(documentType)})
    End Function

    ''' <summary>
    ''' Mirrors FetchGroupDetails but filters only on the bar printer, so each line of the invoice
    ''' falls into exactly one bar-printer bucket.
    ''' </summary>
    Public Shared Function FetchBarPrinterDetails(sourceConnection As SqlConnection, fatoraID As Decimal, documentType As Decimal, printerName As String, Optional transaction As SqlTransaction = Nothing) As DataTable
        Return Query(sourceConnection, "SELECT ISNULL(b.ItemName, c.ItemName) AS ItemName, " &
                     "(SELECT UnitName FROM TblUnity WHERE UnitID=b.UnitID) AS UnitName, ISNULL(legacy.LegacyGroupName,N'') AS ItemGroup, ISNULL(legacy.LegacyClassificationName,N'') AS ItemAltasnef, c.ItemCode, REPLACE(ISNULL(categoryPath.FullPath,N''),N' / ',N' \ ') AS ItemCategory, * " &
                     "FROM TblFatora a JOIN TblFatoraHaraka b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType ) JOIN TblItem c ON b.ItemID=c.ItemID LEFT JOIN TblItemCategory cat ON cat.CategoryID=c.ItemCategoryID LEFT JOIN ViewItemCategoryPath categoryPath ON categoryPath.CategoryID=c.ItemCategoryID LEFT JOIN TblItemLegacyTaxonomy legacy ON legacy.ItemID=c.ItemID WHERE ISNULL((SELECT ep.BarPrinter FROM dbo.ViewItemEffectivePrinter ep WHERE ep.ItemID=c.ItemID),N'')=@Printer AND a.Del<>1 AND a.FatoraID=@FatoraID AND a.DocumentType=@DocumentType ORDER BY b.IDNumber ASC OPTION(MAXRECURSION 32767)",
                     transaction, New SqlParameter("@Printer", SqlDbType.NVarChar, -1) With {.Value = If(printerName, "")}, New SqlParameter("@FatoraID", SqlDbType.BigInt) With {.Value = IDValue(fatoraID)}, New SqlParameter("@DocumentType", SqlDbType.BigInt) With {.Value = IDValue(documentType)})
    End Function

    ''' <summary>
    ''' Clone copies the columns but no rows, and ImportRow copies one row with its values. The
    ''' result has the same schema with a single line, and a rowIndex outside the source rows
    ''' throws.
    ''' </summary>
    Public Shared Function ExtractSingleLineTable(source As DataTable, rowIndex As Integer) As DataTable
        Dim [single] As DataTable = source.Clone
        [single].ImportRow(source.Rows(rowIndex))
        Return [single]
    End Function

    ''' <summary>
    ''' خريطة ItemID ← زوج الطابعات الفعال من dbo.ViewItemEffectivePrinter.
    ''' </summary>
    Public Structure EffectivePrinterPair
        ''' <summary>
        ''' Both fields hold "" rather than Nothing when the view has no printer, because the SQL
        ''' applies ISNULL before the map is built.
        ''' </summary>
        Public TalabyaPrinter As String
        Public BarPrinter As String
    End Structure

    ''' <summary>
    ''' Runs without a transaction, so the read uses a fresh connection. When itemIDs is empty, the
    ''' rows table has no columns but also no rows, so PrinterMapFromRows returns an empty map
    ''' without touching a column.
    ''' </summary>
    Public Shared Function FetchEffectivePrinterMap(sourceConnection As SqlConnection, itemIDs As IEnumerable(Of Long)) As Dictionary(Of Long, EffectivePrinterPair)
        If itemIDs Is Nothing Then Return New Dictionary(Of Long, EffectivePrinterPair)()
        Using table As DataTable = FetchEffectivePrinterRows(sourceConnection, itemIDs, Nothing)
            Return PrinterMapFromRows(table)
        End Using
    End Function

    Friend Shared Function FetchEffectivePrinterRows(sourceConnection As SqlConnection, itemIDs As IEnumerable(Of Long), transaction As SqlTransaction) As DataTable
        If itemIDs Is Nothing Then Return New DataTable()
        ' The HashSet drops duplicates, e.g. {5, 12, 5} becomes IN (5,12).
        Dim ids As New HashSet(Of Long)(itemIDs)
        If ids.Count = 0 Then Return New DataTable()
        Dim builder As New System.Text.StringBuilder
        For Each id In ids
            If builder.Length > 0 Then builder.Append(","c)
            ' The IDs are Long values written with the invariant culture, so the IN list holds
            ' only digits, minus signs and commas whatever the current locale.
            builder.Append(id.ToString(Globalization.CultureInfo.InvariantCulture))
        Next
        ' OPTION(MAXRECURSION 32767) lets any recursive CTE behind the view go past SQL Server's
        ' default limit of 100 levels, up to the largest allowed value.
        Dim sql As String = "SELECT ItemID, ISNULL(TalabyaPrinter, N'') AS TalabyaPrinter, ISNULL(BarPrinter, N'') AS BarPrinter FROM dbo.ViewItemEffectivePrinter WHERE ItemID IN (" & builder.ToString & ") OPTION(MAXRECURSION 32767)"
        Return Query(sourceConnection, sql, transaction)
    End Function

    ''' <summary>
    ''' If two rows carry the same ItemID, the later row overwrites the earlier one instead of
    ''' throwing.
    ''' </summary>
    Friend Shared Function PrinterMapFromRows(table As DataTable) As Dictionary(Of Long, EffectivePrinterPair)
        Dim map As New Dictionary(Of Long, EffectivePrinterPair)
        For Each dr As DataRow In table.Rows
            Dim pair As New EffectivePrinterPair
            pair.TalabyaPrinter = Convert.ToString(dr("TalabyaPrinter"), Globalization.CultureInfo.InvariantCulture)
            pair.BarPrinter = Convert.ToString(dr("BarPrinter"), Globalization.CultureInfo.InvariantCulture)
            map(Convert.ToInt64(dr("ItemID"), Globalization.CultureInfo.InvariantCulture)) = pair
        Next
        Return map
    End Function

    ''' <summary>
    ''' An unknown itemID gives "", the same result as an item with no printer, so ShouldPrintTicket
    ''' treats both as no ticket.
    ''' </summary>
    Public Shared Function TalabyaPrinterOf(map As Dictionary(Of Long, EffectivePrinterPair), itemID As Long) As String
        Dim pair As EffectivePrinterPair
        If Not map.TryGetValue(itemID, pair) Then Return ""
        Return pair.TalabyaPrinter
    End Function

    ''' <summary>
    ''' Same lookup rule as TalabyaPrinterOf, applied to the bar printer.
    ''' </summary>
    Public Shared Function BarPrinterOf(map As Dictionary(Of Long, EffectivePrinterPair), itemID As Long) As String
        Dim pair As EffectivePrinterPair
        If Not map.TryGetValue(itemID, pair) Then Return ""
        Return pair.BarPrinter
    End Function

    ''' <summary>
    ''' When a transaction is given, the command must run on that transaction's own connection,
    ''' because SqlClient rejects a command whose connection differs from its transaction's.
    ''' Otherwise the read runs on a new connection built from the source's connection string, so it
    ''' does not depend on the caller's connection being open or free.
    ''' </summary>
    Private Shared Function Query(sourceConnection As SqlConnection, sql As String, transaction As SqlTransaction, ParamArray parameters() As SqlParameter) As DataTable
        Dim result As New DataTable()
        If transaction IsNot Nothing Then
            ' Checking early turns a mismatched pair into a clear ArgumentException before any SQL
            ' is sent.
            If sourceConnection Is Nothing OrElse Not Object.ReferenceEquals(transaction.Connection, sourceConnection) Then Throw New ArgumentException("Print read transaction/source mismatch.")
            Using command As New SqlCommand(sql, sourceConnection, transaction)
                ' Allows up to 120 seconds instead of the SqlCommand default of 30, since the
                ' recursive views can be slow.
                command.CommandTimeout = 120
                command.Parameters.AddRange(parameters)
                Using adapter As New SqlDataAdapter(command)
                    adapter.Fill(result)
                End Using
            End Using
            Return result
        End If

        ' The new connection is left closed; SqlDataAdapter.Fill opens it and closes it again, and
        ' Using disposes it.
        Using cn As New SqlConnection((If(sourceConnection, New SqlConnection())).ConnectionString)
            Using command As New SqlCommand(sql, cn)
                command.CommandTimeout = 120
                command.Parameters.AddRange(parameters)
                Using adapter As New SqlDataAdapter(command)
                    adapter.Fill(result)
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Convert.ToInt64 rounds a Decimal to the nearest integer, with ties to the even one (7.5
    ''' becomes 8 and 6.5 becomes 6), and throws OverflowException beyond the Long range.
    ''' </summary>
    Private Shared Function IDValue(value As Decimal) As Long
        Return Convert.ToInt64(value)
    End Function

End Class

''' <summary>
''' Only builds SQL text and runs nothing; the caller executes the query.
''' </summary>
Friend NotInheritable Class SilaFatoraPrintQueryBuilder
    Private Sub New()
    End Sub

    ' استعلام موحد لطباعة الفاتورة واستعراضها. عند includeBarcode يُقرأ باركود الوحدة b.CysarexBarcode
    ' وإلا فالباركود الافتراضي للصنف.
    Public Shared Function BuildFatoraPrintQuery(selectedSarTotal As String, selectedFatoraID As Long, selectedDocumentType As Long, Optional extraWhere As String = "", Optional includeBarcode As Boolean = True) As String
        ' NULLIF turns an empty unit barcode into NULL so the item's default barcode takes its
        ' place. When includeBarcode is False the fragment is empty and selectedSarTotal is
        ' followed directly by a.*, so selectedSarTotal must be empty or end with a comma.
        Dim barcodeColumn As String = If(includeBarcode, "ISNULL(NULLIF(b.CysarexBarcode, ''), c.DefultItemBarcode) AS DefultItemBarcode, ", "")
        ' The IDs are Long values joined into the text. extraWhere lands after the closing
        ' parenthesis of the filter and before ORDER BY, so it must be empty or start with AND/OR.
        ' PrintMobileNo drops one leading 0 and prefixes ContCode: "44" and "0123" give "44123".
        ' For a sheet whose DocumentType is 14, output rows (IsEntajRow=1) are hidden whenever the
        ' document has any other row, and shown when they are its only rows. The summaries join
        ' lines that each start with CR LF, and STUFF removes the first two characters.
        Return "SELECT printSheet.DocumentType AS __SilaInvoiceType, ISNULL(b.ItemName, c.ItemName) AS ItemName, " & barcodeColumn & selectedSarTotal & "a.*, b.*, c.*, d.*, ISNULL(legacy.LegacyGroupName,N'') AS ItemGroup, ISNULL(legacy.LegacyClassificationName,N'') AS ItemAltasnef, c.ItemCode, REPLACE(ISNULL(categoryPath.FullPath,N''),N' / ',N' \ ') AS ItemCategory, (tr.TreeNum + '-' + tr.TreeName) AS TreeName, tr.TreeName AS PrintTreeOnlyName, tc.TreeCostName AS TreeCostName, ftc.TreeCostName AS FromTreeCostName, ttc.TreeCostName AS ToTreeCostName, storeMain.StoreName AS PrintStoreName, storeFrom.StoreName AS PrintFromStoreName, storeTo.StoreName AS PrintToStoreName, roomItem.ItemName AS PrintRoomName, curr.CurrName AS PrintCurrName, CASE WHEN tr.TreeID IS NULL THEN N'' ELSE ISNULL(tr.ContCode, N'') + CASE WHEN LEFT(ISNULL(tr.MobileNo, N''), 1) = '0' THEN SUBSTRING(ISNULL(tr.MobileNo, N''), 2, LEN(ISNULL(tr.MobileNo, N'')) - 1) ELSE ISNULL(tr.MobileNo, N'') END END AS PrintMobileNo, (CONVERT(nvarchar, a.GarmetraAmalID) + ' - ' + garmetraAmal.GarmetraAmalName) AS PrintGarmetraAmalName, entaj.PrintEntajItemID, CASE WHEN entaj.PrintManufacturingOutputsCount=1 THEN entaj.PrintEntajItemName ELSE plainProducts.PrintManufacturingOutputsWithoutCost END AS PrintEntajItemName, entaj.PrintEntajFatoraKmia, entaj.PrintEntajUnitName, entaj.PrintEntajSum, entaj.PrintManufacturingOutputsCount,entaj.PrintManufacturingOutputsBaseTotal,entaj.PrintManufacturingExpenseBaseTotal,products.PrintManufacturingOutputsSummary,plainProducts.PrintManufacturingOutputsWithoutCost, (SELECT TOP(1) UnitName FROM TblUnity WHERE ItemID=b.ItemID ORDER BY UnitKmia DESC) AS MaxUnitName FROM TblFatora a LEFT JOIN TblSheet printSheet ON printSheet.SheetID=a.DocumentType JOIN TblFatoraHaraka b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) JOIN TblItem c ON b.ItemID=c.ItemID LEFT JOIN TblItemCategory cat ON cat.CategoryID=c.ItemCategoryID LEFT JOIN ViewItemCategoryPath categoryPath ON categoryPath.CategoryID=c.ItemCategoryID LEFT JOIN TblItemLegacyTaxonomy legacy ON legacy.ItemID=c.ItemID JOIN TblUnity d ON b.UnitID=d.UnitID LEFT JOIN TblTree tr ON a.TreeID=tr.TreeID LEFT JOIN TblTreeCost tc ON a.TreeCostID=tc.TreeCostID LEFT JOIN TblTreeCost ftc ON a.FromTreeCostID=ftc.TreeCostID LEFT JOIN TblTreeCost ttc ON a.ToTreeCostID=ttc.TreeCostID LEFT JOIN TblStore storeMain ON a.StoreID=storeMain.StoreID LEFT JOIN TblStore storeFrom ON a.FromStoreID=storeFrom.StoreID LEFT JOIN TblStore storeTo ON a.ToStoreID=storeTo.StoreID LEFT JOIN TblItem roomItem ON a.RoomID=roomItem.ItemID LEFT JOIN TblCurrency curr ON a.CurrID=curr.CurrID LEFT JOIN TblGarmetraAmal garmetraAmal ON a.GarmetraAmalID=garmetraAmal.GarmetraAmalID OUTER APPLY (SELECT COUNT(*) AS PrintManufacturingOutputsCount,CASE WHEN COUNT(*)=1 THEN MIN(eh.ItemID) END AS PrintEntajItemID, MIN(ISNULL(eh.ItemName, ei.ItemName)) AS PrintEntajItemName, CASE WHEN COUNT(*)=1 THEN MIN(eh.FatoraKmia) END AS PrintEntajFatoraKmia,CASE WHEN COUNT(*)=1 THEN MIN(eu.UnitName) END AS PrintEntajUnitName, SUM(eh.Sum) AS PrintEntajSum,SUM(COALESCE(eh.InventoryCostTotal,eh.ItemCost*eh.Kmia)) AS PrintManufacturingOutputsBaseTotal,SUM(ISNULL(eh.ExpenseAllocated,0)) AS PrintManufacturingExpenseBaseTotal FROM TblFatoraHaraka eh LEFT JOIN TblItem ei ON eh.ItemID=ei.ItemID LEFT JOIN TblUnity eu ON eh.UnitID=eu.UnitID WHERE eh.FatoraID=a.FatoraID AND eh.DocumentType=a.DocumentType AND ISNULL(eh.IsEntajRow,0)=1) entaj OUTER APPLY (SELECT STUFF((SELECT NCHAR(13)+NCHAR(10)+ISNULL(eh.ItemName,ei.ItemName)+N' — '+CONVERT(nvarchar(50),CAST(eh.FatoraKmia AS decimal(21,3)))+N' '+ISNULL(eu.UnitName,N'')+N' — '+ISNULL(es.StoreName,N'')+N' — تكلفة الوحدة الأساسية: '+CONVERT(nvarchar(50),CAST(eh.ItemCost AS decimal(21,6)))+N' — الإجمالي بالعملة الأساسية: '+CONVERT(nvarchar(50),CAST(COALESCE(eh.InventoryCostTotal,eh.ItemCost*eh.Kmia) AS decimal(21,3))) FROM TblFatoraHaraka eh LEFT JOIN TblItem ei ON ei.ItemID=eh.ItemID LEFT JOIN TblUnity eu ON eu.UnitID=eh.UnitID LEFT JOIN TblStore es ON es.StoreID=eh.StoreID WHERE eh.FatoraID=a.FatoraID AND eh.DocumentType=a.DocumentType AND ISNULL(eh.IsEntajRow,0)=1 ORDER BY eh.IDNumber FOR XML PATH(''),TYPE).value('.','nvarchar(max)'),1,2,N'') AS PrintManufacturingOutputsSummary) products OUTER APPLY (SELECT STUFF((SELECT NCHAR(13)+NCHAR(10)+ISNULL(eh.ItemName,ei.ItemName)+N' — '+CONVERT(nvarchar(50),CAST(eh.FatoraKmia AS decimal(21,3)))+N' '+ISNULL(eu.UnitName,N'')+N' — '+ISNULL(es.StoreName,N'') FROM TblFatoraHaraka eh LEFT JOIN TblItem ei ON ei.ItemID=eh.ItemID LEFT JOIN TblUnity eu ON eu.UnitID=eh.UnitID LEFT JOIN TblStore es ON es.StoreID=eh.StoreID WHERE eh.FatoraID=a.FatoraID AND eh.DocumentType=a.DocumentType AND ISNULL(eh.IsEntajRow,0)=1 ORDER BY eh.IDNumber FOR XML PATH(''),TYPE).value('.','nvarchar(max)'),1,2,N'') AS PrintManufacturingOutputsWithoutCost) plainProducts WHERE a.Del<>1 AND a.FatoraID=" & selectedFatoraID & " AND a.DocumentType=" & selectedDocumentType & " AND (ISNULL(printSheet.DocumentType,0)<>14 OR ISNULL(b.IsEntajRow,0)<>1 OR NOT EXISTS(SELECT 1 FROM TblFatoraHaraka rawPrint WHERE rawPrint.FatoraID=a.FatoraID AND rawPrint.DocumentType=a.DocumentType AND ISNULL(rawPrint.IsEntajRow,0)<>1)) " & extraWhere & " ORDER BY b.IDNumber ASC OPTION(MAXRECURSION 32767)"
    End Function

    ' وضع الوثيقة المحذوفة في الاستعراض: نفس الاستعلام الموحد مع إسقاط شرط الحذف (السجل موجود لكنه Del=1).
    Public Shared Function BuildDeletedDocumentPrintQuery(selectedSarTotal As String, selectedFatoraID As Long, selectedDocumentType As Long, extraWhere As String, includeBarcode As Boolean) As String
        ' Replace depends on the exact text "WHERE a.Del<>1 AND a.FatoraID=" in the built query.
        ' If that wording changes, nothing is replaced and deleted documents return no rows.
        Return BuildFatoraPrintQuery(selectedSarTotal, selectedFatoraID, selectedDocumentType, extraWhere, includeBarcode).Replace("WHERE a.Del<>1 AND a.FatoraID=", "WHERE a.FatoraID=")
    End Function

End Class
