' Creates an item card from a web JSON body inside the caller's SQL transaction. SaveItemCard
' checks the keys and permissions, reads the name, type, prices, barcodes and extra units, and
' hands a VelratoItemCreationRequest to the item creation service. For offline requests it can
' instead reply with an existing item that has the same name, category and units. When it does, it
' returns the stored unit and barcode ids keyed by the client's line ids. ItemFailure turns
' creation failure codes into web rejections, and FillDefaultBarcode runs as the request's
' BeforeCommit callback.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

#Region "Request envelope"

    ' === This reads the additional item units listed after the top-level item fields.
    Private Shared Function CardUnits(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject, name As String,
                                      seen As HashSet(Of String), unitNames As HashSet(Of String),
                                      Optional lineIds As List(Of String) = Nothing) As List(Of VelratoItemUnitRequest)
        Dim result As New List(Of VelratoItemUnitRequest)
        Dim token As JToken = body(name)
        ' A missing key or an explicit JSON null means no extra units, so the caller gets an empty
        ' list rather than a rejection.
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return result
        Dim parent As JArray = TryCast(token, JArray)
        ' Anything other than an array, or an array of more than 10 entries, rejects the whole
        ' envelope.
        If parent Is Nothing OrElse parent.Count > 10 Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", name)

        For index As Integer = 0 To parent.Count - 1
            ' Each field error is reported with its element path, such as "units[2].price", so the
            ' client can locate the bad entry.
            Dim prefix As String = name & "[" & index.ToString(CultureInfo.InvariantCulture) & "]."
            Dim element As JObject = TryCast(parent(index), JObject)
            If element Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", name)
            Allow(element, prefix, "line_id", "name", "factor", "price", "barcode")
            Dim lineId As String = Text(element, "line_id", 40, prefix & "line_id")
            ' Line ids are collected only when the caller passes a list, which SaveItemCard does
            ' for offline requests. The list stays parallel to the returned units, and ItemCardIds
            ' and ExistingOfflineItem index both with the same position.
            If lineIds IsNot Nothing Then
                ' A line id must be non-empty, must not be the literal "default", and must not
                ' repeat an earlier element's id.
                If lineId = "" OrElse lineId = "default" OrElse lineIds.Contains(lineId) Then
                    Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", prefix & "line_id")
                End If
                lineIds.Add(lineId)
            End If
            Dim unitName As String = Text(element, "name", 50, prefix & "name")
            If unitName = "" Then Throw New SilaWebRejection("WEB_ITEM_UNIT_REQUIRED", prefix & "name")
            ' The caller seeds unitNames with the default unit name, so an extra unit may not
            ' repeat the default unit or another extra unit. The comparison follows the set's
            ' comparer, which SaveItemCard makes culture-aware and case-insensitive.
            If Not unitNames.Add(unitName) Then Throw New SilaWebRejection("WEB_ITEM_UNIT_INVALID", prefix & "name")
            Dim factor As Decimal = Amount(element, "factor", prefix & "factor", True)
            ' A factor of zero or less is rejected, so every extra unit converts to a positive
            ' quantity of the base unit.
            If factor <= 0 Then Throw New SilaWebRejection("WEB_ITEM_UNIT_INVALID", prefix & "factor")
            Dim price As Decimal = Amount(element, "price", prefix & "price", False)
            ' A zero price is allowed without the price permission; only a positive price needs
            ' "sales.showprice.access".
            If price > 0 AndAlso Not user.Can("sales.showprice.access") Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", prefix & "price")
            ' The same seen set is passed for the top-level barcodes and every unit's barcode, so
            ' all the barcodes of one request share it.
            Dim barcode As String = CardBarcode(c, tx, Text(element, "barcode", ImportMaxColumns, prefix & "barcode"), prefix & "barcode", seen)
            result.Add(New VelratoItemUnitRequest() With {
                .UnitName = unitName,
                .UnitKmia = factor,
                .UnitSar = price,
                .Barcode = barcode})
        Next
        Return result
    End Function

    ' === This is the blank default-row barcode refresh handoff beyond item creation.
    Private Shared Sub FillDefaultBarcode(c As SqlConnection, tx As SqlTransaction, itemId As Long)
        ' Sets the item's default barcode only when it is still blank. It takes the barcode row
        ' with the lowest BarcodeID whose Alhozma is null or empty, and leaves a non-blank
        ' DefultItemBarcode untouched.
        VelratoStoreRepository.Exec(c, tx,
            "UPDATE dbo.TblItem SET DefultItemBarcode=(SELECT TOP(1) ItemBarcode FROM dbo.TblBarcode " &
            "WHERE ItemID=@id AND (Alhozma IS NULL OR Alhozma=N'') ORDER BY BarcodeID) " &
            "WHERE ItemID=@id AND ISNULL(DefultItemBarcode,N'')=N''", "@id", itemId)
    End Sub

    ' === This is the creation-result reason to web rejection mapping beyond card writes.
    Private Shared Function ItemFailure(result As VelratoItemCreationResult) As SilaWebRejection
        ' A null MessageCode becomes "" and falls to Case Else, which yields WEB_ITEM_SAVE_FAILED
        ' with no field name.
        Select Case If(result.MessageCode, "")
            Case "ITEM_NAME_REQUIRED"
                Return New SilaWebRejection("WEB_ITEM_NAME_REQUIRED", "name")
            ' All four category failure reasons share one web code and point the client at
            ' category_id.
            Case "CATEGORY_REQUIRED", "CATEGORY_NOT_FOUND", "CATEGORY_INACTIVE", "CATEGORY_AMBIGUOUS"
                Return New SilaWebRejection("WEB_ITEM_CATEGORY_UNAVAILABLE", "category_id")
            Case "ITEM_CODE_SERIES_MISSING_OR_INACTIVE", "ITEM_CODE_RESERVATION_FAILED"
                Return New SilaWebRejection("WEB_ITEM_CODE_SERIES_MISSING", "category_id")
            Case "ITEM_CODE_MANUAL_NOT_ALLOWED"
                Return New SilaWebRejection("WEB_ITEM_CODE_MANUAL_NOT_ALLOWED", "code")
            Case "ITEM_CODE_DUPLICATE"
                Return New SilaWebRejection("WEB_ITEM_CODE_DUPLICATE", "code")
            Case "ITEM_CODE_TOO_LONG", "ITEM_CODE_REQUIRED"
                Return New SilaWebRejection("WEB_TEXT_INVALID", "code")
            Case "ITEM_UNIT_INVALID", "ITEM_UNIT_REQUIRES_DEFAULT", "BARCODE_REQUIRES_UNIT"
                Return New SilaWebRejection("WEB_ITEM_UNIT_INVALID", "units")
            Case "ITEM_BARCODE_DUPLICATE"
                Return New SilaWebRejection("WEB_BARCODE_TAKEN", "barcodes")
            Case Else
                Return New SilaWebRejection("WEB_ITEM_SAVE_FAILED", "")
        End Select
    End Function

