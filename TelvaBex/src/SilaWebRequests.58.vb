' Validates the marble section of a desktop invoice save and, only if every check passes, writes
' its groups, operations and cut wages against invoice lines already saved in the same
' transaction. WriteDesktopMarble checks that the marble schema exists, maps client line ids to
' saved line ids, and locks the invoice's visible lines. It parses groups, then operations, then
' optional cuts, because operations and cuts look up groups parsed earlier. Business-rule failures
' are added to the review list and end the method, while malformed envelopes throw
' SilaWebRejection. All validation runs before the first insert, so an early return leaves no
' marble rows written.
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Requires saved to describe the invoice and its line ids, written in the same transaction,
    ''' and requires lines to keep the order of body("lines"). A rejection added to review is
    ''' followed by an immediate Return. SilaWebRejection exceptions are for structural errors in
    ''' the marble object.
    ''' </summary>
    Private Shared Sub WriteDesktopMarble(c As SqlConnection, tx As SqlTransaction, request As DataRow, offline As OfflineCapture, marble As JObject, body As JObject, saved As VelratoInvoiceEntrySaveResult, review As List(Of SilaWebRejection))
        ' Records a soft rejection against a field path. Every call site returns right after it,
        ' so a single save gets at most one marble rejection.
        Dim fail = New Action(Of String)(
            Sub(field As String)
                review.Add(New SilaWebRejection("WEB_REJECTED", field))
            End Sub)
        ' The CASE returns 1 only if both marble tables and all three marker columns exist. If the
        ' schema is missing, the marble section is rejected before anything is read.
        If CountOf(c, tx, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblMarbleGroup',N'U') IS NULL OR OBJECT_ID(N'dbo.TblMarbleOperation',N'U') IS NULL OR COL_LENGTH(N'dbo.TblFatora',N'HasMarbleDetails') IS NULL OR COL_LENGTH(N'dbo.TblFatoraHaraka',N'MarbleGroupID') IS NULL OR COL_LENGTH(N'dbo.TblFatoraHaraka',N'MarbleUnitName') IS NULL THEN 0 ELSE 1 END") <> 1 Then
            fail("marble")
            Return
        End If
        Dim lines = TryCast(body("lines"), JArray)
        ' saved.LineIds is paired with the request lines by index, so a count mismatch would
        ' attach client ids to the wrong database lines.
        If lines Is Nothing OrElse saved.LineIds.Count <> lines.Count Then
            fail("lines")
            Return
        End If
        ' Ordinal keys make client line ids case-sensitive. For example, lines
        ' [{line_id:"a"},{line_id:"b"}] with LineIds [501,502] give "a"→501 and "b"→502. Entries
        ' with no line_id are skipped, and a repeated id keeps the later index.
        Dim localIds = New Dictionary(Of String, Long)(StringComparer.Ordinal)
        For i As Integer = 0 To lines.Count - 1
            Dim temporary = TryCast(lines(i), JObject)
            If temporary IsNot Nothing AndAlso temporary("line_id") IsNot Nothing Then localIds(CStr(temporary("line_id"))) = saved.LineIds(i)
        Next
        ' UPDLOCK and HOLDLOCK keep these invoice lines and their item types fixed until the
        ' transaction ends. Hidden rows are left out, so they cannot be referenced.
        Dim lineMap = VelratoStoreRepository.Table(c, tx, "SELECT h.IDNumber,h.ItemID,TRY_CONVERT(int,i.ItemType) ItemType FROM dbo.TblFatoraHaraka h WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblItem i ON i.ItemID=h.ItemID WHERE h.FatoraID=@d AND h.DocumentType=@s AND ISNULL(h.HideRow,0)<>1", "@d", saved.FatoraID, "@s", saved.DocumentType)
        ' Maps a saved line id to its item id and its integer item type. Item type 1 is what marks
        ' a line as usable for an operation below.
        Dim lineItems = New Dictionary(Of Long, Tuple(Of Long, Integer))()
        For Each row As DataRow In lineMap.Rows
            lineItems(Convert.ToInt64(NumberOf(row, "IDNumber"))) = Tuple.Create(Convert.ToInt64(NumberOf(row, "ItemID")), Convert.ToInt32(NumberOf(row, "ItemType")))
        Next
        ' Resolves a line reference to a saved line id. Return Nothing in a Func of Long yields 0.
        ' For example, 7 gives 7, -3 gives 0, "b" gives 502, "zz" gives 0, and null gives 0.
        ' Callers therefore treat any value of 0 or less as unresolved.
        Dim line = New Func(Of JToken, Long)(Function(token As JToken) As Long
                                                 If token Is Nothing OrElse token.Type = JTokenType.Null Then Return Nothing
                                                 If token.Type = JTokenType.Integer Then Return If(CLng(token) > 0, CLng(token), Nothing)
                                                 If token.Type = JTokenType.String Then Return If(localIds.ContainsKey(CStr(token)), localIds(CStr(token)), Nothing)
                                                 Return Nothing
                                             End Function)
        Dim groups = New List(Of DesktopMarbleGroup)()
        ' CType, unlike TryCast, throws if "groups" is not an array. A missing key yields Nothing,
        ' and the Count call then fails.
        Dim marbleGroups = CType(marble("groups"), JArray)
        For i As Integer = 0 To marbleGroups.Count - 1
            ' Every error from this group uses the prefix, so a rejection points to the exact
            ' element, such as marble.groups[2].width_cm.
            Dim prefix As String = "marble.groups[" & i.ToString(Globalization.CultureInfo.InvariantCulture) & "]."
            Dim group = TryCast(marbleGroups(i), JObject)
            If group Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", prefix)
            ' Allow is given MarbleGroupFields and the prefix, so the group's keys are checked
            ' against that field set before any values are read.
            Allow(group, prefix, MarbleGroupFields)
            Dim item = New DesktopMarbleGroup With {
                .GroupID = MarbleGuid(group, "group_id", prefix & "group_id"),
                .LengthCm = MarbleDecimal(group, "length_cm", prefix & "length_cm"),
                .WidthCm = MarbleDecimal(group, "width_cm", prefix & "width_cm"),
                .ThicknessCm = MarbleDecimal(group, "thickness_cm", prefix & "thickness_cm"),
                .PieceCount = MarbleDecimal(group, "piece_count", prefix & "piece_count"),
                .Parcel = Text(group, "parcel_reference", 300, prefix & "parcel_reference"),
                .Version = Math.Max(1L, Id(group, "version", prefix & "version", False)),
                .FreeBase = OptionalBool(group, "free_base", prefix & "free_base"),
                .Sketch = ReadDesktopSketch(group, prefix)}
            ' A material line is optional. When one is given, it must resolve to a visible line of
            ' this invoice. A line whose item type is 1 is accepted only if the group is marked
            ' free_base.
            If group("material_line_id") IsNot Nothing AndAlso group("material_line_id").Type <> JTokenType.Null Then
                item.MaterialLine = line(group("material_line_id"))
                If item.MaterialLine <= 0 OrElse Not lineItems.ContainsKey(item.MaterialLine) OrElse (lineItems(item.MaterialLine).Item2 = 1 AndAlso Not item.FreeBase) Then
                    fail(prefix & "material_line_id")
                    Return
                End If
            End If
            Dim sourceBarcode = Id(group, "source_barcode_id", prefix & "source_barcode_id", False)
            ' The source barcode is kept only if it belongs to the material line's item. Otherwise
            ' SourceBarcode stays at its default, and no rejection is raised.
            If sourceBarcode > 0 AndAlso item.MaterialLine > 0 AndAlso CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblBarcode WHERE BarcodeID=@b AND ItemID=@i", "@b", sourceBarcode, "@i", lineItems(item.MaterialLine).Item1) = 1 Then item.SourceBarcode = sourceBarcode
            ' The check is linear in the groups already parsed. The result is that group_id must
            ' be unique within the request.
            If groups.Any(Function(existing As DesktopMarbleGroup) existing.GroupID = item.GroupID) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", prefix & "group_id")
            groups.Add(item)
        Next
        Dim operations = New List(Of DesktopMarbleOperation)()
        Dim marbleOperations = CType(marble("operations"), JArray)
        For i As Integer = 0 To marbleOperations.Count - 1
            Dim prefix As String = "marble.operations[" & i.ToString(Globalization.CultureInfo.InvariantCulture) & "]."
            Dim operation = TryCast(marbleOperations(i), JObject)
            If operation Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", prefix)
            Allow(operation, prefix, MarbleOperationFields)
            Dim item = New DesktopMarbleOperation With {
                .OperationID = MarbleGuid(operation, "operation_id", prefix & "operation_id"),
                .GroupID = MarbleGuid(operation, "group_id", prefix & "group_id"),
                .ServiceName = Text(operation, "service_name", ImportMaxCellChars, prefix & "service_name"),
                .SalesUnit = MarbleSmall(operation, "sales_unit", 3, prefix & "sales_unit"),
                .Edges = MarbleSmall(operation, "edges", 15, prefix & "edges"),
                .SalesQuantity = MarbleDecimal(operation, "sales_quantity", prefix & "sales_quantity"),
                .SellingPrice = MarbleDecimal(operation, "selling_price", prefix & "selling_price"),
                .TechnicianName = Text(operation, "technician_name", ImportMaxCellChars, prefix & "technician_name"),
                .WageUnit = MarbleSmall(operation, "wage_unit", 3, prefix & "wage_unit"),
                .WageKind = MarbleSmall(operation, "wage_kind", 1, prefix & "wage_kind"),
                .WageRate = MarbleDecimal(operation, "wage_rate", prefix & "wage_rate"),
                .WageQuantity = MarbleDecimal(operation, "wage_quantity", prefix & "wage_quantity"),
                .Sketch = ReadDesktopSketch(operation, prefix)}
            ' Manual quantities are set only when the key is present. Otherwise they stay without
            ' a value and are stored as NULL further down.
            If Present(operation, "manual_sales_quantity") Then item.ManualSales = MarbleDecimal(operation, "manual_sales_quantity", prefix & "manual_sales_quantity")
            If Present(operation, "manual_wage_quantity") Then item.ManualWage = MarbleDecimal(operation, "manual_wage_quantity", prefix & "manual_wage_quantity")
            ' Each operation must point to a group parsed above, and its operation_id must be
            ' unique within the request. Either failure is reported against group_id.
            If Not groups.Any(Function(existing As DesktopMarbleGroup) existing.GroupID = item.GroupID) OrElse operations.Any(Function(existing As DesktopMarbleOperation) existing.OperationID = item.OperationID) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", prefix & "group_id")
            item.Line = line(operation("line_id"))
            ' The operation's line must exist, must have item type 1, and must not already be
            ' claimed by another operation. This gives one operation per service line.
            If item.Line <= 0 OrElse Not lineItems.ContainsKey(item.Line) OrElse lineItems(item.Line).Item2 <> 1 OrElse operations.Any(Function(existing As DesktopMarbleOperation) existing.Line = item.Line) Then
                fail(prefix & "line_id")
                Return
            End If
            ' The service item is always taken from the invoice line, not from the request body.
            item.ServiceItem = lineItems(item.Line).Item1
            Dim technicianRef = operation("technician_ref")
            ' technician_ref is honoured only for offline captures that have a request row. Its
            ' value must be a GUID string, which ResolveRef maps to the DocumentID created by an
            ' earlier "account.create" in that request. Without a ref, technician_tree_id is read
            ' instead.
            If technicianRef IsNot Nothing AndAlso technicianRef.Type <> JTokenType.Null Then
                Dim referenceID As Guid
                If offline Is Nothing OrElse request Is Nothing OrElse technicianRef.Type <> JTokenType.String OrElse Not Guid.TryParse(CStr(technicianRef), referenceID) Then
                    Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", prefix & "technician_ref")
                End If
                item.Technician = ResolveRef(c, tx, request, "account.create", referenceID, prefix & "technician_ref").DocumentID
            Else
                item.Technician = Id(operation, "technician_tree_id", prefix & "technician_tree_id", True)
            End If
            ' The technician must be a TblTree row that is not deleted. For operations, unlike
            ' cuts, it may have children.
            If item.Technician <= 0 OrElse CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblTree WHERE TreeID=@t AND ISNULL(Del,0)<>1", "@t", item.Technician) <> 1 Then
                fail(prefix & "technician_tree_id")
                Return
            End If
            operations.Add(item)
        Next
        ' Rejects the group set unless at least one group has positive length, width, thickness
        ' and piece count. No two groups may share a material line, and every group must have a
        ' piece count of exactly 1 and either a material line or free_base. An empty group list
        ' fails the first test, which guarantees the ID list built later is never empty.
        If Not groups.Any(Function(existing As DesktopMarbleGroup) existing.LengthCm > 0 AndAlso existing.WidthCm > 0 AndAlso existing.ThicknessCm > 0 AndAlso existing.PieceCount > 0) OrElse groups.Where(Function(existing As DesktopMarbleGroup) existing.MaterialLine > 0).GroupBy(Function(existing As DesktopMarbleGroup) existing.MaterialLine).Any(Function([shared] As IGrouping(Of Long, DesktopMarbleGroup)) [shared].Count() > 1) OrElse groups.Any(Function(existing As DesktopMarbleGroup) existing.PieceCount <> 1 OrElse (existing.MaterialLine <= 0 AndAlso Not existing.FreeBase)) Then
            fail("marble.groups")
            Return
        End If
        Dim cuts = New List(Of DesktopMarbleCut)()
        Dim marbleCuts = marble("cuts")
        ' A cuts key that is absent or null means no cuts. When present, it must be a non-empty
        ' array.
        If marbleCuts IsNot Nothing AndAlso marbleCuts.Type <> JTokenType.Null Then
            Dim list = TryCast(marbleCuts, JArray)
            If list Is Nothing OrElse list.Count = 0 Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "marble.cuts")
            For i As Integer = 0 To list.Count - 1
                Dim prefix As String = "marble.cuts[" & i.ToString(Globalization.CultureInfo.InvariantCulture) & "]."
                Dim cut = TryCast(list(i), JObject)
                If cut Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", prefix)
                Allow(cut, prefix, MarbleCutFields)
                Dim item = New DesktopMarbleCut With {.GroupID = MarbleGuid(cut, "group_id", prefix & "group_id"), .WageKind = MarbleSmall(cut, "wage_kind", 1, prefix & "wage_kind"), .WageRate = MarbleDecimal(cut, "wage_rate", prefix & "wage_rate")}
                If Present(cut, "cut_unit") Then item.WageUnit = MarbleSmall(cut, "cut_unit", 3, prefix & "cut_unit")
                If Present(cut, "cut_edges") Then item.Edges = MarbleSmall(cut, "cut_edges", 15, prefix & "cut_edges")
                If Present(cut, "cut_manual_quantity") Then item.Manual = MarbleDecimal(cut, "cut_manual_quantity", prefix & "cut_manual_quantity")
                Dim ownerGroup = groups.FirstOrDefault(Function(existing As DesktopMarbleGroup) existing.GroupID = item.GroupID)
                ' A cut must belong to a parsed group that has a material line, with at most one
                ' cut per group. Its wage rate must be positive, and its own material_line_id must
                ' resolve to the same line as its group.
                If ownerGroup Is Nothing OrElse ownerGroup.MaterialLine <= 0 OrElse cuts.Any(Function(existing As DesktopMarbleCut) existing.GroupID = item.GroupID) OrElse item.WageRate <= 0 OrElse line(cut("material_line_id")) <> ownerGroup.MaterialLine Then
                    fail(prefix & "group_id")
                    Return
                End If
                Dim technicianRef = cut("technician_ref")
                If technicianRef IsNot Nothing AndAlso technicianRef.Type <> JTokenType.Null Then
                    Dim referenceID As Guid
                    If offline Is Nothing OrElse request Is Nothing OrElse technicianRef.Type <> JTokenType.String OrElse Not Guid.TryParse(CStr(technicianRef), referenceID) Then
                        Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", prefix & "technician_ref")
                    End If
                    item.Technician = ResolveRef(c, tx, request, "account.create", referenceID, prefix & "technician_ref").DocumentID
                Else
                    item.Technician = Id(cut, "technician_tree_id", prefix & "technician_tree_id", True)
                End If
                ' Cut technicians have an extra rule beyond the operation check: the tree node
                ' must have no non-deleted children.
                If item.Technician <= 0 OrElse CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblTree t WHERE t.TreeID=@t AND ISNULL(t.Del,0)<>1 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree child WHERE child.TreeParentID=t.TreeID AND ISNULL(child.Del,0)<>1)", "@t", item.Technician) <> 1 Then
                    fail(prefix & "technician_tree_id")
                    Return
                End If
                cuts.Add(item)
            Next
            ' Cuts are rejected if the cut-wage schema is missing. This runs after every cut is
            ' parsed, so envelope errors in cuts are raised first.
            If Not SilaMarbleFactoryService.CutWageSchemaReady(c, tx) Then
                fail("marble.cuts")
                Return
            End If
        End If
        Dim categories = New Dictionary(Of Guid, String)()
        Dim cutGroups = New HashSet(Of Guid)()
        ' Categories are computed only when the cut-wage schema exists. A group with any operation
        ' that is categorised as a cut is recorded, and its separate cut-wage record is skipped
        ' later.
        If SilaMarbleFactoryService.CutWageSchemaReady(c, tx) Then
            For Each operation As DesktopMarbleOperation In operations
                Dim category = SilaMarbleFactoryService.BranchOperationCategory(c, tx, operation.ServiceItem, operation.ServiceName)
                categories(operation.OperationID) = category
                If SilaMarbleCategories.IsCut(category) Then cutGroups.Add(operation.GroupID)
            Next
        End If
        Dim groupIDs = String.Join(",", groups.Select(Function(group As DesktopMarbleGroup) "'" & group.GroupID.ToString("D") & "'"))
        ' With no operations, the second subquery becomes IN(NULL), which matches no row and
        ' counts 0. GUIDs are written in "D" format inside quotes.
        Dim operationIDs = If(operations.Count = 0, "NULL", String.Join(",", operations.Select(Function(operation As DesktopMarbleOperation) "'" & operation.OperationID.ToString("D") & "'")))
        ' Both counts are taken under update locks. A non-zero total means some group or operation
        ' id is already stored, and the whole marble section is rejected.
        If CountOf(c, tx, "SELECT (SELECT COUNT(*) FROM dbo.TblMarbleGroup WITH(UPDLOCK,HOLDLOCK) WHERE GroupID IN(" & groupIDs & "))+(SELECT COUNT(*) FROM dbo.TblMarbleOperation WITH(UPDLOCK,HOLDLOCK) WHERE OperationID IN(" & operationIDs & "))") <> 0 Then
            fail("marble.groups")
            Return
        End If
        ' The saving user from the request row is stamped on every inserted group and operation.
        Dim actor = Convert.ToInt64(request("UserNo"), Globalization.CultureInfo.InvariantCulture)
        Dim sketchReady = SilaMarbleFactoryService.SketchSchemaReady(c, tx)
        For Each group As DesktopMarbleGroup In groups
            ' MaterialLineID is stored as NULL for groups without a material line, such as
            ' free-base groups that have none.
            VelratoStoreRepository.Exec(c, tx, "INSERT dbo.TblMarbleGroup(GroupID,FatoraID,DocumentType,MaterialLineID,LengthCm,WidthCm,ThicknessCm,PieceCount,ParcelReference,SourceBarcodeID,Version,SaveUser,SaveDate,SaveTime,Del) VALUES(@g,@d,@s,@m,@l,@w,@t,@p,@r,@b,@v,@u,CONVERT(date,GETDATE()),CONVERT(time,GETDATE()),0)", "@g", group.GroupID, "@d", CLng(saved.FatoraID), "@s", CLng(saved.DocumentType), "@m", If(group.MaterialLine > 0, CType(group.MaterialLine, Object), DBNull.Value), "@l", group.LengthCm, "@w", group.WidthCm, "@t", group.ThicknessCm, "@p", group.PieceCount, "@r", group.Parcel, "@b", CObj(group.SourceBarcode), "@v", group.Version, "@u", actor)
            ' Sketch markup is written in a separate UPDATE only when the sketch column exists, so
            ' the INSERT stays valid on older schemas.
            If sketchReady AndAlso Not String.IsNullOrEmpty(group.Sketch) Then VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblMarbleGroup SET SketchMarkup=@k WHERE GroupID=@g", "@k", group.Sketch, "@g", group.GroupID)
            ' Links the material line to its group. The unit name is the square-meter name, or
            ' NULL when the group is free_base.
            If group.MaterialLine > 0 Then VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblFatoraHaraka SET MarbleGroupID=@g,MarbleUnitName=@n WHERE IDNumber=@l AND FatoraID=@d AND DocumentType=@s", "@g", group.GroupID, "@n", If(group.FreeBase, CObj(DBNull.Value), CObj(VelratoMarbleMath.UnitName(SilaMarbleUnit.SquareMeter))), "@l", group.MaterialLine, "@d", CLng(saved.FatoraID), "@s", CLng(saved.DocumentType))
        Next
        For Each operation As DesktopMarbleOperation In operations
            VelratoStoreRepository.Exec(c, tx, "INSERT dbo.TblMarbleOperation(OperationID,GroupID,FatoraID,DocumentType,InvoiceLineID,ServiceItemID,ServiceName,SalesUnit,Edges,ManualSalesQuantity,SalesQuantity,SellingPrice,TechnicianTreeID,TechnicianName,WageUnit,WageKind,WageRate,ManualWageQuantity,WageQuantity,SaveUser,SaveDate,SaveTime,Del) VALUES(@o,@g,@d,@s,@l,@i,@n,@su,@e,@ms,@sq,@sp,@t,@tn,@wu,@wk,@wr,@mw,@wq,@u,CONVERT(date,GETDATE()),CONVERT(time,GETDATE()),0)", "@o", operation.OperationID, "@g", operation.GroupID, "@d", CLng(saved.FatoraID), "@s", CLng(saved.DocumentType), "@l", operation.Line, "@i", operation.ServiceItem, "@n", operation.ServiceName, "@su", operation.SalesUnit, "@e", operation.Edges, "@ms", If(operation.ManualSales.HasValue, CObj(operation.ManualSales.Value), DBNull.Value), "@sq", operation.SalesQuantity, "@sp", operation.SellingPrice, "@t", operation.Technician, "@tn", operation.TechnicianName, "@wu", operation.WageUnit, "@wk", operation.WageKind, "@wr", operation.WageRate, "@mw", If(operation.ManualWage.HasValue, CObj(operation.ManualWage.Value), DBNull.Value), "@wq", operation.WageQuantity, "@u", actor)
            If sketchReady AndAlso Not String.IsNullOrEmpty(operation.Sketch) Then VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblMarbleOperation SET SketchMarkup=@k WHERE OperationID=@o", "@k", operation.Sketch, "@o", operation.OperationID)
            ' Links each service line to its group, sets the unit name from the operation's sales
            ' unit, and sets the line's ItemCost to 0.
            VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblFatoraHaraka SET MarbleGroupID=@g,MarbleUnitName=@n,ItemCost=0 WHERE IDNumber=@l AND FatoraID=@d AND DocumentType=@s", "@g", operation.GroupID, "@n", VelratoMarbleMath.UnitName(CType(operation.SalesUnit, SilaMarbleUnit)), "@l", operation.Line, "@d", CLng(saved.FatoraID), "@s", CLng(saved.DocumentType))
        Next
        ' Categories are written after all operations are inserted, and only for operations that
        ' received a non-empty category.
        For Each operation As DesktopMarbleOperation In operations
            Dim category As String = Nothing
            If categories.TryGetValue(operation.OperationID, category) AndAlso Not String.IsNullOrEmpty(category) Then VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblMarbleOperation SET Category=@c WHERE OperationID=@o", "@c", category, "@o", operation.OperationID)
        Next
        ' Cut wages are written only for groups without a cut-category operation.
        ' lineItems(group.MaterialLine) always exists here because the cut check required a valid
        ' material line. Group dimensions and piece count come from the parsed group.
        For Each cut As DesktopMarbleCut In cuts
            If Not cutGroups.Contains(cut.GroupID) Then
                Dim group = groups.First(Function(existing As DesktopMarbleGroup) existing.GroupID = cut.GroupID)
                SilaMarbleFactoryService.WriteBranchCutWage(c, tx, group.GroupID, saved.FatoraID, saved.DocumentType, group.MaterialLine, lineItems(group.MaterialLine).Item1, cut.Technician, CType(cut.WageKind, SilaMarbleRateKind), cut.WageRate, group.LengthCm, group.WidthCm, group.PieceCount, actor, CType(cut.WageUnit, SilaMarbleUnit), CType(cut.Edges, SilaMarbleEdges), cut.Manual)
            End If
        Next
        ' The invoice is flagged as having marble details only after every group, operation and
        ' cut write has run.
        VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblFatora SET HasMarbleDetails=1 WHERE FatoraID=@d AND DocumentType=@s", "@d", CLng(saved.FatoraID), "@s", CLng(saved.DocumentType))
    End Sub
End Class
