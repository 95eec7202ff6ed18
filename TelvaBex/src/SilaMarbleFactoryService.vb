' Reads and saves the marble-cutting service catalog (service definitions and technician wage
' rates) and loads the cut-size groups attached to invoice lines, all through direct SQL on one
' connection per call. Every public method opens its own connection and runs RequireFeature before
' touching data. Writes run in one serializable transaction that bumps MarbleCatalogVersion.
' AssertContext runs just before each commit or return, so a failing guard discards the work.
' Readers turn DataSet rows into draft objects through MapGroupRow and ReadSketch, and add
' cut-wage data only when CutWageSchemaReady reports the newer schema.
Imports System.Data.SqlClient
Imports System.Collections.Concurrent

Partial Public NotInheritable Class SilaMarbleFactoryService
    Private ReadOnly _connectionString As String
    ''' <summary>
    ''' Written into SaveUser, EditUser and DeleteUser on every row this service saves. Zero passes
    ''' the constructor check; only negatives are rejected.
    ''' </summary>
    Private ReadOnly _actorID As Long
    Private ReadOnly _contextGuard As Action
    Private Const CloneChunk As Integer = 400
    ''' <summary>
    ''' Returns 1 only when the cut-wage table and all three Category/NisbaKind columns exist. A
    ''' partially upgraded database yields 0.
    ''' </summary>
    Private Const CutReadySql As String = "SELECT CASE WHEN OBJECT_ID(N'dbo.TblMarbleCutWage',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblMarbleService',N'Category') IS NOT NULL AND COL_LENGTH(N'dbo.TblMarbleOperation',N'Category') IS NOT NULL AND COL_LENGTH(N'dbo.TblItemNisba',N'NisbaKind') IS NOT NULL THEN 1 ELSE 0 END"
    ''' <summary>
    ''' Same style of probe for the optional wage-unit columns; both must exist for a 1.
    ''' </summary>
    Private Const CutUnitReadySql As String = "SELECT CASE WHEN COL_LENGTH(N'dbo.TblMarbleCutWage',N'WageUnit') IS NOT NULL AND COL_LENGTH(N'dbo.TblItemNisba',N'CutUnit') IS NOT NULL THEN 1 ELSE 0 END"
    ''' <summary>
    ''' Throws SQL error 51001 with a user-facing message unless the first general settings row
    ''' (ProgGroupNo null or 0, lowest IDNumber) has SystemEdit_Marble equal to 1. A missing row or
    ''' null flag counts as disabled.
    ''' </summary>
    Private Const CatalogFeatureGuardSql As String =
        "IF ISNULL((SELECT TOP(1) CONVERT(int,SystemEdit_Marble) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),0)<>1 THROW 51001,N'نشاط مصانع قص الرخام غير مفعل في هذه الشركة.',1; "
    Private Const CatalogVersionBumpSql As String =
        "DECLARE @version bigint; UPDATE dbo.TblProgSetting SET @version=ISNULL(MarbleCatalogVersion,0)+1,MarbleCatalogVersion=ISNULL(MarbleCatalogVersion,0)+1 WHERE ISNULL(ProgGroupNo,0)=0; "
    Private Const CatalogLeafAccountSql As String =
        "SELECT 1 FROM dbo.TblTree t WITH(HOLDLOCK) WHERE t.TreeID=@tree AND ISNULL(t.Del,0)<>1 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree child WHERE child.TreeParentID=t.TreeID AND ISNULL(child.Del,0)<>1)"
    ''' <summary>
    ''' Shared by every instance and thread. Keys compare ignoring case, so two keys differing only
    ''' in letter case share one timestamp entry.
    ''' </summary>
    Private Shared ReadOnly CutReadyCache As New ConcurrentDictionary(Of String, DateTime)(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly CutUnitReadyCache As New ConcurrentDictionary(Of String, DateTime)(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly SketchReadyCache As New ConcurrentDictionary(Of String, DateTime)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Validates all inputs eagerly so a bad service fails at construction rather than on first
    ''' use.
    ''' </summary>
    Public Sub New(connectionString As String, actorID As Long, contextGuard As Action)
        If String.IsNullOrWhiteSpace(connectionString) Then Throw New ArgumentException("اتصال الشركة غير محدد.")
        If actorID < 0 Then Throw New ArgumentOutOfRangeException(NameOf(actorID))
        If contextGuard Is Nothing Then Throw New ArgumentNullException(NameOf(contextGuard))
        _connectionString = connectionString
        _actorID = actorID
        _contextGuard = contextGuard
    End Sub

    ''' <summary>
    ''' One round trip returns three result sets: catalog version, services and technician rates.
    ''' With includeDisabled False, a rate appears only when both it and its service are enabled.
    ''' </summary>
    Public Function LoadCatalog(Optional includeDisabled As Boolean = False) As VelratoMarbleCatalog
        Using c = OpenConnection()
            RequireFeature(c, Nothing)
            Dim cat As New VelratoMarbleCatalog
            Dim ds As New DataSet
            ' The service category column is only selected when the cut-wage
            ' schema is present.
            Dim hasCutWage = CutWageSchemaReady(c, Nothing)
            ' SellingPrice is the item price times its currency rate, e.g. ItemSar 10 and CurrSarf
            ' 3.75 give 37.5. AddedAt rebuilds a datetime from the separate date and time columns
            ' by adding seconds since midnight, so 14:30:05 adds 52205 seconds and fractions of a
            ' second are dropped. Only item type 1 qualifies, and a non-numeric type is excluded
            ' by TRY_CONVERT.
            Using cmd = Command(c, Nothing,
                "SELECT TOP(1) ISNULL(MarbleCatalogVersion,0) AS Version FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber; " &
                "SELECT ms.ServiceItemID,i.ItemName AS ServiceName,ms.SalesUnit," &
                "ISNULL(i.ItemSar,0)*ISNULL(priceCurrency.CurrSarf,0) AS SellingPrice," &
                "priceCurrency.CurrSarf AS PriceCurrencyRate," & If(hasCutWage, "ms.Category,", "") &
                "DATEADD(second,DATEDIFF(second,CAST('00:00:00' AS time(0)),ms.SaveTime),CAST(ms.SaveDate AS datetime)) AS AddedAt,ms.Enabled " &
                "FROM dbo.TblMarbleService ms JOIN dbo.TblItem i ON i.ItemID=ms.ServiceItemID " &
                "LEFT JOIN dbo.TblCurrency priceCurrency ON priceCurrency.CurrID=i.ItemCurrID " &
                "WHERE ms.Del=0 " & If(includeDisabled, "", "AND ms.Enabled=1 ") &
                "AND ISNULL(i.Del,0)<>1 AND TRY_CONVERT(int,i.ItemType)=1 ORDER BY i.ItemName; " &
                "SELECT mr.ServiceItemID,mr.TechnicianTreeID,t.TreeName AS TechnicianName,mr.WageUnit,mr.WageKind,mr.WageRate,mr.Enabled " &
                "FROM dbo.TblMarbleTechnicianRate mr JOIN dbo.TblTree t ON t.TreeID=mr.TechnicianTreeID " &
                "JOIN dbo.TblMarbleService ms ON ms.ServiceItemID=mr.ServiceItemID " &
                "WHERE mr.Del=0 AND ms.Del=0 " & If(includeDisabled, "", "AND mr.Enabled=1 AND ms.Enabled=1 ") &
                "AND ISNULL(t.Del,0)<>1 ORDER BY t.TreeName")
                Using adapter As New SqlDataAdapter(cmd) : adapter.Fill(ds) : End Using
            End Using
            ' Guards against the batch returning fewer sets than the indexing below assumes.
            If ds.Tables.Count <> 3 Then Throw New InvalidOperationException("تعذر تحميل تعريف المصنعيات.")
            ' With no settings row, Version keeps the catalog's default value.
            If ds.Tables(0).Rows.Count > 0 Then cat.Version = L(ds.Tables(0).Rows(0), "Version")
            For Each r As DataRow In ds.Tables(1).Rows
                ' The currency join is a LEFT JOIN, so an item with no currency or a rate of zero
                ' or less aborts the whole load rather than showing a zero price.
                If N(r, "PriceCurrencyRate") <= 0D Then Throw New InvalidOperationException("عملة صنف المصنعية أو سعر صرفها غير صالح؛ راجع بطاقة الصنف.")
                ' Category is read only when the column was selected; otherwise it is an empty
                ' string, never Nothing.
                cat.Services.Add(New VelratoMarbleServiceDefinition With {.ServiceItemID = L(r, "ServiceItemID"), .ServiceName = T(r, "ServiceName"), .SalesUnit = CType(Convert.ToInt32(N(r, "SalesUnit")), SilaMarbleUnit), .SellingPrice = N(r, "SellingPrice"), .Category = If(hasCutWage AndAlso Not r.IsNull("Category"), T(r, "Category"), ""), .AddedAt = If(Not r.IsNull("AddedAt"), Convert.ToDateTime(r("AddedAt"), Globalization.CultureInfo.InvariantCulture), CType(Nothing, DateTime?)), .Enabled = B(r, "Enabled")})
            Next
            For Each r As DataRow In ds.Tables(2).Rows
                cat.TechnicianRates.Add(New VelratoMarbleTechnicianRate With {.ServiceItemID = L(r, "ServiceItemID"), .TechnicianTreeID = L(r, "TechnicianTreeID"), .TechnicianName = T(r, "TechnicianName"), .WageUnit = CType(Convert.ToInt32(N(r, "WageUnit")), SilaMarbleUnit), .WageKind = CType(Convert.ToInt32(N(r, "WageKind")), SilaMarbleRateKind), .WageRate = N(r, "WageRate"), .Enabled = B(r, "Enabled")})
            Next
            AssertContext() : Return cat
        End Using
    End Function

    ''' <summary>
    ''' Argument and value checks run before any connection is opened. The database work then
    ''' happens in one serializable transaction: selling price, service upsert plus version bump,
    ''' then category.
    ''' </summary>
    Public Sub SaveServiceDefinition(definition As VelratoMarbleServiceDefinition)
        If definition Is Nothing OrElse definition.ServiceItemID <= 0 Then Throw New ArgumentException("تعريف المصنعية غير صحيح.")
        ValidateUnit(definition.SalesUnit)
        ValidateServiceSellingPrice(definition.SellingPrice)
        If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarItem", False) Then Throw New UnauthorizedAccessException("لا تملك صلاحية تعريف المصنعيات.")
        Using c = OpenConnection()
            Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                RequireFeature(c, tx)
                SaveNativeServiceSellingPrice(c, tx, definition)
                ' UPDLOCK,HOLDLOCK on the existence check makes two concurrent saves of the same
                ' item wait on each other instead of both inserting. When a soft-deleted row is
                ' revived, the CASE reads the pre-update Del, so SaveDate/SaveTime restart at now;
                ' live rows keep their original save stamp.
                Execute(c, tx, "IF EXISTS(SELECT 1 FROM dbo.TblMarbleService WITH(UPDLOCK,HOLDLOCK) WHERE ServiceItemID=@item) " &
                    "UPDATE dbo.TblMarbleService SET SalesUnit=@unit,Enabled=@enabled,Del=0,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time,GETDATE()),SaveDate=CASE WHEN Del=1 THEN CONVERT(date,GETDATE()) ELSE SaveDate END,SaveTime=CASE WHEN Del=1 THEN CONVERT(time,GETDATE()) ELSE SaveTime END WHERE ServiceItemID=@item; " &
                    "ELSE INSERT dbo.TblMarbleService(ServiceItemID,SalesUnit,Enabled,SaveUser,SaveDate,SaveTime,Del) VALUES(@item,@unit,@enabled,@user,CONVERT(date,GETDATE()),CONVERT(time,GETDATE()),0); " &
                    "UPDATE dbo.TblProgSetting SET MarbleCatalogVersion=ISNULL(MarbleCatalogVersion,0)+1 WHERE ISNULL(ProgGroupNo,0)=0;",
                    "@item", definition.ServiceItemID, "@unit", CInt(definition.SalesUnit), "@enabled", definition.Enabled, "@user", _actorID)
                SaveServiceCategory(c, tx, definition)
                ' If AssertContext throws here, the transaction is disposed uncommitted and all
                ' writes above roll back.
                AssertContext() : tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Needs both the item permission and the technician-wage permission. The service must already
    ''' exist and be live before a rate can be attached.
    ''' </summary>
    Public Sub SaveTechnicianRate(rate As VelratoMarbleTechnicianRate)
        If rate Is Nothing OrElse rate.ServiceItemID <= 0 OrElse rate.TechnicianTreeID <= 0 Then Throw New ArgumentException("تعريف الفني غير صحيح.")
        ValidateUnit(rate.WageUnit)
        ValidateRate(rate.WageKind, rate.WageRate)
        If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarItem", False) OrElse Not SilaPermissionEvaluator.CanExecuteLegacyField("ShowMarbleTechnicianWages", False) Then Throw New UnauthorizedAccessException("لا تملك صلاحية تعريف أجور الفنيين.")
        Using c = OpenConnection()
            Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                RequireFeature(c, tx)
                ' Requires exactly one live service row. The UPDLOCK,HOLDLOCK read keeps it from
                ' being deleted before this transaction commits.
                If CInt(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblMarbleService WITH(UPDLOCK,HOLDLOCK) WHERE ServiceItemID=@item AND Del=0", "@item", rate.ServiceItemID)) <> 1 Then Throw New InvalidOperationException("عرّف المصنعية أولًا.")
                ValidateAccount(c, tx, rate.TechnicianTreeID)
                ' Unlike the service upsert, reviving a deleted rate leaves its original
                ' SaveDate/SaveTime untouched.
                Execute(c, tx, "IF EXISTS(SELECT 1 FROM dbo.TblMarbleTechnicianRate WITH(UPDLOCK,HOLDLOCK) WHERE ServiceItemID=@item AND TechnicianTreeID=@tree) " &
                    "UPDATE dbo.TblMarbleTechnicianRate SET WageUnit=@unit,WageKind=@kind,WageRate=@rate,Enabled=@enabled,Del=0,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time,GETDATE()) WHERE ServiceItemID=@item AND TechnicianTreeID=@tree; " &
                    "ELSE INSERT dbo.TblMarbleTechnicianRate(ServiceItemID,TechnicianTreeID,WageUnit,WageKind,WageRate,Enabled,SaveUser,SaveDate,SaveTime,Del) VALUES(@item,@tree,@unit,@kind,@rate,@enabled,@user,CONVERT(date,GETDATE()),CONVERT(time,GETDATE()),0); " &
                    "UPDATE dbo.TblProgSetting SET MarbleCatalogVersion=ISNULL(MarbleCatalogVersion,0)+1 WHERE ISNULL(ProgGroupNo,0)=0;",
                    "@item", rate.ServiceItemID, "@tree", rate.TechnicianTreeID, "@unit", CInt(rate.WageUnit), "@kind", CInt(rate.WageKind), "@rate", rate.WageRate, "@enabled", rate.Enabled, "@user", _actorID)
                AssertContext() : tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Replaces the whole rate set of one service. Permission checks come first, so an unauthorized
    ''' caller gets UnauthorizedAccessException even with invalid arguments.
    ''' </summary>
    Public Sub SaveDefinition(definition As VelratoMarbleServiceDefinition, rates As IEnumerable(Of VelratoMarbleTechnicianRate))
        If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarItem", False) Then Throw New UnauthorizedAccessException("لا تملك صلاحية تعريف المصنعيات.")
        RequireWagePermission()
        If definition Is Nothing OrElse definition.ServiceItemID <= 0 OrElse rates Is Nothing Then Throw New ArgumentException("تعريف المصنعية غير صحيح.")
        ValidateUnit(definition.SalesUnit)
        ValidateServiceSellingPrice(definition.SellingPrice)
        ' The rates are materialized once, so a lazy sequence is not enumerated twice. A
        ' technician seen twice makes HashSet.Add return False, which rejects the call.
        Dim ratesList = rates.ToList() : Dim technicians As New HashSet(Of Long)
        ' Every rate is validated before any database work, so one bad entry writes nothing.
        For Each r In ratesList
            If r Is Nothing OrElse r.ServiceItemID <> definition.ServiceItemID OrElse r.TechnicianTreeID <= 0 OrElse Not technicians.Add(r.TechnicianTreeID) Then Throw New ArgumentException("الفني مكرر أو لا يخص هذه المصنعية.")
            ValidateUnit(r.WageUnit) : ValidateRate(r.WageKind, r.WageRate)
        Next
        Using c = OpenConnection()
            Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                RequireFeature(c, tx)
                SaveNativeServiceSellingPrice(c, tx, definition)
                ' After the service upsert, every existing rate for the service is soft-deleted.
                ' The loop below revives or inserts only the listed technicians. With existing
                ' technicians 5 and 7 and a list of 7 and 9, rate 5 stays deleted, 7 is updated
                ' and revived, and 9 is inserted. An empty list removes all rates.
                Execute(c, tx, "IF EXISTS(SELECT 1 FROM dbo.TblMarbleService WITH(UPDLOCK,HOLDLOCK) WHERE ServiceItemID=@item) " &
                    "UPDATE dbo.TblMarbleService SET SalesUnit=@unit,Enabled=@enabled,Del=0,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time,GETDATE()),SaveDate=CASE WHEN Del=1 THEN CONVERT(date,GETDATE()) ELSE SaveDate END,SaveTime=CASE WHEN Del=1 THEN CONVERT(time,GETDATE()) ELSE SaveTime END WHERE ServiceItemID=@item; " &
                    "ELSE INSERT dbo.TblMarbleService(ServiceItemID,SalesUnit,Enabled,SaveUser,SaveDate,SaveTime,Del) VALUES(@item,@unit,@enabled,@user,CONVERT(date,GETDATE()),CONVERT(time,GETDATE()),0); " &
                    "UPDATE dbo.TblMarbleTechnicianRate SET Enabled=0,Del=1,DeleteUser=@user,DeleteDate=CONVERT(date,GETDATE()),DeleteTime=CONVERT(time,GETDATE()) WHERE ServiceItemID=@item;",
                    "@item", definition.ServiceItemID, "@unit", CInt(definition.SalesUnit), "@enabled", definition.Enabled, "@user", _actorID)
                For Each r In ratesList
                    ' This checks that the tree row exists, is not deleted and has no live children.
                    If CInt(Scalar(c, tx, "SELECT COUNT(*) FROM (" & CatalogLeafAccountSql & ") leaf", "@tree", r.TechnicianTreeID)) <> 1 Then Throw New InvalidOperationException("حساب الفني غير موجود.")
                    Execute(c, tx, "IF EXISTS(SELECT 1 FROM dbo.TblMarbleTechnicianRate WITH(UPDLOCK,HOLDLOCK) WHERE ServiceItemID=@item AND TechnicianTreeID=@tree) " &
                        "UPDATE dbo.TblMarbleTechnicianRate SET WageUnit=@unit,WageKind=@kind,WageRate=@rate,Enabled=@enabled,Del=0,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time,GETDATE()) WHERE ServiceItemID=@item AND TechnicianTreeID=@tree; " &
                        "ELSE INSERT dbo.TblMarbleTechnicianRate(ServiceItemID,TechnicianTreeID,WageUnit,WageKind,WageRate,Enabled,SaveUser,SaveDate,SaveTime,Del) VALUES(@item,@tree,@unit,@kind,@rate,@enabled,@user,CONVERT(date,GETDATE()),CONVERT(time,GETDATE()),0)",
                        "@item", definition.ServiceItemID, "@tree", r.TechnicianTreeID, "@unit", CInt(r.WageUnit), "@kind", CInt(r.WageKind), "@rate", r.WageRate, "@enabled", r.Enabled, "@user", _actorID)
                Next
                ' The catalog version is bumped once per call, after all rates, rather than once
                ' per rate.
                Execute(c, tx, "UPDATE dbo.TblProgSetting SET MarbleCatalogVersion=ISNULL(MarbleCatalogVersion,0)+1 WHERE ISNULL(ProgGroupNo,0)=0")
                SaveServiceCategory(c, tx, definition)
                AssertContext() : tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Finds the single live group on the invoice whose material line is lineID, or which has a
    ''' live operation on that line. Returns Nothing when there is none.
    ''' </summary>
    Public Function LoadGroupForLine(invoice As Long, sheet As Long, lineID As Long) As VelratoMarbleGroupDraft
        If invoice <= 0 OrElse sheet <= 0 OrElse lineID <= 0 Then Throw New ArgumentException("هوية سطر الفاتورة غير صحيحة.")
        Using c = OpenConnection()
            RequireFeature(c, Nothing)
            ' The False argument is passed straight to ReadInvoice; the invoice is read before any
            ' group data is queried.
            ReadInvoice(c, Nothing, invoice, sheet, False)
            ' BaseItemType comes through two LEFT JOINs, so it is null when the material line or
            ' its item is missing.
            Dim tb = Query(c, Nothing, "SELECT g.*,TRY_CONVERT(int,baseItem.ItemType) AS BaseItemType FROM dbo.TblMarbleGroup g " &
                "LEFT JOIN dbo.TblFatoraHaraka baseLine ON baseLine.IDNumber=g.MaterialLineID AND baseLine.FatoraID=g.FatoraID AND baseLine.DocumentType=g.DocumentType " &
                "LEFT JOIN dbo.TblItem baseItem ON baseItem.ItemID=baseLine.ItemID " &
                "WHERE g.FatoraID=@invoice AND g.DocumentType=@sheet AND g.Del=0 AND " &
                "(g.MaterialLineID=@line OR EXISTS(SELECT 1 FROM dbo.TblMarbleOperation o WHERE o.GroupID=g.GroupID AND o.InvoiceLineID=@line AND o.Del=0))",
                "@invoice", invoice, "@sheet", sheet, "@line", lineID)
            If tb.Rows.Count = 0 Then Return Nothing
            ' More than one match means the line is tied to several groups, which is reported
            ' rather than resolved by picking one.
            If tb.Rows.Count <> 1 Then Throw New InvalidOperationException("ارتباط المقاسات غير فريد؛ راجع الفاتورة.")
            Dim groupID As Guid = CType(tb.Rows(0)("GroupID"), Guid)
            ' Operations follow document line order from VelratoDocumentLineOrder, with
            ' InvoiceLineID breaking ties so the order is stable.
            Dim ops = Query(c, Nothing, "SELECT o.* FROM dbo.TblMarbleOperation o LEFT JOIN dbo.TblFatoraHaraka h ON h.IDNumber=o.InvoiceLineID AND h.FatoraID=o.FatoraID AND h.DocumentType=o.DocumentType WHERE o.GroupID=@group AND o.FatoraID=@invoice AND o.DocumentType=@sheet AND o.Del=0 ORDER BY " & VelratoDocumentLineOrder.OrderSql(c, Nothing, True, "h") & ",o.InvoiceLineID",
                "@group", groupID, "@invoice", invoice, "@sheet", sheet)
            Dim result = MapGroupRow(tb.Rows(0), invoice, sheet, ops)
            ' Cut-wage data is attached only when the newer schema exists, so older databases
            ' still load groups.
            If CutWageSchemaReady(c, Nothing) Then LoadCutWageInto(c, result, ops)
            AssertContext() : Return result
        End Using
    End Function

    ''' <summary>
    ''' Batch version of LoadGroupForLine. It matches groups only by MaterialLineID, not by
    ''' operation lines. The result is keyed by material line, and ids with no group are simply
    ''' absent.
    ''' </summary>
    Public Function LoadGroupsForLines(invoice As Long, sheet As Long, lineIDs As IEnumerable(Of Long)) As Dictionary(Of Long, VelratoMarbleGroupDraft)
        If invoice <= 0 OrElse sheet <= 0 Then Throw New ArgumentException("هوية سطر الفاتورة غير صحيحة.")
        Dim result As New Dictionary(Of Long, VelratoMarbleGroupDraft)
        ' A Nothing sequence is treated as empty. Ids of zero or less and duplicates are dropped,
        ' so an empty request still checks the feature and invoice but runs no group query.
        Dim ids = If(lineIDs, Enumerable.Empty(Of Long)()).Where(Function(id) id > 0).Distinct().ToList()
        Using c = OpenConnection()
            RequireFeature(c, Nothing)
            ReadInvoice(c, Nothing, invoice, sheet, False)
            If ids.Count > 0 Then
                Dim args As New List(Of Object) From {"@invoice", invoice, "@sheet", sheet}
                Dim lineParameters As New List(Of String)
                ' Each id becomes its own parameter (@l0, @l1, ...). SQL Server caps a command at
                ' 2100 parameters, two of which are already used.
                For i = 0 To ids.Count - 1
                    Dim name = "@l" & i.ToString(Globalization.CultureInfo.InvariantCulture)
                    lineParameters.Add(name) : args.Add(name) : args.Add(ids(i))
                Next
                Dim inList = String.Join(",", lineParameters)
                Dim ds As New DataSet
                ' The second set repeats the group filter as a subquery and is ordered by GroupID
                ' first, so each group's operations are contiguous for PartitionOperations and
                ' keep document-line order within a group.
                Using cmd = Command(c, Nothing,
                    "SELECT g.*,TRY_CONVERT(int,baseItem.ItemType) AS BaseItemType FROM dbo.TblMarbleGroup g " &
                    "LEFT JOIN dbo.TblFatoraHaraka baseLine ON baseLine.IDNumber=g.MaterialLineID AND baseLine.FatoraID=g.FatoraID AND baseLine.DocumentType=g.DocumentType " &
                    "LEFT JOIN dbo.TblItem baseItem ON baseItem.ItemID=baseLine.ItemID " &
                    "WHERE g.FatoraID=@invoice AND g.DocumentType=@sheet AND g.Del=0 AND g.MaterialLineID IN (" & inList & ") ORDER BY g.MaterialLineID; " &
                    "SELECT o.* FROM dbo.TblMarbleOperation o LEFT JOIN dbo.TblFatoraHaraka h ON h.IDNumber=o.InvoiceLineID AND h.FatoraID=o.FatoraID AND h.DocumentType=o.DocumentType " &
                    "WHERE o.FatoraID=@invoice AND o.DocumentType=@sheet AND o.Del=0 AND o.GroupID IN (SELECT g2.GroupID FROM dbo.TblMarbleGroup g2 " &
                    "WHERE g2.FatoraID=@invoice AND g2.DocumentType=@sheet AND g2.Del=0 AND g2.MaterialLineID IN (" & inList & ")) " &
                    "ORDER BY o.GroupID," & VelratoDocumentLineOrder.OrderSql(c, Nothing, True, "h") & ",o.InvoiceLineID;", args.ToArray())
                    Using adapter As New SqlDataAdapter(cmd) : adapter.Fill(ds) : End Using
                End Using
                ' Missing result sets fall back to empty tables, so the loops see no rows instead
                ' of failing on an index.
                Dim allOperations = If(ds.Tables.Count > 1, ds.Tables(1), New DataTable)
                Dim hasCutWage = CutWageSchemaReady(c, Nothing)
                For Each r As DataRow In If(ds.Tables.Count > 0, ds.Tables(0), New DataTable).Rows
                    Dim ops = PartitionOperations(allOperations, CType(r("GroupID"), Guid))
                    Dim group = MapGroupRow(r, invoice, sheet, ops)
                    If hasCutWage Then LoadCutWageInto(c, group, ops)
                    result(L(r, "MaterialLineID")) = group
                Next
            End If
            AssertContext() : Return result
        End Using
    End Function

    ''' <summary>
    ''' Builds one group draft and adds an operation draft for every row of operations. The caller
    ''' must therefore pass only that group's operation rows.
    ''' </summary>
    Private Shared Function MapGroupRow(r As DataRow, invoice As Long, sheet As Long, operations As DataTable) As VelratoMarbleGroupDraft
        ' ExpectedVersion carries the row's Version column into the draft.
        Dim group = New VelratoMarbleGroupDraft With {.GroupID = CType(r("GroupID"), Guid), .FatoraID = invoice, .SheetID = sheet, .MaterialLineID = If(Not r.IsNull("MaterialLineID"), L(r, "MaterialLineID"), CType(Nothing, Long?)), .LengthCm = N(r, "LengthCm"), .WidthCm = N(r, "WidthCm"), .ThicknessCm = N(r, "ThicknessCm"), .PieceCount = N(r, "PieceCount"), .ParcelReference = T(r, "ParcelReference"), .SourceBarcodeID = L(r, "SourceBarcodeID"), .ExpectedVersion = L(r, "Version")}
        ' True only when the group has a material line and either its base item is type 1 or both
        ' length and width are zero. For example, a linked line with length 0 and width 0 gives
        ' True; length 120 with item type 2 gives False.
        group.KeepsLineQuantity = group.MaterialLineID.HasValue AndAlso (N(r, "BaseItemType") = 1D OrElse (group.LengthCm = 0D AndAlso group.WidthCm = 0D))
        group.SketchMarkup = ReadSketch(r)
        For Each od As DataRow In operations.Rows
            group.Operations.Add(New VelratoMarbleOperationDraft With {.OperationID = CType(od("OperationID"), Guid), .InvoiceLineID = L(od, "InvoiceLineID"), .ServiceItemID = L(od, "ServiceItemID"), .ServiceName = T(od, "ServiceName"), .SalesUnit = CType(Convert.ToInt32(N(od, "SalesUnit")), SilaMarbleUnit), .Edges = CType(Convert.ToInt32(N(od, "Edges")), SilaMarbleEdges), .ManualSalesQuantity = If(Not od.IsNull("ManualSalesQuantity"), N(od, "ManualSalesQuantity"), CType(Nothing, Decimal?)), .SellingPrice = N(od, "SellingPrice"), .TechnicianTreeID = L(od, "TechnicianTreeID"), .TechnicianName = T(od, "TechnicianName"), .WageUnit = CType(Convert.ToInt32(N(od, "WageUnit")), SilaMarbleUnit), .WageKind = CType(Convert.ToInt32(N(od, "WageKind")), SilaMarbleRateKind), .WageRate = N(od, "WageRate"), .ManualWageQuantity = If(Not od.IsNull("ManualWageQuantity"), N(od, "ManualWageQuantity"), CType(Nothing, Decimal?)), .SketchMarkup = ReadSketch(od)})
        Next
        Return group
    End Function

    ''' <summary>
    ''' Returns Nothing when the column is absent from the row's table, null, or only whitespace.
    ''' Callers therefore see no difference between a missing sketch column and an empty sketch.
    ''' </summary>
    Private Shared Function ReadSketch(r As DataRow) As String
        If r Is Nothing OrElse Not r.Table.Columns.Contains("SketchMarkup") OrElse r.IsNull("SketchMarkup") Then Return Nothing
        Dim value = Convert.ToString(r("SketchMarkup"), Globalization.CultureInfo.InvariantCulture)
        Return If(String.IsNullOrWhiteSpace(value), Nothing, value)
    End Function

End Class
