' Computes, stores and fingerprints technician cut wages for marble groups on invoices, and saves
' sketch markup for operations and groups. ReadAccrualCuts loads and locks an invoice's cut rows,
' AccumulateCutWages prices each row through CalculateCutAmounts and CutQuantityByUnit and writes
' the results back into the same DataTable, and PersistCutWages writes those columns to the
' database. The table must pass through AccumulateCutWages before PersistCutWages, or stale values
' are saved. Schema probes (CutUnitSchemaReady, CutWageSchemaReady, SketchSchemaReady) let the SQL
' adapt when optional columns are absent. SketchSchemaReady keeps its answer per server and
' database in the shared SketchReadyCache.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

Partial Public NotInheritable Class SilaMarbleFactoryService

#Region "Construction and transactions"
#Region "Root declarations moved from compact service file"
    ''' <summary>
    ''' Yields 1 only when both the operation and the group tables have a SketchMarkup column. If
    ''' either is missing it yields 0, so sketch saving stays disabled.
    ''' </summary>
    Private Const SketchReadySql As String = _
        "SELECT CASE WHEN COL_LENGTH(N'dbo.TblMarbleOperation',N'SketchMarkup') IS NOT NULL " &
        "AND COL_LENGTH(N'dbo.TblMarbleGroup',N'SketchMarkup') IS NOT NULL THEN 1 ELSE 0 END"
#End Region

