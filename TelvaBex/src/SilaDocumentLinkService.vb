' Records, soft-deletes and reads rows of dbo.TblDocumentLink, each tying one line of a source
' document to one line of a target document with a quantity and a link kind. RecordLinks runs
' staged checks: input shape, workflow settings and book pairing, header states, permissions, line
' matching, cumulative quantities and per-kind caps. A stage that finds problems stops it before
' any insert; only a fully valid batch is inserted, followed by a state recalculation of every
' source order. RemoveLinksOfTarget soft-deletes all live links of one target and recalculates the
' sources it touched. Both writers need a transaction and lock source documents in sorted key
' order; the readers need only an open connection and return empty or False when the link table is
' absent.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' خدمة ربط المستندات بالأوامر: تسجيل روابط سطور المستندات بسطور الأوامر
''' وحذفها وقراءتها، مع إعادة حساب حالات الأوامر المصدر.
''' </summary>
Public NotInheritable Class SilaDocumentLinkService
    ''' <summary>
    ''' The private constructor keeps the class from being instantiated, so it is used only through
    ''' its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Shared by every SELECT that goes through ReadLinks, which reads each of these columns by
    ''' name, so a column dropped from this list makes ReadLinks fail on that row.
    ''' </summary>
    Private Const LinkColumns As String = "LinkID,SourceDocType,SourceFatoraID,SourceLineID,TargetDocType,TargetFatoraID,TargetLineID,Qty,LinkKind,Del"

    ''' <summary>
    ''' OBJECT_ID yields NULL when no user table of that name exists, which maps to 0 and so to
    ''' False. RemoveLinksOfTarget and the readers use this to return an empty result; RecordLinks
    ''' does not call it.
    ''' </summary>
    Public Shared Function SchemaReady(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        SilaOrderWorkflowSql.RequireOpen(connection, transaction)
        Return SilaOrderWorkflowSql.ToInt(SilaOrderWorkflowSql.Scalar(connection, transaction,
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblDocumentLink',N'U') IS NULL THEN 0 ELSE 1 END")) = 1
    End Function

    ''' <summary>
    ''' تسجيل مجموعة روابط دفعة واحدة.
    ''' </summary>
    Public Shared Function RecordLinks(connection As SqlConnection, transaction As SqlTransaction, links As IEnumerable(Of SilaDocumentLink), actor As Long,
                                       Optional canExecute As Func(Of String, Boolean) = Nothing) As SilaDocumentLinkResult
        ' A transaction is required because the method takes locks and then inserts rows and
        ' recalculates states, all of which must commit or roll back together.
        SilaOrderWorkflowSql.RequireTransaction(connection, transaction)
        Dim result As New SilaDocumentLinkResult
        ' A Nothing collection counts as empty and Nothing items are dropped. ToList lets the rows
        ' be enumerated many times below.
        Dim rows = If(links, Enumerable.Empty(Of SilaDocumentLink)()).Where(Function(item) item IsNot Nothing).ToList()
        If rows.Count = 0 Then
            result.Outcome = SilaDocumentLinkOutcome.NothingToRecord
            Return result
        End If
        ' The caller may pass its own permission predicate; without one,
        ' SilaOrderWorkflowHost.CanExecute decides each permission key.
        Dim executable As Func(Of String, Boolean) = If(canExecute, New Func(Of String, Boolean)(AddressOf SilaOrderWorkflowHost.CanExecute))
        ' The company-wide switch is read before any row is checked, and returns WorkflowOff
        ' rather than Refused.
        If Not VelratoOrderWorkflowSettings.Read(connection, transaction).Enabled Then
            result.Outcome = SilaDocumentLinkOutcome.WorkflowOff
            result.Problems.Add("دورة الأوامر غير مفعّلة لهذه الشركة؛ لم يُكتب أي ربط.")
            Return result
        End If
        ' Shape checks run for every row, and messages accumulate rather than stopping at the
        ' first. Two rows with zero quantity add the same text twice; Refuse later keeps one copy.
        For Each row In rows
            If row.Qty <= 0D Then
                result.Problems.Add("كمية الربط يجب أن تكون أكبر من صفر.")
            End If
            If row.SourceDocType <= 0L OrElse row.SourceFatoraID <= 0L OrElse row.SourceLineID <= 0L OrElse
               row.TargetDocType <= 0L OrElse row.TargetFatoraID <= 0L OrElse row.TargetLineID <= 0L Then
                result.Problems.Add("بيانات الربط ناقصة.")
            End If
            If row.Kind <> SilaDocumentLinkKind.Fulfil AndAlso row.Kind <> SilaDocumentLinkKind.Bill AndAlso
               row.Kind <> SilaDocumentLinkKind.OrderFromRequest AndAlso row.Kind <> SilaDocumentLinkKind.Produce Then
                result.Problems.Add("نوع الربط غير معروف.")
            End If
        Next
        If result.Problems.Count > 0 Then
            Return Refuse(result)
        End If
        ' Distinct relies on SilaDocumentKey equality. Sources are locked sorted by DocType, then
        ' FatoraID, the same order RemoveLinksOfTarget uses, so two transactions never take these
        ' document locks in opposite orders.
        Dim sources = rows.Select(Function(item) New SilaDocumentKey(item.SourceDocType, item.SourceFatoraID)).Distinct().OrderBy(Function(item) item.DocType).ThenBy(Function(item) item.FatoraID).ToList()
        For Each source In sources
            SilaOrderWorkflowSql.LockDocument(connection, transaction, source.DocType, source.FatoraID)
        Next
        ' Caches book settings per DocType for this call only, because book() is called again for
        ' every row and group in the checks below.
        Dim cache As New Dictionary(Of Long, SilaOrderWorkflowBook)
        Dim book As Func(Of Long, SilaOrderWorkflowBook) =
            Function(sheetId As Long)
                Dim config As SilaOrderWorkflowBook = Nothing
                If Not cache.TryGetValue(sheetId, config) Then
                    config = VelratoOrderWorkflowSettings.ReadBook(connection, transaction, sheetId)
                    cache(sheetId) = config
                End If
                Return config
            End Function
        ' A missing book or an invalid pairing only adds a problem, but a book outside the
        ' workflow ends the whole batch at once with WorkflowOff.
        For Each row In rows
            Dim sourceBook = book(row.SourceDocType)
            Dim targetBook = book(row.TargetDocType)
            If Not sourceBook.Exists OrElse Not targetBook.Exists Then
                result.Problems.Add("دفتر المستند غير موجود.")
            ElseIf Not sourceBook.InWorkflow OrElse Not targetBook.InWorkflow Then
                result.Outcome = SilaDocumentLinkOutcome.WorkflowOff
                ' Earlier problems are discarded, so the WorkflowOff message is the only one
                ' returned.
                result.Problems.Clear()
                result.Problems.Add("أحد الدفترين خارج دورة الأوامر؛ لم يُكتب أي ربط.")
                Return result
            ElseIf Not VelratoOrderWorkflowChain.IsValidPair(sourceBook.BookType, targetBook.BookType, row.Kind) Then
                result.Problems.Add("لا يمكن ربط هذا النوع من المستندات بهذا الأمر.")
            End If
        Next
        If result.Problems.Count > 0 Then
            Return Refuse(result)
        End If
        ' ReadHeader reads with UPDLOCK,HOLDLOCK, so each source header stays locked until the
        ' transaction ends. A Draft state blocks only when the source book is an order type;
        ' Closed and Cancelled block for any source book.
        For Each source In sources
            Dim order = ReadHeader(connection, transaction, source.DocType, source.FatoraID)
            If order Is Nothing Then
                result.Problems.Add("الأمر المصدر غير موجود أو محذوف.")
            Else
                Dim orderState = SilaOrderWorkflowSql.ToInt(order("OrderState"))
                If VelratoOrderWorkflowChain.IsOrderType(book(source.DocType).BookType) AndAlso orderState = CInt(SilaOrderState.Draft) Then
                    result.Problems.Add("الأمر لم يُؤكَّد بعد؛ أكّد الأمر أولًا.")
                End If
                If orderState = CInt(SilaOrderState.Closed) Then
                    result.Problems.Add("الأمر مغلق؛ أعد فتحه أولًا.")
                End If
                If orderState = CInt(SilaOrderState.Cancelled) Then
                    result.Problems.Add("الأمر ملغى.")
                End If
            End If
        Next
        ' Targets are only checked to exist and not be deleted; their states are not checked.
        Dim targets = rows.Select(Function(item) New SilaDocumentKey(item.TargetDocType, item.TargetFatoraID)).Distinct().ToList()
        For Each target In targets
            If ReadHeader(connection, transaction, target.DocType, target.FatoraID) Is Nothing Then
                result.Problems.Add("المستند الهدف غير موجود أو محذوف.")
            End If
        Next
        If result.Problems.Count > 0 Then
            Return Refuse(result)
        End If
        ' صلاحية إنشاء المستند الهدف من أمر، إلا في الربط من طلب
        For Each target In targets
            Dim targetBook = book(target.DocType).BookType
            If rows.Any(Function(item) item.TargetDocType = target.DocType AndAlso item.TargetFatoraID = target.FatoraID AndAlso item.Kind <> SilaDocumentLinkKind.OrderFromRequest) Then
                Dim override = SilaOrderWorkflowHost.PermissionKey(targetBook, "fromorder")
                If override <> String.Empty AndAlso Not executable(override) Then
                    result.Problems.Add("عذرًا... ليست لديك صلاحية إنشاء هذا المستند من أمر.")
                End If
            End If
        Next
        If result.Problems.Count > 0 Then
            Return Refuse(result)
        End If
        ' تحميل السطور المعنية من الجانبين
        Dim sourceLines = LoadLines(connection, transaction, sources)
        Dim targetLines = LoadLines(connection, transaction, targets)
        For Each row In rows
            Dim sourceLine As DataRow = Nothing
            Dim targetLine As DataRow = Nothing
            If Not sourceLines.TryGetValue(row.SourceLineID, sourceLine) OrElse SilaOrderWorkflowSql.ToLong(sourceLine("DocumentType")) <> row.SourceDocType OrElse SilaOrderWorkflowSql.ToLong(sourceLine("FatoraID")) <> row.SourceFatoraID Then
                result.Problems.Add("سطر الأمر غير موجود في الأمر المصدر.")
            ElseIf Not targetLines.TryGetValue(row.TargetLineID, targetLine) OrElse SilaOrderWorkflowSql.ToLong(targetLine("DocumentType")) <> row.TargetDocType OrElse SilaOrderWorkflowSql.ToLong(targetLine("FatoraID")) <> row.TargetFatoraID Then
                result.Problems.Add("سطر المستند غير موجود في المستند الهدف.")
            ElseIf SilaOrderWorkflowSql.ToLong(sourceLine("ItemID")) <> SilaOrderWorkflowSql.ToLong(targetLine("ItemID")) Then
                result.Problems.Add("صنف السطر لا يطابق صنف سطر الأمر: " & Convert.ToString(targetLine("ItemName"), CultureInfo.InvariantCulture).Trim())
            End If
        Next
        If result.Problems.Count > 0 Then
            Return Refuse(result)
        End If
        ' تراكم الكميات: مجموع المربوط سابقًا وما يُضاف الآن لا يتجاوز كمية السطر
        Dim existing = LinksOfTargets(connection, transaction, targets)
        For Each row In rows
            ' A live link with the same source line, target line and kind refuses the row; the old
            ' link must be removed first.
            If existing.Any(Function(item) item.SourceLineID = row.SourceLineID AndAlso item.TargetLineID = row.TargetLineID AndAlso item.Kind = row.Kind) Then
                result.Problems.Add("هذا السطر مربوط بسطر الأمر نفسه من قبل؛ احذف الربط القديم أولًا.")
            End If
        Next
        ' Per target line and kind, existing plus new quantity may not exceed the absolute base
        ' quantity of the line. Example: BaseQty −10 gives a limit of 10; 6 already linked plus 5
        ' new is 11, which is refused. The dictionary lookup cannot fail here because the
        ' line-matching stage already passed.
        For Each kindGroup In rows.GroupBy(Function(item) New With {Key item.TargetLineID, Key item.Kind})
            Dim lineQty = Math.Abs(SilaOrderWorkflowSql.ToDec(targetLines(kindGroup.Key.TargetLineID)("BaseQty")))
            Dim already = existing.Where(Function(item) item.TargetLineID = kindGroup.Key.TargetLineID AndAlso item.Kind = kindGroup.Key.Kind).Sum(Function(item) item.Qty)
            If already + kindGroup.Sum(Function(item) item.Qty) > lineQty Then
                result.Problems.Add("مجموع الكميات المربوطة أكبر من كمية السطر: " & Convert.ToString(targetLines(kindGroup.Key.TargetLineID)("ItemName"), CultureInfo.InvariantCulture).Trim())
            End If
        Next
        If result.Problems.Count > 0 Then
            Return Refuse(result)
        End If
        ' السقف: ما يُربط من كل سطر أمر يبقى في حدود ذلك السطر
        For Each orderKey In sources
            Dim orderBook = book(orderKey.DocType).BookType
            Dim policy = book(orderKey.DocType).BillingPolicy
            Dim lines = SilaOrderFulfilmentService.LineProgress(connection, transaction, orderKey.DocType, orderKey.FatoraID)
            Dim progress = lines.ToDictionary(Function(item) item.LineID)
            Dim overfillKey = SilaOrderWorkflowHost.PermissionKey(orderBook, "overdeliver")
            Dim canOverfill = overfillKey <> String.Empty AndAlso executable(overfillKey)
            ' Rows are grouped per source line and kind, so several rows against one order line
            ' are summed before comparing with its remaining quantity.
            For Each group In rows.Where(Function(item) item.SourceDocType = orderKey.DocType AndAlso item.SourceFatoraID = orderKey.FatoraID).GroupBy(Function(item) New With {Key item.SourceLineID, Key item.Kind})
                Dim source As VelratoOrderLineProgress = Nothing
                ' A source line missing from LineProgress is refused even though it exists in the
                ' line table.
                If Not progress.TryGetValue(group.Key.SourceLineID, source) Then
                    result.Problems.Add("سطر الأمر غير صالح للربط.")
                    Continue For
                End If
                ' Rows split by the sign of the target book: positive signs add quantity, negative
                ' signs return it. A zero sign counts in neither sum.
                Dim addHere = group.Where(Function(item) VelratoOrderWorkflowChain.Sign(book(item.TargetDocType).BookType) > 0).Sum(Function(item) item.Qty)
                Dim returned = group.Where(Function(item) VelratoOrderWorkflowChain.Sign(book(item.TargetDocType).BookType) < 0).Sum(Function(item) item.Qty)
                Dim lineLabel = (If(source.ItemName, String.Empty)).Trim()
                Select Case group.Key.Kind
                    Case SilaDocumentLinkKind.Fulfil
                        ' التجاوز بصلاحية دفتر الأمر أو دفتر أحد المستندات الهدف
                        Dim canOverdeliver = canOverfill
                        ' For Fulfil, over-delivery may also be allowed by the "overdeliver"
                        ' permission of any target book in the group, not only the order book.
                        If Not canOverdeliver Then
                            For Each link In group
                                Dim opKey = SilaOrderWorkflowHost.PermissionKey(book(link.TargetDocType).BookType, "overdeliver")
                                If opKey <> String.Empty AndAlso executable(opKey) Then
                                    canOverdeliver = True
                                    Exit For
                                End If
                            Next
                        End If
                        ' Example: RemainingToFulfil 4 and 5 added without permission is refused,
                        ' with 4 shown in the message.
                        If addHere > 0D AndAlso addHere > source.RemainingToFulfil AndAlso Not canOverdeliver Then
                            result.Problems.Add("الكمية أكبر من المتبقي للاستلام/التسليم (" & Format3(source.RemainingToFulfil) & "): " & lineLabel)
                        End If
                        ' Returns may not exceed what was fulfilled, floored at zero, and no
                        ' permission overrides this.
                        If returned > 0D AndAlso returned > Math.Max(0D, source.FulfilledAll) Then
                            result.Problems.Add("كمية المردود أكبر من المستلَم/المسلَّم: " & lineLabel)
                        End If
                    Case SilaDocumentLinkKind.Produce
                        Dim canProduceMore = canOverfill
                        If Not canProduceMore Then
                            For Each link In group
                                Dim opKey = SilaOrderWorkflowHost.PermissionKey(book(link.TargetDocType).BookType, "overdeliver")
                                If opKey <> String.Empty AndAlso executable(opKey) Then
                                    canProduceMore = True
                                    Exit For
                                End If
                            Next
                        End If
                        ' Produce follows the Fulfil rule against RemainingToProduce; returned
                        ' quantity is not checked for this kind.
                        Dim remainingProduce = source.RemainingToProduce
                        If addHere > 0D AndAlso addHere > remainingProduce AndAlso Not canProduceMore Then
                            result.Problems.Add("كمية الإنتاج أكبر من المتبقي للتصنيع (" & Format3(remainingProduce) & "): " & lineLabel)
                        End If
                    Case SilaDocumentLinkKind.Bill
                        If addHere > 0D Then
                            ' Under FromFulfilled the room is posted fulfilment minus billed,
                            ' floored at zero, with no override. Example: 8 posted, 5 billed gives
                            ' room 3, so billing 4 is refused.
                            If policy = VelratoOrderBillingPolicy.FromFulfilled Then
                                Dim room = Math.Max(0D, source.FulfilledPosted - source.BilledAll)
                                If addHere > room Then
                                    result.Problems.Add("لا تُفوتر كمية أكبر من المستلَم/المسلَّم غير المفوتر (" & Format3(room) & "): " & lineLabel)
                                End If
                            Else
                                ' Under any other policy billing is capped by ordered minus
                                ' billed. Only the order book's permission can lift this cap, not
                                ' a target book's.
                                Dim remaining = Math.Max(0D, source.Ordered - source.BilledAll)
                                If addHere > remaining AndAlso Not canOverfill Then
                                    result.Problems.Add("الكمية أكبر من المتبقي للفوترة (" & Format3(remaining) & "): " & lineLabel)
                                End If
                            End If
                        End If
                        ' Billing returns may not exceed the quantity billed so far, regardless of
                        ' permissions.
                        If returned > 0D AndAlso returned > source.BilledAll Then
                            result.Problems.Add("كمية المردود أكبر من المفوتر: " & lineLabel)
                        End If
                    Case SilaDocumentLinkKind.OrderFromRequest
                        ' Capped by ordered minus what is already ordered downstream, floored at
                        ' zero. Only added quantity is checked for this kind.
                        Dim overRequest = Math.Max(0D, source.Ordered - source.OrderedDownstream)
                        If addHere > overRequest AndAlso Not canOverfill Then
                            result.Problems.Add("الكمية أكبر من المتبقي من الطلب (" & Format3(overRequest) & "): " & lineLabel)
                        End If
                End Select
            Next
        Next
        If result.Problems.Count > 0 Then
            Return Refuse(result)
        End If
        ' The save date and time come from the server clock, split into date and time(7) columns;
        ' new links are always live (Del 0).
        Const insertSql As String = "INSERT dbo.TblDocumentLink(SourceDocType,SourceFatoraID,SourceLineID,TargetDocType,TargetFatoraID,TargetLineID,Qty,LinkKind,SaveUser,SaveDate,SaveTime,Del) " &
                                    "VALUES(@sd,@sf,@sl,@td,@tf,@tl,@q,@k,@u,CONVERT(date,SYSDATETIME()),CONVERT(time(7),SYSDATETIME()),0)"
        For Each row In rows
            ' Quantity is stored rounded to three decimals with Decimal.Round's default to-even
            ' rule, so 1.2345 is stored as 1.234, while the checks above used the unrounded value.
            ' The kind is stored as a byte.
            SilaOrderWorkflowSql.Execute(connection, transaction, insertSql,
                "@sd", row.SourceDocType, "@sf", row.SourceFatoraID, "@sl", row.SourceLineID,
                "@td", row.TargetDocType, "@tf", row.TargetFatoraID, "@tl", row.TargetLineID,
                "@q", Decimal.Round(row.Qty, 3), "@k", CByte(row.Kind), "@u", actor)
            result.Written += 1
        Next
        ' Each source order is recalculated once, after all inserts; target documents are not
        ' recalculated here.
        For Each source In sources
            SilaOrderStateService.Recalculate(connection, transaction, source.DocType, source.FatoraID)
            result.AffectedSources.Add(source)
        Next
        result.Outcome = SilaDocumentLinkOutcome.Recorded
        Return result
    End Function

    ''' <summary>
    ''' حذف روابط مستند هدف — يُعاد حساب حالات الأوامر المصدر بعد الحذف.
    ''' </summary>
    Public Shared Function RemoveLinksOfTarget(connection As SqlConnection, transaction As SqlTransaction, targetDocType As Long, targetFatoraId As Long, actor As Long) As SilaDocumentLinkResult
        ' Returns NothingToRecord without writing when the link table is absent or the target has
        ' no live links.
        SilaOrderWorkflowSql.RequireTransaction(connection, transaction)
        Dim result As New SilaDocumentLinkResult With {.Outcome = SilaDocumentLinkOutcome.NothingToRecord}
        If Not SchemaReady(connection, transaction) Then
            Return result
        End If
        ' The sources come back sorted and are locked before the live links are read with
        ' UPDLOCK,HOLDLOCK, which matches the lock order used by RecordLinks.
        Dim sources = SilaOrderWorkflowSql.Query(connection, transaction,
            "SELECT DISTINCT SourceDocType,SourceFatoraID FROM dbo.TblDocumentLink WHERE TargetDocType=@d AND TargetFatoraID=@f AND Del=0 ORDER BY SourceDocType,SourceFatoraID",
            "@d", targetDocType, "@f", targetFatoraId)
        If sources.Rows.Count = 0 Then
            Return result
        End If
        ' This first read takes no range locks, so the query is repeated below under
        ' UPDLOCK,HOLDLOCK. A link added between the two reads is then included, and its source is
        ' locked in the loop that follows.
        For Each row As DataRow In sources.Rows
            SilaOrderWorkflowSql.LockDocument(connection, transaction, SilaOrderWorkflowSql.ToLong(row(0)), SilaOrderWorkflowSql.ToLong(row(1)))
        Next
        sources = SilaOrderWorkflowSql.Query(connection, transaction,
            "SELECT DISTINCT SourceDocType,SourceFatoraID FROM dbo.TblDocumentLink WITH(UPDLOCK,HOLDLOCK) WHERE TargetDocType=@d AND TargetFatoraID=@f AND Del=0 ORDER BY SourceDocType,SourceFatoraID",
            "@d", targetDocType, "@f", targetFatoraId)
        For Each row As DataRow In sources.Rows
            SilaOrderWorkflowSql.LockDocument(connection, transaction, SilaOrderWorkflowSql.ToLong(row(0)), SilaOrderWorkflowSql.ToLong(row(1)))
        Next
        ' Links are marked deleted with the actor and server time, not removed, so the readers
        ' with includeDeleted still return them. Written receives the value Execute returns for
        ' this UPDATE.
        result.Written = SilaOrderWorkflowSql.Execute(connection, transaction,
            "UPDATE dbo.TblDocumentLink SET Del=1,DeleteUser=@u,DeleteDate=CONVERT(date,SYSDATETIME()),DeleteTime=CONVERT(time(7),SYSDATETIME()) WHERE TargetDocType=@d AND TargetFatoraID=@f AND Del=0",
            "@u", actor, "@d", targetDocType, "@f", targetFatoraId)
        ' Recalculates every source from the second, range-locked read, which is the set the
        ' UPDATE affected.
        For Each row As DataRow In sources.Rows
            Dim source As New SilaDocumentKey(SilaOrderWorkflowSql.ToLong(row(0)), SilaOrderWorkflowSql.ToLong(row(1)))
            SilaOrderStateService.Recalculate(connection, transaction, source.DocType, source.FatoraID)
            result.AffectedSources.Add(source)
        Next
        result.Outcome = SilaDocumentLinkOutcome.Removed
        Return result
    End Function

    ''' <summary>
    ''' روابط مستند مصدر (منشؤها هذا المستند).
    ''' </summary>
    Public Shared Function LinksOfSource(connection As SqlConnection, transaction As SqlTransaction, sourceDocType As Long, sourceFatoraId As Long, Optional includeDeleted As Boolean = False) As List(Of SilaDocumentLink)
        ' Reading needs only an open connection. Results come ordered by LinkID; deleted links are
        ' included only on request.
        SilaOrderWorkflowSql.RequireOpen(connection, transaction)
        If Not SchemaReady(connection, transaction) Then
            Return New List(Of SilaDocumentLink)()
        End If
        Return ReadLinks(connection, transaction,
            "SELECT " & LinkColumns & " FROM dbo.TblDocumentLink WHERE SourceDocType=@d AND SourceFatoraID=@f" & If(includeDeleted, "", " AND Del=0") & " ORDER BY LinkID",
            "@d", sourceDocType, "@f", sourceFatoraId)
    End Function

    ''' <summary>
    ''' روابط مستند هدف (المستند هدفها).
    ''' </summary>
    Public Shared Function LinksOfTarget(connection As SqlConnection, transaction As SqlTransaction, targetDocType As Long, targetFatoraId As Long, Optional includeDeleted As Boolean = False) As List(Of SilaDocumentLink)
        ' Same as LinksOfSource but filtered on the target side.
        SilaOrderWorkflowSql.RequireOpen(connection, transaction)
        If Not SchemaReady(connection, transaction) Then
            Return New List(Of SilaDocumentLink)()
        End If
        Return ReadLinks(connection, transaction,
            "SELECT " & LinkColumns & " FROM dbo.TblDocumentLink WHERE TargetDocType=@d AND TargetFatoraID=@f" & If(includeDeleted, "", " AND Del=0") & " ORDER BY LinkID",
            "@d", targetDocType, "@f", targetFatoraId)
    End Function

    ''' <summary>
    ''' هل يملك المستند أي رابطة حيّة (مصدرًا أو هدفًا)؟
    ''' </summary>
    Public Shared Function HasLinks(connection As SqlConnection, transaction As SqlTransaction, sourceDocType As Long, sourceFatoraId As Long) As Boolean
        ' Despite the parameter names, the document matches on either side of a link; only live
        ' links count.
        SilaOrderWorkflowSql.RequireOpen(connection, transaction)
        If Not SchemaReady(connection, transaction) Then
            Return False
        End If
        Return SilaOrderWorkflowSql.ToInt(SilaOrderWorkflowSql.Scalar(connection, transaction,
            "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblDocumentLink WHERE ((SourceDocType=@d AND SourceFatoraID=@f) OR (TargetDocType=@d AND TargetFatoraID=@f)) AND Del=0) THEN 1 ELSE 0 END",
            "@d", sourceDocType, "@f", sourceFatoraId)) = 1
    End Function

    ''' <summary>
    ''' Sets Refused and zeroes Written, then removes duplicate messages while keeping the order
    ''' they were first added in.
    ''' </summary>
    Private Shared Function Refuse(result As SilaDocumentLinkResult) As SilaDocumentLinkResult
        result.Outcome = SilaDocumentLinkOutcome.Refused
        result.Written = 0
        Dim problems = result.Problems.Distinct().ToList()
        result.Problems.Clear()
        result.Problems.AddRange(problems)
        Return result
    End Function

    ''' <summary>
    ''' Up to three decimals with trailing zeros dropped and a dot separator: 2.500 gives "2.5", 3
    ''' gives "3".
    ''' </summary>
    Private Shared Function Format3(value As Decimal) As String
        Return value.ToString("0.###", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns the first non-deleted header row by IDNumber, or Nothing. A NULL Del counts as not
    ''' deleted and a NULL OrderState reads as 0. UPDLOCK,HOLDLOCK keeps the row locked until the
    ''' transaction ends.
    ''' </summary>
    Friend Shared Function ReadHeader(connection As SqlConnection, transaction As SqlTransaction, docType As Long, fatoraId As Long) As DataRow
        Dim table = SilaOrderWorkflowSql.Query(connection, transaction,
            "SELECT TOP(1) IDNumber,FatoraID,DocumentType,ISNULL(DocumentWait,0) AS DocumentWait,ISNULL(Del,0) AS Del," &
            "CONVERT(int,ISNULL(OrderState,0)) AS OrderState,OrderClosedBy,FulfilState,BillState,ISNULL(FatoraAlsafy,0) AS FatoraAlsafy " &
            "FROM dbo.TblFatora WITH(UPDLOCK,HOLDLOCK) WHERE DocumentType=@d AND FatoraID=@f AND ISNULL(Del,0)<>1 ORDER BY IDNumber",
            "@d", docType, "@f", fatoraId)
        Return If(table.Rows.Count = 0, Nothing, table.Rows(0))
    End Function

    ''' <summary>
    ''' BaseQty is an expression from SilaOrderFulfilmentService over the alias "h". Rows are keyed
    ''' by IDNumber, and a later document with the same line ID replaces the earlier entry.
    ''' </summary>
    Private Shared Function LoadLines(connection As SqlConnection, transaction As SqlTransaction, documents As IEnumerable(Of SilaDocumentKey)) As Dictionary(Of Long, DataRow)
        Dim result As New Dictionary(Of Long, DataRow)
        For Each document In documents
            Dim table = SilaOrderWorkflowSql.Query(connection, transaction,
                "SELECT IDNumber,FatoraID,DocumentType,ItemID,ItemName," & SilaOrderFulfilmentService.BaseQtySql("h") & " AS BaseQty FROM dbo.TblFatoraHaraka h WHERE h.DocumentType=@d AND h.FatoraID=@f",
                "@d", document.DocType, "@f", document.FatoraID)
            For Each row As DataRow In table.Rows
                result(SilaOrderWorkflowSql.ToLong(row("IDNumber"))) = row
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Reads live links per target under UPDLOCK,HOLDLOCK, so RecordLinks can compare against them
    ''' knowing no other transaction can add or delete links on these targets before it commits.
    ''' </summary>
    Private Shared Function LinksOfTargets(connection As SqlConnection, transaction As SqlTransaction, targets As IEnumerable(Of SilaDocumentKey)) As List(Of SilaDocumentLink)
        Dim result As New List(Of SilaDocumentLink)
        For Each target In targets
            result.AddRange(ReadLinks(connection, transaction,
                "SELECT " & LinkColumns & " FROM dbo.TblDocumentLink WITH(UPDLOCK,HOLDLOCK) WHERE TargetDocType=@d AND TargetFatoraID=@f AND Del=0",
                "@d", target.DocType, "@f", target.FatoraID))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Maps each row to a SilaDocumentLink; LinkKind is cast from its stored number, and any
    ''' nonzero Del marks the link deleted.
    ''' </summary>
    Private Shared Function ReadLinks(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray pairs() As Object) As List(Of SilaDocumentLink)
        Dim result As New List(Of SilaDocumentLink)
        For Each row As DataRow In SilaOrderWorkflowSql.Query(connection, transaction, sql, pairs).Rows
            result.Add(New SilaDocumentLink With {
                .LinkID = SilaOrderWorkflowSql.ToLong(row("LinkID")),
                .SourceDocType = SilaOrderWorkflowSql.ToLong(row("SourceDocType")),
                .SourceFatoraID = SilaOrderWorkflowSql.ToLong(row("SourceFatoraID")),
                .SourceLineID = SilaOrderWorkflowSql.ToLong(row("SourceLineID")),
                .TargetDocType = SilaOrderWorkflowSql.ToLong(row("TargetDocType")),
                .TargetFatoraID = SilaOrderWorkflowSql.ToLong(row("TargetFatoraID")),
                .TargetLineID = SilaOrderWorkflowSql.ToLong(row("TargetLineID")),
                .Qty = SilaOrderWorkflowSql.ToDec(row("Qty")),
                .Kind = CType(SilaOrderWorkflowSql.ToInt(row("LinkKind")), SilaDocumentLinkKind),
                .Deleted = SilaOrderWorkflowSql.ToInt(row("Del")) <> 0})
        Next
        Return result
    End Function

End Class
