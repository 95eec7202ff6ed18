Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaWebRequests
    ' -- desktop card editing (sections 12 + 12b) ------------------------------
    ' Item / unit / barcode card edits from the web. Each change is judged
    ' against the stored value with the card rules: unchanged skips, a conflict
    ' comes back pending unless the force flag applies it.

    ' Import and card limits.
    ' The card reasons are rule ids, shared with the desktop window.

    ' The item card fields.
    ' The default unit name - saved on the default unit row, not on the item row.
    ' The category of the item - id 0 is no category.
    ' The unit row fields (keyed by the unit id).

#Region "Update - item editing service"

    ' -- desktop card editing - item (section 12) ------------------------------
    ' A deleted item, a missing right or a movement-stopped item leaves all of
    ' the card's changes pending; the force flag never lifts the stop-movement
    ' guard unless the card itself changes the stop flag.
    Private Shared Sub ApplyItemEdit(ByVal c As SqlConnection, ByVal tx As SqlTransaction,
                                     ByVal user As WebUser, ByVal body As Newtonsoft.Json.Linq.JObject,
                                     ByVal run As CardRun, ByVal connectionString As String)
        Dim itemId As Long = Id(body, "item_id", "item_id", True)
        If itemId <= 0 Then Throw New SilaWebRejection("WEB_ID_REQUIRED", "item_id")
        run.CardId = itemId

        ' 1 - the item delta, the unit rows, the barcode rows and the slab rows.
        Dim itemChanges = CardChanges(body, "changes", "",
            ItemCardFields.Concat({ItemUnitNameField, ItemCategoryField}), {"image"})
        Dim unitRows = CardRows(body, "units", ImportMaxDocumentRows)
        Dim barcodeRows = CardRows(body, "barcodes", MaxSlabRows)
        Dim slabs = DesktopSlabRows(body)
        ' A card with no item, unit, barcode or slab change is rejected outright; an image change
        ' counts as an item change.
        If itemChanges.Count = 0 AndAlso unitRows.Count = 0 AndAlso barcodeRows.Count = 0 AndAlso slabs.Count = 0 Then
            Throw New SilaWebRejection("WEB_NOTHING_TO_UPDATE", "")
        End If
        ' The unit and barcode keys, reported back as applied / pending.
        Dim unitKeys As New List(Of String)()
        Dim passKeys As New List(Of String)()

        ' Each unit row targets an existing unit id, or adds a new one by name;
        ' each barcode row targets a barcode by its code - validated before any
        ' write.
        For i As Integer = 0 To unitRows.Count - 1
            ' unitKeys is filled in the same order as unitRows and is read back by index in step
            ' 4; added units are keyed by name, the others by unit id.
            Dim rpfx = "units[" & i.ToString(Globalization.CultureInfo.InvariantCulture) & "]."
            Allow(unitRows(i), rpfx, {"op", "unit_id", "name", "factor", "price", "changes"})
            Dim ruop = CardOp(unitRows(i), rpfx)
            unitKeys.Add(If(ruop = "add", "units[+" & Text(unitRows(i), "name", 50, rpfx & "name") & "]",
                "units[" & Id(unitRows(i), "unit_id", rpfx & "unit_id", True).ToString(Globalization.CultureInfo.InvariantCulture) & "]"))
        Next
        For i As Integer = 0 To barcodeRows.Count - 1
            Dim bpfx = "barcodes[" & i.ToString(Globalization.CultureInfo.InvariantCulture) & "]."
            Allow(barcodeRows(i), bpfx, {"op", "barcode", "unit_id", "unit_name"})
            Dim boop = CardOp(barcodeRows(i), bpfx)
            Dim bcode = Text(barcodeRows(i), "barcode", ImportMaxColumns, bpfx & "barcode")
            ' Barcodes can only be added or removed; a change row or a blank code rejects the
            ' whole request before any write.
            If bcode = "" OrElse boop = "change" Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", bpfx & "barcode")
            ' passKeys stays parallel to barcodeRows and is read back by index in step 5.
            passKeys.Add("barcodes[" & bcode & "]")
        Next

        ' All keys of the card, left pending when the card as a whole is refused.
        Dim itemKeys = itemChanges.Select(Function(ch) ch.Field.Key).ToList()
        ' Built before any check so that every early refusal below can park the whole card at
        ' once; keys the run skips are left out and so appear in neither list.
        Dim pending = itemKeys.Concat(unitKeys).Concat(passKeys).Concat(
            slabs.Select(AddressOf SlabKey)).Where(Function(k) Not run.Skips(k)).ToList()

        ' UPDLOCK with HOLDLOCK keeps the item row locked until the transaction ends, so the
        ' stored values the card is judged against cannot change before the commit.
        Dim iData = VelratoStoreRepository.Table(c, tx,
            "SELECT i.* FROM dbo.TblItem i WITH(UPDLOCK,HOLDLOCK) WHERE i.ItemID=@i",
            "@i", itemId)
        If iData.Rows.Count <> 1 OrElse NumberOf(iData.Rows(0), "Del") <> 0 Then
            ' A deleted item - the card's changes stay pending.
            run.Pending.AddRange(pending)
            run.Reasons.Add(New SilaWebRejection(DesktopCardDeletedCode, "item_id"))
            Return
        End If
        Dim iRow = iData.Rows(0)
        ' Set before the permission and stop checks, so a refused card still reports which item it
        ' was.
        run.Number = TextOf(iRow, "ItemCode")
        run.Name = TextOf(iRow, "ItemName")
        ' The item must pass the standard item filter of this database.
        If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblItem i WHERE i.ItemID=@i" &
            SilaItemMasterQueryHelper.StandardItemFilter(connectionString, "i"), "@i", itemId) <> 1 Then
            Throw New SilaWebRejection("WEB_ITEM_UNAVAILABLE", "item_id")
        End If
        ' The card edit right and the item window right are both needed.
        If Not CardEditRight(c, tx, user) OrElse Not user.Can("inventory.item.access") Then
            run.Pending.AddRange(pending)
            run.Reasons.Add(New SilaWebRejection(DesktopCardNoRightCode, "item_id"))
            Return
        End If
        ' The stop-movement guard: a stopped or hidden item stays put unless
        ' forced, stopped before, or the card delta changes the stop flag.
        If Not run.Force AndAlso (NumberOf(iRow, "ItemStopHaraka") <> 0 OrElse NumberOf(iRow, "HideItem") <> 0) AndAlso
           Not CardStoppedBefore(body) AndAlso Not itemChanges.Any(Function(ch) ch.Field.Key = "movement_stopped") Then
            run.Pending.AddRange(pending)
            run.Reasons.Add(New SilaWebRejection(DesktopCardStoppedCode, "item_id"))
            Return
        End If

        ' 2 - the item field values, decided under the card rules against the
        '     stored value; the category must be an active category (id 0 is no
        '     category); the default unit name is judged against the default
        '     unit row.
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        ' Locked and read once, before any unit row changes; exactly one default unit row is
        ' expected.
        Dim unitData = VelratoStoreRepository.Table(c, tx,
            "SELECT UnitID,ISNULL(UnitName,N'') UnitName FROM dbo.TblUnity WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@i AND UnitDefult=1",
            "@i", itemId)
        Dim unitNameNew As String = Nothing
        Dim price1Changed As Boolean = False
        For Each ch In itemChanges
            Dim key = ch.Field.Key
            If run.Skips(key) Then Continue For
            If key = "image" Then ' the item image - compared by its hash
                Dim storedImage = If(iRow.Table.Columns.Contains("ItemImage") AndAlso Not IsDBNull(iRow("ItemImage")),
                    TryCast(iRow("ItemImage"), Byte()), Nothing)
                Dim imageBytes As Byte() = Nothing
                If ch.NewText <> "" Then
                    Try
                        imageBytes = Convert.FromBase64String(ch.NewText)
                    Catch ex As FormatException
                        Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "changes.image")
                    End Try
                    ' 1024 * 1024 = 1,048,576 bytes is the largest accepted image; an empty decode
                    ' is rejected too, because an empty text already means removal.
                    If imageBytes.Length = 0 OrElse imageBytes.Length > ItemImageMaxBytes Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "changes.image")
                End If
                ' The client sends the hash of the image it saw; it is trimmed and lowercased
                ' before the comparison. An empty new image clears the column. Results other than
                ' 1 (apply) and 2 (conflict) add the key to neither list.
                Select Case CardDecide(ImageHash(storedImage), ch.OldText.Trim().ToLowerInvariant(), ImageHash(imageBytes), run.Force)
                    Case 1
                        values("ItemImage") = If(imageBytes Is Nothing, DirectCast(DBNull.Value, Object), imageBytes)
                        run.Applied.Add(key)
                    Case 2
                        run.Pending.Add(key)
                        run.Changed.Add(ItemImageCaption)
                End Select
            ElseIf key = ItemUnitNameField.Key Then
                If unitData.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_ITEM_DEFAULT_UNIT_MISSING", "unit_name")
                If ch.NewText.Trim() = "" Then Throw New SilaWebRejection("WEB_ITEM_UNIT_REQUIRED", "unit_name")
                Select Case CardDecide(CardStoredText(ch.Field, unitData.Rows(0)("UnitName")), ch.OldText, ch.NewText, run.Force)
                    Case 1
                        unitNameNew = ch.NewText
                        run.Applied.Add(key)
                    Case 2
                        run.Pending.Add(key)
                        run.Changed.Add(ch.Field.Caption)
                End Select
            Else
                ' A card field whose column this database lacks rejects the whole request.
                If Not iRow.Table.Columns.Contains(ch.Field.Column) Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", key)
                If key = "name" AndAlso ch.NewText.Trim() = "" Then Throw New SilaWebRejection("WEB_ITEM_NAME_REQUIRED", "name")
                Select Case CardDecide(CardStoredText(ch.Field, iRow(ch.Field.Column)), ch.OldText, ch.NewText, run.Force)
                    Case 1
                        ' The category must belong to the active categories; id 0
                        ' (no category) is always allowed.
                        If key = ItemCategoryField.Key AndAlso ch.NewText <> "0" AndAlso
                           CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblItemCategory WHERE CategoryID=@k AND ISNULL(Del,0)=0 AND ISNULL(IsActive,0)=1", "@k", CLng(ch.NewText)) <> 1 Then
                            ' A category that is missing, deleted or inactive is reported as
                            ' refused, not as a conflict.
                            run.Pending.Add(key)
                            run.Refused.Add(ch.Field.Caption)
                        Else
                            ' values is keyed by column name without regard to case, so one column
                            ' is written once.
                            values(ch.Field.Column) = CardColumnValue(ch.Field, ch.NewText)
                            run.Applied.Add(key)
                            If key = "price1" Then price1Changed = True
                            ' The history text and the context built for steps 4 and 5 then carry
                            ' the new name.
                            If key = "name" Then run.Name = ch.NewText.Trim()
                        End If
                    Case 2
                        run.Pending.Add(key)
                        run.Changed.Add(ch.Field.Caption)
                End Select
            End If
        Next

        ' 3 - item update through the shared item service: the item fields in
        '     one request, the default unit applied before the commit.
        If values.Count > 0 OrElse unitNameNew IsNot Nothing Then
            ' A missing default unit only blocks the save when price1 or the unit name changed;
            ' other field edits still go through.
            If unitData.Rows.Count <> 1 AndAlso (price1Changed OrElse unitNameNew IsNot Nothing) Then
                Throw New SilaWebRejection("WEB_ITEM_DEFAULT_UNIT_MISSING", "unit_name")
            End If
            ' When only price1 changed, the stored default unit name is passed on unchanged; with
            ' no default unit row it is "", but that case is rejected above whenever the defaults
            ' change.
            Dim itemName = If(unitNameNew, If(unitData.Rows.Count = 1, Convert.ToString(unitData.Rows(0)("UnitName"), Globalization.CultureInfo.InvariantCulture), ""))
            Dim unitDefaultsChanged As Boolean = price1Changed OrElse unitNameNew IsNot Nothing
            ' Runs inside the item service's transaction before the commit, so the default unit
            ' row is written together with the item fields or not at all.
            Dim afterMaster As Action(Of SqlConnection, SqlTransaction, Long) =
                Sub(cx, txx, rowId) ApplyItemUnitDefaults(cx, txx, rowId, itemName, unitDefaultsChanged)
            Dim baseRequest As New VelratoItemUpdateRequest() With {
                .ItemID = itemId,
                .ItemFilterGroupID = If(Not IsDBNull(iRow("ItemFilterGroupID")), CType(Convert.ToInt64(iRow("ItemFilterGroupID"), Globalization.CultureInfo.InvariantCulture), Long?), CType(Nothing, Long?)),
                .ItemFilterClassificationID = If(Not IsDBNull(iRow("ItemFilterClassificationID")), CType(Convert.ToInt64(iRow("ItemFilterClassificationID"), Globalization.CultureInfo.InvariantCulture), Long?), CType(Nothing, Long?)),
                .AllowInactiveFilterDimensions = True,
                .SaveUser = user.UserNo,
                .ItemValues = values,
                .BeforeCommit = afterMaster
            }
            ' A failed save rejects the whole request.
            If Not VelratoItemCreationService.UpdateItemWithinTransaction(baseRequest, c, tx).Succeeded Then Throw New SilaWebRejection("WEB_ITEM_SAVE_FAILED", "")
            ' Logged only when item fields or the default unit name were actually applied.
            CardHistory(c, tx, run, user.UserNo, "تعديل صنف",
                "تعديل بيانات الصنف [ " & itemId.ToString(Globalization.CultureInfo.InvariantCulture) & " - " & run.Name & " ]")
        End If

        ' 4 - unit rows, judged against the saved row by its id: two units of an
        '     item never share a name, and deleting the default unit or a unit
        '     already used in a movement is refused.
        Dim context = " الصنف: [ " & itemId.ToString(Globalization.CultureInfo.InvariantCulture) & " - " & run.Name & " ]"
        For ui As Integer = 0 To unitRows.Count - 1
            Dim ukey = unitKeys(ui)
            If run.Skips(ukey) Then Continue For
            Dim urow = unitRows(ui)
            Dim upfx = "units[" & ui.ToString(Globalization.CultureInfo.InvariantCulture) & "]."
            Select Case CStr(urow("op"))
                Case "add"
                    Dim unitName = Text(urow, "name", 50, upfx & "name")
                    If unitName = "" Then Throw New SilaWebRejection("WEB_ITEM_UNIT_REQUIRED", upfx & "name")
                    Dim factor = Amount(urow, "factor", upfx & "factor", True)
                    If factor <= 0 Then Throw New SilaWebRejection("WEB_ITEM_UNIT_INVALID", upfx & "factor")
                    ' Rounded to 3 places, midpoints away from zero, e.g. 1.2345 becomes 1.235;
                    ' the stored values are compared at 3 places too.
                    Dim rowPrice = Math.Round(Amount(urow, "price", upfx & "price", False), 3, MidpointRounding.AwayFromZero)
                    Dim existing = VelratoStoreRepository.Table(c, tx,
                        "SELECT UnitID,ISNULL(UnitKmia,0) UnitKmia,ISNULL(UnitSar,0) UnitSar FROM dbo.TblUnity WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@i AND UnitName=@n",
                        "@i", itemId, "@n", unitName)
                    ' Adding a name the item already has turns into an update of that unit. With
                    ' identical factor and price nothing is written or reported; with different
                    ' values only the force flag overwrites.
                    If existing.Rows.Count = 0 Then
                        VelratoStoreRepository.Exec(c, tx, "INSERT dbo.TblUnity(ItemID,UnitName,UnitKmia,UnitSar,UnitDefult) VALUES(@i,@n,@k,@s,0)",
                            "@i", itemId, "@n", unitName, "@k", factor, "@s", rowPrice)
                        CardHistory(c, tx, run, user.UserNo, "إضافة وحدة",
                            "إضافة الوحدة: [ " & unitName & " ]  إلى" & context)
                        run.Applied.Add(ukey)
                    ElseIf Math.Round(Convert.ToDecimal(existing.Rows(0)("UnitKmia"), Globalization.CultureInfo.InvariantCulture), 3) <> Math.Round(factor, 3) OrElse
                           Math.Round(Convert.ToDecimal(existing.Rows(0)("UnitSar"), Globalization.CultureInfo.InvariantCulture), 3) <> rowPrice Then
                        If run.Force Then
                            VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblUnity SET UnitKmia=@k,UnitSar=@s WHERE UnitID=@u AND ItemID=@i",
                                "@k", factor, "@s", rowPrice, "@u", existing.Rows(0)("UnitID"), "@i", itemId)
                            CardHistory(c, tx, run, user.UserNo, "تعديل وحدة",
                                "تعديل بيانات الوحدة: [ " & unitName & " ]  في" & context)
                            run.Applied.Add(ukey)
                        Else
                            run.Pending.Add(ukey)
                            run.Changed.Add("الوحدة " & unitName)
                        End If
                    End If
                Case Else
                    Dim unitId = Id(urow, "unit_id", upfx & "unit_id", True)
                    Dim cur = VelratoStoreRepository.Table(c, tx,
                        "SELECT UnitID,ISNULL(UnitName,N'') UnitName,ISNULL(UnitKmia,0) UnitKmia,ISNULL(UnitSar,0) UnitSar,ISNULL(UnitDefult,0) UnitDefult FROM dbo.TblUnity WITH(UPDLOCK,HOLDLOCK) WHERE UnitID=@u AND ItemID=@i",
                        "@u", unitId, "@i", itemId)
                    If CStr(urow("op")) = "remove" Then
                        ' Removing a unit that no longer exists is silently ignored and reported
                        ' neither applied nor pending.
                        If cur.Rows.Count = 0 Then Continue For
                        Dim unitName = Convert.ToString(cur.Rows(0)("UnitName"), Globalization.CultureInfo.InvariantCulture).Trim()
                        ' TOP(1) makes this an existence test that stops at the first movement
                        ' row, so the count is 0 or 1.
                        If NumberOf(cur.Rows(0), "UnitDefult") = 1 OrElse
                            CountOf(c, tx, "SELECT COUNT(*) FROM (SELECT TOP(1) UnitID FROM dbo.TblFatoraHaraka WHERE UnitID=@u) x", "@u", unitId) > 0 Then
                            ' The default unit never goes, nor a unit already
                            ' used in a movement
                            run.Pending.Add(ukey)
                            run.Refused.Add("حذف الوحدة " & unitName)
                            Continue For
                        End If
                        VelratoStoreRepository.Exec(c, tx, "DELETE FROM dbo.TblUnity WHERE UnitID=@u AND ItemID=@i", "@u", unitId, "@i", itemId)
                        CardHistory(c, tx, run, user.UserNo, "حذف وحدة",
                            "حذف الوحدة: [ " & unitName & " ]  من" & context)
                        run.Applied.Add(ukey)
                        Continue For
                    End If
                    Dim unitChanges = CardChanges(urow, "changes", upfx, UnitRowFields, Nothing)
                    ' Checked before the unit's existence, so a change row with no changes rejects
                    ' the whole request even when the unit is already deleted.
                    If unitChanges.Count = 0 Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", upfx & "changes")
                    If cur.Rows.Count = 0 Then
                        ' A deleted unit - the row's changes stay pending
                        run.Pending.Add(ukey)
                        run.Changed.Add("وحدة حُذفت")
                        Continue For
                    End If
                    Dim unitName0 = Convert.ToString(cur.Rows(0)("UnitName"), Globalization.CultureInfo.InvariantCulture).Trim()
                    Dim unitSets As New List(Of String)()
                    Dim unitParams As New List(Of Object)() From {"@u", unitId, "@i", itemId}
                    Dim unitConflict As Boolean = False
                    For Each ch In unitChanges
                        ' Unit names are unique per item: a new name equal to
                        ' another unit of the item is refused.
                        Select Case CardDecide(CardStoredText(ch.Field, cur.Rows(0)(ch.Field.Column)), ch.OldText, ch.NewText, run.Force)
                            Case 1
                                If ch.Field.Key = "name" Then
                                    If ch.NewText.Trim() = "" Then Throw New SilaWebRejection("WEB_ITEM_UNIT_REQUIRED", upfx & "changes")
                                    If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblUnity WHERE ItemID=@i AND UnitName=@n AND UnitID<>@u",
                                        "@i", itemId, "@n", ch.NewText, "@u", unitId) > 0 Then
                                        unitConflict = True
                                        run.Refused.Add("اسم الوحدة " & ch.NewText)
                                        ' Exit Select drops only the name from the SET list; the
                                        ' row's other fields are still written, and the row is
                                        ' also marked pending below.
                                        Exit Select
                                    End If
                                End If
                                If ch.Field.Key = "factor" AndAlso Decimal.Parse(ch.NewText, Globalization.CultureInfo.InvariantCulture) <= 0 Then _
                                    Throw New SilaWebRejection("WEB_ITEM_UNIT_INVALID", upfx & "changes")
                                ' Parameters are numbered from the SET list, for example @p0 and
                                ' @p1, so they never clash with @u and @i; column names come from
                                ' UnitRowFields, never from the request.
                                Dim p = "@p" & unitSets.Count.ToString(Globalization.CultureInfo.InvariantCulture)
                                unitSets.Add("[" & ch.Field.Column & "]=" & p)
                                unitParams.Add(p)
                                unitParams.Add(CardColumnValue(ch.Field, ch.NewText))
                            Case 2
                                unitConflict = True
                                run.Changed.Add(ch.Field.Caption & " " & unitName0)
                        End Select
                    Next
                    If unitSets.Count > 0 Then
                        VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblUnity SET " & String.Join(",", unitSets) &
                            " WHERE UnitID=@u AND ItemID=@i", unitParams.ToArray())
                        CardHistory(c, tx, run, user.UserNo, "تعديل وحدة",
                            "تعديل بيانات الوحدة: [ " & unitName0 & " ]  في" & context)
                        run.Applied.Add(ukey)
                    End If
                    ' A row with some fields applied and others in conflict ends up in both
                    ' Applied and Pending.
                    If unitConflict Then run.Pending.Add(ukey)
            End Select
        Next

        ' 5 - barcode rows (additions and removals): a barcode bound to another
        '     item is refused, a barcode the item already has stays as it is, a
        '     new one is added. The item's default barcode then follows the
        '     first barcode of the item without Alhozma.
        Dim barcodesTouched As Boolean = False
        For bi As Integer = 0 To barcodeRows.Count - 1
            Dim bkey = passKeys(bi)
            If run.Skips(bkey) Then Continue For
            Dim row = barcodeRows(bi)
            Dim bcode = Text(row, "barcode", ImportMaxColumns, "barcodes[" & bi.ToString(Globalization.CultureInfo.InvariantCulture) & "].barcode")
            ' The ordering prefers this item's own row, so a code held by this item and by another
            ' item counts as this item's barcode.
            Dim bcRow = VelratoStoreRepository.Table(c, tx,
                "SELECT TOP(1) BarcodeID,ISNULL(ItemID,0) ItemID FROM dbo.TblBarcode WITH(UPDLOCK,HOLDLOCK) WHERE ItemBarcode=@b ORDER BY CASE WHEN ItemID=@i THEN 0 ELSE 1 END,BarcodeID",
                "@b", bcode, "@i", itemId)
            If CStr(row("op")) = "remove" Then
                ' Removal - refused when the slab removal check refuses it.
                If bcRow.Rows.Count = 0 OrElse Convert.ToInt64(NumberOf(bcRow.Rows(0), "ItemID")) <> itemId Then Continue For
                If SlabRemoveRefused(c, tx, itemId, bcode) Then
                    run.Pending.Add(bkey)
                    run.Refused.Add("حذف اللوح " & bcode)
                    Continue For
                End If
                ' Deletes every row with this code for this item, not only the row read above.
                VelratoStoreRepository.Exec(c, tx, "DELETE FROM dbo.TblBarcode WHERE ItemBarcode=@b AND ItemID=@i", "@b", bcode, "@i", itemId)
                CardHistory(c, tx, run, user.UserNo, "حذف باركود",
                    "حذف الباركود: [ " & bcode & " ]  من" & context)
                run.Applied.Add(bkey)
                barcodesTouched = True
                Continue For
            End If
            If bcRow.Rows.Count > 0 AndAlso Convert.ToInt64(NumberOf(bcRow.Rows(0), "ItemID")) <> itemId Then
                run.Pending.Add(bkey)
                run.Refused.Add("الباركود " & bcode)
                Continue For
            End If
            ' A barcode the item already has stays as it is.
            If bcRow.Rows.Count > 0 Then Continue For
            If bcRow.Rows.Count = 0 AndAlso CountOf(c, tx,
                "SELECT COUNT(*) FROM dbo.TblBarcode WHERE Alhozma=@b", "@b", bcode) > 0 Then
                ' The barcode is already used as an Alhozma code.
                run.Pending.Add(bkey)
                run.Refused.Add("الباركود " & bcode)
                Continue For
            End If
            Dim unitId As Long = 0
            ' An explicit unit_id wins over unit_name; an id that is not a unit of this item
            ' becomes 0 and the barcode is refused.
            If Present(row, "unit_id") Then
                unitId = Id(row, "unit_id", "barcodes[" & bi.ToString(Globalization.CultureInfo.InvariantCulture) & "].unit_id", True)
                If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblUnity WHERE UnitID=@u AND ItemID=@i", "@u", unitId, "@i", itemId) <> 1 Then unitId = 0
            ElseIf Present(row, "unit_name") Then
                ' The lookup reads the live table, so a unit added in step 4 can be named; when
                ' names repeat, the lowest UnitID is used.
                Dim r = VelratoStoreRepository.Scalar(c, tx,
                    "SELECT TOP(1) UnitID FROM dbo.TblUnity WHERE ItemID=@i AND UnitName=@n ORDER BY UnitID",
                    "@i", itemId, "@n", Text(row, "unit_name", 50, "barcodes[" & bi.ToString(Globalization.CultureInfo.InvariantCulture) & "].unit_name"))
                If r IsNot Nothing AndAlso Not IsDBNull(r) Then unitId = Convert.ToInt64(r, Globalization.CultureInfo.InvariantCulture)
            ElseIf unitData.Rows.Count = 1 Then
                unitId = Convert.ToInt64(unitData.Rows(0)("UnitID"), Globalization.CultureInfo.InvariantCulture)
            End If
            If unitId <= 0 Then
                run.Pending.Add(bkey)
                run.Refused.Add("وحدة الباركود " & bcode)
                Continue For
            End If
            VelratoStoreRepository.Exec(c, tx, "INSERT dbo.TblBarcode(ItemID,BarcodeUnitID,ItemBarcode) VALUES(@i,@u,@b)",
                "@i", itemId, "@u", unitId, "@b", bcode)
            CardHistory(c, tx, run, user.UserNo, "إضافة باركود",
                "إضافة الباركود: [ " & bcode & " ]  إلى" & context)
            run.Applied.Add(bkey)
            barcodesTouched = True
        Next
        ' Recomputed after any add or remove; when no barcode without Alhozma is left, the
        ' subquery gives NULL and the default barcode is cleared.
        If barcodesTouched Then
            VelratoStoreRepository.Exec(c, tx,
                "UPDATE dbo.TblItem SET DefultItemBarcode=(SELECT TOP(1) ItemBarcode FROM dbo.TblBarcode WHERE ItemID=TblItem.ItemID AND (Alhozma IS NULL OR Alhozma='') ORDER BY BarcodeID) WHERE ItemID=@i",
                "@i", itemId)
        End If

        ' 6 - desktop-window slab rows (section 12b).
        ApplyItemSlabs(c, tx, user, slabs, run, itemId, context, False)
        ' Called once after every step, whichever lists the keys ended in.
        CardCloseReasons(run)
    End Sub

#End Region

End Class
