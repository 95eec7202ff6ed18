' Stores and reads slab rows in dbo.TblBarcode, where a slab is a barcode row with a non-empty
' Alhozma pack value, and writes a user-history note for each change. Save inserts or updates one
' slab. AddSlabs generates several slab codes under one pack inside an application lock.
' DeleteSlabs and DeletePack remove slabs that are not sold and not referenced by
' dbo.TblFatoraHaraka. Every write runs in one transaction per call and ends with
' RefreshDefaultItemBarcode before commit; history is published only after the commit succeeds.
' Read methods return an empty table, Nothing or an empty statement when the item id is not
' positive or no connection string is available.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' Core save/add/delete/query logic for the slab screens.
''' A slab belongs to a pack (Alhozma) and may carry a sub-pack code
''' (SubPackCode) - see VelratoSlabSubPacks for the sub-pack model.
''' </summary>
Public NotInheritable Class SilaSlabBarcodeService
    ''' <summary>
    ''' The private constructor prevents instances, so every member is reached through the class
    ''' name as Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ' Upper bound on how many candidate codes are probed while searching
    ' for a free code.
    Private Const MaxCodeSearchTries As Integer = 50

    ''' <summary>
    ''' Returns the connection string of OBJ.SQLconn, or an empty string when either is Nothing.
    ''' Every public method treats an empty result as "no database" and returns early without
    ''' opening a connection.
    ''' </summary>
    Private Shared Function CurrentConnectionString() As String
        If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then Return String.Empty
        Return OBJ.SQLconn.ConnectionString
    End Function

#Region "Save"

    ''' <summary>
    ''' Insert (BarcodeID = 0) or update (BarcodeID &lt;&gt; 0) one slab row.
    ''' The caller supplies the exact final pack value in record.Pack; the
    ''' pack text is stored as given.
    ''' </summary>
    Public Shared Function Save(record As VelratoSlabBarcodeRecord, itemName As String) As VelratoSlabSaveResult
        ' Outcome starts as Failed, so any early return that does not set its own outcome (null
        ' record, no connection, rejected update) reports Failed. HistoryTexts starts empty and
        ' gains one note only after a successful commit.
        Dim result As New VelratoSlabSaveResult
        result.Outcome = SilaSlabSaveOutcome.Failed
        result.HistoryTexts = New List(Of String)()
        If record Is Nothing Then
            result.Message = "لا توجد بيانات باركود للحفظ."
            Return result
        End If
        ' The checks run in a fixed order: item, then unit, then barcode, then connection. A
        ' record missing several of these reports only the first missing one.
        If record.ItemID <= 0 Then
            result.Outcome = SilaSlabSaveOutcome.MissingItem
            result.Message = "يجب اختيار الصنف اولا"
            Return result
        End If
        If record.UnitID <= 0 Then
            result.Outcome = SilaSlabSaveOutcome.MissingUnit
            result.Message = "يجب اختيار الوحدة اولا"
            Return result
        End If

        ' The barcode is trimmed before use, so a barcode of only spaces gives EmptyBarcode, and
        ' the trimmed text is what gets stored and compared.
        Dim barcodeText As String = (If(record.ItemBarcode, String.Empty)).Trim()
        If barcodeText.Length = 0 Then
            result.Outcome = SilaSlabSaveOutcome.EmptyBarcode
            result.Message = "رقم الباركود فارغ، الرجاء التأكد"
            Return result
        End If

        Dim connectionString As String = CurrentConnectionString()
        If connectionString.Length = 0 Then
            result.Message = "اتصال قاعدة البيانات غير متاح."
            Return result
        End If

        Dim itemNameText As String = (If(itemName, String.Empty)).Trim()
        Dim packText As String = (If(record.Pack, String.Empty)).Trim()
        ' Length and width go through VelratoSlabAreaLogic.ToMeters, while thickness is taken as
        ' given. The converted values are the ones stored, compared and written into the history
        ' text.
        Dim lengthValue As Decimal = VelratoSlabAreaLogic.ToMeters(record.LengthMeters)
        Dim widthValue As Decimal = VelratoSlabAreaLogic.ToMeters(record.WidthMeters)
        Dim thicknessValue As Decimal = record.ThicknessMeters
        ' The dimension and pack suffix for the history note is built before any database work. It
        ' is empty only when the pack is empty and all three values are zero.
        Dim cysarexHistoryText As String = BuildCysarexHistoryText(lengthValue, widthValue, thicknessValue, packText)
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                ' The cross checks run only when a pack is given: the pack text must not be
                ' another row's barcode, and the barcode must not be another row's pack. A plain
                ' barcode with no pack skips both checks.
                If packText.Length > 0 Then
                    ' The @id exclusion ignores the row being edited, so re-saving a slab whose
                    ' own barcode and pack are unchanged does not collide with itself. For an
                    ' insert, BarcodeID is 0.
                    If ValueExists(connection, Nothing, "SELECT TOP(1) BarcodeID FROM dbo.TblBarcode WHERE ItemBarcode=@value AND BarcodeID<>@id", packText, record.BarcodeID) Then
                        result.Outcome = SilaSlabSaveOutcome.PackUsedAsBarcode
                        result.Message = "رقم الحزمة هذا تم إدخاله مسبقاً كرقم باركود, الرجاء التأكد"
                        Return result
                    End If
                    If ValueExists(connection, Nothing, "SELECT TOP(1) BarcodeID FROM dbo.TblBarcode WHERE Alhozma=@value AND BarcodeID<>@id", barcodeText, record.BarcodeID) Then
                        result.Outcome = SilaSlabSaveOutcome.BarcodeUsedAsPack
                        result.Message = "رقم الباركود هذا تم إدخاله مسبقاً كرقم حزمة, الرجاء التأكد"
                        Return result
                    End If
                End If

                Dim duplicateOwnerId As Long = 0
                ' Looks for another row with the same barcode and returns its ItemID. This decides
                ' between DuplicateOtherItem and DuplicateSameItem.
                Using command As New SqlCommand("SELECT TOP(1) ItemID FROM dbo.TblBarcode WHERE ItemBarcode=@barcode AND BarcodeID<>@id", connection)
                    command.Parameters.Add("@barcode", SqlDbType.NVarChar, -1).Value = barcodeText
                    command.Parameters.Add("@id", SqlDbType.BigInt).Value = record.BarcodeID
                    Dim scalar As Object = command.ExecuteScalar()
                    If scalar IsNot Nothing AndAlso Not IsDBNull(scalar) Then duplicateOwnerId = Convert.ToInt64(scalar, CultureInfo.InvariantCulture)
                End Using
                ' The barcode belongs to a different item. That item's id is returned in
                ' OtherItemID and placed in the message, so the caller can point the user to it.
                If duplicateOwnerId <> 0 AndAlso duplicateOwnerId <> record.ItemID Then
                    result.Outcome = SilaSlabSaveOutcome.DuplicateOtherItem
                    result.OtherItemID = duplicateOwnerId
                    result.Message = "رقم الباركود هذا موجود مسبقاً للصنف رقم: [ " & duplicateOwnerId.ToString(CultureInfo.InvariantCulture) & " ], الرجاء التأكد"
                    Return result
                End If
                ' The same barcode already exists on another row of this item. The save is refused
                ' rather than merged, and the user is told to edit the existing line.
                If duplicateOwnerId <> 0 Then
                    result.Outcome = SilaSlabSaveOutcome.DuplicateSameItem
                    result.Message = "رقم الباركود هذا مسجل مسبقاً لهذا الصنف. انقر مرتين على سطره في القائمة لتعديله."
                    Return result
                End If

                ' Any Return inside this Using disposes the transaction without Commit, which
                ' rolls back everything done on it. The rejected-update path relies on this.
                Using transaction As SqlTransaction = connection.BeginTransaction()
                    If record.BarcodeID <> 0 Then
                        ' The update only touches a row that still matches both id and item, is
                        ' not sold, and has no invoice line in TblFatoraHaraka. It sets unit,
                        ' barcode, pack, length and width. Thickness and sale stay as stored, even
                        ' though FillBarcodeParameters also binds @hei and @sale.
                        Const updateSql As String = "UPDATE dbo.TblBarcode SET BarcodeUnitID=@unit, ItemBarcode=@barcode, Alhozma=@pack, Altol=@len, Alard=@wid WHERE BarcodeID=@id AND ItemID=@item AND ISNULL(BarcodeSale,0)=0 AND NOT EXISTS (SELECT 1 FROM dbo.TblFatoraHaraka h WHERE h.CysarexBarcodeID=dbo.TblBarcode.BarcodeID)"
                        Using command As New SqlCommand(updateSql, connection, transaction)
                            FillBarcodeParameters(command, record.ItemID, record.UnitID, barcodeText, packText, lengthValue, widthValue, thicknessValue, record.Sale)
                            command.Parameters.Add("@id", SqlDbType.BigInt).Value = record.BarcodeID
                            ' Zero affected rows means the slab was sold, referenced or deleted
                            ' since the list was loaded. The outcome stays Failed and the
                            ' transaction rolls back on dispose.
                            If command.ExecuteNonQuery() <> 1 Then
                                result.Message = "لا يمكن تعديل هذا اللوح: مباع أو مستخدم في فاتورة، أو حُذف. أعد تحميل القائمة."
                                result.ErrorText = "لم يتم تعديل السجل"
                                Return result
                            End If
                        End Using
                        result.Outcome = SilaSlabSaveOutcome.Updated
                        result.BarcodeID = record.BarcodeID
                    Else
                        ' The insert and SCOPE_IDENTITY run in one batch, so the returned id is
                        ' the identity produced by this INSERT statement and not by any other
                        ' scope.
                        Const insertSql As String = "INSERT INTO dbo.TblBarcode (ItemID, BarcodeUnitID, ItemBarcode, Alhozma, Altol, Alard, Alertefa, BarcodeSale) VALUES (@item, @unit, @barcode, @pack, @len, @wid, @hei, @sale); SELECT CAST(SCOPE_IDENTITY() AS bigint);"
                        Dim newId As Long
                        Using command As New SqlCommand(insertSql, connection, transaction)
                            FillBarcodeParameters(command, record.ItemID, record.UnitID, barcodeText, packText, lengthValue, widthValue, thicknessValue, record.Sale)
                            newId = CLng(command.ExecuteScalar())
                        End Using
                        result.Outcome = SilaSlabSaveOutcome.Inserted
                        result.BarcodeID = newId
                    End If

                    ' Runs inside the same transaction, so the item's default barcode is
                    ' recalculated from the rows as they will be committed.
                    RefreshDefaultItemBarcode(connection, transaction, record.ItemID)
                    transaction.Commit()
                End Using
            End Using

            ' Only Inserted and Updated can reach this point, so the Else branch always describes
            ' an update. The note text is appended to HistoryTexts and sent to the user history.
            If result.Outcome = SilaSlabSaveOutcome.Inserted Then
                Dim note As String = "إضافة الباركود: [ " & barcodeText & cysarexHistoryText & " ]  إلى الصنف: [ " & record.ItemID.ToString(CultureInfo.InvariantCulture) & " - " & itemNameText & " ]  عند الساعة: " & CStr(Now) & " "
                PublishHistory("إضافة باركود", note, result.HistoryTexts)
            Else
                Dim note As String = "تعديل الباركود: [ " & barcodeText & " ]  في الصنف: [ " & record.ItemID.ToString(CultureInfo.InvariantCulture) & " - " & itemNameText & " ]  إلى " & barcodeText & cysarexHistoryText & "  عند الساعة: " & CStr(Now) & " "
                PublishHistory("تعديل باركود", note, result.HistoryTexts)
            End If
        Catch ex As Exception
            ' Any exception, including a failed Open or a failed command, resets BarcodeID to 0
            ' and puts the exception text in ErrorText beside the fixed user message.
            result.Outcome = SilaSlabSaveOutcome.Failed
            result.BarcodeID = 0
            result.Message = "تعذر حفظ الباركود."
            result.ErrorText = ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Add N slabs of the same dimensions to one pack (Alhozma). Every slab
    ''' joins the same pack and gets the next generated code that is not yet
    ''' used as a barcode or a pack. If the pack parameter is empty a fresh
    ''' parent pack is generated.
    ''' </summary>
    Public Shared Function AddSlabs(itemId As Long, unitId As Long, pack As String, lengthMeters As Decimal, widthMeters As Decimal, thicknessMeters As Decimal, count As Integer, itemName As String) As VelratoSlabAddResult
        ' InsertedIds starts empty. The caller reads its Count to see how many slabs were created,
        ' and result.Pack to learn the pack that was used or generated.
        Dim result As New VelratoSlabAddResult
        result.Pack = (If(pack, String.Empty)).Trim()
        result.InsertedIds = New List(Of Long)()
        If itemId <= 0 Then
            result.ErrorText = "يجب اختيار الصنف اولا"
            Return result
        End If
        If unitId <= 0 Then
            result.ErrorText = "يجب اختيار الوحدة اولا"
            Return result
        End If
        ' Zero or negative length or width is rejected before any conversion. Thickness may be
        ' zero.
        If lengthMeters <= 0D OrElse widthMeters <= 0D Then
            result.ErrorText = "يجب إدخال الطول والعرض اولا"
            Return result
        End If
        ' A count of zero or less is treated as one slab, so a valid call always attempts at least
        ' one insert.
        If count < 1 Then count = 1

        Dim connectionString As String = CurrentConnectionString()
        If connectionString.Length = 0 Then
            result.ErrorText = "اتصال قاعدة البيانات غير متاح."
            Return result
        End If

        Dim itemNameText As String = (If(itemName, String.Empty)).Trim()
        Dim lengthValue As Decimal = VelratoSlabAreaLogic.ToMeters(lengthMeters)
        Dim widthValue As Decimal = VelratoSlabAreaLogic.ToMeters(widthMeters)
        ' Here thickness is also converted with ToMeters, and the converted values are the ones
        ' used both to build the codes and to store them.
        Dim thicknessValue As Decimal = VelratoSlabAreaLogic.ToMeters(thicknessMeters)
        Dim insertedBarcodes As New List(Of String)()
        ' Counts slabs whose generated code was still taken after all retries. Those slabs are
        ' skipped, not inserted, and the count is added to the message.
        Dim usedPackAsBarcodeCount As Integer = 0
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Using transaction As SqlTransaction = connection.BeginTransaction()
                    ' Takes an exclusive application lock named after the item, owned by the
                    ' transaction, waiting up to 15 seconds. Two AddSlabs calls for the same item
                    ' therefore cannot compute the same next sequence or pack at once. A timeout
                    ' makes the batch THROW error 51000, which lands in the Catch below. The lock
                    ' is released when the transaction commits or rolls back.
                    Using lockCommand As New SqlCommand("DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@resource,@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=15000; IF @r<0 THROW 51000,N'جهاز آخر يضيف ألواح هذا الصنف الآن. أعد المحاولة بعد لحظات.',1;", connection, transaction)
                        lockCommand.Parameters.Add("@resource", SqlDbType.NVarChar, 255).Value =
                            "Sila.Slab." & itemId.ToString(CultureInfo.InvariantCulture)
                        lockCommand.ExecuteNonQuery()
                    End Using
                    Dim packText As String = result.Pack
                    ' With no pack supplied, a new "itemId-n" pack is generated under the lock.
                    ' Nothing means no free candidate was found within the try limit; the early
                    ' return rolls the transaction back.
                    If packText.Length = 0 Then
                        packText = GenerateNextPackCode(connection, transaction, itemId)
                        If packText Is Nothing Then
                            result.ErrorText = "تعذر توليد رقم حزمة جديد غير مستخدم لهذا الصنف."
                            Return result
                        End If
                        result.Pack = packText
                    End If
                    ' The pack text must not already be used as any row's barcode. Passing 0 as
                    ' the excluded id makes the check cover every row.
                    If ValueExists(connection, transaction, "SELECT TOP(1) BarcodeID FROM dbo.TblBarcode WHERE ItemBarcode=@value AND BarcodeID<>@id", packText, 0L) Then
                        result.ErrorText = "رقم الحزمة هذا تم إدخاله مسبقاً كرقم باركود, الرجاء التأكد"
                        Return result
                    End If

                    Dim insertSql As String = "INSERT INTO dbo.TblBarcode (ItemID, BarcodeUnitID, ItemBarcode, Alhozma, Altol, Alard, Alertefa, BarcodeSale) VALUES (@item, @unit, @barcode, @pack, @len, @wid, @hei, @sale); SELECT CAST(SCOPE_IDENTITY() AS bigint);"
                    For i As Integer = 1 To count
                        ' The sequence is recomputed on every pass. The query runs on the same
                        ' transaction, so it already sees the rows inserted by earlier passes.
                        ' Example: existing slab suffixes peak at 7 gives 8, and after inserting
                        ' "...-8" the next pass gives 9.
                        Dim [sub] As Integer = NextSlabSequence(connection, transaction, itemId)
                        Dim generatedCode As String = VelratoSlabAreaLogic.BuildSlabBarcode(itemId, lengthValue, widthValue, thicknessValue, [sub])

                        Dim tries As Integer = 0
                        ' If the code is taken as a barcode or pack anywhere, the sub-number is
                        ' raised by one and the code rebuilt, at most MaxCodeSearchTries (50)
                        ' times. Example: sub 8 taken, 9 taken, 10 free means two tries and code
                        ' "...-10".
                        While tries < MaxCodeSearchTries AndAlso SlabCodeInUse(connection, transaction, generatedCode)
                            [sub] += 1
                            tries += 1
                            generatedCode = VelratoSlabAreaLogic.BuildSlabBarcode(itemId, lengthValue, widthValue, thicknessValue, [sub])
                        End While
                        ' The final candidate is checked once more because the loop can also end
                        ' by running out of tries. A still-used code skips this slab and moves to
                        ' the next.
                        If SlabCodeInUse(connection, transaction, generatedCode) Then
                            usedPackAsBarcodeCount += 1
                            Continue For
                        End If

                        Dim newId As Long
                        Using command As New SqlCommand(insertSql, connection, transaction)
                            FillBarcodeParameters(command, itemId, unitId, generatedCode, packText, lengthValue, widthValue, thicknessValue, 0)
                            newId = CLng(command.ExecuteScalar())
                        End Using
                        result.InsertedIds.Add(newId)
                        insertedBarcodes.Add(generatedCode)
                    Next

                    ' When every slab was skipped, the method returns without Commit, so the
                    ' transaction rolls back. No history is written and the error explains that
                    ' all generated numbers were taken.
                    If result.InsertedIds.Count = 0 Then
                        result.ErrorText = "لم يتم إضافة أي باركود؛ الأرقام المتولدة مستخدمة مسبقاً."
                        If usedPackAsBarcodeCount > 0 Then
                            result.Message = "رقم الباركود هذا تم إدخاله مسبقاً كرقم حزمة, الرجاء التأكد"
                        End If
                        Return result
                    End If

                    ' The default-barcode refresh and the commit happen once for the whole batch,
                    ' so either all inserted slabs persist together or none do.
                    RefreshDefaultItemBarcode(connection, transaction, itemId)
                    transaction.Commit()
                End Using
            End Using

            ' History is written only after a successful commit, one note per inserted code. Every
            ' note shares the same dimension and pack suffix built from result.Pack.
            Dim cysarexHistoryText As String = BuildCysarexHistoryText(lengthValue, widthValue, thicknessValue, result.Pack)
            For Each barcodeText As String In insertedBarcodes
                Dim note As String = "إضافة الباركود: [ " & barcodeText & cysarexHistoryText & " ]  إلى الصنف: [ " & itemId.ToString(CultureInfo.InvariantCulture) & " - " & itemNameText & " ]  عند الساعة: " & CStr(Now) & " "
                PublishHistory("إضافة باركود", note, Nothing)
            Next

            ' The success message reports how many slabs were inserted and the pack. When some
            ' codes were skipped, a second clause adds how many.
            result.Message = "تم إضافة " & result.InsertedIds.Count.ToString(CultureInfo.InvariantCulture) & " باركود في الحزمة: " & result.Pack
            If usedPackAsBarcodeCount > 0 Then
                result.Message &= "، وتم تجاوز " & usedPackAsBarcodeCount.ToString(CultureInfo.InvariantCulture) & " باركود مستخدم مسبقاً"
            End If
        Catch ex As Exception
            result.Message = "تعذر إضافة ألواح الحزمة."
            result.ErrorText = ex.Message
        End Try
        Return result
    End Function

