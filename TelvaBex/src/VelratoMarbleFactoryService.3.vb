' Maintains the marble-cutting service catalog: it defines services, sets technician wages,
' retires services and wages, copies wages between services, and reads service item data to
' prefill the quick-coding screen. Each write method follows the same path. It validates its
' arguments, checks an edit right, opens a connection and a ReadCommitted transaction, and sends
' one SQL batch. That batch first aborts with error 51001 unless the marble activity flag in the
' group-0 settings row equals 1. When a batch writes, it increments MarbleCatalogVersion in
' TblProgSetting and returns the new value, so every caller gets a VelratoMarbleCatalogChange
' carrying that version. The transaction commits only after the result is checked and
' AssertContext returns.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.Json

Partial Public NotInheritable Class SilaMarbleFactoryService

    ''' <summary>تعريف/تحديث مصنعية وسعر بيعها في عملية واحدة (طريقة التكويد الذكية).</summary>
    Public Function SaveServiceLight(definition As VelratoMarbleServiceDefinition, writePrice As Boolean) As VelratoMarbleCatalogChange
        ' The definition is rejected before any connection is opened, so a null definition or a
        ' non-positive ServiceItemID never reaches the database.
        If definition Is Nothing OrElse definition.ServiceItemID <= 0 Then
            Throw New ArgumentException("تعريف المصنعية غير صحيح.")
        End If
        ValidateUnit(definition.SalesUnit)
        ' The selling price is validated only when it will be written, so a caller saving just the
        ' unit or category can pass any price.
        If writePrice Then
            ValidateServiceSellingPrice(definition.SellingPrice)
        End If
        ' The right is checked after argument validation and before opening the connection, so bad
        ' input is reported first.
        RequireCatalogEditRight()

        Using connection = OpenConnection()
            ' The result of this check decides whether the batch ever references the Category
            ' column: when it is False, the column is neither written nor selected.
            Dim cutWageReady As Boolean = CutWageSchemaReady(connection, Nothing)
            Dim writeCategory As Boolean = cutWageReady AndAlso definition.Category IsNot Nothing
            Dim category As String = ""
            If writeCategory Then
                category = definition.Category.Trim()
                ' The limit applies after trimming: "  abc  " is stored as three characters, and a
                ' 41-character value is rejected.
                If category.Length > 40 Then
                    Throw New ArgumentException("التصنيف أطول من " & (40).ToString(CultureInfo.InvariantCulture) & " حرفًا.")
                End If
            End If

            ' The price write and the catalog batch share this transaction. If the batch throws,
            ' the Using block ends without Commit and the price change is discarded with it.
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                If writePrice Then
                    ' This runs before the batch on the same transaction, so the selling price
                    ' computed by the batch's final SELECT sees whatever this call wrote.
                    SaveNativeServiceSellingPrice(connection, transaction, definition)
                End If

                ' UPDLOCK,HOLDLOCK on the item and service rows keeps them locked until commit, so
                ' two concurrent saves cannot both take the INSERT branch. Reviving a soft-deleted
                ' row resets SaveDate and SaveTime: the CASE reads the pre-update Del, so Del=1
                ' counts as a fresh save. The selling price is ItemSar times CurrSarf, for example
                ' 50 × 3.75 = 187.5. The version increment with "SET @version=…,col=…" both bumps
                ' the value and captures it, so NULL becomes 1.
                Dim batchSql As String =
                    "SET NOCOUNT ON; " &
                    "IF ISNULL((SELECT TOP(1) CONVERT(int,SystemEdit_Marble) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),0)<>1 " &
                    "THROW 51001,N'نشاط مصانع قص الرخام غير مفعل في هذه الشركة.',1; " &
                    "IF NOT EXISTS(SELECT 1 FROM dbo.TblItem WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@item AND TRY_CONVERT(int,ItemType)=1 AND ISNULL(Del,0)<>1) " &
                    "THROW 51000,N'المصنعية يجب أن تكون صنف خدمة موجودًا.',1; " &
                    "IF NOT EXISTS(SELECT 1 FROM dbo.TblItem i WITH(HOLDLOCK) JOIN dbo.TblCurrency c WITH(HOLDLOCK) ON c.CurrID=i.ItemCurrID WHERE i.ItemID=@item AND ISNULL(c.CurrSarf,0)>0) " &
                    "THROW 51000,N'عملة صنف المصنعية أو سعر صرفها غير صالح؛ راجع بطاقة الصنف.',1; " &
                    "IF EXISTS(SELECT 1 FROM dbo.TblMarbleService WITH(UPDLOCK,HOLDLOCK) WHERE ServiceItemID=@item) " &
                    "UPDATE dbo.TblMarbleService SET SalesUnit=@unit,Enabled=@enabled,Del=0,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time,GETDATE()),SaveDate=CASE WHEN Del=1 THEN CONVERT(date,GETDATE()) ELSE SaveDate END,SaveTime=CASE WHEN Del=1 THEN CONVERT(time,GETDATE()) ELSE SaveTime END WHERE ServiceItemID=@item; " &
                    "ELSE INSERT dbo.TblMarbleService(ServiceItemID,SalesUnit,Enabled,SaveUser,SaveDate,SaveTime,Del) VALUES(@item,@unit,@enabled,@user,CONVERT(date,GETDATE()),CONVERT(time,GETDATE()),0); " &
                    If(writeCategory, "UPDATE dbo.TblMarbleService SET Category=@category WHERE ServiceItemID=@item; ", "") &
                    "DECLARE @version bigint; UPDATE dbo.TblProgSetting SET @version=ISNULL(MarbleCatalogVersion,0)+1,MarbleCatalogVersion=ISNULL(MarbleCatalogVersion,0)+1 WHERE ISNULL(ProgGroupNo,0)=0; " &
                    "SELECT @version AS Version,i.ItemName AS ServiceName," &
                    "ISNULL(i.ItemSar,0)*ISNULL(c.CurrSarf,0) AS SellingPrice,ms.SalesUnit,ms.Enabled" &
                    If(cutWageReady, ",ms.Category", "") & " " &
                    "FROM dbo.TblMarbleService ms JOIN dbo.TblItem i ON i.ItemID=ms.ServiceItemID " &
                    "LEFT JOIN dbo.TblCurrency c ON c.CurrID=i.ItemCurrID " &
                    "WHERE ms.ServiceItemID=@item;"
                ' RunCatalogBatch receives alternating name and value pairs. SalesUnit is sent as
                ' its Integer value, and the row stores that number.
                Dim batchArguments As New List(Of Object) From {
                    "@item", definition.ServiceItemID,
                    "@unit", CInt(definition.SalesUnit),
                    "@enabled", definition.Enabled,
                    "@user", _actorID}
                ' @category is added only when the batch text contains the Category UPDATE,
                ' keeping the parameters in step with the SQL.
                If writeCategory Then
                    batchArguments.AddRange({"@category", If(category.Length <> 0, DirectCast(category, Object), DirectCast(DBNull.Value, Object))})
                End If
                Dim batchTable = RunCatalogBatch(connection, transaction, batchSql, batchArguments.ToArray())

                ' The final SELECT joins the just-upserted service to its item, so anything other
                ' than one row is treated as a failed save.
                If batchTable.Rows.Count <> 1 Then
                    Throw New InvalidOperationException("تعذر حفظ المصنعية؛ أعد المحاولة.")
                End If
                ' If AssertContext throws, Commit is never reached and disposing the transaction
                ' undoes every statement in the batch.
                AssertContext()
                transaction.Commit()

                ' The returned service is rebuilt from the database row, not echoed from the
                ' input. Category comes back empty when the schema is not ready or the stored
                ' value is NULL.
                Dim row = batchTable.Rows(0)
                Dim savedService As New VelratoMarbleServiceDefinition With {
                    .ServiceItemID = definition.ServiceItemID,
                    .ServiceName = T(row, "ServiceName"),
                    .SalesUnit = CType(Convert.ToInt32(N(row, "SalesUnit")), SilaMarbleUnit),
                    .SellingPrice = N(row, "SellingPrice"),
                    .Enabled = B(row, "Enabled"),
                    .Category = If(cutWageReady AndAlso Not row.IsNull("Category"), T(row, "Category"), "")}
                ' PriceWritten simply reports the writePrice flag, so callers know whether
                ' SellingPrice reflects a price written by this call.
                Return New VelratoMarbleCatalogChange With {
                    .Version = L(row, "Version"),
                    .Outcome = SilaMarbleCatalogOutcome.Saved,
                    .PriceWritten = writePrice,
                    .Service = savedService}
            End Using
        End Using
    End Function

    ''' <summary>حفظ أجر فني واحد فقط (طريقة التكويد الذكية).</summary>
    Public Function SaveTechnicianRateLight(rate As VelratoMarbleTechnicianRate) As VelratoMarbleCatalogChange
        ' Both the service and the technician account must be positive IDs.
        If rate Is Nothing OrElse rate.ServiceItemID <= 0 OrElse rate.TechnicianTreeID <= 0 Then
            Throw New ArgumentException("تعريف الفني غير صحيح.")
        End If
        ValidateUnit(rate.WageUnit)
        ' The wage rate is checked together with its kind, so which rate values are accepted
        ' depends on the kind.
        ValidateRate(rate.WageKind, rate.WageRate)
        RequireRateEditRight()

        Using connection = OpenConnection()
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                ' The service must exist and not be deleted, and its row is locked so a concurrent
                ' RemoveService waits. The tree account must be undeleted and a leaf: an account
                ' with one live child is rejected, but one whose children are all deleted is
                ' accepted. The upsert is keyed by service and technician, and it revives a
                ' soft-deleted wage with the new values.
                Const batchSql As String =
                    "SET NOCOUNT ON; " &
                    "IF ISNULL((SELECT TOP(1) CONVERT(int,SystemEdit_Marble) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),0)<>1 " &
                    "THROW 51001,N'نشاط مصانع قص الرخام غير مفعل في هذه الشركة.',1; " &
                    "IF NOT EXISTS(SELECT 1 FROM dbo.TblMarbleService WITH(UPDLOCK,HOLDLOCK) WHERE ServiceItemID=@item AND Del=0) " &
                    "THROW 51000,N'عرّف المصنعية أولًا.',1; " &
                    "IF NOT EXISTS(SELECT 1 FROM dbo.TblTree t WITH(HOLDLOCK) WHERE t.TreeID=@tree AND ISNULL(t.Del,0)<>1 " &
                    "AND NOT EXISTS(SELECT 1 FROM dbo.TblTree child WHERE child.TreeParentID=t.TreeID AND ISNULL(child.Del,0)<>1)) " &
                    "THROW 51000,N'اختر حسابًا فرعيًا صالحًا لمصروف المصنعية والفني.',1; " &
                    "IF EXISTS(SELECT 1 FROM dbo.TblMarbleTechnicianRate WITH(UPDLOCK,HOLDLOCK) WHERE ServiceItemID=@item AND TechnicianTreeID=@tree) " &
                    "UPDATE dbo.TblMarbleTechnicianRate SET WageUnit=@unit,WageKind=@kind,WageRate=@rate,Enabled=@enabled,Del=0,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time,GETDATE()) WHERE ServiceItemID=@item AND TechnicianTreeID=@tree; " &
                    "ELSE INSERT dbo.TblMarbleTechnicianRate(ServiceItemID,TechnicianTreeID,WageUnit,WageKind,WageRate,Enabled,SaveUser,SaveDate,SaveTime,Del) VALUES(@item,@tree,@unit,@kind,@rate,@enabled,@user,CONVERT(date,GETDATE()),CONVERT(time,GETDATE()),0); " &
                    "DECLARE @version bigint; UPDATE dbo.TblProgSetting SET @version=ISNULL(MarbleCatalogVersion,0)+1,MarbleCatalogVersion=ISNULL(MarbleCatalogVersion,0)+1 WHERE ISNULL(ProgGroupNo,0)=0; " &
                    "SELECT @version AS Version,t.TreeName AS TechnicianName FROM dbo.TblTree t WHERE t.TreeID=@tree;"
                Dim batchTable = RunCatalogBatch(connection, transaction, batchSql,
                                                 "@item", rate.ServiceItemID,
                                                 "@tree", rate.TechnicianTreeID,
                                                 "@unit", CInt(rate.WageUnit),
                                                 "@kind", CInt(rate.WageKind),
                                                 "@rate", rate.WageRate,
                                                 "@enabled", rate.Enabled,
                                                 "@user", _actorID)
                ' The tree row was already proven to exist, so a missing result row means the save
                ' did not complete.
                If batchTable.Rows.Count <> 1 Then
                    Throw New InvalidOperationException("تعذر حفظ أجر الفني؛ أعد المحاولة.")
                End If
                AssertContext()
                transaction.Commit()

                ' Apart from the technician name read back from TblTree, the returned rate echoes
                ' the caller's input.
                Dim savedRate As New VelratoMarbleTechnicianRate With {
                    .ServiceItemID = rate.ServiceItemID,
                    .TechnicianTreeID = rate.TechnicianTreeID,
                    .TechnicianName = T(batchTable.Rows(0), "TechnicianName"),
                    .WageUnit = rate.WageUnit,
                    .WageKind = rate.WageKind,
                    .WageRate = rate.WageRate,
                    .Enabled = rate.Enabled}
                Dim change As New VelratoMarbleCatalogChange With {
                    .Version = L(batchTable.Rows(0), "Version"),
                    .Outcome = SilaMarbleCatalogOutcome.Saved}
                change.TechnicianRates.Add(savedRate)
                Return change
            End Using
        End Using
    End Function

    ''' <summary>حذف أجر فني من كتالوج المصنعية من دون المساس بالفني في الوحدة 17.</summary>
    Public Function DeleteTechnicianRate(serviceItemID As Long, technicianTreeID As Long) As VelratoMarbleCatalogChange
        ' Only IDs are needed. The technician's tree account itself is never modified; only the
        ' wage row is soft-deleted.
        If serviceItemID <= 0 OrElse technicianTreeID <= 0 Then
            Throw New ArgumentException("تعريف الفني غير صحيح.")
        End If
        RequireRateEditRight()

        Using connection = OpenConnection()
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                ' Only a live row (Del=0) is soft-deleted. @@ROWCOUNT is captured immediately
                ' because the next statement would reset it. The version is bumped only when a row
                ' changed; otherwise the current version is read so the caller still gets one.
                Const batchSql As String =
                    "SET NOCOUNT ON; " &
                    "IF ISNULL((SELECT TOP(1) CONVERT(int,SystemEdit_Marble) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),0)<>1 " &
                    "THROW 51001,N'نشاط مصانع قص الرخام غير مفعل في هذه الشركة.',1; " &
                    "DECLARE @done int; " &
                    "UPDATE dbo.TblMarbleTechnicianRate SET Enabled=0,Del=1,DeleteUser=@user,DeleteDate=CONVERT(date,GETDATE()),DeleteTime=CONVERT(time,GETDATE()) WHERE ServiceItemID=@item AND TechnicianTreeID=@tree AND Del=0; SET @done=@@ROWCOUNT; " &
                    "DECLARE @version bigint; IF @done>0 UPDATE dbo.TblProgSetting SET @version=ISNULL(MarbleCatalogVersion,0)+1,MarbleCatalogVersion=ISNULL(MarbleCatalogVersion,0)+1 WHERE ISNULL(ProgGroupNo,0)=0; ELSE SELECT TOP(1) @version=ISNULL(MarbleCatalogVersion,0) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber; " &
                    "SELECT @version AS Version,@done AS Done;"
                Dim batchTable = RunCatalogBatch(connection, transaction, batchSql,
                                                 "@item", serviceItemID,
                                                 "@tree", technicianTreeID,
                                                 "@user", _actorID)
                If batchTable.Rows.Count <> 1 Then
                    Throw New InvalidOperationException("تعذر حذف الفني؛ أعد المحاولة.")
                End If
                AssertContext()
                transaction.Commit()
                ' Deleting the same wage twice gives Saved the first time and NothingChanged the
                ' second, because Done is 0 when no live row matched.
                Return New VelratoMarbleCatalogChange With {
                    .Version = L(batchTable.Rows(0), "Version"),
                    .Outcome = If(N(batchTable.Rows(0), "Done") > 0D,
                                  SilaMarbleCatalogOutcome.Saved,
                                  SilaMarbleCatalogOutcome.NothingChanged)}
            End Using
        End Using
    End Function

    ''' <summary>«حذف المصنعية نهائيًا» بذكاء: لا تصل صنفًا استعمل في عمليات مسجّلة، فغير المستعمل يُؤرشف (حذف برنامج) بعد سحب أجوره. دالة واحدة → حدث واحد.</summary>
    Public Function RemoveService(serviceItemID As Long) As VelratoMarbleCatalogChange
        ' A non-positive ID is rejected before the right check or any database work.
        If serviceItemID <= 0 Then
            Throw New ArgumentException("تعريف المصنعية غير صحيح.")
        End If
        ' This uses the catalog right, not the wage right, although it can also retire every wage
        ' of the service.
        RequireCatalogEditRight()

        Using connection = OpenConnection()
            ' The batch raises 51000 when the service is missing or already deleted. If any live
            ' operation references the service, only Enabled is cleared, and its wages and Del=0
            ' stay in place. Otherwise its wages are soft-deleted first and then the service. The
            ' version is bumped in both branches.
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                ' outcome: 1=أُرشف (حذف برنامج) 2=مستعمل في عمليات → وُقفت لا حُذفت.
                Dim batchSql As String =
                    "SET NOCOUNT ON; IF ISNULL((SELECT TOP(1) CONVERT(int,SystemEdit_Marble) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),0)<>1 " &
                    "THROW 51001,N'نشاط مصانع قص الرخام غير مفعل في هذه الشركة.',1; " &
                    "IF NOT EXISTS(SELECT 1 FROM dbo.TblMarbleService WITH(UPDLOCK,HOLDLOCK) WHERE ServiceItemID=@item AND Del=0) " &
                    "THROW 51000,N'المصنعية غير معرّفة أو سبق حذفها.',1; " &
                    "DECLARE @outcome int; " &
                    "IF EXISTS(SELECT 1 FROM dbo.TblMarbleOperation WITH(HOLDLOCK) WHERE ServiceItemID=@item AND Del=0) " &
                    "BEGIN UPDATE dbo.TblMarbleService SET Enabled=0,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time,GETDATE()) WHERE ServiceItemID=@item; SET @outcome=2; END " &
                    "ELSE BEGIN UPDATE dbo.TblMarbleTechnicianRate SET Enabled=0,Del=1,DeleteUser=@user,DeleteDate=CONVERT(date,GETDATE()),DeleteTime=CONVERT(time,GETDATE()) WHERE ServiceItemID=@item AND Del=0; " &
                    "UPDATE dbo.TblMarbleService SET Enabled=0,Del=1,DeleteUser=@user,DeleteDate=CONVERT(date,GETDATE()),DeleteTime=CONVERT(time,GETDATE()) WHERE ServiceItemID=@item; SET @outcome=1; END " &
                    "DECLARE @version bigint; UPDATE dbo.TblProgSetting SET @version=ISNULL(MarbleCatalogVersion,0)+1,MarbleCatalogVersion=ISNULL(MarbleCatalogVersion,0)+1 WHERE ISNULL(ProgGroupNo,0)=0; " &
                    "SELECT @version AS Version,@outcome AS Outcome;"
                Dim batchTable = RunCatalogBatch(connection, transaction, batchSql,
                                                 "@item", serviceItemID,
                                                 "@user", _actorID)
                If batchTable.Rows.Count <> 1 Then
                    Throw New InvalidOperationException("تعذر حذف المصنعية؛ أعد المحاولة.")
                End If
                AssertContext()
                transaction.Commit()
                ' The batch's integer code is cast straight to SilaMarbleCatalogOutcome, so the
                ' enum's numeric values must line up with the codes the batch sets.
                Return New VelratoMarbleCatalogChange With {
                    .Version = L(batchTable.Rows(0), "Version"),
                    .Outcome = CType(Convert.ToInt32(N(batchTable.Rows(0), "Outcome")), SilaMarbleCatalogOutcome)}
            End Using
        End Using
    End Function

    ''' <summary>نسخ كل أجور الفنيين من مصنعية إلى أخرى، يضيف الفني الجديد للخدمة المستهدفة أو يعيد تفعيله إذا كان مقيد الحذف. الفنيون المحذوفون في شجرة الحسابات لا يُنسخون.</summary>
    Public Function CopyTechnicianRates(fromServiceItemID As Long, toServiceItemID As Long) As VelratoMarbleCatalogChange
        ' Copying a service onto itself is rejected along with non-positive IDs.
        If fromServiceItemID <= 0 OrElse toServiceItemID <= 0 OrElse fromServiceItemID = toServiceItemID Then
            Throw New ArgumentException("اختر مصنعيتين مختلفتين.")
        End If
        RequireRateEditRight()

        Using connection = OpenConnection()
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                ' One filter text is shared by both statements, and each aliases TblTree as t, so
                ' technicians whose accounts are deleted are skipped in both.
                Const treeNotDeleted As String = "ISNULL(t.Del,0)<>1"
                ' Only the target must be a live service. Existing live target wages are never
                ' overwritten. Example: the source has live A, B and C, while the target has live
                ' A, deleted B and nothing for C. B is revived with the source values, C is
                ' inserted, and A is untouched, so @added holds B and C. The UNION ALL adds one
                ' all-NULL row carrying the current version when nothing was added, so the batch
                ' always returns at least one row.
                Dim batchSql As String =
                    "SET NOCOUNT ON; " &
                    "IF ISNULL((SELECT TOP(1) CONVERT(int,SystemEdit_Marble) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),0)<>1 " &
                    "THROW 51001,N'نشاط مصانع قص الرخام غير مفعل في هذه الشركة.',1; " &
                    "IF NOT EXISTS(SELECT 1 FROM dbo.TblMarbleService WITH(UPDLOCK,HOLDLOCK) WHERE ServiceItemID=@to AND Del=0) " &
                    "THROW 51000,N'عرّف المصنعية أولًا.',1; " &
                    "DECLARE @added TABLE(TechnicianTreeID bigint); " &
                    "UPDATE d SET WageUnit=s.WageUnit,WageKind=s.WageKind,WageRate=s.WageRate,Enabled=s.Enabled,Del=0,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time,GETDATE()) " &
                    "OUTPUT inserted.TechnicianTreeID INTO @added " &
                    "FROM dbo.TblMarbleTechnicianRate d JOIN dbo.TblMarbleTechnicianRate s ON s.ServiceItemID=@from AND s.TechnicianTreeID=d.TechnicianTreeID AND s.Del=0 JOIN dbo.TblTree t ON t.TreeID=s.TechnicianTreeID " &
                    "WHERE d.ServiceItemID=@to AND d.Del=1 AND " & treeNotDeleted & "; " &
                    "INSERT dbo.TblMarbleTechnicianRate(ServiceItemID,TechnicianTreeID,WageUnit,WageKind,WageRate,Enabled,SaveUser,SaveDate,SaveTime,Del) " &
                    "OUTPUT inserted.TechnicianTreeID INTO @added " &
                    "SELECT @to,s.TechnicianTreeID,s.WageUnit,s.WageKind,s.WageRate,s.Enabled,@user,CONVERT(date,GETDATE()),CONVERT(time,GETDATE()),0 " &
                    "FROM dbo.TblMarbleTechnicianRate s JOIN dbo.TblTree t ON t.TreeID=s.TechnicianTreeID WHERE s.ServiceItemID=@from AND s.Del=0 AND " & treeNotDeleted & " " &
                    "AND NOT EXISTS(SELECT 1 FROM dbo.TblMarbleTechnicianRate d WHERE d.ServiceItemID=@to AND d.TechnicianTreeID=s.TechnicianTreeID); " &
                    "DECLARE @version bigint; IF EXISTS(SELECT 1 FROM @added) UPDATE dbo.TblProgSetting SET @version=ISNULL(MarbleCatalogVersion,0)+1,MarbleCatalogVersion=ISNULL(MarbleCatalogVersion,0)+1 WHERE ISNULL(ProgGroupNo,0)=0; ELSE SELECT TOP(1) @version=ISNULL(MarbleCatalogVersion,0) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber; " &
                    "SELECT @version AS Version,r.TechnicianTreeID,t.TreeName AS TechnicianName,r.WageUnit,r.WageKind,r.WageRate,r.Enabled FROM @added a JOIN dbo.TblMarbleTechnicianRate r ON r.ServiceItemID=@to AND r.TechnicianTreeID=a.TechnicianTreeID JOIN dbo.TblTree t ON t.TreeID=r.TechnicianTreeID " &
                    "UNION ALL SELECT @version,NULL,NULL,NULL,NULL,NULL,NULL WHERE NOT EXISTS(SELECT 1 FROM @added);"
                ' No row-count check is needed here because the batch always yields at least one
                ' row.
                Dim batchTable = RunCatalogBatch(connection, transaction, batchSql,
                                                 "@from", fromServiceItemID,
                                                 "@to", toServiceItemID,
                                                 "@user", _actorID)
                AssertContext()
                transaction.Commit()

                ' The outcome starts as NothingChanged and becomes Saved only when a real
                ' technician row is seen.
                Dim result As New VelratoMarbleCatalogChange With {.Outcome = SilaMarbleCatalogOutcome.NothingChanged}
                For Each row As DataRow In batchTable.Rows
                    ' Every row carries the same version, so repeated assignment is harmless and
                    ' also covers the NULL-only row.
                    result.Version = L(row, "Version")
                    ' The NULL row is only a carrier for the version and is not added as a rate.
                    If Not row.IsNull("TechnicianTreeID") Then
                        result.Outcome = SilaMarbleCatalogOutcome.Saved
                        result.TechnicianRates.Add(New VelratoMarbleTechnicianRate With {
                                                   .ServiceItemID = toServiceItemID,
                                                   .TechnicianTreeID = L(row, "TechnicianTreeID"),
                                                   .TechnicianName = T(row, "TechnicianName"),
                                                   .WageUnit = CType(Convert.ToInt32(N(row, "WageUnit")), SilaMarbleUnit),
                                                   .WageKind = CType(Convert.ToInt32(N(row, "WageKind")), SilaMarbleRateKind),
                                                   .WageRate = N(row, "WageRate"),
                                                   .Enabled = B(row, "Enabled")})
                    End If
                Next
                Return result
            End Using
        End Using
    End Function

    ''' <summary>تحميل تعريف صنف خدمة لتعبئة الاسم/سعر البيع تلقائيًا عند اختيار الصنف في شاشة التكويد السريع (قراءة فقط، لا تعديل على الصنف).</summary>
    Public Function ReadServiceItemCard(itemID As Long) As VelratoMarbleServiceDefinition
        ' This is a read-only lookup, but it still requires the catalog edit right.
        If itemID <= 0 Then Throw New ArgumentException("اختر صنف خدمة.")
        RequireCatalogEditRight()
        ' The query passes Nothing as the transaction. The subquery picks the unit flagged as
        ' default, falling back to the lowest UnitID when none is flagged.
        Using connection = OpenConnection()
            ' وحدة البيع الافتراضية من وحداته الفيزيائية/التناسبية (قاعدة تمهيدية؛ المستخدم يعدّلها إن لزم).
            Dim itemTable = Query(connection, Nothing,
                "SELECT i.ItemName,ISNULL(i.ItemSar,0)*ISNULL(c.CurrSarf,0) AS SellingPrice,c.CurrSarf," &
                "(SELECT TOP(1) u.UnitName FROM dbo.TblUnity u WHERE u.ItemID=i.ItemID ORDER BY CASE WHEN ISNULL(u.UnitDefult,0)=1 THEN 0 ELSE 1 END,u.UnitID) AS DefaultUnitName " &
                "FROM dbo.TblItem i LEFT JOIN dbo.TblCurrency c ON c.CurrID=i.ItemCurrID " &
                "WHERE i.ItemID=@item AND ISNULL(i.Del,0)<>1 AND TRY_CONVERT(int,i.ItemType)=1", "@item", itemID)
            ' No row comes back when the item is missing, deleted or not of service type 1.
            If itemTable.Rows.Count <> 1 Then Throw New InvalidOperationException("اختر صنف خدمة. لا يمكن تعريف الخام كمصنعية.")
            Dim row = itemTable.Rows(0)
            ' This repeats the currency-rate rule that SaveServiceLight's batch enforces, so the
            ' screen reports a bad rate before the user tries to save.
            If N(row, "CurrSarf") <= 0D Then Throw New InvalidOperationException("عملة صنف المصنعية أو سعر صرفها غير صالح؛ راجع بطاقة الصنف.")
            AssertContext()
            ' Enabled defaults to True. When the item has no units, an empty name is passed, and
            ' GuessSalesUnit turns it into LinearMeter.
            Return New VelratoMarbleServiceDefinition With {
                .ServiceItemID = itemID,
                .ServiceName = T(row, "ItemName"),
                .SellingPrice = N(row, "SellingPrice"),
                .Enabled = True,
                .SalesUnit = GuessSalesUnit(If(row.IsNull("DefaultUnitName"), "", T(row, "DefaultUnitName")))}
        End Using
    End Function

    ''' <summary>أرقام أصناف الخدمة (ItemType=1) غير المحذوفة للبحث في كتالوج المصنعيات أثناء الكتابة.</summary>
    Public Function ListServiceItemIDs() As Long()
        RequireCatalogEditRight()
        Using connection = OpenConnection()
            ' No ORDER BY is used, so the IDs come back in whatever order the server returns.
            Dim itemTable = Query(connection, Nothing,
                "SELECT ItemID FROM dbo.TblItem WHERE TRY_CONVERT(int,ItemType)=1 AND ISNULL(Del,0)<>1")
            AssertContext()
            ' Each ID is converted through Decimal with the invariant culture before CLng, which
            ' accepts numeric ItemID column types other than bigint.
            Return itemTable.AsEnumerable().
                Select(Function(r) CLng(Convert.ToDecimal(r("ItemID"), CultureInfo.InvariantCulture))).ToArray()
        End Using
    End Function

    ''' <summary>تخمين وحدة البيع من اسم وحدة الخدمة الافتراضية (قاعدة تمهيدية لطريقة التكويد الذكية).</summary>
    Public Shared Function GuessSalesUnit(unitName As String) As SilaMarbleUnit
        ' Input is normalised first: null becomes empty, spaces are trimmed, letters are
        ' lowercased and the Arabic tatweel is removed, so stretched spellings match the plain
        ' ones below.
        Dim x As String = (If(unitName, "")).Trim().ToLowerInvariant().Replace("ـ", "")
        If x.Length = 0 Then Return SilaMarbleUnit.LinearMeter
        ' Square-meter markers are tested first. "متر مربع" gives SquareMeter, while "متر" alone
        ' matches nothing and falls through to LinearMeter.
        If x.Contains("م²") OrElse x.Contains("م2") OrElse x.Contains("مربع") OrElse x.Contains("m2") OrElse x.Contains("m²") OrElse x.Contains("sqm") Then Return SilaMarbleUnit.SquareMeter
        If x.Contains("عملية") OrElse x.Contains("عمليه") OrElse x.Contains("operation") Then Return SilaMarbleUnit.Operation
        ' "حبة", "قطعه" and "pcs" all map to Piece.
        If x.Contains("قطعة") OrElse x.Contains("قطعه") OrElse x.Contains("حبة") OrElse x.Contains("piece") OrElse x.Contains("pcs") Then Return SilaMarbleUnit.Piece
        ' Any unrecognised name, such as "meter" or "kg", defaults to LinearMeter, the same result
        ' as an empty name.
        Return SilaMarbleUnit.LinearMeter
    End Function

End Class
