' Copies marble measurement groups, their service operations and their cut wages from one invoice
' to another inside the caller's transaction. Each copied record is pointed at target invoice
' lines through a caller-supplied map from source line ID to target line ID. The method first
' checks both documents and the target's state and permissions. It then decides, group by group,
' which groups can be copied whole and counts the rest as skipped. One generated SQL batch writes
' the chosen groups and reports row counts, which must match counts worked out from the rows read
' earlier. Finally, copied child lines are reordered under their material line.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

Partial Public NotInheritable Class SilaMarbleFactoryService

    ''' <summary>
    ''' lineMap keys are source TblFatoraHaraka IDNumber values and its values are target IDNumber
    ''' values. Every early return leaves GroupsCloned at its default, and only the final path sets
    ''' it.
    ''' </summary>
    Public Function CloneInvoiceDetails(con As SqlConnection, tx As SqlTransaction, sourceInvoice As Long, sourceSheet As Long, targetInvoice As Long, targetSheet As Long, lineMap As IDictionary(Of Long, Long)) As SilaMarbleCloneResult
        RequireTransaction(con, tx)
        AssertContext()
        RequireFeature(con, tx)
        Dim result As New SilaMarbleCloneResult()
        ' The lock is taken before any read, so every check below runs while it is held.
        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
        ' One query fetches both invoices, and each row carries the form type of its sheet, read
        ' from TblSheet through the invoice's DocumentType.
        Dim invoiceDocs = Query(con, tx, "SELECT f.FatoraID,f.DocumentType,s.DocumentType AS FormType FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE (f.FatoraID=@source AND f.DocumentType=@sourceSheet) OR (f.FatoraID=@target AND f.DocumentType=@targetSheet)", "@source", sourceInvoice, "@sourceSheet", sourceSheet, "@target", targetInvoice, "@targetSheet", targetSheet)
        Dim sourceSheetDetails = invoiceDocs.AsEnumerable().Where(Function(r) L(r, "FatoraID") = sourceInvoice AndAlso L(r, "DocumentType") = sourceSheet)
        ' A missing source yields form type 0, which isMarble rejects, so the method returns
        ' without error; a missing target throws just below instead.
        Dim sourceFormType = sourceSheetDetails.Select(Function(r) L(r, "FormType")).DefaultIfEmpty(0L).First
        Dim targetSheetDetails = invoiceDocs.AsEnumerable().Where(Function(r) L(r, "FatoraID") = targetInvoice AndAlso L(r, "DocumentType") = targetSheet)
        Dim targetFormType = targetSheetDetails.Select(Function(r) L(r, "FormType")).DefaultIfEmpty(0L).First
        ' Only form types 1, 3, 5 and 17 count as documents that carry marble details.
        Dim isMarble = Function(kind As Long) kind = 1 OrElse kind = 3 OrElse kind = 5 OrElse kind = 17
        If targetFormType = 0 Then Throw New InvalidOperationException("الفاتورة الجديدة غير موجودة.")
        result.TargetSupportsMarble = isMarble(targetFormType)
        ' TargetSupportsMarble is set before this return, so callers can tell a non-marble target
        ' apart from a non-marble source.
        If Not result.TargetSupportsMarble OrElse Not isMarble(sourceFormType) Then Return result
        ReadInvoice(con, tx, sourceInvoice, sourceSheet, False)
        Dim target = ReadInvoice(con, tx, targetInvoice, targetSheet, True)
        RequireDocumentPermission(target, "Edit")
        ' Any DocumentWait other than 1 stops the copy with a message asking for the invoice's
        ' approval to be cancelled first.
        If N(target, "DocumentWait") <> 1 Then Throw New InvalidOperationException("ألغِ اعتماد الفاتورة قبل نسخ المقاسات والمصنعيات إليها.")
        ' UPDLOCK with HOLDLOCK keeps the matching range of target groups locked until the
        ' transaction ends, so groups cannot be added after this check passes. A second copy onto
        ' the same invoice is refused.
        If CInt(Scalar(con, tx, "SELECT COUNT(*) FROM dbo.TblMarbleGroup WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@target AND DocumentType=@targetSheet AND Del=0", "@target", targetInvoice, "@targetSheet", targetSheet)) > 0 Then Throw New InvalidOperationException("مقاسات الرخام منسوخة مسبقًا على هذه الفاتورة.")
        ' With no line map nothing can be repointed, so every live source group is reported as
        ' skipped.
        If lineMap Is Nothing OrElse lineMap.Count = 0 Then
            Dim sourceGroupCount = CInt(Scalar(con, tx, "SELECT COUNT(*) FROM dbo.TblMarbleGroup WHERE FatoraID=@source AND DocumentType=@sourceSheet AND Del=0", "@source", sourceInvoice, "@sourceSheet", sourceSheet))
            result.GroupsSkipped = sourceGroupCount
            Return result
        End If
        Dim sourceSet As New DataSet()
        ' The batch returns three result sets: live source groups, live source operations, and all
        ' lines of both invoices. The lines are told apart below by invoice and sheet.
        Using cmd = Command(con, tx, "SELECT GroupID,MaterialLineID FROM dbo.TblMarbleGroup WHERE FatoraID=@source AND DocumentType=@sourceSheet AND Del=0; SELECT GroupID,InvoiceLineID FROM dbo.TblMarbleOperation WHERE FatoraID=@source AND DocumentType=@sourceSheet AND Del=0; SELECT IDNumber,FatoraID,DocumentType,ItemID FROM dbo.TblFatoraHaraka WHERE (FatoraID=@source AND DocumentType=@sourceSheet) OR (FatoraID=@target AND DocumentType=@targetSheet);", "@source", sourceInvoice, "@sourceSheet", sourceSheet, "@target", targetInvoice, "@targetSheet", targetSheet)
            Using adapter As New SqlDataAdapter(cmd) : adapter.Fill(sourceSet) : End Using
        End Using
        Dim sourceInvoiceItems As New Dictionary(Of Long, Long)
        Dim targetInvoiceItems As New Dictionary(Of Long, Long)
        ' Each map goes from line IDNumber to ItemID and is used to check that a target line
        ' exists and carries the same item.
        For Each row As DataRow In sourceSet.Tables(2).Rows
            If L(row, "FatoraID") = sourceInvoice AndAlso L(row, "DocumentType") = sourceSheet Then
                sourceInvoiceItems(L(row, "IDNumber")) = L(row, "ItemID")
            Else
                targetInvoiceItems(L(row, "IDNumber")) = L(row, "ItemID")
            End If
        Next
        ' For each source group, this lists the invoice line of each of its live operations; a
        ' group with no operations gets no entry.
        Dim groupsByID = sourceSet.Tables(1).AsEnumerable().GroupBy(Function(r) CType(r("GroupID"), Guid)).ToDictionary(Function(g) g.Key, Function(g) g.Select(Function(r) L(r, "InvoiceLineID")).ToList())
        Dim selectedGroups As New List(Of Guid), lineValues As New Dictionary(Of Long, Long)
        For Each group As DataRow In sourceSet.Tables(0).Rows
            Dim sourceGroupID = CType(group("GroupID"), Guid)
            Dim validLines As New Dictionary(Of Long, Long)
            Dim valid = True
            Dim sourceMaterialLine = If(group.IsNull("MaterialLineID"), 0L, L(group, "MaterialLineID"))
            If sourceMaterialLine > 0 Then
                Dim targetMaterialLine As Long
                ' The material line only has to map to an existing target line; unlike service
                ' lines, its item is not compared.
                If lineMap.TryGetValue(sourceMaterialLine, targetMaterialLine) AndAlso targetInvoiceItems.ContainsKey(targetMaterialLine) Then
                    validLines(sourceMaterialLine) = targetMaterialLine
                Else
                    valid = False
                End If
            End If
            Dim serviceLines As List(Of Long) = Nothing
            If valid AndAlso groupsByID.TryGetValue(sourceGroupID, serviceLines) Then
                For Each sourceLine In serviceLines
                    Dim targetLine As Long, sourceItem As Long, targetItem As Long
                    ' Besides mapping and item match, a source line already used in this group,
                    ' whether the material line or an earlier operation, makes the group invalid.
                    If lineMap.TryGetValue(sourceLine, targetLine) AndAlso sourceInvoiceItems.TryGetValue(sourceLine, sourceItem) AndAlso targetInvoiceItems.TryGetValue(targetLine, targetItem) AndAlso sourceItem = targetItem AndAlso Not validLines.ContainsKey(sourceLine) Then
                        validLines(sourceLine) = targetLine
                    Else
                        valid = False
                        Exit For
                    End If
                Next
            End If
            ' A group with neither a material line nor operations has nothing to attach to, so it
            ' is skipped.
            If valid AndAlso validLines.Count = 0 Then
                valid = False
            End If
            If valid AndAlso validLines.Values.Any(Function(line) line <= 0) Then
                valid = False
            End If
            If valid Then
                selectedGroups.Add(sourceGroupID)
                For Each pair In validLines
                    ' lineValues merges the mappings of all selected groups and becomes the @lm
                    ' table in the batch.
                    lineValues(pair.Key) = pair.Value
                Next
            Else
                result.GroupsSkipped += 1
            End If
        Next
        If selectedGroups.Count = 0 Then Return result

        Dim invariant = CultureInfo.InvariantCulture
        Dim hasCutWageTable = CutWageSchemaReady(con, tx)
        Dim hasCutUnits = hasCutWageTable AndAlso CutUnitSchemaReady(con, tx)
        Dim hasSketch = SketchSchemaReady(con, tx)
        ' Each copied group gets a fresh GUID. The old-to-new pairs fill @gm and later identify
        ' the group's lines when reordering.
        Dim groupIDs = selectedGroups.ToDictionary(Function(id) id, Function(id) Guid.NewGuid())
        Dim sql As New StringBuilder()
        sql.Append("SET NOCOUNT ON; ")
        sql.Append("DECLARE @gm TABLE(OldGroup uniqueidentifier NOT NULL PRIMARY KEY,NewGroup uniqueidentifier NOT NULL); ")
        ' Rows go into the table variables in chunks of CloneChunk per INSERT statement. They are
        ' written as GUID "D" strings and invariant-culture integers.
        For Each part In selectedGroups.Select(Function(id, i) New With {.Id = id, .Index = i}).GroupBy(Function(x) x.Index \ CloneChunk)
            sql.Append("INSERT @gm(OldGroup,NewGroup) VALUES ")
            sql.Append(String.Join(",", part.Select(Function(x) $"(CONVERT(uniqueidentifier,'{x.Id.ToString("D")}'),CONVERT(uniqueidentifier,'{groupIDs(x.Id).ToString("D")}'))")))
            sql.Append("; ")
        Next
        sql.Append("DECLARE @lm TABLE(OldLine bigint NOT NULL PRIMARY KEY,NewLine bigint NOT NULL); ")
        For Each part In lineValues.Select(Function(p, i) New With {.Pair = p, .Index = i}).GroupBy(Function(x) x.Index \ CloneChunk)
            sql.Append("INSERT @lm(OldLine,NewLine) VALUES ")
            sql.Append(String.Join(",", part.Select(Function(x) $"({x.Pair.Key.ToString(invariant)},{x.Pair.Value.ToString(invariant)})")))
            sql.Append("; ")
        Next
        ' Operation IDs are remapped inside SQL with NEWID(), one for every live operation of a
        ' copied group.
        sql.Append("DECLARE @om TABLE(OldOperation uniqueidentifier NOT NULL PRIMARY KEY,NewOperation uniqueidentifier NOT NULL); INSERT @om(OldOperation,NewOperation) SELECT o.OperationID,NEWID() FROM dbo.TblMarbleOperation o JOIN @gm gm ON gm.OldGroup=o.GroupID WHERE o.Del=0; ")
        ' The LEFT JOIN keeps groups without a material line and gives them a null MaterialLineID.
        ' Each copy starts at Version 1, stamped with the acting user and the server's current
        ' date and time. Optional columns appear only when the schema checks found them.
        sql.Append($"INSERT dbo.TblMarbleGroup(GroupID,FatoraID,DocumentType,MaterialLineID,LengthCm,WidthCm,ThicknessCm,PieceCount,ParcelReference,SourceBarcodeID,{If(hasSketch, "SketchMarkup,", "")}Version,SaveUser,SaveDate,SaveTime,Del) SELECT gm.NewGroup,@target,@targetSheet,lm.NewLine,g.LengthCm,g.WidthCm,g.ThicknessCm,g.PieceCount,g.ParcelReference,g.SourceBarcodeID,{If(hasSketch, "g.SketchMarkup,", "")}1,@user,CONVERT(date,GETDATE()),CONVERT(time,GETDATE()),0 FROM dbo.TblMarbleGroup g JOIN @gm gm ON gm.OldGroup=g.GroupID LEFT JOIN @lm lm ON lm.OldLine=g.MaterialLineID; DECLARE @groups int=@@ROWCOUNT; ")
        ' Operations need a mapped invoice line because this is an inner join. NetServiceCurrency,
        ' WageCurrency and WageBase are written as 0 instead of being copied. Each @@ROWCOUNT is
        ' read right after its statement, before the next statement replaces it.
        sql.Append($"INSERT dbo.TblMarbleOperation(OperationID,GroupID,FatoraID,DocumentType,InvoiceLineID,ServiceItemID,ServiceName,SalesUnit,Edges,ManualSalesQuantity,SalesQuantity,SellingPrice,TechnicianTreeID,TechnicianName,WageUnit,WageKind,WageRate,ManualWageQuantity,WageQuantity,NetServiceCurrency,WageCurrency,WageBase,{If(hasCutWageTable, "Category,", "")}{If(hasSketch, "SketchMarkup,", "")}SaveUser,SaveDate,SaveTime,Del) SELECT om.NewOperation,gm.NewGroup,@target,@targetSheet,lm.NewLine,o.ServiceItemID,o.ServiceName,o.SalesUnit,o.Edges,o.ManualSalesQuantity,o.SalesQuantity,o.SellingPrice,o.TechnicianTreeID,o.TechnicianName,o.WageUnit,o.WageKind,o.WageRate,o.ManualWageQuantity,o.WageQuantity,0,0,0,{If(hasCutWageTable, "o.Category,", "")}{If(hasSketch, "o.SketchMarkup,", "")}@user,CONVERT(date,GETDATE()),CONVERT(time,GETDATE()),0 FROM dbo.TblMarbleOperation o JOIN @om om ON om.OldOperation=o.OperationID JOIN @gm gm ON gm.OldGroup=o.GroupID JOIN @lm lm ON lm.OldLine=o.InvoiceLineID; DECLARE @operations int=@@ROWCOUNT; ")
        ' Cut wages are copied only for groups with a mapped material line and only where the
        ' technician's TblTree row exists and is not marked deleted. Their count is not checked
        ' afterwards.
        If hasCutWageTable Then sql.Append($"INSERT dbo.TblMarbleCutWage(GroupID,FatoraID,DocumentType,MaterialLineID,ItemNisbaID,TechnicianTreeID,TechnicianName,WageKind,WageRate,WageQuantity,{If(hasCutUnits, "WageUnit,Edges,ManualQuantity,", "")}SaveUser,SaveDate,SaveTime,Del) SELECT gm.NewGroup,@target,@targetSheet,lm.NewLine,c.ItemNisbaID,c.TechnicianTreeID,c.TechnicianName,c.WageKind,c.WageRate,c.WageQuantity,{If(hasCutUnits, "c.WageUnit,c.Edges,c.ManualQuantity,", "")}@user,CONVERT(date,GETDATE()),CONVERT(time,GETDATE()),0 FROM dbo.TblMarbleCutWage c JOIN @gm gm ON gm.OldGroup=c.GroupID JOIN @lm lm ON lm.OldLine=c.MaterialLineID WHERE c.Del=0 AND EXISTS(SELECT 1 FROM dbo.TblTree t WHERE t.TreeID=c.TechnicianTreeID AND ISNULL(t.Del,0)<>1); ")
        ' Each target material line takes the new group ID and the MarbleUnitName of its source
        ' line.
        sql.Append("UPDATE h SET MarbleGroupID=gm.NewGroup,MarbleUnitName=s.MarbleUnitName FROM dbo.TblMarbleGroup g JOIN @gm gm ON gm.OldGroup=g.GroupID JOIN @lm lm ON lm.OldLine=g.MaterialLineID JOIN dbo.TblFatoraHaraka h ON h.IDNumber=lm.NewLine AND h.FatoraID=@target AND h.DocumentType=@targetSheet JOIN dbo.TblFatoraHaraka s ON s.IDNumber=lm.OldLine AND s.FatoraID=@source AND s.DocumentType=@sourceSheet; DECLARE @materials int=@@ROWCOUNT; ")
        ' Target service lines are updated the same way and also have ItemCost set to 0.
        sql.Append("UPDATE h SET MarbleGroupID=gm.NewGroup,MarbleUnitName=s.MarbleUnitName,ItemCost=0 FROM dbo.TblMarbleOperation o JOIN @gm gm ON gm.OldGroup=o.GroupID JOIN @lm lm ON lm.OldLine=o.InvoiceLineID JOIN dbo.TblFatoraHaraka h ON h.IDNumber=lm.NewLine AND h.FatoraID=@target AND h.DocumentType=@targetSheet JOIN dbo.TblFatoraHaraka s ON s.IDNumber=lm.OldLine AND s.FatoraID=@source AND s.DocumentType=@sourceSheet WHERE o.Del=0; DECLARE @services int=@@ROWCOUNT; ")
        sql.Append("UPDATE dbo.TblFatora SET HasMarbleDetails=1 WHERE FatoraID=@target AND DocumentType=@targetSheet; ")
        sql.Append("SELECT @groups AS Groups,@operations AS Operations,@materials AS Materials,@services AS Services;")
        Dim counts = Query(con, tx, sql.ToString(), "@source", sourceInvoice, "@sourceSheet", sourceSheet, "@target", targetInvoice, "@targetSheet", targetSheet, "@user", _actorID)
        ' For example, two selected groups, one with a material line and 3 operations and the
        ' other with no material line and 2 operations, give expected Groups 2, Operations 5,
        ' Materials 1 and Services 5.
        Dim expectedOperations = selectedGroups.Sum(Function(id) If(groupsByID.ContainsKey(id), groupsByID(id).Count, 0))
        Dim expectedMaterials = sourceSet.Tables(0).AsEnumerable().Count(Function(group) selectedGroups.Contains(CType(group("GroupID"), Guid)) AndAlso Not group.IsNull("MaterialLineID"))
        ' A mismatch means rows changed between the reads above and the batch. The batch's writes
        ' have already run inside the transaction when this exception is thrown.
        If counts.Rows.Count <> 1 OrElse Convert.ToInt32(N(counts.Rows(0), "Groups")) <> selectedGroups.Count OrElse Convert.ToInt32(N(counts.Rows(0), "Operations")) <> expectedOperations OrElse Convert.ToInt32(N(counts.Rows(0), "Materials")) <> expectedMaterials OrElse Convert.ToInt32(N(counts.Rows(0), "Services")) <> expectedOperations Then Throw New DBConcurrencyException("تغيرت الفاتورة أثناء نسخ المقاسات؛ أعد المحاولة.")
        Dim orderSql As New StringBuilder()
        ' For each copied group with a material line, this generates SQL that places the target
        ' lines carrying the new group ID after the mapped material line. All of that SQL runs as
        ' one batch.
        For Each group As DataRow In sourceSet.Tables(0).Rows
            Dim sourceGroupID = CType(group("GroupID"), Guid)
            If selectedGroups.Contains(sourceGroupID) AndAlso Not group.IsNull("MaterialLineID") Then
                orderSql.Append(VelratoDocumentLineOrder.PlaceChildrenAfterParentSql(targetInvoice, targetSheet, lineValues(L(group, "MaterialLineID")), "b.MarbleGroupID=CONVERT(uniqueidentifier,'" & groupIDs(sourceGroupID).ToString("D") & "')"))
            End If
        Next
        If orderSql.Length > 0 Then Execute(con, tx, orderSql.ToString())
        result.GroupsCloned = selectedGroups.Count
        ' The context is checked a second time, now after all writes have run.
        AssertContext()
        Return result
    End Function
End Class