#End Region

#Region "Delete"

    ''' <summary>
    ''' Delete several slabs of one item (the current multi-selection).
    ''' Sold/referenced rows are skipped and reported instead of deleted.
    ''' Dissolves singleton sub-packs and refreshes the item's default barcode.
    ''' </summary>
    Public Shared Function DeleteSlabs(itemId As Long, barcodeIds As IList(Of Long), itemName As String) As VelratoSlabDeleteResult
        ' All three id lists are created up front, so callers can read them even after an early
        ' return or an exception.
        Dim result As New VelratoSlabDeleteResult
        result.DeletedIds = New List(Of Long)()
        result.SkippedSoldIds = New List(Of Long)()
        result.SkippedReferencedIds = New List(Of Long)()
        If itemId <= 0 Then
            result.ErrorText = "يجب اختيار الصنف اولا"
            Return result
        End If
        ' Keeps only positive ids and drops repeats, in their first-seen order. Example: {5, 0, 5,
        ' 9} becomes {5, 9}.
        Dim ids As New List(Of Long)()
        If barcodeIds IsNot Nothing Then
            For Each id As Long In barcodeIds
                If id > 0 AndAlso Not ids.Contains(id) Then ids.Add(id)
            Next
        End If
        ' An empty or all-invalid selection returns an empty result with no ErrorText and never
        ' touches the database.
        If ids.Count = 0 Then Return result

        Dim connectionString As String = CurrentConnectionString()
        If connectionString.Length = 0 Then
            result.ErrorText = "اتصال قاعدة البيانات غير متاح."
            Return result
        End If

        Dim itemNameText As String = (If(itemName, String.Empty)).Trim()
        Dim candidateIds As New List(Of Long)()
        Dim candidateBarcodes As New List(Of String)()
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Using transaction As SqlTransaction = connection.BeginTransaction()
                    ' Reads only rows of this item among the requested ids, with sold and
                    ' referenced flags worked out in SQL. Ids of other items or missing rows
                    ' simply do not come back and appear in none of the result lists.
                    Dim selectSql As String = "SELECT b.BarcodeID, b.ItemBarcode, " &
                        "CASE WHEN ISNULL(b.BarcodeSale,0)=1 THEN 1 ELSE 0 END AS SoldFlag, " &
                        "CASE WHEN EXISTS (SELECT 1 FROM dbo.TblFatoraHaraka h WHERE h.CysarexBarcodeID=b.BarcodeID) THEN 1 ELSE 0 END AS ReferencedFlag " &
                        "FROM dbo.TblBarcode b " &
                        "WHERE b.ItemID=@item AND b.BarcodeID IN (" & BuildParameterList(ids.Count) & ") " &
                        "ORDER BY b.BarcodeID"
                    Dim table As New DataTable()
                    Using select_Command As New SqlCommand(selectSql, connection, transaction)
                        select_Command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
                        AddIdParameters(select_Command, ids)
                        Using adapter As New SqlDataAdapter(select_Command)
                            adapter.Fill(table)
                        End Using
                    End Using

                    For Each row As DataRow In table.Rows
                        Dim barcodeId As Long = CLng(row("BarcodeID"))
                        Dim barcodeText As String = Convert.ToString(row("ItemBarcode")).Trim()
                        ' Sold is checked before referenced, so a slab that is both sold and on an
                        ' invoice is reported only in SkippedSoldIds.
                        If Convert.ToInt32(row("SoldFlag")) = 1 Then
                            result.SkippedSoldIds.Add(barcodeId)
                        ElseIf Convert.ToInt32(row("ReferencedFlag")) = 1 Then
                            result.SkippedReferencedIds.Add(barcodeId)
                        Else
                            candidateIds.Add(barcodeId)
                            candidateBarcodes.Add(barcodeText)
                        End If
                    Next

                    If candidateIds.Count > 0 Then
                        ' The DELETE repeats the sold and referenced guards and uses OUTPUT to
                        ' return the ids it removed. Rows that changed after the SELECT are not
                        ' deleted by mistake, and the reported list matches what was actually
                        ' removed.
                        Dim deleteSql As String = "DELETE FROM dbo.TblBarcode OUTPUT deleted.BarcodeID " &
                            "WHERE ItemID=@item AND BarcodeID IN (" & BuildParameterList(candidateIds.Count) & ") " &
                            "AND ISNULL(BarcodeSale,0)=0 " &
                            "AND NOT EXISTS (SELECT 1 FROM dbo.TblFatoraHaraka h WHERE h.CysarexBarcodeID=dbo.TblBarcode.BarcodeID)"
                        Dim actuallyDeleted As New HashSet(Of Long)()
                        Using command As New SqlCommand(deleteSql, connection, transaction)
                            command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
                            AddIdParameters(command, candidateIds)
                            Using readerDelete As SqlDataReader = command.ExecuteReader()
                                While readerDelete.Read()
                                    actuallyDeleted.Add(readerDelete.GetInt64(0))
                                End While
                            End Using
                        End Using
                        ' Rows the guarded DELETE refused must not be reported as deleted.
                        For k As Integer = candidateIds.Count - 1 To 0 Step -1
                            ' The walk runs backwards so that RemoveAt does not shift indexes
                            ' still to be visited. It removes from both lists at the same index,
                            ' which keeps candidateIds and candidateBarcodes aligned for the
                            ' history loop.
                            If Not actuallyDeleted.Contains(candidateIds(k)) Then
                                result.SkippedReferencedIds.Add(candidateIds(k))
                                candidateIds.RemoveAt(k)
                                candidateBarcodes.RemoveAt(k)
                            End If
                        Next

                        ' The default barcode is recalculated and
                        ' VelratoSlabSubPacks.DissolveSingletons runs on the same transaction, so
                        ' both see the rows after the deletion and commit together with it.
                        RefreshDefaultItemBarcode(connection, transaction, itemId)
                        VelratoSlabSubPacks.DissolveSingletons(connection, transaction, itemId)
                        ' Commit happens only when there were candidates. If every row was
                        ' skipped, the transaction held only reads and is disposed without commit.
                        transaction.Commit()
                    End If
                End Using
            End Using

            ' DeletedIds is filled only after the commit. One history note is then written per
            ' deleted barcode, using the parallel candidateBarcodes list.
            result.DeletedIds.AddRange(candidateIds)
            For index As Integer = 0 To candidateIds.Count - 1
                Dim note As String = "حذف الباركود: [ " & candidateBarcodes(index) & " ]  من الصنف: [ " & itemId.ToString(CultureInfo.InvariantCulture) & " - " & itemNameText & " ]  عند الساعة: " & CStr(Now) & " "
                PublishHistory("حذف باركود", note, Nothing)
            Next
        Catch ex As Exception
            ' On an exception, DeletedIds stays empty, but the skipped lists keep whatever the
            ' classification loop had already added.
            result.ErrorText = ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    ''' All slab ids of one pack.
    ''' </summary>
    Public Shared Function PackSlabIds(itemId As Long, pack As String) As List(Of Long)
        ' Returns an empty list for a non-positive item, a blank pack, or no connection. This
        ' method has no Try, so database errors reach the caller.
        Dim ids As New List(Of Long)()
        Dim packText As String = (If(pack, String.Empty)).Trim()
        If itemId <= 0 OrElse packText.Length = 0 Then Return ids

        Dim connectionString As String = CurrentConnectionString()
        If connectionString.Length = 0 Then Return ids

        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' Both sides are trimmed before comparison: the parameter in .NET and the column with
            ' LTRIM/RTRIM, with NULL read as empty. Stored padding therefore does not hide a slab
            ' from its pack.
            Using command As New SqlCommand("SELECT BarcodeID FROM dbo.TblBarcode " &
                                            "WHERE ItemID=@item " &
                                            "AND LTRIM(RTRIM(ISNULL(Alhozma,N'')))=@pack " &
                                            "ORDER BY BarcodeID", connection)
                command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
                command.Parameters.Add("@pack", SqlDbType.NVarChar, 300).Value = packText
                Using reader As SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        ids.Add(reader.GetInt64(0))
                    End While
                End Using
            End Using
        End Using
        Return ids
    End Function

    ''' <summary>Delete every deletable slab of one pack.</summary>
    Public Shared Function DeletePack(itemId As Long, pack As String, itemName As String) As VelratoSlabDeleteResult
        ' A blank pack returns a result with all lists empty and an error. It never calls
        ' PackSlabIds, because an empty pack would match nothing anyway.
        Dim packText As String = (If(pack, String.Empty)).Trim()
        If packText.Length = 0 Then
            Return New VelratoSlabDeleteResult With {.DeletedIds = New List(Of Long)(), .SkippedSoldIds = New List(Of Long)(), .SkippedReferencedIds = New List(Of Long)(), .ErrorText = "اختر الحزمة أولًا."}
        End If
        ' PackSlabIds is evaluated before DeleteSlabs starts, so an exception while listing the
        ' pack propagates out of DeletePack rather than into the result's ErrorText.
        Return DeleteSlabs(itemId, PackSlabIds(itemId, packText), itemName)
    End Function