#End Region

#Region "Item card creation"

    ' === This is the online item-card body save beyond stock movements.
    Private Shared Function SaveItemCard(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject,
                                         Optional request As DataRow = Nothing) As Outcome
        ' These are the only keys accepted for an online save. A request row widens the set with
        ' "offline", "category_ref" and the desktop slab fields.
        Dim cardKeys() As String = {"version", "client_time", "name", "code", "category_id", "item_type", "unit_name", "price1", "price2", "price3",
                                    "reorder_level", "barcodes", "units"}
        Allow(body, "", If(request IsNot Nothing, cardKeys.Concat({"offline", "category_ref"}).Concat(DesktopSlabCardFields()).ToArray(), cardKeys))
        Demand(user, "inventory.item.access", "kind")

        ' === This checks the offline card envelope before branch-local reference resolution and writes.
        Dim offline As OfflineCapture = If(request IsNot Nothing, OfflineOf(body), Nothing)
        If offline IsNot Nothing Then
            StampOffline(c, tx, request, offline)
            ' A previously processed offline submission returns its earlier outcome before any
            ' item fields are validated or written.
            Dim existingOffline As Outcome = OfflineDuplicate(c, tx, request, offline, AttachmentItemSource, 0)
            If existingOffline IsNot Nothing Then Return existingOffline
        End If
        ResolveHeaderRef(c, tx, request, body, offline, "category_ref")
        Dim prog As DataRow = ProgRow(c, tx, user)
        RequireStandardItemCard(prog)
        Dim name As String = Text(body, "name", 300, "name")
        If name = "" Then Throw New SilaWebRejection("WEB_ITEM_NAME_REQUIRED", "name")
        Dim typeText As String = Text(body, "item_type", 10, "item_type")
        Dim itemType As Integer
        ' With no item_type, the program settings pick the type: 1 when SystemEdit_Resturant is 1
        ' or SystemType is 4, otherwise 0. For example, SystemType 4 with the flag at 0 gives 1.
        If typeText = "" Then
            itemType = If(NumberOf(prog, "SystemEdit_Resturant") = 1 OrElse NumberOf(prog, "SystemType") = 4, 1, 0)
        ElseIf typeText = AttachmentItemSource Then
            itemType = 0
        ElseIf typeText = "service" Then
            itemType = 1
        Else
            Throw New SilaWebRejection("WEB_TEXT_INVALID", "item_type")
        End If
        Dim unitName As String = CardDefaultUnit(prog, Text(body, "unit_name", 50, "unit_name"), itemType)
        Dim showPrice As Boolean = user.Can("sales.showprice.access")
        Dim prices(2) As Decimal
        ' Each tuple pairs a slot in prices with its JSON key. A positive price1, price2 or price3
        ' without the price permission is rejected under that key's name.
        For Each entry In {Tuple.Create(0, "price1"), Tuple.Create(1, "price2"), Tuple.Create(2, "price3")}
            prices(entry.Item1) = Amount(body, entry.Item2, entry.Item2, False)
            If prices(entry.Item1) > 0 AndAlso Not showPrice Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", entry.Item2)
        Next
        Dim reorder As Object
        ' Only an absent key stores DBNull. A key that is present, even one holding JSON null,
        ' goes through Amount.
        If body("reorder_level") Is Nothing Then
            reorder = DBNull.Value
        Else
            reorder = Amount(body, "reorder_level", "reorder_level", True)
        End If
        Dim category As Integer = Id(body, "category_id", "category_id", False)
        Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
        Dim barcodes As List(Of String) = CardBarcodes(c, tx, body, "barcodes", seen)
        ' The default unit name seeds the set before CardUnits runs, so extra units cannot reuse
        ' it.
        Dim unitNames As New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase) From {unitName}
        Dim unitLineIds As List(Of String) = If(offline IsNot Nothing, New List(Of String)(), Nothing)
        Dim units As List(Of VelratoItemUnitRequest) = CardUnits(c, tx, user, body, "units", seen, unitNames, unitLineIds)
        ' This lookup happens after all parsing, so a malformed offline body is rejected even when
        ' a matching item already exists.
        If offline IsNot Nothing Then
            Dim existingItem As Tuple(Of Long, JObject) = ExistingOfflineItem(c, tx, user, name, category, unitName, units, unitLineIds)
            If existingItem IsNot Nothing Then
                ' The reply mirrors the offline envelope and adds an empty review list and the
                ' existing item's ids. The outcome is marked Posted with ResultCode "existing" and
                ' no new writes.
                Dim result0 As JObject = OfflineJson(offline)
                result0.Add("review", New JArray())
                result0.Add("ids", existingItem.Item2)
                Dim existingCode As String = Convert.ToString(VelratoStoreRepository.Scalar(c, tx,
                    "SELECT ISNULL(ItemCode,N'') FROM dbo.TblItem WHERE ItemID=@i", "@i", existingItem.Item1), CultureInfo.InvariantCulture)
                Return New Outcome() With {
                    .SheetID = 0,
                    .DocumentID = existingItem.Item1,
                    .DocumentNo = existingCode,
                    .Posted = True,
                    .ResultCode = "existing",
                    .ResultJson = result0.ToString(Formatting.None),
                    .HistoryText = "طلب صنف موجود",
                    .HistoryWasf = "الصنف [ " & existingItem.Item1.ToString(CultureInfo.InvariantCulture) & " - " & name & " ] موجود مسبقًا؛ لم يُنشأ من سيلا ويب"}
            End If
        End If

        Dim code As String = Text(body, "code", 50, "code")
        Dim replacedCode As Boolean = False
        ' Only offline requests get this treatment. A code already used by any TblItem row is
        ' cleared and flagged, and the flag adds a note about the assigned code to the history
        ' text.
        If offline IsNot Nothing AndAlso code <> "" AndAlso
           VelratoStoreRepository.Scalar(c, tx, "SELECT TOP(1) 1 FROM dbo.TblItem WHERE ItemCode=@k", "@k", code) IsNot Nothing Then
            code = "" : replacedCode = True
        End If
        Dim request0 As New VelratoItemCreationRequest() With {.ItemName = name, .ItemCode = code}
        request0.ItemCategoryID = If(category > 0, CType(category, Long?), Nothing)
        request0.UnitName = unitName
        ' The first barcode belongs to the default unit, and the rest are passed as additional
        ' barcodes.
        request0.Barcode = If(barcodes.Count > 0, barcodes(0), "")
        request0.UnitSalePrice = prices(0)
        request0.SaveUser = user.UserNo
        request0.CheckBarcodeUniqueness = True
        ' FillDefaultBarcode is passed as the request's BeforeCommit callback and receives the
        ' same connection and transaction.
        request0.BeforeCommit = AddressOf FillDefaultBarcode
        request0.AdditionalBarcodes.AddRange(barcodes.Skip(1))
        request0.AdditionalUnits.AddRange(units)
        ' The three prices land in ItemSar, ItemSarJ and ItemSarJJ, and reorder may be DBNull.
        ' Cost, serial, stop and hide flags start at zero.
        With request0.AdditionalItemValues
            .Item("ItemType") = itemType.ToString(CultureInfo.InvariantCulture)
            .Item("ItemSar") = prices(0)
            .Item("ItemSarJ") = prices(1)
            .Item("ItemSarJJ") = prices(2)
            .Item("ItemCurrID") = SystemCurrency(prog)
            .Item("ItemMelsavelLow") = reorder
            .Item("ItemCost") = 0D
            .Item("ItemHasSlahia") = 0
            .Item("ItemHasSerialNumber") = 0
            .Item("ItemStopPay") = 0
            .Item("HideItem") = 0
        End With
        ' === This delegates all accepted item defaults to the normal item-card lifecycle.
        Dim created As VelratoItemCreationResult = VelratoItemCreationService.CreateItemWithinTransaction(request0, c, tx)
        ' Any creation failure becomes a SilaWebRejection through ItemFailure, so the caller's
        ' transaction handling sees a web rejection.
        If Not created.IsSuccess Then Throw ItemFailure(created)
        ' Slabs are applied only after the item exists, because they need its new ItemID.
        ApplyCreatedItemSlabs(c, tx, user, body, created.ItemID)
        Dim created0 As New Outcome() With {
            .SheetID = 0,
            .DocumentID = created.ItemID,
            .DocumentNo = created.ItemCode,
            .Posted = True,
            .ResultCode = "created",
            .HistoryText = "إضافة صنف",
            .HistoryWasf = "إضافة الصنف [ " & created.ItemID.ToString(CultureInfo.InvariantCulture) & " - " & name & " ] من سيلا ويب" & If(replacedCode, " بالكود " & created.ItemCode & " لأن كوده في الفرع مستخدم في الشركة", "")}
        If offline IsNot Nothing Then
            Dim result0 As JObject = OfflineJson(offline)
            result0.Add("review", New JArray())
            ' The offline reply carries the ids that were actually stored, read back from the
            ' database instead of taken from the request.
            result0.Add("ids", ItemCardIds(c, tx, created.ItemID, units, unitLineIds))
            created0.ResultJson = result0.ToString(Formatting.None)
        End If
        Return created0
    End Function

    ' === This reads the default unit and requested unit map needed by the offline item reply id table.
    Private Shared Function ItemCardIds(c As SqlConnection, tx As SqlTransaction, itemId As Long,
                                        units As List(Of VelratoItemUnitRequest), unitLineIds As List(Of String)) As JObject
        Dim unitsTable As DataTable = VelratoStoreRepository.Table(c, tx,
            "SELECT UnitID,LTRIM(RTRIM(ISNULL(UnitName,N''))) UnitName,ISNULL(UnitDefult,0) UnitDefult " &
            "FROM dbo.TblUnity WHERE ItemID=@i ORDER BY UnitID", "@i", itemId)
        ' Exactly one unit row must carry UnitDefult 1. Zero or several defaults reject the reply
        ' with WEB_ITEM_DEFAULT_UNIT_MISSING.
        Dim defaultRows As List(Of DataRow) = unitsTable.Rows.Cast(Of DataRow)().Where(Function(r As DataRow) Convert.ToInt64(r("UnitDefult")) = 1L).ToList()
        If defaultRows.Count <> 1 Then Throw New SilaWebRejection("WEB_ITEM_DEFAULT_UNIT_MISSING", "unit_name")
        Dim unitsArray As New JArray()
        ' Units and unitLineIds are indexed together, so this requires the line id list CardUnits
        ' filled for the same units. Each requested name must match exactly one stored trimmed
        ' unit name, case-insensitively.
        For index As Integer = 0 To units.Count - 1
            Dim unitName As String = units(index).UnitName.Trim()
            Dim unitRows As List(Of DataRow) = unitsTable.Rows.Cast(Of DataRow)().Where(
                Function(r As DataRow) String.Equals(Convert.ToString(r("UnitName"), CultureInfo.InvariantCulture), unitName, StringComparison.CurrentCultureIgnoreCase)).ToList()
            If unitRows.Count <> 1 Then Throw New SilaWebRejection("WEB_ITEM_UNIT_INVALID", "units[" & index.ToString(CultureInfo.InvariantCulture) & "].name")
            unitsArray.Add(New JObject(
                New JProperty("line_id", unitLineIds(index)),
                New JProperty("unit_id", Convert.ToInt64(unitRows(0)("UnitID")))))
        Next

        ' === This lists the persisted barcodes of the item for the offline reply.
        Dim barcodesArray As New JArray()
        ' Only non-empty barcodes are listed, in BarcodeID order.
        For Each barcodeRow As DataRow In VelratoStoreRepository.Table(c, tx,
            "SELECT ItemBarcode FROM dbo.TblBarcode WHERE ItemID=@i AND ISNULL(ItemBarcode,N'')<>N'' ORDER BY BarcodeID", "@i", itemId).Rows
            barcodesArray.Add(Convert.ToString(barcodeRow("ItemBarcode"), CultureInfo.InvariantCulture))
        Next
        Return New JObject(
            New JProperty("item_id", itemId),
            New JProperty("default_unit_id", Convert.ToInt64(defaultRows(0)("UnitID"))),
            New JProperty("units", unitsArray),
            New JProperty("barcodes", barcodesArray))
    End Function

    ' === This finds an existing item with the same name, category and units for an offline request.
    Private Shared Function ExistingOfflineItem(c As SqlConnection, tx As SqlTransaction, user As WebUser, name As String, category As Integer,
                                                unitName As String, units As List(Of VelratoItemUnitRequest),
                                                unitLineIds As List(Of String)) As Tuple(Of Long, JObject)
        ' UPDLOCK and HOLDLOCK keep the rows read here locked until the caller's transaction ends.
        ' A concurrent request for the same name waits here and cannot slip in between this check
        ' and the insert. Deleted items are excluded, and the name is compared against the trimmed
        ' ItemName.
        Dim rows As DataTable = VelratoStoreRepository.Table(c, tx,
            "SELECT i.ItemID,ISNULL(i.HideItem,0) HideItem,ISNULL(i.ItemCategoryID,0) CategoryID " &
            "FROM dbo.TblItem i WITH(UPDLOCK,HOLDLOCK) WHERE ISNULL(i.Del,0)=0 AND LTRIM(RTRIM(i.ItemName))=@n" &
            SilaItemMasterQueryHelper.StandardItemFilter(user.ConnectionString, "i"), "@n", name)
        ' No item with this name means the caller goes on to create one.
        If rows.Rows.Count = 0 Then Return Nothing
        ' With a category, only a visible item (HideItem 0) in that category matches. With
        ' category 0, only a hidden item with CategoryID 0 matches. For example, category 5
        ' accepts a row with HideItem 0 and CategoryID 5, and rejects one with HideItem 1.
        Dim matches As List(Of DataRow) = rows.Rows.Cast(Of DataRow)().Where(
            Function(r As DataRow) Convert.ToInt32(r("HideItem"), CultureInfo.InvariantCulture) = If(category > 0, 0, 1) AndAlso
            Convert.ToInt32(r("CategoryID"), CultureInfo.InvariantCulture) = category).ToList()
        If matches.Count = 1 Then
            Dim itemId As Long = Convert.ToInt64(matches(0)("ItemID"))
            Dim unitRows As DataTable = VelratoStoreRepository.Table(c, tx,
                "SELECT UnitID,LTRIM(RTRIM(ISNULL(UnitName,N''))) UnitName,ISNULL(UnitDefult,0) UnitDefult " &
                "FROM dbo.TblUnity WHERE ItemID=@i AND ISNULL(UnitKmia,0)>0 ORDER BY UnitID", "@i", itemId)
            Dim defaults As List(Of DataRow) = unitRows.Rows.Cast(Of DataRow)().Where(Function(r As DataRow) Convert.ToInt64(r("UnitDefult")) = 1L).ToList()
            ' The stored default unit must equal the requested default unit name, trimmed and
            ' compared case-insensitively.
            If defaults.Count = 1 AndAlso String.Equals(Convert.ToString(defaults(0)("UnitName"), CultureInfo.InvariantCulture), unitName.Trim(), StringComparison.CurrentCultureIgnoreCase) Then
                Dim unitsArray As New JArray()
                Dim compatible As Boolean = True
                ' Every requested extra unit must match exactly one stored unit. Stored units that
                ' were not requested do not block the match.
                For index As Integer = 0 To units.Count - 1
                    Dim requestedUnit As String = units(index).UnitName.Trim()
                    Dim unitMatches As List(Of DataRow) = unitRows.Rows.Cast(Of DataRow)().Where(
                        Function(r As DataRow) String.Equals(Convert.ToString(r("UnitName"), CultureInfo.InvariantCulture), requestedUnit,
                        StringComparison.CurrentCultureIgnoreCase)).ToList()
                    ' A missing or ambiguous unit makes the item incompatible, and control falls
                    ' through to the name-taken rejection.
                    If unitMatches.Count <> 1 Then compatible = False : Exit For
                    unitsArray.Add(New JObject(
                        New JProperty("line_id", unitLineIds(index)),
                        New JProperty("unit_id", Convert.ToInt64(unitMatches(0)("UnitID")))))
                Next
                If compatible Then
                    Dim barcodesArray As New JArray()
                    For Each barcodeRow As DataRow In VelratoStoreRepository.Table(c, tx,
                        "SELECT ItemBarcode FROM dbo.TblBarcode WHERE ItemID=@i AND ISNULL(ItemBarcode,N'')<>N'' ORDER BY BarcodeID", "@i", itemId).Rows
                        barcodesArray.Add(Convert.ToString(barcodeRow("ItemBarcode"), CultureInfo.InvariantCulture))
                    Next
                    Return Tuple.Create(itemId, New JObject(
                        New JProperty("item_id", itemId),
                        New JProperty("default_unit_id", Convert.ToInt64(defaults(0)("UnitID"))),
                        New JProperty("units", unitsArray),
                        New JProperty("barcodes", barcodesArray)))
                End If
            End If
        End If
        ' Reached whenever the name exists but no single row matches on category, visibility,
        ' default unit and extra units. The offline request is then refused rather than creating a
        ' second item with the same name.
        Throw New SilaWebRejection("WEB_ITEM_NAME_TAKEN", "name")
    End Function

#End Region

End Class