#End Region

    ''' <summary>
    ''' Loads an invoice's active cut rows with their group size, the invoice line's actual area,
    ''' currency and rate, and the line's sales and discount allocation. UPDLOCK,HOLDLOCK on the
    ''' cuts and HOLDLOCK on groups and lines keep these rows locked until the caller's transaction
    ''' ends, so they cannot change between pricing and posting.
    ''' </summary>
    Private Shared Function ReadAccrualCuts(con As SqlConnection, tx As SqlTransaction,
                                            invoice As Long, sheet As Long) As DataTable
        ' When the unit columns already exist, c.* returns them. Otherwise constant placeholders
        ' (unit 1, no edges, no manual quantity) give later readers the same column set.
        Dim unitSelect As String = If(CutUnitSchemaReady(con, tx), "",
            "CAST(1 AS int) AS WageUnit,CAST(0 AS int) AS Edges," &
            "CAST(NULL AS decimal(38,10)) AS ManualQuantity,")
        ' The inner joins drop cuts whose group is deleted or whose invoice line is hidden
        ' (HideRow=1). Such cuts are neither priced nor counted in the result.
        Return Query(con, tx,
            "SELECT c.*,g.Version,g.LengthCm,g.WidthCm,g.PieceCount," & unitSelect &
            "h.Kmia AS ActualArea,h.CurrID AS ActualCurrencyID," &
            "h.CurrSarf AS ActualExchangeRate,h.ItemID AS ActualItemID," &
            "allocation.SalesBase,allocation.DiscountBase " &
            "FROM dbo.TblMarbleCutWage c WITH(UPDLOCK,HOLDLOCK) " &
            "JOIN dbo.TblMarbleGroup g WITH(HOLDLOCK) ON g.GroupID=c.GroupID AND " &
            "g.FatoraID=c.FatoraID AND g.DocumentType=c.DocumentType AND g.Del=0 AND " &
            "g.MaterialLineID=c.MaterialLineID " &
            "JOIN dbo.TblFatora f ON f.FatoraID=c.FatoraID AND f.DocumentType=c.DocumentType " &
            "JOIN dbo.TblFatoraHaraka h WITH(HOLDLOCK) ON h.IDNumber=c.MaterialLineID AND " &
            "h.FatoraID=c.FatoraID AND h.DocumentType=c.DocumentType AND " &
            "ISNULL(h.HideRow,0)<>1 " & VelratoInvoiceProfitCalculationService.BuildLineAllocationApply(
                "f", "h", "allocation") & " WHERE c.FatoraID=@invoice AND " &
            "c.DocumentType=@sheet AND c.Del=0 ORDER BY c.MaterialLineID",
            "@invoice", invoice, "@sheet", sheet)
    End Function

    Private Shared Function CutStatementBranch(ready As Boolean, unitReady As Boolean) As String
        ' An empty string lets the caller append the branch unconditionally.
        If Not ready Then Return ""
        ' Without the unit schema, edges are reported as 0 and both units as 1, the same defaults
        ' that ReadAccrualCuts uses.
        Dim edgesSelect As String = If(unitReady, "CAST(c.Edges AS int) AS Edges,", "CAST(0 AS int) AS Edges,")
        Dim quantitySelect As String = If(unitReady, "CAST(c.WageUnit AS int) AS SalesUnit,CAST(c.WageUnit AS int) AS WageUnit,", "CAST(1 AS int) AS SalesUnit,CAST(1 AS int) AS WageUnit,")
        ' Only posted, undeleted accruals of non-waiting, undeleted invoices in allowed books are
        ' included. SourceKind 2 tags these rows as cuts. The net amount is converted with the
        ' invoice rate, or 1 when that rate is null, and rounded to 4 places.
        Return " UNION ALL SELECT c.FatoraID,c.DocumentType AS SheetID,f.DocumentNo AS InvoiceNumber," &
            "f.DocumentDate AS InvoiceDate,N'قص - '+ISNULL(h.ItemName,N'') AS ServiceName," & edgesSelect &
            "c.WageQuantity AS Quantity," & quantitySelect &
            "CAST(c.WageKind AS int) AS WageKind,c.WageRate AS WageRate," &
            "ROUND(c.NetMaterialCurrency*ISNULL(f.CurrSarf,1),4) AS NetServiceAmount," &
            "c.WageBase AS WageAmount,c.WageCurrency AS CurrencyWageAmount,f.CurrID," &
            "cur.CurrName AS CurrencyName," &
            "CAST(CASE WHEN f.Del=1 THEN 2 WHEN f.DocumentWait=1 THEN 1 ELSE 0 END AS int) AS DocumentState," &
            "accrual.QaidID,accrual.JournalSheetID,CAST(2 AS int) AS SourceKind " &
            "FROM dbo.TblMarbleCutWage c JOIN dbo.TblMarbleGroup g ON g.GroupID=c.GroupID " &
            "AND g.Del=0 JOIN dbo.TblFatora f ON f.FatoraID=c.FatoraID AND " &
            "f.DocumentType=c.DocumentType LEFT JOIN dbo.TblFatoraHaraka h ON " &
            "h.IDNumber=c.MaterialLineID AND h.FatoraID=c.FatoraID AND " &
            "h.DocumentType=c.DocumentType LEFT JOIN dbo.TblCurrency cur ON " &
            "cur.CurrID=f.CurrID LEFT JOIN dbo.TblMarbleAccrual accrual ON " &
            "accrual.FatoraID=c.FatoraID AND accrual.DocumentType=c.DocumentType WHERE " &
            "c.TechnicianTreeID=@worker AND c.Del=0 AND f.DocumentDate>=@from " &
            "AND f.DocumentDate<@until AND ISNULL(f.Del,0)<>1 " &
            "AND f.DocumentWait=0 AND accrual.Posted=1 AND accrual.Del=0 " &
            FendaTraedAssetPostingService.AllowedBookFilter("f.DocumentType")
    End Function

    ''' <summary>
    ''' Counts non-deleted cut rows only. Unlike ReadAccrualCuts it applies no group or line filter,
    ''' so the two counts can differ.
    ''' </summary>
    Private Shared Function CountActiveCuts(con As SqlConnection, tx As SqlTransaction,
                                            invoice As Long, sheet As Long) As Integer
        Return CInt(Scalar(con, tx,
            "SELECT COUNT(*) FROM dbo.TblMarbleCutWage WHERE FatoraID=@invoice AND " &
            "DocumentType=@sheet AND Del=0", "@invoice", invoice, "@sheet", sheet))
    End Function

    ''' <summary>
    ''' Prices every cut row and adds each amount to per-worker totals and to the running ByRef
    ''' totals. Sign is passed straight into the wage math.
    ''' </summary>
    Private Shared Sub AccumulateCutWages(con As SqlConnection, tx As SqlTransaction,
                                          cuts As DataTable, currencyID As Long,
                                          exchangeRate As Decimal, sign As Decimal,
                                          expenseAccount As Long,
                                          workerCurrency As SortedDictionary(Of Long, Decimal),
                                          workerBase As SortedDictionary(Of Long, Decimal),
                                          ByRef totalCurrency As Decimal, ByRef totalBase As Decimal)
        For Each row As DataRow In cuts.Rows
            ' Every line must still carry the invoice's currency and exact exchange rate. A
            ' mismatch means the data changed after loading, so the whole accumulation is aborted.
            If L(row, "ActualCurrencyID") <> currencyID OrElse
                N(row, "ActualExchangeRate") <> exchangeRate Then
                Throw New DBConcurrencyException("عملة سطر الخام لا تطابق الفاتورة؛ أعد تحميلها قبل الاعتماد.")
            End If
            Dim workerID As Long = L(row, "TechnicianTreeID")
            ' A missing worker, a negative rate or a negative area is treated as an edit made
            ' outside the dimension editor and blocks posting.
            If workerID <= 0 OrElse N(row, "WageRate") < 0 OrElse N(row, "ActualArea") < 0 Then
                Throw New DBConcurrencyException("تغير سطر القص خارج محرر المقاسات؛ راجعه قبل الاعتماد.")
            End If
            ' The technician account may not also be the wage expense account.
            If workerID = expenseAccount Then Throw New InvalidOperationException("حساب الفني لا يكون حساب مصروف المصنعية نفسه.")
            ValidateAccount(con, tx, workerID)
            Dim kind As Integer = Convert.ToInt32(N(row, "WageKind"))
            Dim rate As Decimal = N(row, "WageRate")
            Dim actualArea As Decimal = N(row, "ActualArea")
            Dim salesBase As Decimal = N(row, "SalesBase")
            Dim discountBase As Decimal = N(row, "DiscountBase")
            Dim quantity As Decimal, netCurrency As Decimal
            ' A null ManualQuantity becomes Nothing so that the unit rule decides the quantity. A
            ' zero value is kept and still overrides it.
            Dim amount = CalculateCutAmounts(CType(kind, SilaMarbleRateKind), rate, actualArea,
                salesBase, discountBase, exchangeRate, sign, quantity, netCurrency,
                UnitColumn(row, "WageUnit"), EdgesColumn(row, "Edges"),
                If(row.IsNull("ManualQuantity"), CType(Nothing, Decimal?), N(row, "ManualQuantity")),
                N(row, "LengthCm"), N(row, "WidthCm"), N(row, "PieceCount"))
            ' Validates the currency amount against the exchange rate before it reaches any total,
            ' so a failing row leaves the totals short by only the rows processed so far.
            ValidateJournalMoney(amount.CurrencyAmount, exchangeRate)
            ' Both dictionaries get each key at the same time, so callers must pass them with
            ' matching key sets. Otherwise Add throws on a duplicate key. SortedDictionary keeps
            ' workers in ascending ID order.
            If Not workerCurrency.ContainsKey(workerID) Then
                workerCurrency.Add(workerID, 0D)
                workerBase.Add(workerID, 0D)
            End If
            workerCurrency(workerID) += amount.CurrencyAmount
            workerBase(workerID) += amount.BaseAmount
            totalCurrency += amount.CurrencyAmount
            totalBase += amount.BaseAmount
            ' Computed values are written back into the row so that PersistCutWages and
            ' AppendCutFingerprint see the priced figures.
            row("WageQuantity") = quantity
            row("NetMaterialCurrency") = netCurrency
            row("WageCurrency") = amount.CurrencyAmount
            row("WageBase") = amount.BaseAmount
        Next
    End Sub

    ''' <summary>
    ''' Net material in invoice currency is the allocated sales minus the discount, divided by the
    ''' rate. For example, sales 500, discount 100 and rate 4 give a netCurrency of 100. The
    ''' quantity comes from the area for percent wages and from the wage unit otherwise.
    ''' </summary>
    Friend Shared Function CalculateCutAmounts(kind As SilaMarbleRateKind, rate As Decimal,
                                               actualArea As Decimal, salesBase As Decimal,
                                               discountBase As Decimal, exchangeRate As Decimal,
                                               sign As Decimal, ByRef quantity As Decimal,
                                               ByRef netCurrency As Decimal,
                                               Optional wageUnit As SilaMarbleUnit =
                                                   SilaMarbleUnit.SquareMeter,
                                               Optional edges As SilaMarbleEdges =
                                                   SilaMarbleEdges.None,
                                               Optional manualQuantity As Decimal? = Nothing,
                                               Optional lengthCm As Decimal = 0D,
                                               Optional widthCm As Decimal = 0D,
                                               Optional pieceCount As Decimal = 0D
                                               ) As SilaMarbleWageAmount
        ' A zero exchangeRate throws a division error here.
        netCurrency = (salesBase - discountBase) / exchangeRate
        ' Percent wages ignore the unit and manual quantity. For example, an area of 2.4 m² stays
        ' 2.4 whatever the unit is.
        quantity = Quantity3(If(kind = SilaMarbleRateKind.Percent, actualArea,
                                CutQuantityByUnit(wageUnit, edges, manualQuantity,
                                                  lengthCm, widthCm, pieceCount,
                                                  actualArea)))
        Return VelratoMarbleMath.CalculateWageAmounts(kind, rate, quantity,
                                                   netCurrency, exchangeRate, sign)
    End Function

    ''' <summary>
    ''' Chooses the billable quantity. A manual value wins, with 2.5 returning 2.5, and a negative
    ''' one is rejected. Otherwise the unit picks area, edge length, pieces or a flat 1.
    ''' </summary>
    Private Shared Function CutQuantityByUnit(wageUnit As SilaMarbleUnit, edges As SilaMarbleEdges,
                                            manualQuantity As Decimal?,
                                            lengthCm As Decimal, widthCm As Decimal,
                                            pieceCount As Decimal,
                                            squareMetres As Decimal) As Decimal
        If manualQuantity.HasValue Then
            If manualQuantity.Value < 0 Then Throw New ArgumentException("كمية القص لا تكون سالبة.")
            Return manualQuantity.Value
        End If
        ' An enum value outside the four handled units throws instead of defaulting.
        Select Case wageUnit
            Case SilaMarbleUnit.SquareMeter
                Return squareMetres
            Case SilaMarbleUnit.LinearMeter
                ' Edge length is computed only when all three dimensions are positive, otherwise
                ' it is 0.
                Return If(lengthCm <= 0D OrElse widthCm <= 0D OrElse pieceCount <= 0D, 0D,
                    VelratoMarbleMath.EdgeLength(lengthCm, widthCm, pieceCount, edges))
            Case SilaMarbleUnit.Piece
                ' For example, 60 by 40 cm with 3 pieces gives 3, and a zero length gives 0
                ' whatever the piece count.
                Return If(lengthCm <= 0D OrElse widthCm <= 0D, 0D, pieceCount)
            Case SilaMarbleUnit.Operation
                Return 1D
            Case Else
                Throw New ArgumentOutOfRangeException(NameOf(wageUnit))
        End Select
    End Function
#Region "Preview, draft, permissions, and transaction guards"
    ''' <summary>
    ''' Estimates a draft cut's quantity from the group's size without touching the database. The
    ''' area is 0 unless length, width and piece count are all positive.
    ''' </summary>
    Private Shared Function CutEstimateQuantity(cut As VelratoMarbleCutWageDraft,
                                                group As VelratoMarbleGroupDraft,
                                                unitReady As Boolean) As Decimal
        Dim area As Decimal = If(group.LengthCm > 0 AndAlso group.WidthCm > 0 AndAlso
            group.PieceCount > 0,
            VelratoMarbleMath.Area(group.LengthCm, group.WidthCm, group.PieceCount), 0D)
        ' Without the unit schema, every kind falls back to area, the same as stored rows without
        ' unit columns.
        If cut.WageKind = SilaMarbleRateKind.Percent OrElse Not unitReady Then Return area
        Return CutQuantityByUnit(cut.WageUnit, cut.Edges, cut.ManualQuantity,
                                 group.LengthCm, group.WidthCm, group.PieceCount, area)
    End Function

    ''' <summary>
    ''' Writes the priced columns back by group, invoice and sheet rather than by a cut key. Every
    ''' active cut row of a group therefore receives the values of the last table row for that
    ''' group.
    ''' </summary>
    Private Shared Sub PersistCutWages(con As SqlConnection, tx As SqlTransaction,
                                       cuts As DataTable, invoice As Long, sheet As Long)
        For Each row As DataRow In cuts.Rows
            Execute(con, tx,
                "UPDATE dbo.TblMarbleCutWage SET WageQuantity=@qty,NetMaterialCurrency=@net," &
                "WageCurrency=@wage,WageBase=@base WHERE GroupID=@group AND FatoraID=@invoice " &
                "AND DocumentType=@sheet AND Del=0",
                "@qty", N(row, "WageQuantity"), "@net", N(row, "NetMaterialCurrency"),
                "@wage", N(row, "WageCurrency"), "@base", N(row, "WageBase"),
                "@group", row("GroupID"), "@invoice", invoice, "@sheet", sheet)
        Next
    End Sub

    ''' <summary>
    ''' Appends a text image of each cut row so that changed pricing, rates or versions change the
    ''' fingerprint. Invariant culture keeps decimal separators stable across machines.
    ''' </summary>
    Private Shared Sub AppendCutFingerprint(text As StringBuilder, cuts As DataTable)
        If cuts Is Nothing Then Exit Sub
        For Each r As DataRow In cuts.Rows
            text.Append(";C|").Append(CType(r("GroupID"), Guid).ToString("N")) _
                .Append("|").Append(L(r, "MaterialLineID")).Append("|").Append(L(r, "TechnicianTreeID")).Append("|")
            For Each c As String In {"WageKind", "WageRate", "WageQuantity",
                "NetMaterialCurrency", "WageCurrency", "WageBase", "Version"}
                text.Append(N(r, c).ToString(CultureInfo.InvariantCulture)).Append("|")
            Next
            ' The unit section is added only for a non-default unit or a manual quantity. A
            ' default row then gives the same text whether or not the unit columns exist, because
            ' the placeholders give unit 1 and a null manual quantity.
            If cuts.Columns.Contains("WageUnit") _
                AndAlso (Convert.ToInt32(N(r, "WageUnit")) <> 1 OrElse
                    Not r.IsNull("ManualQuantity")) Then
                text.Append(Convert.ToInt32(N(r, "WageUnit")).ToString(CultureInfo.InvariantCulture)).Append("|")
                text.Append(Convert.ToInt32(N(r, "Edges")).ToString(CultureInfo.InvariantCulture)).Append("|")
                text.Append(If(r.IsNull("ManualQuantity"), "",
                    N(r, "ManualQuantity").ToString(CultureInfo.InvariantCulture))).Append("|")
            End If
        Next
    End Sub
    ''' <summary>
    ''' Inserts one cut wage for a group and returns True. It returns False, writing nothing, when
    ''' the cut table is absent or the rate is not positive.
    ''' </summary>
    Friend Shared Function WriteBranchCutWage(con As SqlConnection, tx As SqlTransaction,
                                              groupID As Guid, invoice As Long, sheet As Long,
                                              materialLine As Long, materialItem As Long,
                                              technician As Long, kind As SilaMarbleRateKind,
                                              rate As Decimal, lengthCm As Decimal,
                                              widthCm As Decimal, pieceCount As Decimal,
                                              userNo As Long,
                                              Optional wageUnit As SilaMarbleUnit =
                                                  SilaMarbleUnit.SquareMeter,
                                              Optional edges As SilaMarbleEdges =
                                                  SilaMarbleEdges.None,
                                              Optional manualQuantity As Decimal? =
                                                  Nothing
                                              ) As Boolean
        If Not CutWageSchemaReady(con, tx) OrElse rate <= 0 Then Return False
        ValidateRate(kind, rate)
        ValidateAccount(con, tx, technician)
        Dim rule As Long = 0, parsedKind As SilaMarbleRateKind, parsedRate As Decimal
        ' Links the first catalogue rule whose technician and parsed kind and rate match exactly.
        ' If none matches, ItemNisbaID is stored as NULL.
        For Each row As DataRow In ReadCutRules(con, tx, materialItem).Rows
            If L(row, "TreeID") <> technician OrElse
                Not VelratoMarbleMath.ParseRate(T(row, "ItemNisbaQema"), parsedKind, parsedRate) OrElse
                parsedKind <> kind OrElse parsedRate <> rate Then Continue For
            rule = L(row, "IDNumber") : Exit For
        Next
        Dim name As String = Convert.ToString(Scalar(con, tx,
            "SELECT TreeName FROM dbo.TblTree WHERE TreeID=@tree", "@tree", technician),
            CultureInfo.InvariantCulture)
        Dim unitReady As Boolean = CutUnitSchemaReady(con, tx)
        ' Square metres are 0 unless both length and width are positive.
        Dim squareMetres As Decimal = If(lengthCm > 0D AndAlso widthCm > 0D,
            VelratoMarbleMath.Area(lengthCm, widthCm, pieceCount), 0D)
        ' Stored quantity follows the same rule as CalculateCutAmounts: area for percent wages or
        ' a missing unit schema, the unit rule otherwise.
        Dim quantity As Decimal = Quantity3(If(unitReady AndAlso
            kind <> SilaMarbleRateKind.Percent,
            CutQuantityByUnit(wageUnit, edges, manualQuantity, lengthCm, widthCm,
                pieceCount, squareMetres),
            squareMetres))
        ' The unit parameters are always supplied but referenced only when these column lists are
        ' included.
        Dim unitColumns As String = If(unitReady, "WageUnit,Edges,ManualQuantity,", "")
        Dim unitValues As String = If(unitReady, "@unit,@edges,@manual,", "")
        Execute(con, tx,
            "INSERT dbo.TblMarbleCutWage(GroupID,FatoraID,DocumentType,MaterialLineID," &
            "ItemNisbaID,TechnicianTreeID,TechnicianName,WageKind,WageRate,WageQuantity," &
            unitColumns & "SaveUser,SaveDate,SaveTime,Del) " &
            "VALUES(@group,@invoice,@sheet,@material,@rule,@worker,@workerName,@kind,@rate,@qty," &
            unitValues & "@user,CONVERT(date,GETDATE()),CONVERT(time,GETDATE()),0)",
            "@group", groupID, "@invoice", invoice, "@sheet", sheet, "@material", materialLine,
            "@rule", If(rule > 0, CType(rule, Object), DBNull.Value), "@worker", technician,
            "@workerName", name, "@kind", CInt(kind), "@rate", rate, "@qty", quantity,
            "@unit", CInt(wageUnit), "@edges", CInt(edges),
            "@manual", If(manualQuantity.HasValue, CType(manualQuantity.Value, Object), DBNull.Value),
            "@user", userNo)
        ' Removes the invoice's rule rows of NisbaKind 1. Running it through sp_executesql defers
        ' binding of ItemNisbaID, so the batch still compiles on databases without that column,
        ' where the IF skips it.
        Execute(con, tx,
            "IF COL_LENGTH(N'dbo.TblFatoraNisba',N'ItemNisbaID') IS NOT NULL " &
            "EXEC sys.sp_executesql N'DELETE n FROM dbo.TblFatoraNisba n JOIN " &
            "dbo.TblItemNisba r ON r.IDNumber=n.ItemNisbaID WHERE n.FatoraID=@i AND " &
            "n.DocumentType=@s AND r.NisbaKind=1',N'@i bigint,@s bigint',@i=@invoice,@s=@sheet",
            "@invoice", invoice, "@sheet", sheet)
        Return True
    End Function

    ''' <summary>
    ''' Returns "" when the cut schema is missing. A missing or null catalogue category is passed as
    ''' "" to Effective together with the service name.
    ''' </summary>
    Friend Shared Function BranchOperationCategory(con As SqlConnection,
                                                   tx As SqlTransaction,
                                                   serviceItemID As Long,
                                                   serviceName As String) As String
        If Not CutWageSchemaReady(con, tx) Then Return ""
        Dim value As Object = Scalar(con, tx,
            "SELECT Category FROM dbo.TblMarbleService WHERE ServiceItemID=@item",
            "@item", serviceItemID)
        Return SilaMarbleCategories.Effective(
            If(value Is Nothing OrElse value Is DBNull.Value, "",
               Convert.ToString(value, CultureInfo.InvariantCulture)), serviceName)
    End Function

    ''' <summary>
    ''' A positive answer is cached as DateTime.MaxValue for good, and a negative one as the time of
    ''' the check. For example, a failed check at 10:00:00 makes calls up to 10:00:30 return False
    ''' without querying.
    ''' </summary>
    Friend Shared Function SketchSchemaReady(con As SqlConnection,
                                             tx As SqlTransaction) As Boolean
        ' The key is the server and database, so different companies on one process are cached
        ' separately.
        Dim key As String = con.DataSource & "|" & con.Database
        Dim checkedOn As DateTime
        If SketchReadyCache.TryGetValue(key, checkedOn) Then
            If checkedOn = DateTime.MaxValue Then Return True
            If DateTime.UtcNow - checkedOn < TimeSpan.FromSeconds(30) Then Return False
        End If
        Dim ready As Boolean = Convert.ToInt32(Scalar(con, tx, SketchReadySql),
            CultureInfo.InvariantCulture) = 1
        ' Only a positive result is sticky. After a schema update, a False result refreshes on the
        ' first call after 30 seconds, or at once after ResetSketchSchemaCache.
        SketchReadyCache(key) = If(ready, DateTime.MaxValue, DateTime.UtcNow)
        Return ready
    End Function

    ''' <summary>
    ''' A blank connection string returns False without opening a connection.
    ''' </summary>
    Public Shared Function SketchSchemaReady(connectionString As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) Then Return False
        Using con As New SqlConnection(connectionString)
            con.Open()
            Return SketchSchemaReady(con, Nothing)
        End Using
    End Function

    Public Function SketchSchemaReady() As Boolean
        Using con = OpenConnection()
            Return SketchSchemaReady(con, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Clears both sticky positives and timed negatives, so the next call queries again.
    ''' </summary>
    Public Shared Sub ResetSketchSchemaCache()
        SketchReadyCache.Clear()
    End Sub

    ''' <summary>
    ''' Blank input succeeds with stored left as Nothing. Unparseable markup returns False. Valid
    ''' markup is re-serialized, so only the parsed form is saved.
    ''' </summary>
    Private Shared Function NormalizeSketch(markupJson As String, ByRef stored As String) As Boolean
        stored = Nothing
        If String.IsNullOrWhiteSpace(markupJson) Then Return True
        Dim markup As VelratoMarbleSketchMarkup = Nothing
        If Not VelratoMarbleSketchMarkup.TryParse(markupJson, markup) Then Return False
        stored = markup.Serialize()
        Return True
    End Function
    ''' <summary>
    ''' Saves sketch markup for operations and groups of one invoice in a single serializable
    ''' transaction. If any targeted row is gone, nothing is saved.
    ''' </summary>
    Public Sub SaveSketchNotes(invoice As Long, sheet As Long,
                               notesByOperation As IDictionary(Of Guid, String),
                               notesByGroup As IDictionary(Of Guid, String))
        ' Returns before opening a connection when there is nothing to save.
        If (notesByOperation Is Nothing OrElse notesByOperation.Count = 0) AndAlso
            (notesByGroup Is Nothing OrElse notesByGroup.Count = 0) Then Exit Sub
        Using con = OpenConnection()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                RequireFeature(con, tx)
                If Not SketchSchemaReady(con, tx) Then
                    Throw New InvalidOperationException(
                        "ملاحظات الرسم تحتاج تحديث قاعدة بيانات الشركة أولًا.")
                End If
                ' The posting lock and the Edit permission check come before any update, so notes
                ' cannot change under an invoice being posted.
                SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
                RequireDocumentPermission(
                    ReadInvoice(con, tx, invoice, sheet, True), "Edit")
                If notesByOperation IsNot Nothing Then
                    For Each entry In notesByOperation
                        Dim stored As String = Nothing
                        ' Invalid markup skips only its own entry with a trace warning. The
                        ' remaining entries are still saved.
                        If Not NormalizeSketch(entry.Value, stored) Then
                            Trace.TraceWarning("Marble sketch notes of an operation were not saved (invalid text).")
                            Continue For
                        End If
                        ' Each update must hit exactly one live row. Otherwise THROW 51000 fails
                        ' the batch, and disposing the uncommitted transaction rolls back every
                        ' earlier update.
                        Execute(con, tx,
                            "UPDATE dbo.TblMarbleOperation SET SketchMarkup=@markup " &
                            "WHERE OperationID=@id AND FatoraID=@invoice AND " &
                            "DocumentType=@sheet AND Del=0; IF @@ROWCOUNT<>1 " &
                            "THROW 51000,N'تغيرت المصنعيات أثناء حفظ ملاحظات الرسم؛ " &
                            "أعد التحميل.',1;",
                            "@markup", stored, "@id", entry.Key, "@invoice", invoice,
                            "@sheet", sheet)
                    Next
                End If
                If notesByGroup IsNot Nothing Then
                    For Each entry In notesByGroup
                        Dim stored As String = Nothing
                        If Not NormalizeSketch(entry.Value, stored) Then
                            Trace.TraceWarning("Marble sketch notes of a group were not saved (invalid text).")
                            Continue For
                        End If
                        Execute(con, tx,
                            "UPDATE dbo.TblMarbleGroup SET SketchMarkup=@markup " &
                            "WHERE GroupID=@id AND FatoraID=@invoice AND " &
                            "DocumentType=@sheet AND Del=0; IF @@ROWCOUNT<>1 " &
                            "THROW 51000,N'تغيرت مجموعة المقاسات أثناء حفظ ملاحظات " &
                            "الرسم؛ أعد التحميل.',1;",
                            "@markup", stored, "@id", entry.Key, "@invoice", invoice,
                            "@sheet", sheet)
                    Next
                End If
                ' Commits only after AssertContext passes.
                AssertContext()
                tx.Commit()
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Catalogue edits need the BarItem right.
    ''' </summary>
    Private Shared Sub RequireCatalogEditRight()
        If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarItem", False) Then _
            Throw New UnauthorizedAccessException("لا تملك صلاحية تعريف المصنعيات.")
    End Sub

    ''' <summary>
    ''' Rate edits need both BarItem and ShowMarbleTechnicianWages. Either one missing denies
    ''' access.
    ''' </summary>
    Private Shared Sub RequireRateEditRight()
        If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarItem", False) OrElse
            Not SilaPermissionEvaluator.CanExecuteLegacyField(
                "ShowMarbleTechnicianWages", False) Then _
            Throw New UnauthorizedAccessException("لا تملك صلاحية تعريف أجور الفنيين.")
    End Sub

    ''' <summary>
    ''' Runs a catalogue batch and turns its custom errors into .NET exceptions with the same
    ''' message: 51000 becomes InvalidOperationException and 51001 becomes
    ''' UnauthorizedAccessException. Other SQL errors propagate unchanged.
    ''' </summary>
    Private Shared Function RunCatalogBatch(con As SqlConnection, tx As SqlTransaction,
                                            sql As String, ParamArray values() As Object) As DataTable
        Try
            Return Query(con, tx, sql, values)
        Catch ex As SqlException When ex.Number = 51000
            Throw New InvalidOperationException(ex.Message)
        Catch ex As SqlException When ex.Number = 51001
            Throw New UnauthorizedAccessException(ex.Message)
        End Try
    End Function
#End Region

End Class