#End Region

#Region "Query"

    ''' <summary>Slabs attached to one item, ordered by id.</summary>
    Public Shared Function LoadItemSlabs(itemId As Long, includeSold As Boolean) As DataTable
        ' Without a valid item or connection, AddSlabTableColumns gives the empty table the same
        ' column names as a filled one, so grids bound to it keep their columns.
        Dim table As New DataTable("ItemSlabs")
        If itemId <= 0 Then
            AddSlabTableColumns(table)
            Return table
        End If
        Dim connectionString As String = CurrentConnectionString()
        If connectionString.Length = 0 Then
            AddSlabTableColumns(table)
            Return table
        End If
        Using connection As New SqlConnection(connectionString)
            connection.Open()

            ' When VelratoSlabSubPacks.IsReady returns false, SubPackCode is produced as an empty
            ' nvarchar constant instead of reading the column. The result always has a SubPackCode
            ' column either way.
            Dim selectPrefix As String = If(VelratoSlabSubPacks.IsReady(connection, Nothing), "ISNULL(b.SubPackCode,N'') AS SubPackCode, ", "CONVERT(nvarchar(400),N'') AS SubPackCode, ")
            ' Only rows with a non-empty Alhozma are returned. Plain barcodes without a pack are
            ' not slabs and stay out of the list.
            Dim selectSql As String = "SELECT b.BarcodeID, b.ItemID, b.BarcodeUnitID, b.ItemBarcode, b.Alhozma, b.Altol, b.Alard, b.Alertefa, ISNULL(b.BarcodeSale,0) AS BarcodeSale, " &
                "CASE WHEN ISNULL(b.BarcodeSale,0)=1 THEN N'مباع' ELSE N'غير مباع' END AS BarcodeSaleStatus, " & selectPrefix & "u.UnitName AS BarcodeUnitName " &
                "FROM dbo.TblBarcode b LEFT JOIN dbo.TblUnity u ON u.UnitID=b.BarcodeUnitID " &
                "WHERE b.ItemID=@item AND (b.Alhozma IS NOT NULL AND b.Alhozma<>'')"
            ' With includeSold False, rows whose BarcodeSale is 1, or any non-zero value, are left
            ' out. NULL counts as unsold.
            If Not includeSold Then selectSql &= " AND ISNULL(b.BarcodeSale,0)=0"
            selectSql &= " ORDER BY b.BarcodeID"
            Using command As New SqlCommand(selectSql, connection)
                command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
                Using adapter As New SqlDataAdapter(command)
                    adapter.Fill(table)
                End Using
            End Using

            ' The area column is added after Fill and computed in .NET by
            ' VelratoSlabAreaLogic.Area. A NULL length or width counts as 0.
            table.Columns.Add("AreaSquareMeters", GetType(Decimal))
            For Each row As DataRow In table.Rows
                Dim lengthValue As Decimal = If(row.IsNull("Altol"), 0D, CDec(row("Altol")))
                Dim widthValue As Decimal = If(row.IsNull("Alard"), 0D, CDec(row("Alard")))
                row("AreaSquareMeters") = VelratoSlabAreaLogic.Area(lengthValue, widthValue)
            Next
        End Using
        Return table
    End Function

    ''' <summary>
    ''' Loads the item header and the slab lines of one item for VelratoSlabAreaLogic.Build. Only
    ''' rows with a pack are included, ordered by BarcodeID.
    ''' </summary>
    Public Shared Function LoadItemStatement(itemId As Long) As VelratoSlabItemStatement
        ' Always returns the result of VelratoSlabAreaLogic.Build. With a bad id, no connection,
        ' or an unknown item, Build receives empty code and name and an empty row list.
        Dim itemCode As String = String.Empty
        Dim itemName As String = String.Empty
        Dim rows As New List(Of VelratoSlabStatementRow)()
        Dim connectionString As String = CurrentConnectionString()
        If itemId <= 0 OrElse connectionString.Length = 0 Then Return VelratoSlabAreaLogic.Build(itemId, itemCode, itemName, rows)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlCommand("SELECT ItemCode, ItemName FROM dbo.TblItem WHERE ItemID=@item", connection)
                command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
                Dim headerTable As New DataTable()
                Using adapter As New SqlDataAdapter(command)
                    adapter.Fill(headerTable)
                End Using
                ' An item missing from TblItem leaves code and name empty, while its slab lines
                ' are still loaded below.
                If headerTable.Rows.Count > 0 Then
                    itemCode = Convert.ToString(headerTable.Rows(0)("ItemCode")).Trim()
                    itemName = Convert.ToString(headerTable.Rows(0)("ItemName")).Trim()
                End If
            End Using

            ' Uses the same non-empty-pack filter as LoadItemSlabs, so the statement and the grid
            ' list the same slabs, sold ones included.
            Dim selectSql As String = "SELECT BarcodeID, ItemBarcode, Alhozma, Altol, Alard, ISNULL(BarcodeSale,0) AS BarcodeSale " &
                "FROM dbo.TblBarcode WHERE ItemID=@item AND (Alhozma IS NOT NULL AND Alhozma<>'') ORDER BY BarcodeID"
            Using command As New SqlCommand(selectSql, connection)
                command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
                Dim linesTable As New DataTable()
                Using adapter As New SqlDataAdapter(command)
                    adapter.Fill(linesTable)
                End Using
                For Each row As DataRow In linesTable.Rows
                    ' Length and width are passed raw, with NULL as 0, and left to Build to
                    ' interpret. Sale cannot be NULL here because of the ISNULL in the query.
                    rows.Add(New VelratoSlabStatementRow With {
                        .BarcodeID = CLng(row("BarcodeID")),
                        .ItemBarcode = Convert.ToString(row("ItemBarcode")),
                        .Pack = Convert.ToString(row("Alhozma")),
                        .LengthRaw = If(row.IsNull("Altol"), 0D, CDec(row("Altol"))),
                        .WidthRaw = If(row.IsNull("Alard"), 0D, CDec(row("Alard"))),
                        .Sale = CInt(row("BarcodeSale"))
                    })
                Next
            End Using
        End Using
        Return VelratoSlabAreaLogic.Build(itemId, itemCode, itemName, rows)
    End Function

    ''' <summary>Item header (code, name, default unit).</summary>
    Public Shared Function LoadItemHeader(itemId As Long) As DataRow
        ' Returns Nothing when the id is not positive, no connection is available, or the item
        ' does not exist.
        If itemId <= 0 Then Return Nothing
        Dim connectionString As String = CurrentConnectionString()
        If connectionString.Length = 0 Then Return Nothing

        ' The LEFT JOIN still returns an item that has no default unit, with UnitID and UnitName
        ' NULL. If several units are flagged as default, ORDER BY u.UnitID picks the lowest.
        Const headerSql As String = "SELECT TOP(1) i.ItemID, i.ItemCode, i.ItemName, u.UnitID, u.UnitName " &
            "FROM dbo.TblItem i LEFT JOIN dbo.TblUnity u ON u.ItemID=i.ItemID AND u.UnitDefult=1 " &
            "WHERE i.ItemID=@item ORDER BY i.ItemID, u.UnitID"
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlCommand(headerSql, connection)
                command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
                Dim table As New DataTable("ItemHeader")
                Using adapter As New SqlDataAdapter(command)
                    adapter.Fill(table)
                End Using
                ' The returned DataRow belongs to the DataTable created here, which the caller
                ' keeps alive through the row.
                If table.Rows.Count = 0 Then Return Nothing
                Return table.Rows(0)
            End Using
        End Using
    End Function

