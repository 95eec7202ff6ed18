' Reads everything needed to print one saved manufacturing document in a single batch of five
' read-only queries. The queries cover the header, the rows flagged IsEntajRow, the cost-source or
' expense lines, the other visible rows, and a journal check. LoadAsync uses the given company
' source or captures one, binds the same @invoice and @sheet values to every query, and requires
' exactly five result tables. It copies each table into its own property in query order. SumColumn
' totals a numeric column of any of these tables for printing.
Imports System.Data.SqlClient
Imports System.Threading

Public NotInheritable Class VelratoManufacturingPrintData

    ''' <summary>
    ''' Returns no row when the document is deleted or its DocumentType has no TblSheet row, because
    ''' that join is INNER. Nullable amounts come back as 0 and names as empty strings, so the
    ''' report never binds DBNull here.
    ''' </summary>
    Public Const HeaderSql As String = "SELECT a.FatoraID, a.DocumentType, a.SaveUser, a.StoreID, a.BranchID, a.CurrID, a.CurrSarf, a.TreeID, a.EditDate, a.EditTime, " & _
        "ISNULL(a.DocumentWait,0) AS DocumentWait, printSheet.DocumentType AS __VelratoInvoiceType, a.DocumentNo, ISNULL(a.QaidID,0) AS QaidID, a.DocumentDate, " & _
        "ISNULL(CONVERT(varchar(8), a.SaveTime, 108),'') AS SaveTime,ISNULL(a.FatoraNote,N'') AS FatoraNote, ISNULL(s.StoreName,N'') AS StoreName, " & _
        "ISNULL(c.CurrName,N'') AS CurrName, ISNULL(a.CurrFatoraTotal,0) AS CurrFatoraTotal, ISNULL(a.CurrFatoraAlkhasm,0) AS CurrFatoraAlkhasm, " & _
        "ISNULL(a.CurrFatoraAlsafy,0) AS CurrFatoraAlsafy " & _
        "FROM dbo.TblFatora a " & _
        "INNER JOIN dbo.TblSheet printSheet ON printSheet.SheetID=a.DocumentType " & _
        "LEFT JOIN dbo.TblStore s ON s.StoreID=a.StoreID " & _
        "LEFT JOIN dbo.TblCurrency c ON c.CurrID=a.CurrID " & _
        "WHERE a.FatoraID=@invoice AND a.DocumentType=@sheet AND ISNULL(a.Del,0)<>1"

    ''' <summary>
    ''' Line cost falls back from InventoryCostTotal to ItemCost*Kmia to 0, and MaterialCost takes
    ''' ExpenseAllocated off it. For example, a cost of 120 with 20 allocated over quantity 8 gives
    ''' MaterialCost 100 and UnitCost 15. A zero quantity yields UnitCost 0 instead of a division
    ''' error, and __Number_UnitCost keeps six decimals.
    ''' </summary>
    Public Const ProductsSql As String = "SELECT ROW_NUMBER() OVER(ORDER BY b.IDNumber ASC) AS RowNo, b.ItemID, " & _
        "ISNULL(NULLIF(b.ItemName,N''),i.ItemName) AS ItemName, ISNULL(u.UnitName,N'') AS UnitName, " & _
        "ISNULL(b.FatoraKmia,0) AS Quantity, ISNULL(st.StoreName,N'') AS StoreName, " & _
        "CAST(COALESCE(b.InventoryCostTotal,b.ItemCost*b.Kmia,0)-ISNULL(b.ExpenseAllocated,0) AS decimal(21,3)) AS MaterialCost, " & _
        "CAST(ISNULL(b.ExpenseAllocated,0) AS decimal(21,3)) AS ExpenseAllocated, " & _
        "CAST(CASE WHEN ISNULL(b.FatoraKmia,0)=0 THEN 0 ELSE COALESCE(b.InventoryCostTotal,b.ItemCost*b.Kmia,0)/b.FatoraKmia END AS decimal(21,3)) AS UnitCost, " & _
        "CAST(CASE WHEN ISNULL(b.FatoraKmia,0)=0 THEN 0 ELSE COALESCE(b.InventoryCostTotal,b.ItemCost*b.Kmia,0)/b.FatoraKmia END AS decimal(28,6)) AS __Number_UnitCost, " & _
        "CAST(COALESCE(b.InventoryCostTotal,b.ItemCost*b.Kmia,0) AS decimal(21,3)) AS TotalCost " & _
        "FROM dbo.TblFatoraHaraka b " & _
        "LEFT JOIN dbo.TblItem i ON i.ItemID=b.ItemID " & _
        "LEFT JOIN dbo.TblUnity u ON u.UnitID=b.UnitID " & _
        "LEFT JOIN dbo.TblStore st ON st.StoreID=b.StoreID " & _
        "WHERE b.FatoraID=@invoice AND b.DocumentType=@sheet AND ISNULL(b.IsEntajRow,0)=1 ORDER BY b.IDNumber ASC"

    ''' <summary>
    ''' The NOT EXISTS makes the branches exclusive: live cost sources, with kind L listed first,
    ''' replace the plain TblFatoraExpense lines entirely. The fallback orders lines by
    ''' SortOrder*1000000+ExpenseID, so SortOrder 2 with ExpenseID 15 sorts as 2000015.
    ''' </summary>
    Public Const ExpensesSql As String = "SELECT ROW_NUMBER() OVER(ORDER BY src.SortKey, src.LineKey) AS RowNo, " & _
        "src.AccountName, src.Note, src.Amount FROM (" & _
        "SELECT CASE WHEN cs.SourceKind=N'L' THEN 0 ELSE 1 END AS SortKey, CAST(cs.SourceLineID AS bigint) AS LineKey, " & _
        "ISNULL(t.TreeNum+N'-'+t.TreeName,N'') AS AccountName, " & _
        "CASE cs.SourceKind WHEN N'L' THEN ISNULL(e.Note,N'') WHEN N'H' THEN N'تحميل أمر العمل' ELSE N'مصروف من إيصال' END AS Note, " & _
        "CAST(cs.BaseAmount AS decimal(21,3)) AS Amount " & _
        "FROM dbo.TblFatoraCostSource cs " & _
        "LEFT JOIN dbo.TblTree t ON t.TreeID=cs.SourceTreeID " & _
        "LEFT JOIN dbo.TblFatoraExpense e ON cs.SourceKind=N'L' AND e.ExpenseID=cs.SourceLineID " & _
        "WHERE cs.FatoraID=@invoice AND cs.DocumentType=@sheet AND cs.Del=0 " & _
        "UNION ALL " & _
        "SELECT 0, CAST(e.SortOrder AS bigint)*1000000+e.ExpenseID, ISNULL(t.TreeNum+N'-'+t.TreeName,N''), ISNULL(e.Note,N''), CAST(ROUND(e.CurrCredit*e.CurrSarf,3) AS decimal(21,3)) " & _
        "FROM dbo.TblFatoraExpense e LEFT JOIN dbo.TblTree t ON t.TreeID=e.TreeID " & _
        "WHERE e.FatoraID=@invoice AND e.DocumentType=@sheet " & _
        "AND NOT EXISTS(SELECT 1 FROM dbo.TblFatoraCostSource x WHERE x.FatoraID=@invoice AND x.DocumentType=@sheet AND x.Del=0)" & _
        ") src"

    ''' <summary>
    ''' Prices and totals are read as stored in CurrSar and Sum, not recomputed from the quantity.
    ''' </summary>
    Public Const RawSql As String = "SELECT ROW_NUMBER() OVER(ORDER BY b.IDNumber ASC) AS RowNo, b.ItemID, " & _
        "ISNULL(NULLIF(b.ItemName,N''),c.ItemName) AS ItemName, ISNULL(d.UnitName,N'') AS UnitName, " & _
        "ISNULL(b.FatoraKmia,0) AS Quantity, ISNULL(b.CurrSar,0) AS UnitPrice, ISNULL(b.[Sum],0) AS LineTotal " & _
        "FROM dbo.TblFatoraHaraka b " & _
        "LEFT JOIN dbo.TblItem c ON c.ItemID=b.ItemID " & _
        "LEFT JOIN dbo.TblUnity d ON d.UnitID=b.UnitID " & _
        "WHERE b.FatoraID=@invoice AND b.DocumentType=@sheet AND ISNULL(b.IsEntajRow,0)<>1 AND ISNULL(b.HideRow,0)=0 " & _
        "ORDER BY b.IDNumber ASC"

    ''' <summary>
    ''' Being an aggregate without GROUP BY, this always returns exactly one row; a document with no
    ''' matching live journal lines gives 0 rows and a balance of 0.
    ''' </summary>
    Public Const JournalWitnessSql As String = "SELECT COUNT(*) AS QaidRows,ISNULL(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)),0) AS QaidBalance " & _
        "FROM dbo.TblQaid q INNER JOIN dbo.TblFatora a " & _
        "ON a.QaidID=q.QaidID AND a.FatoraID=q.DocumentID AND a.DocumentType=q.DocumentType " & _
        "WHERE a.FatoraID=@invoice AND a.DocumentType=@sheet " & _
        "AND q.DocumentWait<>1 AND q.Del<>1"

    ''' <summary>
    ''' Only LoadAsync sets these properties, each to a table copied out of the loaded DataSet.
    ''' </summary>
    Public Property Header As DataTable
    Public Property Products As DataTable
    Public Property Expenses As DataTable
    Public Property Raw As DataTable
    Public Property JournalWitness As DataTable

    ''' <summary>
    ''' Instances are only created through LoadAsync.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds a new array on each call, so no SqlParameter object is shared between loads.
    ''' </summary>
    Private Shared Function Parameters(invoice As Long, sheet As Long) As SqlParameter()
        Return {New SqlParameter("@invoice", SqlDbType.BigInt) With {.Value = invoice},
            New SqlParameter("@sheet", SqlDbType.BigInt) With {.Value = sheet}}
    End Function

    ''' <summary>
    ''' Returns 0 for a missing table or column and skips null cells. The sum is rounded to three
    ''' places away from zero, so 1.0005 becomes 1.001; a value that cannot be converted to a number
    ''' throws.
    ''' </summary>
    Public Shared Function SumColumn(table As DataTable, column As String) As Decimal
        If table Is Nothing OrElse Not table.Columns.Contains(column) Then Return 0D
        Dim t As Decimal = 0D
        For Each row As DataRow In table.Rows
            If Not row.IsNull(column) Then t += Convert.ToDecimal(row(column))
        Next
        Return Decimal.Round(t, 3, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Passing capturedSource keeps this read on a source captured earlier by the caller instead of
    ''' capturing it again here.
    ''' </summary>
    Public Shared Async Function LoadAsync(invoice As Long, sheet As Long, Optional capturedSource As String = Nothing) As Task(Of VelratoManufacturingPrintData)
        Dim src = If(capturedSource, VelratoReadOnlyDataLoader.CaptureCompanySource())
        Dim ds As DataSet = Await VelratoReadOnlyDataLoader.ExecuteCapturedReadBatchAsync(
            {HeaderSql, ProductsSql, ExpensesSql, RawSql, JournalWitnessSql},
            src, Parameters(invoice, sheet), 30, CancellationToken.None, True)
        Using ds
            ' Tables arrive in the order of the SQL array, so any other count would put results
            ' into the wrong properties.
            If ds.Tables.Count <> 5 Then Throw New InvalidOperationException("Incomplete saved manufacturing print data.")
            ' Each table is copied so it stays usable after the Using block disposes the DataSet.
            Return New VelratoManufacturingPrintData With {
                .Header = ds.Tables(0).Copy(), .Products = ds.Tables(1).Copy(),
                .Expenses = ds.Tables(2).Copy(), .Raw = ds.Tables(3).Copy(),
                .JournalWitness = ds.Tables(4).Copy()}
        End Using
    End Function
End Class
