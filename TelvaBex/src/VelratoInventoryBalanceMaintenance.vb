' Rebuilds stored stock balances and per-expiry-date balances for non-deleted items from their
' movement lines. Refresh first reads the candidate item IDs: all items, a single item, or only
' items with movement lines in a date range. It then processes those IDs in ascending chunks, and
' each chunk gets its own serializable transaction guarded by posting locks. For each item it
' calls RefreshStockScope and then replaces that item's TblSlahiaDate rows. It returns how many
' items were processed.
Imports System.Data.SqlClient

''' <summary>
''' Unified source of truth for inventory balance repair.
'''
''' Stock documents drive operational quantity and value. Slahia balances are
''' derived from the same active documents so mixed expiry/non-expiry goods cannot
''' fall out of sync.
'''
''' Bulk repair serializes against posting transactions by refreshing items in
''' small chunks under keyed item posting locks; the shared invoice posting lock
''' is taken only when keyed locks are unavailable or cannot be entered.
''' </summary>
Public NotInheritable Class VelratoInventoryBalanceMaintenance
    ''' <summary>
    ''' Caps how many items one transaction locks and repairs; for example, 45 items run as three
    ''' transactions starting at indexes 0, 20 and 40.
    ''' </summary>
    Private Const RefreshChunkSize As Integer = 20

    Private Sub New()
    End Sub

    ''' <summary>
    ''' itemID 0 means every non-deleted item. beforeCommit runs at most once, inside the final
    ''' chunk's transaction. When no item matches, no transaction opens, beforeCommit never runs and
    ''' the result is 0.
    ''' </summary>
    Public Shared Function Refresh(connectionString As String, Optional itemID As Long = 0, Optional fromDate As Date? = Nothing, Optional toDate As Date? = Nothing, Optional beforeCommit As Action = Nothing) As Integer
        ' Only the date parts are compared, so equal start and end days on different times are
        ' accepted.
        If fromDate.HasValue AndAlso toDate.HasValue AndAlso fromDate.Value.Date > toDate.Value.Date Then Throw New ArgumentException("تاريخ البداية يتجاوز النهاية.")

        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Dim itemSql As String = "SELECT i.ItemID FROM dbo.TblItem i WITH(UPDLOCK,HOLDLOCK) WHERE ISNULL(i.Del,0)<>1"
            If itemID > 0 Then itemSql &= " AND i.ItemID=@item"
            If fromDate.HasValue OrElse toDate.HasValue Then
                ' The join uses both FatoraID and DocumentType because a header is identified by
                ' the pair; an item qualifies if any one of its lines falls in the range.
                itemSql &= " AND EXISTS(SELECT 1 FROM dbo.TblFatoraHaraka h JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType WHERE h.ItemID=i.ItemID"
                If fromDate.HasValue Then itemSql &= " AND f.DocumentDate>=@from"
                If toDate.HasValue Then itemSql &= " AND f.DocumentDate<@until"
                itemSql &= ")"
            End If
            itemSql &= " ORDER BY i.ItemID"
            Dim itemIDs As New List(Of Long)()
            Using command As New SqlCommand(itemSql, connection)
                If itemID > 0 Then command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemID
                If fromDate.HasValue Then command.Parameters.Add("@from", SqlDbType.Date).Value = fromDate.Value.Date
                ' The upper bound is exclusive at the day after toDate, so the whole end day
                ' counts; toDate on the 10th gives DocumentDate < the 11th.
                If toDate.HasValue Then command.Parameters.Add("@until", SqlDbType.Date).Value = toDate.Value.Date.AddDays(1)
                Using reader As SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        itemIDs.Add(reader.GetInt64(0))
                    End While
                End Using
            End Using

            Dim refreshed As Integer = 0
            ' chunk is the start index of each group of up to RefreshChunkSize IDs.
            For chunk = 0 To itemIDs.Count - 1 Step RefreshChunkSize
                Dim commitRepair As Boolean
                ' This is true only for the last chunk; with 45 items, start 40 gives 60 >= 45,
                ' while start 20 gives 40 < 45.
                commitRepair = chunk + RefreshChunkSize >= itemIDs.Count

                ' Each chunk commits on its own, so chunks committed earlier stay repaired if a
                ' later chunk throws.
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    ' AndAlso short-circuits, so TryEnter is attempted only when KeyedAvailable
                    ' returns True. It receives only this chunk's IDs, and the shared lock is
                    ' taken if either call returns False.
                    If Not (SilaPostingLocks.KeyedAvailable(connection, transaction) AndAlso
                            SilaPostingLocks.TryEnter(connection, transaction,
                                Nothing, itemIDs.GetRange(chunk, Math.Min(RefreshChunkSize, itemIDs.Count - chunk)),
                                Nothing, False)) Then
                        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(connection, transaction)
                    End If

                    ' The bound is inclusive; with start 40 and 45 items, the loop ends at min(59,
                    ' 44) = 44.
                    For index = chunk To Math.Min(chunk + RefreshChunkSize - 1, itemIDs.Count - 1)
                        Dim repairedItemID As Long = itemIDs(index)
                        Using requestedItems As New DataTable()
                            requestedItems.Columns.Add("ItemID", GetType(Long))
                            requestedItems.Columns.Add("StoreID", GetType(Long))
                            ' One item per call, with StoreID passed as 0.
                            requestedItems.Rows.Add(repairedItemID, 0L)
                            SilaInventoryAtomicOperations.RefreshStockScope(requestedItems, connection, transaction,
                                False, 0, 0, False, True)
                        End Using

                        ' The item's expiry rows are deleted unconditionally and then rebuilt as
                        ' KmiaShra minus KmiaPay, summed per store and expiry date. Only
                        ' expiry-tracked items with ItemType other than 1 qualify, and only lines
                        ' from approved, non-deleted headers, allowed sheets and stores above 0
                        ' count. A non-qualifying item ends with no rows.
                        Using command As New SqlCommand("DELETE dbo.TblSlahiaDate WHERE ItemID=@item; INSERT dbo.TblSlahiaDate(ItemID,StoreID,SlahiaDate,SlahiaMelsavel) SELECT h.ItemID,h.StoreID,h.SlahiaDate,SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0)) FROM dbo.TblFatoraHaraka h JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType JOIN dbo.TblSheet s ON s.SheetID=h.DocumentType JOIN dbo.TblItem i ON i.ItemID=h.ItemID JOIN dbo.TblStore st ON st.StoreID=h.StoreID AND st.StoreID>0 WHERE h.ItemID=@item AND i.ItemType<>1 AND i.ItemHasSlahia=1 AND h.SlahiaDate IS NOT NULL AND ISNULL(f.DocumentWait,1)<>1 AND ISNULL(f.Del,0)<>1 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN(5,13,17,18) GROUP BY h.ItemID,h.StoreID,h.SlahiaDate;", connection, transaction)
                            command.Parameters.Add("@item", SqlDbType.BigInt).Value = repairedItemID
                            command.ExecuteNonQuery()
                        End Using
                    Next
                    ' The hook runs in the final transaction, so its work commits or rolls back
                    ' with the last chunk, and an exception from it aborts that chunk's repair.
                    If commitRepair AndAlso beforeCommit IsNot Nothing Then beforeCommit()
                    transaction.Commit()
                End Using
                ' Set after each commit; for 45 items it becomes 20, 40 and then 45.
                refreshed = Math.Min(chunk + RefreshChunkSize, itemIDs.Count)
            Next
            Return refreshed
        End Using
    End Function
End Class