#End Region

#Region "Internals"

    ''' <summary>
    ''' Adds the note to historyTexts when a list is given; only Save passes one. It then records it
    ''' through SetUserHistory.
    ''' </summary>
    Private Shared Sub PublishHistory(harakaType As String, note As String, historyTexts As List(Of String))
        If historyTexts IsNot Nothing Then
            historyTexts.Add(note)
        End If
        ' Failures inside SetUserHistory are swallowed. A history error therefore never changes
        ' the outcome of a write that has already committed.
        Try
            SetUserHistory(0, 0, harakaType, note)
        Catch
        End Try
    End Sub

    Private Shared Sub RefreshDefaultItemBarcode(con As SqlConnection, tx As SqlTransaction, itemId As Long)
        ' Sets the item's DefultItemBarcode to its lowest-BarcodeID barcode with no pack, meaning
        ' a plain barcode and not a slab. If the item has none, the subquery gives NULL and the
        ' column is cleared.
        Const sql As String = "UPDATE dbo.TblItem SET DefultItemBarcode=(SELECT TOP(1) b.ItemBarcode FROM dbo.TblBarcode b WHERE b.ItemID=dbo.TblItem.ItemID AND (b.Alhozma IS NULL OR b.Alhozma='') ORDER BY b.BarcodeID) WHERE ItemID=@item"
        Using command As New SqlCommand(sql, con, tx)
            command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Binds the full parameter set used by the insert and update statements. Each statement uses
    ''' only the names it contains.
    ''' </summary>
    Private Shared Sub FillBarcodeParameters(cmd As SqlCommand, itemId As Long, unitId As Long, barcodeText As String, packText As String, lengthValue As Decimal, widthValue As Decimal, thicknessValue As Decimal, sale As Integer?)
        cmd.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
        cmd.Parameters.Add("@unit", SqlDbType.BigInt).Value = unitId
        cmd.Parameters.Add("@barcode", SqlDbType.NVarChar, -1).Value = barcodeText
        cmd.Parameters.Add("@pack", SqlDbType.NVarChar, -1).Value = packText
        ' Length, width and thickness are declared as decimal(18,3) parameters.
        Dim lengthParam As SqlParameter = cmd.Parameters.Add("@len", SqlDbType.Decimal)
        lengthParam.Precision = 18
        lengthParam.Scale = 3
        lengthParam.Value = lengthValue
        Dim widthParam As SqlParameter = cmd.Parameters.Add("@wid", SqlDbType.Decimal)
        widthParam.Precision = 18
        widthParam.Scale = 3
        widthParam.Value = widthValue
        Dim thicknessParam As SqlParameter = cmd.Parameters.Add("@hei", SqlDbType.Decimal)
        thicknessParam.Precision = 18
        thicknessParam.Scale = 3
        thicknessParam.Value = thicknessValue
        ' A Nothing sale is sent as DBNull. AddSlabs passes 0, so new slabs are stored as unsold.
        Dim saleParam As SqlParameter = cmd.Parameters.Add("@sale", SqlDbType.Int)
        If sale.HasValue Then
            saleParam.Value = sale.Value
        Else
            saleParam.Value = DBNull.Value
        End If
    End Sub

    Private Shared Function FindBarcodeOwnerId(con As SqlConnection, tx As SqlTransaction, barcodeText As String) As Long
        Using command As New SqlCommand("SELECT TOP(1) ItemID FROM dbo.TblBarcode WHERE ItemBarcode=@barcode", con, tx)
            command.Parameters.Add("@barcode", SqlDbType.NVarChar, -1).Value = barcodeText
            Dim scalar As Object = command.ExecuteScalar()
            If scalar Is Nothing OrElse IsDBNull(scalar) Then Return 0
            Return CLng(scalar)
        End Using
    End Function

    ''' <summary>Runs an existence check with @value and an excluded @id.</summary>
    Private Shared Function ValueExists(con As SqlConnection, tx As SqlTransaction, sql As String, value As String, excludedBarcodeId As Long) As Boolean
        ' ExecuteScalar returns Nothing when the query yields no rows, so a True result means at
        ' least one row matched. The given sql must use both @value and @id.
        Using command As New SqlCommand(sql, con, tx)
            command.Parameters.Add("@value", SqlDbType.NVarChar, -1).Value = value
            command.Parameters.Add("@id", SqlDbType.BigInt).Value = excludedBarcodeId
            Return command.ExecuteScalar() IsNot Nothing
        End Using
    End Function

    ''' <summary>Global check: the code is already in use as a barcode or as a pack elsewhere.</summary>
    Private Shared Function SlabCodeInUse(con As SqlConnection, tx As SqlTransaction, code As String) As Boolean
        ' The UNION ALL checks the barcode column and the pack column across every item.
        ' ExecuteScalar is Nothing only when neither half finds a row, so a code is free only if
        ' it is unused in both roles everywhere.
        Const sql As String = "SELECT TOP(1) BarcodeID FROM dbo.TblBarcode WHERE ItemBarcode=@code UNION ALL SELECT TOP(1) BarcodeID FROM dbo.TblBarcode WHERE Alhozma=@code"
        Using command As New SqlCommand(sql, con, tx)
            command.Parameters.Add("@code", SqlDbType.NVarChar, -1).Value = code
            Return command.ExecuteScalar() IsNot Nothing
        End Using
    End Function

    ''' <summary>
    ''' Next free parent pack number of the item (itemId-n), used when no
    ''' pack is given.
    ''' </summary>
    Private Shared Function GenerateNextPackCode(con As SqlConnection, tx As SqlTransaction, itemId As Long) As String
        ' Example for item 42: packs "42-3", "42-7" and "42-x" make SUBSTRING start at position 4,
        ' TRY_CONVERT gives 3, 7 and NULL, the maximum is 7, and the first candidate is "42-8".
        Dim prefix As String = itemId.ToString(CultureInfo.InvariantCulture) & "-"
        Dim lastPack As Long = 0
        Using command As New SqlCommand("SELECT MAX(TRY_CONVERT(bigint, SUBSTRING(Alhozma, @start, 4000))) FROM dbo.TblBarcode WHERE ItemID=@item AND Alhozma LIKE @pattern", con, tx)
            command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
            command.Parameters.Add("@pattern", SqlDbType.NVarChar, -1).Value = prefix & "%"
            command.Parameters.Add("@start", SqlDbType.Int).Value = prefix.Length + 1
            Dim scalar As Object = command.ExecuteScalar()
            If scalar IsNot Nothing AndAlso Not IsDBNull(scalar) Then lastPack = CLng(scalar)
        End Using
        ' When no numeric "itemId-n" pack exists, the count of distinct non-empty packs is the
        ' starting point instead. Two existing packs "A" and "B" give "42-3"; no packs at all
        ' gives "42-1".
        If lastPack = 0 Then
            Using command As New SqlCommand("SELECT COUNT(DISTINCT Alhozma) FROM dbo.TblBarcode WHERE ItemID=@item AND Alhozma IS NOT NULL AND Alhozma<>''", con, tx)
                command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
                Dim scalar As Object = command.ExecuteScalar()
                If scalar IsNot Nothing AndAlso Not IsDBNull(scalar) Then lastPack = CLng(scalar)
            End Using
        End If
        ' Up to MaxCodeSearchTries consecutive candidates are probed against every barcode and
        ' pack. Nothing is returned when all of them are taken.
        Dim candidate As Long = lastPack + 1
        For tries As Integer = 0 To MaxCodeSearchTries - 1
            Dim candidateText As String = prefix & candidate.ToString(CultureInfo.InvariantCulture)
            If Not SlabCodeInUse(con, tx, candidateText) Then Return candidateText
            candidate += 1
        Next
        Return Nothing
    End Function

    ''' <summary>Next slab sub-number over the whole item.</summary>
    Private Shared Function NextSlabSequence(con As SqlConnection, tx As SqlTransaction, itemId As Long) As Integer
        ' Works across all slabs of the item, not one pack, so sequence numbers never restart when
        ' a new pack begins.
        Dim lastSub As Long = 0
        ' Takes the text after the last '-' of each slab barcode through REVERSE and CHARINDEX.
        ' Example: "ABC-15" gives "15". Barcodes without '-' or with a non-numeric tail give NULL
        ' and are ignored by MAX.
        Const orderSql As String = "SELECT MAX(TRY_CONVERT(bigint, CASE WHEN CHARINDEX('-', REVERSE(ItemBarcode)) > 0 THEN RIGHT(ItemBarcode, CHARINDEX('-', REVERSE(ItemBarcode)) - 1) END)) FROM dbo.TblBarcode WHERE ItemID=@item AND (Alhozma IS NOT NULL AND Alhozma<>'')"
        Using command As New SqlCommand(orderSql, con, tx)
            command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
            Dim scalar As Object = command.ExecuteScalar()
            If scalar IsNot Nothing AndAlso Not IsDBNull(scalar) Then lastSub = CLng(scalar)
        End Using
        ' When no numeric suffix is found, or the largest one is 0, the number of slab rows is
        ' used instead. An item with no slabs gets 1.
        If lastSub = 0 Then
            Using command As New SqlCommand("SELECT COUNT(ItemBarcode) FROM dbo.TblBarcode WHERE ItemID=@item AND (Alhozma IS NOT NULL AND Alhozma<>'')", con, tx)
                command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
                Dim scalar As Object = command.ExecuteScalar()
                If scalar IsNot Nothing AndAlso Not IsDBNull(scalar) Then lastSub = CLng(scalar)
            End Using
        End If
        ' CInt throws OverflowException if the next number exceeds the Integer range. AddSlabs
        ' reports that through its Catch.
        Return CInt(lastSub + 1)
    End Function

    ''' <summary>
    ''' Returns an empty string only when there is no pack and all three dimensions are zero.
    ''' Otherwise the numbers are formatted with the invariant culture, so 2.5 is always written
    ''' with a dot whatever the user's regional settings.
    ''' </summary>
    Private Shared Function BuildCysarexHistoryText(lengthValue As Decimal, widthValue As Decimal, thicknessValue As Decimal, packText As String) As String
        If packText.Length = 0 AndAlso lengthValue = 0D AndAlso widthValue = 0D AndAlso thicknessValue = 0D Then Return String.Empty
        Return " الطول: " & lengthValue.ToString(CultureInfo.InvariantCulture) & " - العرض: " & widthValue.ToString(CultureInfo.InvariantCulture) & " - الإرتفاع: " & thicknessValue.ToString(CultureInfo.InvariantCulture) & " – الحزمة: " & packText
    End Function

    ''' <summary>Comma-separated parameter placeholders: @id0, @id1, ...</summary>
    Private Shared Function BuildParameterList(parameterCount As Integer) As String
        ' Example: 3 gives "@id0, @id1, @id2". This must be called with the same count as
        ' AddIdParameters so that every placeholder has a bound value.
        Dim names As New List(Of String)()
        For i As Integer = 0 To parameterCount - 1
            names.Add("@id" & i.ToString(CultureInfo.InvariantCulture))
        Next
        Return String.Join(", ", names.ToArray())
    End Function

    Private Shared Sub AddIdParameters(cmd As SqlCommand, ids As List(Of Long))
        For i As Integer = 0 To ids.Count - 1
            cmd.Parameters.Add("@id" & i.ToString(CultureInfo.InvariantCulture), SqlDbType.BigInt).Value = ids(i)
        Next
    End Sub

    ''' <summary>
    ''' Gives the empty table the columns of the filled LoadItemSlabs result, AreaSquareMeters
    ''' included, so callers read the same column names in both cases.
    ''' </summary>
    Private Shared Sub AddSlabTableColumns(table As DataTable)
        table.Columns.Add("BarcodeID", GetType(Long))
        table.Columns.Add("ItemID", GetType(Long))
        table.Columns.Add("BarcodeUnitID", GetType(Long))
        table.Columns.Add("ItemBarcode", GetType(String))
        table.Columns.Add("Alhozma", GetType(String))
        table.Columns.Add("Altol", GetType(Decimal))
        table.Columns.Add("Alard", GetType(Decimal))
        table.Columns.Add("Alertefa", GetType(Decimal))
        table.Columns.Add("BarcodeSale", GetType(Integer))
        table.Columns.Add("BarcodeSaleStatus", GetType(String))
        table.Columns.Add("BarcodeUnitName", GetType(String))
        table.Columns.Add("SubPackCode", GetType(String))
        table.Columns.Add("AreaSquareMeters", GetType(Decimal))
    End Sub

#End Region
End Class
