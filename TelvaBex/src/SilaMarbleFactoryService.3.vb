' Saves marble-cutting groups and their service operations into the invoice tables inside a
' transaction the caller supplies, and checks drafts, references, permissions and user context
' before any write. A service operation's quantity is computed, priced and written as a line in
' dbo.TblFatoraHaraka, while the operation row in dbo.TblMarbleOperation takes that invoice line's
' ID as a parameter. Group rows go to dbo.TblMarbleGroup. Every statement runs through Command,
' which turns alternating name/value pairs into typed parameters; Query, Scalar and Execute wrap
' it. UPDLOCK/HOLDLOCK hints used in the reads hold only until the enclosing transaction ends, so
' related reads and writes must share one transaction.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaMarbleFactoryService

    ''' <summary>
    ''' Creates or updates the invoice line that bills one service operation and returns that line's
    ''' IDNumber. An InvoiceLineID above zero means the line already exists and is reread under
    ''' lock. When its service item is unchanged, its stored unit and factor are kept. Otherwise the
    ''' service's unit whose UnitKmia is 1 (or NULL) is looked up, preferring UnitDefult=1 and then
    ''' the lowest UnitID, with factor 1.
    ''' </summary>
    Private Function SaveServiceInvoiceLine(con As SqlConnection, tx As SqlTransaction,
        header As DataRow, group As VelratoMarbleGroupDraft, operation As VelratoMarbleOperationDraft) As Long
        Dim quantity = Quantity3(VelratoMarbleMath.Quantity(operation.SalesUnit, group, operation.Edges, operation.ManualSalesQuantity))
        ' Quantity3 already throws on negatives, so this only catches a result of exactly zero,
        ' including tiny values that round away. For example, 0.0004 rounds to 0.000.
        If quantity <= 0D Then Throw New ArgumentException("حدد الحواف أو أدخل كمية المصنعية.")
        Dim existing As DataRow = Nothing
        Dim serviceChanged = False
        If operation.InvoiceLineID > 0 Then
            existing = ReadInvoiceLine(con, tx, group.FatoraID, group.SheetID, operation.InvoiceLineID)
            ' ItemType comes from TRY_CONVERT in ReadInvoiceLine, and N maps NULL to 0, so a
            ' non-numeric item type also fails this check.
            If CInt(N(existing, "ItemType")) <> 1 Then Throw New InvalidOperationException("سطر المصنعية لا يطابق الخدمة المختارة.")
            ' This flag decides two things: whether the UPDATE rewrites the item and unit columns,
            ' and whether the unit is looked up fresh rather than reused.
            serviceChanged = L(existing, "ItemID") <> operation.ServiceItemID
        End If
        ' When the service changed, the stored row is passed as Nothing, so the price check treats
        ' the line as new.
        RequirePermittedServicePrice(con, tx, header, operation, If(serviceChanged, Nothing, existing))
        ' The existing factor is kept for an unchanged service. For example, factor 12 with
        ' quantity 2.5 gives a base quantity of 30.000.
        Dim unitFactor = If(existing Is Nothing OrElse serviceChanged, 1D, N(existing, "UnitKmia"))
        ' If no unit row matches, Scalar returns Nothing and CLng turns it into 0, which the next
        ' check rejects.
        Dim unitID = If(existing Is Nothing OrElse serviceChanged,
            CLng(Scalar(con, tx, "SELECT TOP(1) UnitID FROM dbo.TblUnity WHERE ItemID=@item AND ISNULL(UnitKmia,1)=1 ORDER BY CASE WHEN ISNULL(UnitDefult,0)=1 THEN 0 ELSE 1 END,UnitID", "@item", operation.ServiceItemID)),
            L(existing, "UnitID"))
        If unitID <= 0 OrElse unitFactor <= 0D Then Throw New InvalidOperationException("عرّف وحدة أساسية للمصنعية في بطاقة صنف الخدمة.")
        Dim baseQuantity = Quantity3(quantity * unitFactor)
        ' The base quantity goes to KmiaPay for outgoing forms and to KmiaShra otherwise; the
        ' other column gets 0.
        Dim outgoing = IsOutgoingForm(header)
        ' One parameter array serves both the UPDATE and the INSERT. Names a statement does not
        ' use are still sent, and @line is 0 on insert.
        Dim values = New Object() {"@invoice", group.FatoraID, "@sheet", group.SheetID, "@center", L(header, "TreeCostID"),
            "@work", L(header, "GarmetraAmalID"), "@item", operation.ServiceItemID, "@name", operation.ServiceName, "@unit", unitID,
            "@factor", unitFactor, "@quantity", quantity, "@baseQuantity", baseQuantity,
            "@outQty", If(outgoing, baseQuantity, 0D), "@inQty", If(outgoing, 0D, baseQuantity),
            "@price", operation.SellingPrice, "@sum", Money3(quantity * operation.SellingPrice),
            "@currency", L(header, "CurrID"), "@rate", N(header, "CurrSarf"), "@store", L(header, "StoreID"), "@line", operation.InvoiceLineID}
        If existing IsNot Nothing Then
            ' The WHERE clause also matches FatoraID and DocumentType, so a line ID from another
            ' invoice updates nothing. Sar is the price times the header rate, rounded to 6 places
            ' in SQL. ItemCost and the barcode columns are reset on every update.
            Call Execute(con, tx, "UPDATE dbo.TblFatoraHaraka SET " &
                If(serviceChanged, "ItemID=@item,ItemName=@name,UnitID=@unit,UnitKmia=@factor,", "") &
                "FatoraKmia=@quantity,Kmia=@baseQuantity,MaxUnitKmia=@baseQuantity,KmiaPay=@outQty,KmiaShra=@inQty,CurrSar=@price,Sar=ROUND(@price*@rate,6),[Sum]=@sum,ItemCost=0,CysarexBarcodeID=0,CysarexBarcode=N'' " &
                "WHERE IDNumber=@line AND FatoraID=@invoice AND DocumentType=@sheet", values)
            Return operation.InvoiceLineID
        End If
        ' OUTPUT INTO a table variable captures the new identity, and the final SELECT returns it
        ' through Scalar. Kmia and MaxUnitKmia both receive the base quantity.
        Return CLng(Scalar(con, tx, "DECLARE @saved TABLE(IDNumber bigint); " &
            "INSERT dbo.TblFatoraHaraka(FatoraID,DocumentType,TreeCostID,GarmetraAmalID,ItemID,ItemName,UnitID,UnitKmia,FatoraKmia,MaxUnitKmia,Kmia,KmiaPay,KmiaShra,CurrSar,Sar,[Sum],CurrID,CurrSarf,ItemCost,StoreID,IsEntajRow,HideRow,CysarexBarcodeID,CysarexBarcode,Aladad,Altol,Alard,Alertefa,Note,ItemAlKhasm) " &
            "OUTPUT INSERTED.IDNumber INTO @saved VALUES(@invoice,@sheet,@center,@work,@item,@name,@unit,@factor,@quantity,@baseQuantity,@baseQuantity,@outQty,@inQty,@price,ROUND(@price*@rate,6),@sum,@currency,@rate,0,@store,0,0,0,N'',0,0,0,0,N'',0); " &
            "SELECT IDNumber FROM @saved;", values))
    End Function

    ''' <summary>
    ''' Suppose the stored operation matches the draft on service, sales unit, technician, wage
    ''' unit, wage kind and rate. Then only the technician account and the service item are
    ''' rechecked, and the stored names are reused, so a saved operation still saves after its
    ''' tariff changes. Otherwise the current tariff row must exist and agree with the draft. In
    ''' both paths the method writes ServiceName and TechnicianName back into the draft.
    ''' </summary>
    Private Sub ValidateOperationReferences(con As SqlConnection, tx As SqlTransaction,
        operation As VelratoMarbleOperationDraft, existing As DataRow)
        If existing IsNot Nothing AndAlso L(existing, "ServiceItemID") = operation.ServiceItemID AndAlso
           CInt(N(existing, "SalesUnit")) = CInt(operation.SalesUnit) AndAlso
           L(existing, "TechnicianTreeID") = operation.TechnicianTreeID AndAlso
           CInt(N(existing, "WageUnit")) = CInt(operation.WageUnit) AndAlso
           CInt(N(existing, "WageKind")) = CInt(operation.WageKind) AndAlso
           N(existing, "WageRate") = operation.WageRate Then
            Call ValidateAccount(con, tx, operation.TechnicianTreeID)
            Call ValidateServiceItem(con, tx, operation.ServiceItemID)
            operation.ServiceName = T(existing, "ServiceName")
            operation.TechnicianName = T(existing, "TechnicianName")
            Return
        End If
        ' The joins require an enabled, undeleted service and technician rate, a type-1 undeleted
        ' item and an undeleted tree account.
        Dim rate = Query(con, tx, "SELECT i.ItemName,t.TreeName,r.WageUnit,r.WageKind,r.WageRate,s.SalesUnit " &
            "FROM dbo.TblMarbleService s JOIN dbo.TblItem i ON i.ItemID=s.ServiceItemID " &
            "JOIN dbo.TblMarbleTechnicianRate r ON r.ServiceItemID=s.ServiceItemID AND r.TechnicianTreeID=@tree " &
            "JOIN dbo.TblTree t ON t.TreeID=r.TechnicianTreeID " &
            "WHERE s.ServiceItemID=@item AND s.Del=0 AND s.Enabled=1 AND r.Del=0 AND r.Enabled=1 " &
            "AND ISNULL(i.Del,0)<>1 AND TRY_CONVERT(int,i.ItemType)=1 AND ISNULL(t.Del,0)<>1",
            "@tree", operation.TechnicianTreeID, "@item", operation.ServiceItemID)
        ' Both no match and more than one match are rejected.
        If rate.Rows.Count <> 1 Then Throw New InvalidOperationException("الفني غير مؤهل للمصنعية المختارة أو الخدمة غير مفعلة.")
        Dim row = rate.Rows(0)
        ' A mismatch in sales unit, wage kind or wage rate means the client holds an outdated
        ' definition, so a concurrency exception asks for a reload.
        If CInt(operation.SalesUnit) <> CInt(N(row, "SalesUnit")) OrElse
            CInt(operation.WageKind) <> CInt(N(row, "WageKind")) OrElse
            operation.WageRate <> N(row, "WageRate") Then
            Throw New DBConcurrencyException("تغيرت تعريفة المصنعية أو الفني؛ أعد تحميل التعريف.")
        End If
        ' Only the wage unit may differ from the tariff, and it passes only when
        ' RequireWagePermission does not throw.
        If CInt(operation.WageUnit) <> CInt(N(row, "WageUnit")) Then RequireWagePermission()
        ' A stored name is kept while the service item is the same; otherwise the item's current
        ' name is used.
        operation.ServiceName = If(existing IsNot Nothing AndAlso L(existing, "ServiceItemID") = operation.ServiceItemID, T(existing, "ServiceName"), T(row, "ItemName"))
        operation.TechnicianName = T(row, "TreeName")
    End Sub

    ''' <summary>
    ''' Requires the action right on the invoice's form type, then the document data scope. The
    ''' scope key is the View key with its final dot segment removed. When that scope is not All,
    ''' the invoice passes only if the current user saved it or its FatoraType is 2.
    ''' </summary>
    Private Shared Sub RequireDocumentPermission(header As DataRow, action As String)
        Dim formType As Long = CLng(N(header, "DocumentFormType"))
        If Not SilaPermissionEvaluator.CanExecuteDocument(formType, action, False) Then Throw New UnauthorizedAccessException("لا تملك صلاحية تنفيذ هذه العملية على الفاتورة.")
        Dim viewKey = SilaPermissionCatalog.DocumentPermissionKey(formType, "View")
        Dim baseKey = viewKey.Substring(0, viewKey.LastIndexOf("."c))
        If SilaPermissionEvaluator.DataScope(baseKey) <> SilaPermissionDataScope.All AndAlso
           N(header, "SaveUser") <> New Decimal(VelratoWorkspaceAuthorizationService.CurrentUserNumber()) AndAlso
           N(header, "FatoraType") <> New Decimal(2L) Then
            Throw New UnauthorizedAccessException("هذه الفاتورة خارج نطاق مستنداتك المسموح.")
        End If
    End Sub

    ''' <summary>
    ''' Inserts or updates a group row and stamps the version and the actor. MaterialLineID is
    ''' written only on insert. The sketch column is spliced in with string Replace, so the anchor
    ''' text in these SQL literals must stay exactly as written, or the sketch is silently left out.
    ''' </summary>
    Private Sub SaveGroupRecord(con As SqlConnection, tx As SqlTransaction, group As VelratoMarbleGroupDraft, version As Long, existing As Boolean)
        Dim sql = If(existing,
            "UPDATE dbo.TblMarbleGroup SET LengthCm=@length,WidthCm=@width,ThicknessCm=@thickness,PieceCount=@count," &
            "ParcelReference=@parcel,SourceBarcodeID=@barcode,Version=@version,EditUser=@user,EditDate=CONVERT(date,GETDATE())," &
            "EditTime=CONVERT(time,GETDATE()) WHERE GroupID=@group AND FatoraID=@invoice AND DocumentType=@sheet",
            "INSERT dbo.TblMarbleGroup(GroupID,FatoraID,DocumentType,MaterialLineID,LengthCm,WidthCm,ThicknessCm,PieceCount," &
            "ParcelReference,SourceBarcodeID,Version,SaveUser,SaveDate,SaveTime,Del) VALUES(@group,@invoice,@sheet,@material,@length," &
            "@width,@thickness,@count,@parcel,@barcode,@version,@user,CONVERT(date,GETDATE()),CONVERT(time,GETDATE()),0)")
        ' A missing MaterialLineID becomes DBNull, which Command sends as a decimal NULL.
        Dim values As Object() = {"@group", group.GroupID, "@invoice", group.FatoraID, "@sheet", group.SheetID,
            "@material", If(group.MaterialLineID.HasValue, CType(group.MaterialLineID.Value, Object), DBNull.Value),
            "@length", group.LengthCm, "@width", group.WidthCm, "@thickness", group.ThicknessCm, "@count", group.PieceCount,
            "@parcel", group.ParcelReference, "@barcode", group.SourceBarcodeID, "@version", version, "@user", _actorID
        }
        If SketchSchemaReady(con, tx) Then
            Dim sketch As String = Nothing
            NormalizeSketch(group.SketchMarkup, sketch)
            sql = If(existing,
                sql.Replace(",ParcelReference=@parcel,", ",ParcelReference=@parcel,SketchMarkup=@sketch,"),
                sql.Replace(",ParcelReference,SourceBarcodeID,", ",ParcelReference,SketchMarkup,SourceBarcodeID,").Replace(",@parcel,@barcode,", ",@parcel,@sketch,@barcode,"))
            ' A Nothing sketch is stored as NULL. Order in the array does not matter, because
            ' parameters bind by name.
            values = values.Concat(New Object() {"@sketch", If(CType(sketch, Object), DBNull.Value)}).ToArray()
        End If
        Call Execute(con, tx, sql, values)
    End Sub

    ''' <summary>
    ''' The accepted range is 0 inclusive up to, but excluding, 10^12.
    ''' </summary>
    Private Shared Sub ValidateServiceSellingPrice(value As Decimal)
        If value < 0D OrElse value >= 1000000000000D Then Throw New ArgumentException("سعر بيع المصنعية غير صالح.")
    End Sub

    ''' <summary>
    ''' Converts a price into the service item's own currency by dividing by that currency's
    ''' CurrSarf, then writes it to the item and to its default unit. For example, 150 at rate 3
    ''' gives 50 before Money3. The item row is locked for update and the currency row held until
    ''' the transaction ends. Because of the LEFT JOIN, a missing currency yields NULL, which N
    ''' turns into 0, and the method rejects it.
    ''' </summary>
    Private Sub SaveNativeServiceSellingPrice(con As SqlConnection, tx As SqlTransaction, definition As VelratoMarbleServiceDefinition)
        Dim rate = Query(con, tx, "SELECT i.ItemID,c.CurrSarf FROM dbo.TblItem i WITH(UPDLOCK,HOLDLOCK) " &
            "LEFT JOIN dbo.TblCurrency c WITH(HOLDLOCK) ON c.CurrID=i.ItemCurrID " &
            "WHERE i.ItemID=@item AND TRY_CONVERT(int,i.ItemType)=1 AND ISNULL(i.Del,0)<>1", "@item", definition.ServiceItemID)
        If rate.Rows.Count <> 1 Then Throw New InvalidOperationException("المصنعية يجب أن تكون صنف خدمة موجودًا.")
        Dim currencyRate = N(rate.Rows(0), "CurrSarf")
        If currencyRate <= 0D Then Throw New InvalidOperationException("عملة صنف المصنعية أو سعر صرفها غير صالح؛ راجع بطاقة الصنف.")
        Dim nativePrice = Money3(definition.SellingPrice / currencyRate)
        ' The bound is checked on the converted native price, not on the price entered.
        ValidateServiceSellingPrice(nativePrice)
        Call Execute(con, tx, "UPDATE dbo.TblItem SET ItemSar=@price,EditUser=@user,EditDate=CONVERT(date,GETDATE())," &
            "EditTime=CONVERT(time,GETDATE()) WHERE ItemID=@item AND TRY_CONVERT(int,ItemType)=1 AND ISNULL(Del,0)<>1; " &
            "UPDATE dbo.TblUnity SET UnitSar=@price WHERE ItemID=@item AND UnitDefult=1;",
            "@price", nativePrice, "@user", _actorID, "@item", definition.ServiceItemID)
    End Sub

    ''' <summary>
    ''' Exactly one live type-1 item must match. HOLDLOCK keeps the matched range locked for the
    ''' rest of the transaction.
    ''' </summary>
    Private Shared Sub ValidateServiceItem(con As SqlConnection, tx As SqlTransaction, item As Long)
        If CInt(Scalar(con, tx, "SELECT COUNT(*) FROM dbo.TblItem WITH(HOLDLOCK) WHERE ItemID=@item AND TRY_CONVERT(int,ItemType)=1 AND ISNULL(Del,0)<>1", "@item", item)) <> 1 Then
            Throw New InvalidOperationException("صنف المصنعية لم يعد متاحًا.")
        End If
    End Sub

    ''' <summary>
    ''' Inserts or updates the operation row linked to an invoice line. The sales quantity is
    ''' recomputed with the same call and rounding as SaveServiceInvoiceLine, so both rows store the
    ''' same figure. The UPDATE also matches InvoiceLineID, so passing another line ID changes
    ''' nothing.
    ''' </summary>
    Private Sub SaveOperationRecord(con As SqlConnection, tx As SqlTransaction,
        group As VelratoMarbleGroupDraft, operation As VelratoMarbleOperationDraft, lineID As Long, existing As Boolean, Optional category As String = Nothing)
        Dim quantity = Quantity3(VelratoMarbleMath.Quantity(operation.SalesUnit, group, operation.Edges, operation.ManualSalesQuantity))
        ' No wage quantity is kept for percentage rates or a zero rate. Otherwise it is rounded to
        ' 6 places, away from zero.
        Dim wageQuantity = If(operation.WageKind = SilaMarbleRateKind.Percent OrElse operation.WageRate = 0D, 0D,
            Decimal.Round(VelratoMarbleMath.Quantity(operation.WageUnit, group, operation.Edges, operation.ManualWageQuantity), 6, MidpointRounding.AwayFromZero))
        ' A positive per-unit rate needs a positive wage quantity.
        If operation.WageKind = SilaMarbleRateKind.PerUnit AndAlso operation.WageRate > 0D AndAlso wageQuantity <= 0D Then
            Throw New ArgumentException("حدد كمية أجر الفني أو الحواف التي يعمل عليها.")
        End If
        Dim values As Object() = {"@operation", operation.OperationID, "@group", group.GroupID, "@invoice", group.FatoraID,
            "@sheet", group.SheetID, "@line", lineID, "@item", operation.ServiceItemID, "@name", operation.ServiceName,
            "@unit", CInt(operation.SalesUnit), "@edges", CInt(operation.Edges),
            "@manual", If(operation.ManualSalesQuantity.HasValue, CType(operation.ManualSalesQuantity.Value, Object), DBNull.Value),
            "@qty", quantity, "@price", operation.SellingPrice, "@worker", operation.TechnicianTreeID, "@workerName", operation.TechnicianName,
            "@wageUnit", CInt(operation.WageUnit), "@kind", CInt(operation.WageKind), "@wageRate", operation.WageRate,
            "@wageManual", If(operation.ManualWageQuantity.HasValue, CType(operation.ManualWageQuantity.Value, Object), DBNull.Value),
            "@wageQty", wageQuantity, "@user", _actorID}
        Dim sql = If(existing,
            "UPDATE dbo.TblMarbleOperation SET ServiceItemID=@item,ServiceName=@name,SalesUnit=@unit,Edges=@edges," &
            "ManualSalesQuantity=@manual,SalesQuantity=@qty,SellingPrice=@price,TechnicianTreeID=@worker,TechnicianName=@workerName," &
            "WageUnit=@wageUnit,WageKind=@kind,WageRate=@wageRate,ManualWageQuantity=@wageManual,WageQuantity=@wageQty," &
            "EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time,GETDATE()) " &
            "WHERE OperationID=@operation AND GroupID=@group AND InvoiceLineID=@line",
            "INSERT dbo.TblMarbleOperation(OperationID,GroupID,FatoraID,DocumentType,InvoiceLineID,ServiceItemID,ServiceName," &
            "SalesUnit,Edges,ManualSalesQuantity,SalesQuantity,SellingPrice,TechnicianTreeID,TechnicianName,WageUnit,WageKind," &
            "WageRate,ManualWageQuantity,WageQuantity,SaveUser,SaveDate,SaveTime,Del) VALUES(@operation,@group,@invoice,@sheet,@line," &
            "@item,@name,@unit,@edges,@manual,@qty,@price,@worker,@workerName,@wageUnit,@kind,@wageRate,@wageManual,@wageQty,@user," &
            "CONVERT(date,GETDATE()),CONVERT(time,GETDATE()),0)")
        If category IsNot Nothing Then
            sql = If(existing,
                sql.Replace(",WageQuantity=@wageQty,", ",WageQuantity=@wageQty,Category=@category,"),
                sql.Replace(",WageQuantity,SaveUser,", ",WageQuantity,Category,SaveUser,").Replace(",@wageQty,@user,", ",@wageQty,@category,@user,"))
            ' Category is cut to its first 40 characters.
            values = values.Concat(New Object() {"@category", If(category.Length > 40, category.Substring(0, 40), category)}).ToArray()
        End If
        If SketchSchemaReady(con, tx) Then
            Dim sketch As String = Nothing
            NormalizeSketch(operation.SketchMarkup, sketch)
            ' This runs after the category splice, and its anchors still match. The insert ends up
            ' as WageQuantity,SketchMarkup,Category,SaveUser with values
            ' @wageQty,@sketch,@category,@user, so columns and values stay aligned.
            sql = If(existing,
                sql.Replace(",WageQuantity=@wageQty,", ",WageQuantity=@wageQty,SketchMarkup=@sketch,"),
                sql.Replace(",WageQuantity,", ",WageQuantity,SketchMarkup,").Replace(",@wageQty,", ",@wageQty,@sketch,"))
            values = values.Concat(New Object() {"@sketch", If(CType(sketch, Object), DBNull.Value)}).ToArray()
        End If
        Call Execute(con, tx, sql, values)
    End Sub

    ''' <summary>
    ''' Rejects a malformed draft before any database work: missing IDs, bad dimensions, thickness
    ''' or parcel text, negative line IDs, duplicate or incomplete operations, undefined units or
    ''' rate kinds, edge bits outside AllEdges, and out-of-range prices or quantities.
    ''' </summary>
    Private Shared Sub ValidateGroup(group As VelratoMarbleGroupDraft)
        If group Is Nothing OrElse group.GroupID = Guid.Empty OrElse group.FatoraID <= 0 OrElse group.SheetID <= 0 OrElse
           group.Operations Is Nothing Then
            Throw New ArgumentException("مجموعة المقاسات غير صحيحة.")
        End If
        VelratoMarbleMath.ValidateGroupDimensions(group)
        If group.ThicknessCm < 0D OrElse group.ThicknessCm > 100000D OrElse group.SourceBarcodeID < 0 OrElse
           (group.ParcelReference IsNot Nothing AndAlso group.ParcelReference.Length > 300) Then
            Throw New ArgumentException("سمك الخام أو الطرد غير صالح.")
        End If
        If group.MaterialLineID.GetValueOrDefault() < 0 OrElse group.DirectServiceLineID.GetValueOrDefault() < 0 Then
            Throw New ArgumentException("هوية سطر الفاتورة غير صحيحة.")
        End If
        ' A group with no material line needs at least one operation.
        If group.Operations.Count = 0 AndAlso group.MaterialLineID Is Nothing Then
            Throw New ArgumentException("أضف مصنعية للمقاسات المستقلة.")
        End If
        Dim ids As New HashSet(Of Guid)()
        For Each operation In group.Operations
            ' HashSet.Add returns False on a repeated OperationID, which rejects duplicates within
            ' the group.
            If operation Is Nothing OrElse operation.OperationID = Guid.Empty OrElse Not ids.Add(operation.OperationID) OrElse
               operation.InvoiceLineID < 0 OrElse operation.ServiceItemID <= 0 OrElse operation.TechnicianTreeID <= 0 Then
                Throw New ArgumentException("بيانات المصنعية أو الفني غير صحيحة.")
            End If
            ValidateUnit(operation.SalesUnit)
            ValidateUnit(operation.WageUnit)
            ValidateRate(operation.WageKind, operation.WageRate)
            If (operation.Edges And Not SilaMarbleEdges.AllEdges) <> SilaMarbleEdges.None OrElse
               operation.SellingPrice < 0D OrElse operation.SellingPrice >= 1000000000000D Then
                Throw New ArgumentException("الحواف أو سعر الخدمة غير صالح.")
            End If
            ' A null manual quantity counts as 0 through GetValueOrDefault and passes.
            If operation.ManualSalesQuantity.GetValueOrDefault() < 0D OrElse operation.ManualWageQuantity.GetValueOrDefault() < 0D Then
                Throw New ArgumentException("كمية الخدمة لا تكون سالبة.")
            End If
        Next
    End Sub

    Private Shared Sub ValidateUnit(unit As SilaMarbleUnit)
        ' Enum.IsDefined rejects numbers cast into the enum that match no named member.
        If Not [Enum].IsDefined(GetType(SilaMarbleUnit), unit) Then Throw New ArgumentOutOfRangeException(NameOf(unit))
    End Sub

    Private Shared Sub ValidateRate(kind As SilaMarbleRateKind, value As Decimal)
        If Not [Enum].IsDefined(GetType(SilaMarbleRateKind), kind) OrElse value < 0D OrElse value >= 1000000000000D Then
            Throw New ArgumentException("تعريفة الفني غير صالحة.")
        End If
    End Sub

    ''' <summary>
    ''' The caller owns the returned open connection and must dispose it. The user context is
    ''' checked before it opens.
    ''' </summary>
    Private Function OpenConnection() As SqlConnection
        AssertContext()
        Dim con As New SqlConnection(_connectionString)
        con.Open()
        Return con
    End Function

    ''' <summary>
    ''' The context guard runs first. The actor fixed for this instance must still be the signed-in
    ''' user, so a session switch stops further work.
    ''' </summary>
    Private Sub AssertContext()
        _contextGuard.Invoke()
        If _actorID <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() Then
            Throw New UnauthorizedAccessException("تغير المستخدم؛ أعد فتح مصنعيات الرخام.")
        End If
    End Sub

    Private Sub RequireFeature(con As SqlConnection, tx As SqlTransaction)
        AssertContext()
        ' Reads the setting from the lowest-IDNumber row whose ProgGroupNo is 0 or NULL. A missing
        ' row, NULL or False refuses the feature.
        Dim setting = Scalar(con, tx, "SELECT TOP(1) SystemEdit_Marble FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")
        If setting Is Nothing OrElse setting Is DBNull.Value OrElse
           Not Convert.ToBoolean(setting, CultureInfo.InvariantCulture) Then
            Throw New UnauthorizedAccessException("نشاط مصانع قص الرخام غير مفعل في هذه الشركة.")
        End If
    End Sub

    ''' <summary>
    ''' The transaction must belong to this exact open connection. The connection must also match
    ''' _connectionString on server (trimmed, case-insensitive), database (case-sensitive, checked
    ''' against both the string and con.Database), integrated security and user ID.
    ''' </summary>
    Private Sub RequireTransaction(con As SqlConnection, tx As SqlTransaction)
        If con Is Nothing OrElse con.State <> ConnectionState.Open OrElse tx Is Nothing OrElse tx.Connection IsNot con Then
            Throw New InvalidOperationException("يلزم اتصال ومعاملة الفاتورة نفسها.")
        End If
        Dim transactionTarget As New SqlConnectionStringBuilder(_connectionString)
        Dim invoiceTarget As New SqlConnectionStringBuilder(con.ConnectionString)
        If Not String.Equals(transactionTarget.DataSource.Trim(), invoiceTarget.DataSource.Trim(), StringComparison.OrdinalIgnoreCase) OrElse
           Not String.Equals(transactionTarget.InitialCatalog, invoiceTarget.InitialCatalog, StringComparison.Ordinal) OrElse
           Not String.Equals(transactionTarget.InitialCatalog, con.Database, StringComparison.Ordinal) OrElse
           transactionTarget.IntegratedSecurity <> invoiceTarget.IntegratedSecurity OrElse
           Not String.Equals(transactionTarget.UserID, invoiceTarget.UserID, StringComparison.Ordinal) Then
            Throw New UnauthorizedAccessException("معاملة الفاتورة لا تخص اتصال الشركة الذي فتح مصنعيات الرخام.")
        End If
    End Sub

    ''' <summary>
    ''' Reads one undeleted invoice of the given sheet. The sheet's own DocumentType is exposed as
    ''' DocumentFormType and must be one of 1, 3, 5 or 17, and an extra book filter is appended.
    ''' When locked, only TblFatora takes UPDLOCK/HOLDLOCK. The View permission is checked on every
    ''' read.
    ''' </summary>
    Private Shared Function ReadInvoice(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, locked As Boolean) As DataRow
        Dim rows = Query(con, tx, "SELECT f.*,s.DocumentType AS DocumentFormType FROM dbo.TblFatora f " &
            If(locked, "WITH(UPDLOCK,HOLDLOCK) ", "") &
            "JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
            "WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet AND ISNULL(f.Del,0)<>1 AND ISNULL(s.Del,0)<>1 " &
            "AND s.DocumentType IN(1,3,5,17) " & FendaTraedAssetPostingService.AllowedBookFilter("s.SheetID"),
            "@invoice", invoice, "@sheet", sheet)
        If rows.Rows.Count <> 1 Then Throw New InvalidOperationException("فاتورة بيع أو مردود الرخام غير موجودة.")
        RequireDocumentPermission(rows.Rows(0), "View")
        Return rows.Rows(0)
    End Function

    ''' <summary>
    ''' Locks one visible line of the invoice whose item is undeleted. A missing row is reported as
    ''' a concurrency exception so callers reload.
    ''' </summary>
    Private Shared Function ReadInvoiceLine(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, lineID As Long) As DataRow
        Dim rows = Query(con, tx, "SELECT h.*,TRY_CONVERT(int,i.ItemType) AS ItemType FROM dbo.TblFatoraHaraka h WITH(UPDLOCK,HOLDLOCK) " &
            "JOIN dbo.TblItem i ON i.ItemID=h.ItemID WHERE h.IDNumber=@line AND h.FatoraID=@invoice AND h.DocumentType=@sheet " &
            "AND ISNULL(h.HideRow,0)<>1 AND ISNULL(h.IsEntajRow,0)<>1 AND ISNULL(i.Del,0)<>1",
            "@line", lineID, "@invoice", invoice, "@sheet", sheet)
        If rows.Rows.Count <> 1 Then Throw New DBConcurrencyException("سطر الفاتورة تغير أو لم يعد موجودًا.")
        Return rows.Rows(0)
    End Function

    ''' <summary>
    ''' Values alternate name, value. Null or DBNull becomes a decimal NULL, Decimal becomes
    ''' decimal(28,6), and common primitives map to their SQL types. Everything else, including enum
    ''' values, is sent as NVARCHAR(MAX) text through invariant-culture ToString, which for an enum
    ''' is its name. Callers therefore pass enums through CInt first.
    ''' </summary>
    Private Shared Function Command(con As SqlConnection, tx As SqlTransaction, sql As String, ParamArray values As Object()) As SqlCommand
        Dim cmd As New SqlCommand(sql, con, tx) With {.CommandTimeout = 60}
        Dim i = 0
        If values.Length Mod 2 <> 0 Then Throw New ArgumentException("Invalid parameter pairs.")
        Do While i < values.Length
            Dim name = CStr(values(i))
            Dim value = values(i + 1)
            If value Is Nothing OrElse value Is DBNull.Value Then
                cmd.Parameters.Add(name, SqlDbType.Decimal).Value = DBNull.Value
            ElseIf TypeOf value Is Decimal Then
                Dim item = cmd.Parameters.Add(name, SqlDbType.Decimal)
                item.Precision = CType(28, Byte)
                item.Scale = CType(6, Byte)
                item.Value = value
            ElseIf TypeOf value Is Long Then
                cmd.Parameters.Add(name, SqlDbType.BigInt).Value = value
            ElseIf TypeOf value Is Integer Then
                cmd.Parameters.Add(name, SqlDbType.Int).Value = value
            ElseIf TypeOf value Is Guid Then
                cmd.Parameters.Add(name, SqlDbType.UniqueIdentifier).Value = value
            ElseIf TypeOf value Is Boolean Then
                cmd.Parameters.Add(name, SqlDbType.Bit).Value = value
            ElseIf TypeOf value Is Date Then
                cmd.Parameters.Add(name, SqlDbType.DateTime2).Value = value
            ElseIf TypeOf value Is Byte() Then
                cmd.Parameters.Add(name, SqlDbType.VarBinary, -1).Value = value
            Else
                cmd.Parameters.Add(name, SqlDbType.NVarChar, -1).Value = Convert.ToString(value, CultureInfo.InvariantCulture)
            End If
            i += 2
        Loop
        Return cmd
    End Function

    Private Shared Function Query(con As SqlConnection, tx As SqlTransaction, sql As String, ParamArray values() As Object) As DataTable
        Dim data As New DataTable()
        Using cmd = Command(con, tx, sql, values)
            Using adapter As New SqlDataAdapter(cmd)
                adapter.Fill(data)
            End Using
        End Using
        Return data
    End Function

    ''' <summary>
    ''' ExecuteScalar returns the first column of the first row, or Nothing when there are no rows.
    ''' </summary>
    Private Shared Function Scalar(con As SqlConnection, tx As SqlTransaction, sql As String, ParamArray values() As Object) As Object
        Using cmd = Command(con, tx, sql, values)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' The affected-row count is discarded, so an UPDATE that matches no row completes without an
    ''' error.
    ''' </summary>
    Private Shared Sub Execute(con As SqlConnection, tx As SqlTransaction, sql As String, ParamArray values() As Object)
        Using cmd = Command(con, tx, sql, values)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Function N(row As DataRow, name As String) As Decimal
        ' NULL reads as 0, and any numeric or numeric-string column is converted with invariant
        ' culture.
        Return If(row.IsNull(name), 0D, Convert.ToDecimal(row(name), CultureInfo.InvariantCulture))
    End Function

    Private Shared Function L(row As DataRow, name As String) As Long
        ' CLng rounds half to even, so 2.5 gives 2 and 3.5 gives 4.
        Return CLng(N(row, name))
    End Function

    Private Shared Function T(row As DataRow, name As String) As String
        ' A DBNull value converts to an empty string.
        Return Convert.ToString(row(name), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function B(row As DataRow, name As String) As Boolean
        ' NULL reads as False.
        Return Not row.IsNull(name) AndAlso Convert.ToBoolean(row(name), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Accepts 0 up to, but excluding, 10^15 and rounds to 3 places, away from zero. For example,
    ''' 1.2345 becomes 1.235.
    ''' </summary>
    Private Shared Function Quantity3(value As Decimal) As Decimal
        If value < 0D OrElse value >= 1000000000000000D Then Throw New ArgumentException("الكمية تتجاوز الحد المسموح.")
        Return Decimal.Round(value, 3, MidpointRounding.AwayFromZero)
    End Function
End Class
