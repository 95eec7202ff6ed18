' These are two checks that run inside the caller's SQL transaction and read with HOLDLOCK, so the
' rows they inspect stay locked until that transaction ends. ReadEffectiveKnown finds the accepted
' correction links recorded for an invoice, sheet, revision and actor. It cross-checks them
' against inventory movements, journal entries and cost legs, and returns the link rows, or
' Nothing when no links exist. AssertQualifiedEffectiveProfileWithin blocks partial correction
' when the header, any optional linked table or serial tracking ties the invoice to its own
' original cycle.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaInvoiceDocumentPostingService

    Private Shared Function ReadEffectiveKnown(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal request As SilaInvoicePostingRequest, ByVal actor As Long, ByVal revision As String) As DataTable
        Dim links = Query(con, tx, "SELECT NativeMovementID,NativeFatoraID,NativeDocumentType,NativeQaidID FROM dbo.TblInventoryEffectiveMovementLink WITH(HOLDLOCK) WHERE OriginFatoraID=@invoice AND OriginDocumentType=@sheet AND SourceRevision=@revision AND RecordedBy=@actor AND Accepted=1 ORDER BY EffectiveMovementLinkID", "@invoice", request.FatoraID, "@sheet", request.SheetID, "@revision", revision, "@actor", actor)
        ' No accepted links means no recorded result. This is the only path that returns Nothing.
        If links.Rows.Count = 0 Then Return Nothing
        Try
            Dim row = links.Rows(0)
            ' Every accepted link must name the same native invoice, document type and journal as
            ' the first link. Otherwise the stored result is ambiguous.
            If links.Rows.Cast(Of DataRow)().Any(Function(item) Not Equals(item("NativeFatoraID"), row("NativeFatoraID")) OrElse Not Equals(item("NativeDocumentType"), row("NativeDocumentType")) OrElse Not Equals(item("NativeQaidID"), row("NativeQaidID"))) Then Throw New DBConcurrencyException("تغيرت هوية نتيجة التصحيح المحفوظة؛ لا تعِد إنشائها.")
            ' AND binds tighter than OR here. The query returns links for the native invoice and
            ' type, plus any link that shares the native journal, so links from other origins are
            ' counted too.
            Dim allLinks = Query(con, tx, "SELECT * FROM dbo.TblInventoryEffectiveMovementLink WITH(HOLDLOCK) WHERE NativeFatoraID=@id AND NativeDocumentType=@sheet OR NativeQaidID=@qaid ORDER BY EffectiveMovementLinkID", "@id", row("NativeFatoraID"), "@sheet", row("NativeDocumentType"), "@qaid", row("NativeQaidID"))
            Dim movements = Query(con, tx, "SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet ORDER BY IDNumber", "@id", row("NativeFatoraID"), "@sheet", row("NativeDocumentType"))
            ' Each link needs exactly one movement, and no extra links may exist. All links must
            ' also carry this revision.
            If allLinks.Rows.Count <> links.Rows.Count OrElse movements.Rows.Count <> links.Rows.Count OrElse allLinks.Rows.Cast(Of DataRow)().Any(Function(item) Not Equals(item("SourceRevision"), revision)) Then Throw New DBConcurrencyException("نتيجة التصحيح مسجلة ولكن روابطها غير مكتملة؛ لا تعِد إنشاءها.")
            ' Equal counts are not enough. For example, movements {10,11,12} against link IDs
            ' {10,11,13} fail this set comparison.
            If Not New HashSet(Of Long)(movements.Rows.Cast(Of DataRow)().[Select](Function(item) CLng(item("IDNumber")))).SetEquals(links.Rows.Cast(Of DataRow)().[Select](Function(item) CLng(item("NativeMovementID")))) Then Throw New DBConcurrencyException("مجموعة حركات النتيجة المحفوظة لا تطابق روابطها؛ لا تعِد إنشاءها.")
            ' Entries and legs are both fetched by journal id or by document, so stray rows under
            ' either key are still caught.
            Dim entries = Query(con, tx, "SELECT * FROM dbo.TblQaid WITH(HOLDLOCK) WHERE QaidID=@id OR(DocumentID=@invoice AND DocumentType=@sheet) ORDER BY IDNumber", "@id", row("NativeQaidID"), "@invoice", row("NativeFatoraID"), "@sheet", row("NativeDocumentType"))
            Dim legs = Query(con, tx, "SELECT * FROM dbo.TblInvoiceJournalCostLeg WITH(HOLDLOCK) WHERE QaidID=@id OR(FatoraID=@invoice AND DocumentType=@sheet) ORDER BY JournalLineID", "@id", row("NativeQaidID"), "@invoice", row("NativeFatoraID"), "@sheet", row("NativeDocumentType"))
            ' Entries and legs must match one to one, with JournalLineID equal to the entry's
            ' IDNumber.
            If entries.Rows.Count = 0 OrElse entries.Rows.Count <> legs.Rows.Count OrElse Not New HashSet(Of Long)(entries.Rows.Cast(Of DataRow)().[Select](Function(item) CLng(item("IDNumber")))).SetEquals(legs.Rows.Cast(Of DataRow)().[Select](Function(item) CLng(item("JournalLineID")))) Then Throw New DBConcurrencyException("أطراف النتيجة المالية المحفوظة غير مكتملة؛ لا تعِد إنشاءها.")
            Dim legsReferencedByLinks As New HashSet(Of Long)
            For Each effectLink As DataRow In allLinks.Rows
                ' Single throws if the movement is missing or duplicated. The catch below wraps
                ' that exception.
                Dim movement = movements.Select("IDNumber=" & CLng(effectLink("NativeMovementID")).ToString(CultureInfo.InvariantCulture)).Single
                ' The signed delta is the cost times the link's direction. For example, a cost of
                ' 150 with direction -1 gives -150.
                Dim delta = Number(movement, "InventoryCostTotal") * Number(effectLink, "ValueDirection")
                Dim eventKind = CInt(Number(effectLink, "EventKind"))
                Dim sourceLineID = EffectSourceKey(effectLink)
                Dim sourceLegs = legs.[Select]("SourceLineID=" & sourceLineID.ToString(CultureInfo.InvariantCulture))
                ' A zero delta expects no legs. Event kind 1, or kind 3 with a manufacturing
                ' source, expects one leg, and every other case expects two.
                Dim expectedLegRoles = If(delta = 0D, 0, If(eventKind = 1 OrElse (eventKind = 3 AndAlso EffectSourceIsManufacturing(con, tx, sourceLineID)), 1, 2))

                ' Whenever legs are expected, exactly one has role 3. A role 2 leg appears only in
                ' the two-leg case.
                If sourceLegs.Length <> expectedLegRoles OrElse sourceLegs.Count(Function(item) Number(item, "Role") = 3D) <> If(expectedLegRoles = 0, 0, 1) OrElse sourceLegs.Count(Function(item) Number(item, "Role") = 2D) <> If(expectedLegRoles = 2, 1, 0) Then Throw New DBConcurrencyException("ربط سطر النتيجة المالية المحفوظة غير مكتمل؛ لا تعِد إنشاءها.")
                For Each leg In sourceLegs
                    Dim legKey = CLng(leg("JournalLineID"))
                    Dim qaid = entries.Select("IDNumber=" & legKey.ToString(CultureInfo.InvariantCulture)).Single
                    ' A failed Add means two links claim the same leg. Each leg and its entry must
                    ' point to the native journal and invoice under the correction sheet.
                    If Not legsReferencedByLinks.Add(legKey) OrElse Text(leg, "SourceKind") <> "E" OrElse Number(leg, "QaidID") <> Number(row, "NativeQaidID") OrElse Number(leg, "FatoraID") <> Number(row, "NativeFatoraID") OrElse Number(leg, "DocumentType") <> request.EffectiveCorrectionSheetID OrElse Number(qaid, "QaidID") <> Number(row, "NativeQaidID") OrElse Number(qaid, "DocumentID") <> Number(row, "NativeFatoraID") OrElse Number(qaid, "DocumentType") <> request.EffectiveCorrectionSheetID Then Throw New DBConcurrencyException("تغير ربط طرف النتيجة المحفوظة.")
                    ' An entry must be one-sided: both amounts non-negative and not both positive.
                    Dim sideOk = (Number(qaid, "ma") >= 0D AndAlso Number(qaid, "da") >= 0D) AndAlso Not (Number(qaid, "ma") > 0D AndAlso Number(qaid, "da") > 0D)
                    ' A role 3 entry needs ma-da equal to delta, and any other role needs its
                    ' negation. With delta -150, role 3 carries da 150 and role 2 carries ma 150.
                    ' Currency amounts must mirror the base amounts at rate 1.
                    If Not sideOk OrElse Number(qaid, "ma") - Number(qaid, "da") <> If(Number(leg, "Role") = 3D, delta, -delta) OrElse Number(qaid, "Currma") <> Number(qaid, "ma") OrElse Number(qaid, "Currda") <> Number(qaid, "da") OrElse Number(qaid, "CurrSarf") <> 1D OrElse Number(qaid, "TreeID") <= 0D Then Throw New DBConcurrencyException("قيم طرف النتيجة المحفوظة تغيرت؛ لا تعِد إنشاءها.")
                Next
            Next
            ' Every entry must have been claimed by some link's leg, so no orphan lines remain.
            If legsReferencedByLinks.Count <> entries.Rows.Count Then Throw New DBConcurrencyException("توجد أطراف إضافية خارج النتيجة المحفوظة.")
            ' This call runs only after every check passes, and it stays within the wrapping
            ' catch.
            SilaInventoryEffectiveMovementProjection.ReadSourceFresh(con, tx)
            Return links
        Catch ex As Exception
            ' Every failure, including Single's exception, is rethrown with the request and
            ' revision attached.
            Throw New VelratoManufacturingEffectiveKnownResultException(request, revision, ex)
        End Try
    End Function

    ''' <summary>يفرض توقف الاعتماد الجزئي قبل أي تعديل على امتدادات دورة الوردية أو الرخام.</summary>
    Private Shared Sub AssertQualifiedEffectiveProfileWithin(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal header As DataRow, ByVal invoice As Long, ByVal sheet As Long)
        ' A nonzero shift or marble flag on the header rejects the invoice before any table is
        ' queried.
        If Number(header, "ShiftID") <> 0D OrElse Number(header, "HasMarbleDetails") <> 0D Then Throw New InvalidOperationException("يلزم تأهيل دورة الوردية أو الرخام الأصلية؛ بقيت المسودة كاملة دون تصحيح جزئي.")
        For Each table In {"TblManufacturingDemandLink", "TblManufacturingDemandReturnMap", "TblFatoraCostSource", "TblFatoraNisba"}
            ' Tables that don't exist in this database are skipped, so the check also works on
            ' schemas without them.
            If Convert.ToInt32(Scalar(con, tx, "SELECT CASE WHEN OBJECT_ID(N'dbo.'+@table,N'U') IS NULL THEN 0 ELSE 1 END", "@table", table)) = 0 Then Continue For
            ' Return-map rows count whether the invoice appears on the return side or on the
            ' source side.
            Dim filter = If(table = "TblManufacturingDemandReturnMap", "(ReturnFatoraID=@id AND ReturnDocumentType=@sheet) OR(SourceFatoraID=@id AND SourceDocumentType=@sheet)", "FatoraID=@id AND DocumentType=@sheet")
            ' Any matching row in the table rejects partial correction.
            If Convert.ToInt64(Scalar(con, tx, "SELECT COUNT_BIG(*) FROM dbo.[" & table & "] WITH(HOLDLOCK) WHERE " & filter, "@id", invoice, "@sheet", sheet)) <> 0L Then Throw New InvalidOperationException("روابط طلب الإنتاج أو مصادر الكلفة تحتاج دورة ملكيتها الأصلية؛ بقي المقترح كاملاً ولم يُعتمد جزئياً.")
        Next
        ' This runs only if the serial table exists. A serial on one of the invoice's movement
        ' lines counts when it belongs to this invoice or has no positive invoice or document
        ' type.
        If Convert.ToInt32(Scalar(con, tx, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblSerialNumber',N'U') IS NULL THEN 0 ELSE 1 END")) <> 0 AndAlso Convert.ToInt64(Scalar(con, tx, "SELECT COUNT_BIG(*) FROM dbo.TblSerialNumber sn WITH(HOLDLOCK) JOIN dbo.TblFatoraHaraka h WITH(HOLDLOCK) ON h.IDNumber=sn.ItemIDNumber WHERE h.FatoraID=@id AND h.DocumentType=@sheet AND ((sn.FatoraID=h.FatoraID AND sn.DocumentType=h.DocumentType) OR ISNULL(sn.FatoraID,0)<=0 OR ISNULL(sn.DocumentType,0)<=0)", "@id", invoice, "@sheet", sheet)) <> 0L Then Throw New InvalidOperationException("ربط تتبع الأرقام يحتاج دورة المخزون الأصلية؛ لم يُنقل أثر جزئي.")
    End Sub

End Class
