' Exposes the "item_stock" dataset: current per-store item balances for the report studio.
' Describe lists the fields, and Load builds and runs the query that returns them. The two must
' stay in step. Both check SilaInventoryReportQueryPolicy.CanViewAmounts, so sale_price is
' declared and selected together, or not at all. Load checks the report flag, then the parameters,
' then the user's store lock, before any SQL runs. Values reach SQL only as typed parameters.
Imports System.Data.SqlClient
Imports System.Text
Imports System.Threading

''' <summary>
''' مزوّد أرصدة الأصناف — نطاق تقرير قيمة المخزون الأصيل (TblItem &lt;- TblStoreItem):
''' الأصناف غير المحذوفة في المخازن الفعلية للمستخدم.
''' </summary>
Friend NotInheritable Class VelratoItemStockProvider
    Inherits SilaReportDatasetProvider

    ''' <summary>
    ''' Id is the key that the registry's Find matches ordinally and case-sensitively, and
    ''' ReportFlag is the permission that both Catalog and Load check through ctx.ReportAllowed.
    ''' </summary>
    Public Overrides ReadOnly Property Id As String = "item_stock"
    Public Overrides ReadOnly Property ReportFlag As String = "BarItemMelsavel"

    Public Overrides Function Describe(ctx As VelratoReportStudioContext) As SilaReportDatasetMetadata
        Dim meta As New SilaReportDatasetMetadata With {
            .DatasetId = Id,
            .Title = "أرصدة الأصناف في المخازن",
            .Grain = "صنف في مخزن (TblStoreItem بعد تجميع صفوف الرصيد المخزّنة)",
            .Description = "الكمية المتاحة لكل صنف في كل مخزن فعلي من الرصيد المخزّن نفسه الذي تعرضه شاشة قيمة المخزون؛ رصيد حالي لا تاريخي."
        }
        meta.Notes.Add("النطاق هو نطاق تقرير قيمة المخزون الأصيل: الأصناف المحذوفة والخدمات والإضافات مستبعدة، والمخازن الفعلية فقط، مع مخزن المستخدم المقفل عند منع تغييره.")
        meta.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "item_id", .Caption = "الصنف", .Type = "number"})
        meta.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "item_name", .Caption = "اسم الصنف", .Type = "text"})
        meta.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "item_code", .Caption = "كود الصنف", .Type = "text"})
        meta.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "store_id", .Caption = "المخزن", .Type = "number"})
        meta.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "store_name", .Caption = "اسم المخزن", .Type = "text"})
        meta.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "item_type", .Caption = "طبيعة الصنف", .Type = "text"})
        ' Quantity is summed because one item can have several stored balance rows in the same
        ' store.
        meta.Measures.Add(New SilaReportFieldMetadata With {.Key = "quantity", .Caption = "الكمية بالوحدة الأساسية", .Type = "number", .Aggregates = {"sum"}.ToList(), .Unit = "base"})
        ' The reorder level comes from the item row, so MAX only collapses repeated copies of the
        ' same value inside a group.
        meta.Measures.Add(New SilaReportFieldMetadata With {.Key = "reorder_level", .Caption = "حد الطلب", .Type = "number", .Aggregates = {"max"}.ToList(), .Unit = "base"})
        If SilaInventoryReportQueryPolicy.CanViewAmounts() Then
            meta.Measures.Add(New SilaReportFieldMetadata With {.Key = "sale_price", .Caption = "سعر البيع بعملة الصنف", .Type = "number", .Aggregates = {"min", "max"}.ToList(), .Currency = "document"})
        Else
            meta.Notes.Add("سعر البيع مخفي لعدم صلاحية عرض المبالغ.")
        End If
        meta.Params.Add(New SilaReportFieldMetadata With {.Key = "item_id", .Caption = "الصنف", .Type = "number"})
        meta.Params.Add(New SilaReportFieldMetadata With {.Key = "store_id", .Caption = "المخزن", .Type = "number"})
        Return meta
    End Function

    ''' <summary>
    ''' Permission is checked first, then both parameters are parsed. StrictLong adds its messages
    ''' to errors, and any entry in the list, even one added before this call, turns the result into
    ''' Invalid with the messages joined by " | ".
    ''' </summary>
    Public Overrides Function Load(ctx As VelratoReportStudioContext, definition As VelratoReportDefinition, resolvedPeriod As KeyValuePair(Of Date, Date), token As CancellationToken, errors As List(Of String)) As SilaReportProviderResult
        If Not ctx.ReportAllowed(ReportFlag) Then Return SilaReportProviderResult.Failed(SilaReportProviderState.Denied, "لا تملك صلاحية تقرير قيمة المخزون.")
        Dim itemId As Long? = VelratoReportDefinition.StrictLong(definition.Params, "item_id", errors)
        Dim storeId As Long? = VelratoReportDefinition.StrictLong(definition.Params, "store_id", errors)
        If errors.Count > 0 Then Return SilaReportProviderResult.Failed(SilaReportProviderState.Invalid, String.Join(" | ", errors))

        Dim sb As New StringBuilder()
        sb.Append("SELECT a.ItemID AS item_id, a.ItemName AS item_name, ISNULL(a.ItemCode,N'') AS item_code, b.StoreID AS store_id, ")
        sb.Append("(SELECT st.StoreName FROM dbo.TblStore st WHERE st.StoreID=b.StoreID) AS store_name, ")
        sb.Append("CASE WHEN a.ItemType=1 THEN N'خدمة' WHEN a.ItemType=4 THEN N'إضافات' ELSE N'مخزني' END AS item_type, ")
        ' The aggregates work with the GROUP BY appended near the end, so each output row is one
        ' item in one store.
        sb.Append("SUM(ISNULL(b.StoreMelsavel,0)) AS quantity, MAX(ISNULL(a.ItemMelsavelLow,0)) AS reorder_level")
        If SilaInventoryReportQueryPolicy.CanViewAmounts() Then sb.Append(", MAX(ISNULL(a.ItemSar,0)) AS sale_price")
        sb.Append(" FROM dbo.TblItem a JOIN dbo.TblStoreItem b ON a.ItemID=b.ItemID ")
        ' A NULL Del counts as not deleted. Types 1 and 4 are excluded. Only positive store ids
        ' that still exist in TblStore are kept.
        sb.Append("WHERE ISNULL(a.Del,0)<>1 AND a.ItemType<>1 AND a.ItemType<>4 AND b.StoreID>0 AND EXISTS(SELECT 1 FROM dbo.TblStore validReportStore WHERE validReportStore.StoreID=b.StoreID)")
        sb.Append(SilaItemMasterQueryHelper.StandardItemFilter(ctx.Source, "a"))

        Dim ps As New List(Of SqlParameter)()
        Dim urow As DataRow = ctx.UserRow
        ' This fails closed. A missing user row is accepted only when Actor is 0, and a user row
        ' without the StoreID or ChangeStore columns is denied.
        If (urow Is Nothing AndAlso ctx.Actor <> 0) OrElse (urow IsNot Nothing AndAlso (Not urow.Table.Columns.Contains("StoreID") OrElse Not urow.Table.Columns.Contains("ChangeStore"))) Then
            Return SilaReportProviderResult.Failed(SilaReportProviderState.Denied, "تعذر التحقق من نطاق المخزن للمستخدم.")
        End If
        ' Example: with StoreID 3 and ChangeStore 0, a request for store 5 is rejected, while no
        ' store or store 0 is narrowed to store 3. With a non-zero ChangeStore, the lock is
        ' ignored and the requested store applies.
        Dim lockedStore As Long = If(urow Is Nothing, 0L, CLng(OBJ.ToDec(urow("StoreID"), Nothing)))
        If lockedStore > 0 AndAlso urow IsNot Nothing AndAlso OBJ.ToDec(urow("ChangeStore"), Nothing) = 0 Then
            If storeId.HasValue AndAlso storeId.Value > 0 AndAlso storeId.Value <> lockedStore Then Return SilaReportProviderResult.Failed(SilaReportProviderState.Invalid, "المخزن مقفل على نطاق مستخدمك.")
            sb.Append(" AND b.StoreID=@LockedStore")
            ps.Add(New SqlParameter("@LockedStore", SqlDbType.BigInt) With {.Value = lockedStore})
        ElseIf storeId.HasValue AndAlso storeId.Value > 0 Then
            sb.Append(" AND b.StoreID=@StockStore") : ps.Add(New SqlParameter("@StockStore", SqlDbType.BigInt) With {.Value = storeId.Value})
        End If
        ' Likewise, an item id of zero or less returns all items in scope.
        If itemId.HasValue AndAlso itemId.Value > 0 Then sb.Append(" AND a.ItemID=@StockItem") : ps.Add(New SqlParameter("@StockItem", SqlDbType.BigInt) With {.Value = itemId.Value})
        sb.Append(" GROUP BY a.ItemID,a.ItemName,a.ItemCode,a.ItemType,b.StoreID")
        sb.Append(" ORDER BY a.ItemID,b.StoreID")
        ' The finished SQL and its parameter list go to the scoped reader, which produces the
        ' provider result and observes the cancellation token.
        Return VelratoReportScopedReader.Read(ctx, sb.ToString(), ps, token)
    End Function
End Class
