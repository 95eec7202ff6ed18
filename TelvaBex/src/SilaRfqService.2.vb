' Supports the supplier request-for-quotation step of a purchase request: it lists the invited
' suppliers with their latest quotes, builds the remaining request lines with reference prices,
' records and replaces quotes, and turns per-line supplier choices into purchase orders. Every
' method shares one SqlConnection and SqlTransaction and goes through the Query, Scalar and
' Execute helpers. Those helpers take parameters as alternating name and value pairs. The expected
' sequence is: AddSupplier invites suppliers, SaveQuotes records their prices, CheapestChoices
' proposes a supplier per line from LoadLines and LoadQuotes, and GenerateOrders creates one order
' per chosen supplier. Rows are never hard-deleted; they are soft-deleted by setting Del=1 with
' the delete user and time.
Imports System.Data.SqlClient
Imports TelvaBex.SilaOrderWorkflowSql

''' <summary>إدارة طلبات عروض الأسعار للموردين ووضع أقل عرض في الأمر.</summary>
Public NotInheritable Class SilaRfqService
    Private Sub New()
    End Sub

    Public Shared Function SchemaReady(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        ' Returns True only when all three quote tables exist. Read paths use it to degrade to
        ' empty results, and RequireRequest uses it to refuse writes on an older database.
        Return ToInt(Scalar(connection, transaction, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblRfqSupplier',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblRfqQuote',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblRfqQuoteLine',N'U') IS NOT NULL THEN 1 ELSE 0 END")) = 1
    End Function

    Public Shared Function LoadQuotes(connection As SqlConnection, transaction As SqlTransaction, sheetId As Long, fatoraId As Long) As List(Of SilaRfqSupplierQuote)
        Dim quotes As New List(Of SilaRfqSupplierQuote)
        ' On a database without the quote tables this returns an empty list rather than failing.
        If Not SchemaReady(connection, transaction) Then Return quotes

        ' Each invited, non-deleted supplier gives one row, in invitation order (s.ID). The OUTER
        ' APPLY keeps only that supplier's newest live quote (highest QuoteID). A supplier with no
        ' quote still appears, with NULL quote columns.
        For Each row As DataRow In Query(connection, transaction, "SELECT s.SupplierTreeID,ISNULL(t.TreeName,N'') AS TreeName,q.QuoteID,q.LeadDays,ISNULL(q.PaymentTerms,N'') AS PaymentTerms,q.ValidUntil,ISNULL(q.Note,N'') AS Note " &
                                           "FROM dbo.TblRfqSupplier s LEFT JOIN dbo.TblTree t ON t.TreeID=s.SupplierTreeID " &
                                           "OUTER APPLY (SELECT TOP(1) * FROM dbo.TblRfqQuote x WHERE x.RfqDocType=s.RfqDocType AND x.RfqFatoraID=s.RfqFatoraID AND x.SupplierTreeID=s.SupplierTreeID AND x.Del=0 ORDER BY x.QuoteID DESC) q " &
                                           "WHERE s.RfqDocType=@d AND s.RfqFatoraID=@f AND s.Del=0 ORDER BY s.ID",
                                           "@d", sheetId, "@f", fatoraId).Rows
            Dim quote As New SilaRfqSupplierQuote With {
                .SupplierTreeID = SilaOrderWorkflowSql.ToLong(row("SupplierTreeID")),
                .SupplierName = Convert.ToString(row("TreeName"), Globalization.CultureInfo.InvariantCulture).Trim(),
                .PaymentTerms = Convert.ToString(row("PaymentTerms"), Globalization.CultureInfo.InvariantCulture),
                .Note = Convert.ToString(row("Note"), Globalization.CultureInfo.InvariantCulture)
            }
            ' LeadDays and ValidUntil are assigned only when present, so an absent value in the
            ' database stays absent on the object.
            If Not IsDBNull(row("LeadDays")) Then quote.LeadDays = ToInt(row("LeadDays"))
            If Not IsDBNull(row("ValidUntil")) Then quote.ValidUntil = Convert.ToDateTime(row("ValidUntil"), Globalization.CultureInfo.InvariantCulture).Date
            ' Prices are loaded only for suppliers that have a live quote. Lines stored with a
            ' NULL price are excluded, so a missing key in Prices means "not quoted", whereas zero
            ' is a real price.
            If Not IsDBNull(row("QuoteID")) Then
                For Each price As DataRow In Query(connection, transaction,
                                                   "SELECT SourceLineID,Price FROM dbo.TblRfqQuoteLine WHERE QuoteID=@q AND Del=0 AND Price IS NOT NULL",
                                                   "@q", row("QuoteID")).Rows
                    ' Prices is keyed by the request line's IDNumber (SourceLineID). This same key
                    ' is used by LoadLines, CheapestChoices, SaveQuotes and GenerateOrders.
                    quote.Prices(SilaOrderWorkflowSql.ToLong(price("SourceLineID"))) = ToDec(price("Price"))
                Next
            End If
            quotes.Add(quote)
        Next
        Return quotes
    End Function

    ''' <summary>سطور طلب الشراء المتبقية مع آخر سعر شراء وأقل سعر متفق عليه من قوائم أسعار الموردين.</summary>
    Public Shared Function LoadLines(connection As SqlConnection, transaction As SqlTransaction, sheetId As Long, fatoraId As Long, supplierIds As IEnumerable(Of Long)) As DataTable
        ' The table has a fixed shape even when no lines remain, so a bound grid always sees the
        ' same columns.
        Dim table As New DataTable With {.Locale = Globalization.CultureInfo.InvariantCulture}
        For Each key As String In {"LineID", "ItemID"}
            table.Columns.Add(key, GetType(Long))
        Next
        table.Columns.Add("ItemName", GetType(String))
        table.Columns.Add("UnitName", GetType(String))
        For Each key As String In {"Qty", "BaseQty", "UnitFactor", "RequestPrice", "LastPrice", "AverageCost", "AgreedPrice"}
            table.Columns.Add(key, GetType(Decimal))
        Next
        table.Columns.Add("LastSupplier", GetType(String))

        ' Only lines that still have quantity left to order are offered for quoting. If every line
        ' is fully ordered, the empty table is returned before any further queries run.
        Dim lines = SilaOrderFulfilmentService.LineProgress(connection, transaction, sheetId, fatoraId).
                    Where(Function(item) item.RemainingToOrder > 0).ToList()
        If lines.Count = 0 Then Return table
        ' The exchange rate is read from the first header row of the request. A rate that is
        ' non-positive is treated as 1, so prices are shown unconverted instead of dividing by
        ' zero.
        Dim currencyRate As Decimal = ToDec(Scalar(connection, transaction, "SELECT TOP(1) ISNULL(CurrSarf,1) FROM dbo.TblFatora WHERE DocumentType=@d AND FatoraID=@f ORDER BY IDNumber", "@d", sheetId, "@f", fatoraId))
        If currencyRate <= 0 Then currencyRate = 1

        ' This is a comma list of numeric line IDs, inlined into the IN clause of the source query
        ' below.
        Dim idList As String = String.Join(",", lines.Select(Function(item) item.LineID.ToString(Globalization.CultureInfo.InvariantCulture)))
        ' Non-positive and repeated supplier IDs are dropped. A Nothing argument behaves like an
        ' empty list.
        Dim supplierList As List(Of Long) = If(supplierIds Is Nothing, New List(Of Long)(), supplierIds.Where(Function(item) item > 0).Distinct().ToList())
        Dim priceSql As String
        ' With no suppliers, or without a supplier price-list table, the agreed-price column
        ' becomes a typed NULL, so the query shape stays the same.
        If supplierList.Count = 0 OrElse ToInt(Scalar(connection, transaction, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblSupplierPriceList',N'U') IS NULL THEN 0 ELSE 1 END")) = 0 Then
            priceSql = "CONVERT(decimal(21,6),NULL)"
        Else
            ' The subquery takes the lowest price per base unit across the given suppliers' live
            ' price-list rows (price divided by the list unit's UnitKmia). It then multiplies that
            ' by the request line's UnitKmia. For example, a price of 24 per list unit of 12 gives
            ' 2 per base unit, which becomes 12 on a line whose unit holds 6. Only rows in no
            ' currency or in the program setting's currency, and valid today, count.
            priceSql = "ISNULL(NULLIF(h.UnitKmia,0),1)*(SELECT MIN(p.Price/ISNULL(NULLIF(pu.UnitKmia,0),1)) FROM dbo.TblSupplierPriceList p LEFT JOIN dbo.TblUnity pu ON pu.UnitID=p.UnitID WHERE p.ItemID=h.ItemID AND p.Del=0 AND p.SupplierTreeID IN (" &
                       String.Join(",", supplierList.Select(Function(item) item.ToString(Globalization.CultureInfo.InvariantCulture))) &
                       ") AND (ISNULL(p.CurrID,0)=0 OR p.CurrID=(SELECT TOP(1) CONVERT(bigint,ISNULL(CurrID,0)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber)) " &
                       "AND (p.FromDate IS NULL OR p.FromDate<=CONVERT(date,GETDATE())) AND (p.ToDate IS NULL OR p.ToDate>=CONVERT(date,GETDATE())))"
        End If
        Dim agreedSql As String = priceSql
        ' For each remaining line this fetches the request price (CurrSar), the unit name, the
        ' item cost and the agreed price. It also fetches the newest purchase of the same item
        ' from document types 2, 6 and 14 (excluding waiting and deleted documents), as a price
        ' per base unit together with that document's account name.
        Dim sources = Query(connection, transaction,
                            "SELECT h.IDNumber,ISNULL(h.CurrSar,0) AS CurrSar,ISNULL(u.UnitName,N'') AS UnitName,ISNULL(i.ItemCost,0) AS ItemCost," &
                            agreedSql & " AS Agreed,lp.LastPrice,lp.LastSupplier " &
                            "FROM dbo.TblFatoraHaraka h " &
                            "LEFT JOIN dbo.TblItem i ON i.ItemID=h.ItemID LEFT JOIN dbo.TblUnity u ON u.UnitID=h.UnitID " &
                            "OUTER APPLY (SELECT TOP(1) CONVERT(decimal(21,6),ISNULL(a.Sar,0)/ISNULL(NULLIF(a.UnitKmia,0),1)) AS LastPrice,ISNULL(t.TreeName,N'') AS LastSupplier FROM dbo.TblFatoraHaraka a " &
                            " JOIN dbo.TblFatora b ON b.FatoraID=a.FatoraID AND b.DocumentType=a.DocumentType JOIN dbo.TblSheet s ON s.SheetID=a.DocumentType LEFT JOIN dbo.TblTree t ON t.TreeID=b.TreeID " &
                            " WHERE a.ItemID=h.ItemID AND s.DocumentType IN (2,6,14) AND ISNULL(a.KmiaShra,0)>0 AND ISNULL(b.DocumentWait,0)<>1 AND ISNULL(b.Del,0)<>1 " &
                            "ORDER BY b.DocumentDate DESC,a.IDNumber DESC) lp " &
                            "WHERE h.DocumentType=@d AND h.FatoraID=@f AND h.IDNumber IN (" & idList & ")",
                            "@d", sheetId, "@f", fatoraId).Rows.Cast(Of DataRow)().ToDictionary(Function(row) SilaOrderWorkflowSql.ToLong(row("IDNumber")))
        For Each line In lines
            ' A line missing from the source query still produces a row, with an empty unit, a
            ' request price of 0 and NULL reference prices.
            Dim source As DataRow = Nothing : sources.TryGetValue(line.LineID, source)
            ' A non-positive unit factor is treated as 1, so per-base-unit prices are not zeroed
            ' or negated.
            Dim factor As Decimal = If(line.UnitFactor <= 0, 1D, line.UnitFactor)
            Dim row As DataRow = table.NewRow()
            row("LineID") = line.LineID : row("ItemID") = line.ItemID : row("ItemName") = If(line.ItemName, String.Empty).Trim()
            row("UnitName") = If(source Is Nothing, String.Empty, Convert.ToString(source("UnitName"), Globalization.CultureInfo.InvariantCulture))
            ' BaseQty keeps the remaining quantity in base units, while Qty expresses it through
            ' the line's InLineUnit.
            row("BaseQty") = line.RemainingToOrder : row("UnitFactor") = factor : row("Qty") = line.InLineUnit(line.RemainingToOrder)
            row("RequestPrice") = If(source Is Nothing, 0D, ToDec(source("CurrSar")))
            ' The item cost is per base unit, so it is scaled to the line unit and converted by
            ' the rate. For example, a cost of 10 with factor 12 at rate 3.75 gives 120 / 3.75 =
            ' 32.000.
            row("AverageCost") = If(source Is Nothing, DBNull.Value, CType(Decimal.Round(ToDec(source("ItemCost")) * factor / currencyRate, 3), Object))
            ' The last purchase price follows the same scaling as the average cost, and stays NULL
            ' when the item has no qualifying purchase.
            row("LastPrice") = If(source Is Nothing OrElse IsDBNull(source("LastPrice")), DBNull.Value, CType(Decimal.Round(ToDec(source("LastPrice")) * factor / currencyRate, 3), Object))
            row("LastSupplier") = If(source Is Nothing OrElse IsDBNull(source("LastSupplier")), String.Empty, Convert.ToString(source("LastSupplier"), Globalization.CultureInfo.InvariantCulture))
            ' The agreed price is already in line units from the SQL expression, so it is only
            ' divided by the rate and not multiplied by the factor.
            row("AgreedPrice") = If(source Is Nothing OrElse IsDBNull(source("Agreed")), DBNull.Value, CType(Decimal.Round(ToDec(source("Agreed")) / currencyRate, 3), Object))
            table.Rows.Add(row)
        Next
        Return table
    End Function

    ''' <summary>
    ''' Collects the configured supplier root accounts from TblSheet.TreeID_Supplier and
    ''' TblTreeStatic.TreeID_Supplier. Each source is queried only when its table and column exist.
    ''' Positive IDs are kept once each, in first-seen order.
    ''' </summary>
    Public Shared Function SupplierRoots(connection As SqlConnection, transaction As SqlTransaction) As Long()
        Dim idsort As New List(Of Long)
        Dim purchaseSql As String = If(ToInt(Scalar(connection, transaction, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblSheet',N'TreeID_Supplier') IS NULL THEN 0 ELSE 1 END")) = 1, "SELECT CONVERT(bigint,TreeID_Supplier) AS TreeID FROM dbo.TblSheet WHERE ISNULL(Del,0)<>1 AND ISNULL(TreeID_Supplier,0)<>0", String.Empty)
        Dim staticSql As String = If(ToInt(Scalar(connection, transaction, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblTreeStatic',N'U') IS NULL OR COL_LENGTH(N'dbo.TblTreeStatic',N'TreeID_Supplier') IS NULL THEN 0 ELSE 1 END")) = 1, "SELECT CONVERT(bigint,TreeID_Supplier) AS TreeID FROM dbo.TblTreeStatic WHERE ISNULL(TreeID_Supplier,0)<>0", String.Empty)
        Dim sqlText As String
        For Each sqlText In {purchaseSql, staticSql}
            ' An empty string marks a source that does not exist on this database, and it is
            ' skipped.
            If sqlText = String.Empty Then Continue For
            For Each id As Long In Query(connection, transaction, sqlText).Rows.Cast(Of DataRow)().Select(Function(row) SilaOrderWorkflowSql.ToLong(row("TreeID"))).Where(Function(item) item > 0)
                If Not idsort.Contains(id) Then idsort.Add(id)
            Next
        Next
        Return idsort.ToArray()
    End Function

    Public Shared Function SupplierCandidates(connection As SqlConnection, transaction As SqlTransaction) As DataTable
        ' Each root source ends with "UNION ALL " so that the pieces can be concatenated. The
        ' literal "WHERE 1=0" select in the CTE below closes the chain, giving valid SQL even when
        ' both sources are missing.
        Dim purchase As String = If(ToInt(Scalar(connection, transaction, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblSheet',N'TreeID_Supplier') IS NULL THEN 0 ELSE 1 END")) = 1, "SELECT CONVERT(bigint,TreeID_Supplier) AS TreeID FROM dbo.TblSheet WHERE ISNULL(Del,0)<>1 AND ISNULL(TreeID_Supplier,0)<>0 UNION ALL ", String.Empty)
        Dim staticSql As String = If(ToInt(Scalar(connection, transaction, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblTreeStatic',N'U') IS NULL OR COL_LENGTH(N'dbo.TblTreeStatic',N'TreeID_Supplier') IS NULL THEN 0 ELSE 1 END")) = 1, "SELECT CONVERT(bigint,TreeID_Supplier) AS TreeID FROM dbo.TblTreeStatic WHERE ISNULL(TreeID_Supplier,0)<>0 UNION ALL ", String.Empty)
        Dim hidden As Boolean
        ' The permission decides whether accounts flagged HideTree are listed. If the check
        ' throws, they are treated as not permitted.
        Try : hidden = SilaPermissionEvaluator.CanExecuteLegacyField("ShowHideTree", False) : Catch : hidden = False : End Try
        Dim hasAccount = SilaAccountCardMembership.IsAvailable(connection, transaction)
        ' The parent-column expression depends on whether account-card membership is available. It
        ' is built once for the recursion alias t and once for the leaf test alias c.
        Dim parent = SilaAccountCardMembership.ParentExpression(hasAccount, "t")
        Dim cardParent = SilaAccountCardMembership.ParentExpression(hasAccount, "c")
        ' The recursive CTE expands every root into all of its non-deleted descendants. The result
        ' keeps only leaf accounts (no live child), plus accounts already used on documents of
        ' types 2, 16 and 18. Results are ordered by name. A hierarchy deeper than 100 levels
        ' makes the query fail because of MAXRECURSION.
        Return Query(connection, transaction,
                     ";WITH roots AS(" & purchase & staticSql & "SELECT CONVERT(bigint,0) AS TreeID WHERE 1=0), suppliers AS(SELECT TreeID FROM roots UNION ALL SELECT t.TreeID FROM dbo.TblTree t JOIN suppliers p ON " & parent & "=p.TreeID WHERE ISNULL(t.Del,0)<>1) " &
                     "SELECT t.TreeID AS i,t.TreeID AS no,LTRIM(ISNULL(CONVERT(nvarchar(50),t.TreeNum),N'') + N' - ' + ISNULL(t.TreeName,N'')) AS name " &
                     "FROM dbo.TblTree t WHERE ISNULL(t.Del,0)<>1 AND (@hidden=1 OR ISNULL(t.HideTree,0)<>1) AND NOT EXISTS(SELECT 1 FROM dbo.TblTree c WHERE " & cardParent & "=t.TreeID AND ISNULL(c.Del,0)<>1) " &
                     "AND (t.TreeID IN (SELECT TreeID FROM suppliers) OR t.TreeID IN (SELECT DISTINCT f.TreeID FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE s.DocumentType IN (2,16,18) AND ISNULL(f.Del,0)<>1 AND ISNULL(f.TreeID,0)<>0)) " &
                     "ORDER BY t.TreeName OPTION(MAXRECURSION 100)", "@hidden", If(hidden, 1, 0))
    End Function

    Public Shared Sub AddSupplier(connection As SqlConnection, transaction As SqlTransaction, sheetId As Long, fatoraId As Long, supplierTreeId As Long, actor As Long)
        RequireTransaction(connection, transaction)
        ' Adding a supplier requires that the document is an active purchase request; the checks
        ' are in RequireRequest.
        RequireRequest(connection, transaction, sheetId, fatoraId)
        ' The NOT EXISTS guard makes repeated adds of the same supplier a no-op. New invitations
        ' start in State 0.
        Execute(connection, transaction,
                "IF NOT EXISTS(SELECT 1 FROM dbo.TblRfqSupplier WHERE RfqDocType=@d AND RfqFatoraID=@f AND SupplierTreeID=@s AND Del=0) INSERT dbo.TblRfqSupplier(RfqDocType,RfqFatoraID,SupplierTreeID,State,SaveUser,SaveDate,SaveTime,Del) VALUES(@d,@f,@s,0,@u,CONVERT(date,SYSDATETIME()),CONVERT(time(7),SYSDATETIME()),0)",
                "@d", sheetId, "@f", fatoraId, "@s", supplierTreeId, "@u", actor)
    End Sub

    Public Shared Sub RemoveSupplier(connection As SqlConnection, transaction As SqlTransaction, sheetId As Long, fatoraId As Long, supplierTreeId As Long, actor As Long)
        RequireTransaction(connection, transaction)
        ' This soft-deletes the invitation and that supplier's live quote headers for the request,
        ' using the same actor and timestamp.
        For Each tableName In {"TblRfqSupplier", "TblRfqQuote"}
            Execute(connection, transaction, "UPDATE dbo." & tableName & " SET Del=1,DeleteUser=@u,DeleteDate=CONVERT(date,SYSDATETIME()),DeleteTime=CONVERT(time(7),SYSDATETIME()) WHERE RfqDocType=@d AND RfqFatoraID=@f AND SupplierTreeID=@s AND Del=0",
                    "@u", actor, "@d", sheetId, "@f", fatoraId, "@s", supplierTreeId)
        Next
    End Sub

    Public Shared Sub SaveQuotes(connection As SqlConnection, transaction As SqlTransaction, sheetId As Long, fatoraId As Long, quotes As IEnumerable(Of SilaRfqSupplierQuote), actor As Long)
        RequireTransaction(connection, transaction)
        RequireRequest(connection, transaction, sheetId, fatoraId)
        ' RequireRequest has already confirmed the header exists, so Rows(0) is safe here. Each
        ' new quote stores the request's currency and rate at save time.
        Dim header = Query(connection, transaction,
                           "SELECT TOP(1) CurrID,CurrSarf FROM dbo.TblFatora WHERE DocumentType=@d AND FatoraID=@f ORDER BY IDNumber",
                           "@d", sheetId, "@f", fatoraId).Rows(0)
        ' This maps every line of the request by IDNumber to its item and its base quantity (via
        ' BaseQtySql). It is used to reject prices for lines that are not on the request.
        Dim lines = Query(connection, transaction,
                          "SELECT IDNumber,ISNULL(ItemID,0) AS ItemID," & SilaOrderFulfilmentService.BaseQtySql("h") & " AS Qty FROM dbo.TblFatoraHaraka h WHERE h.DocumentType=@d AND h.FatoraID=@f",
                          "@d", sheetId, "@f", fatoraId).Rows.Cast(Of DataRow)().ToDictionary(Function(row) SilaOrderWorkflowSql.ToLong(row("IDNumber")))
        For Each quote In If(quotes, Enumerable.Empty(Of SilaRfqSupplierQuote)())
            ' Null quotes and non-positive supplier IDs are skipped silently.
            If quote Is Nothing OrElse quote.SupplierTreeID <= 0 Then Continue For
            ' Saving replaces rather than edits. The supplier's live quote lines and headers are
            ' soft-deleted first, so LoadQuotes afterwards sees only the quote inserted next.
            Execute(connection, transaction, "UPDATE l SET Del=1,DeleteUser=@u,DeleteDate=CONVERT(date,SYSDATETIME()),DeleteTime=CONVERT(time(7),SYSDATETIME()) FROM dbo.TblRfqQuoteLine l JOIN dbo.TblRfqQuote q ON q.QuoteID=l.QuoteID WHERE q.RfqDocType=@d AND q.RfqFatoraID=@f AND q.SupplierTreeID=@s AND q.Del=0 AND l.Del=0; UPDATE dbo.TblRfqQuote SET Del=1,DeleteUser=@u,DeleteDate=CONVERT(date,SYSDATETIME()),DeleteTime=CONVERT(time(7),SYSDATETIME()) WHERE RfqDocType=@d AND RfqFatoraID=@f AND SupplierTreeID=@s AND Del=0",
                    "@u", actor, "@d", sheetId, "@f", fatoraId, "@s", quote.SupplierTreeID)
            ' The new QuoteID is captured through the OUTPUT clause into a table variable and then
            ' selected as the scalar result. A negative lead time is stored as 0, and blank terms
            ' or notes are stored as NULL.
            Dim quoteId As Long = SilaOrderWorkflowSql.ToLong(Scalar(connection, transaction,
                                                "DECLARE @ids TABLE(ID bigint); INSERT dbo.TblRfqQuote(RfqDocType,RfqFatoraID,SupplierTreeID,CurrID,CurrSarf,LeadDays,PaymentTerms,ValidUntil,Note,SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.QuoteID INTO @ids(ID) VALUES(@d,@f,@s,@c,@r,@lead,@terms,@valid,@note,@u,CONVERT(date,SYSDATETIME()),CONVERT(time(7),SYSDATETIME()),0); SELECT TOP(1) ID FROM @ids;",
                                                "@d", sheetId, "@f", fatoraId, "@s", quote.SupplierTreeID, "@c", header("CurrID"), "@r", header("CurrSarf"),
                                                "@lead", If(quote.LeadDays.HasValue, CType(Math.Max(0, quote.LeadDays.Value), Object), DBNull.Value),
                                                "@terms", Trimmed(quote.PaymentTerms, 200), "@valid", If(quote.ValidUntil.HasValue, CType(quote.ValidUntil.Value.Date, Object), DBNull.Value),
                                                "@note", Trimmed(quote.Note, 400), "@u", actor))
            For Each price In quote.Prices
                Dim line As DataRow = Nothing
                ' A price is stored only for a line that belongs to this request and when it is
                ' not negative. A zero price is kept. Stored prices are rounded to 6 decimals.
                If lines.TryGetValue(price.Key, line) AndAlso price.Value >= 0 Then
                    Execute(connection, transaction, "INSERT dbo.TblRfqQuoteLine(QuoteID,SourceLineID,ItemID,Qty,Price,SaveUser,SaveDate,SaveTime,Del) VALUES(@q,@l,@i,@qty,@p,@u,CONVERT(date,SYSDATETIME()),CONVERT(time(7),SYSDATETIME()),0)",
                            "@q", quoteId, "@l", price.Key, "@i", line("ItemID"), "@qty", ToDec(line("Qty")), "@p", Decimal.Round(price.Value, 6), "@u", actor)
                End If
            Next
            ' State becomes 2 when the quote carried any prices. Otherwise the invitation keeps
            ' its current state and only the edit stamp changes.
            Execute(connection, transaction, "UPDATE dbo.TblRfqSupplier SET State=CASE WHEN @n>0 THEN 2 ELSE State END,EditUser=@u,EditDate=CONVERT(date,SYSDATETIME()),EditTime=CONVERT(time(7),SYSDATETIME()) WHERE RfqDocType=@d AND RfqFatoraID=@f AND SupplierTreeID=@s AND Del=0",
                    "@n", quote.Prices.Count, "@u", actor, "@d", sheetId, "@f", fatoraId, "@s", quote.SupplierTreeID)
        Next
    End Sub

    ''' <summary>ينشئ أوامر شراء شاملة المتبقي لكل مورد مع أسعاره المسجلة.</summary>
    Public Shared Function GenerateOrders(connection As SqlConnection, transaction As SqlTransaction, sheetId As Long, fatoraId As Long, orderSheetId As Long, choices As IDictionary(Of Long, Long), quotes As IEnumerable(Of SilaRfqSupplierQuote), actor As Long, Optional canExecute As Func(Of String, Boolean) = Nothing) As SilaRfqGenerateResult
        RequireTransaction(connection, transaction)
        Dim result As New SilaRfqGenerateResult()
        ' With no choices, the method returns a result carrying a message and no orders, rather
        ' than throwing.
        If choices Is Nothing OrElse choices.Count = 0 Then
            result.Message = "اختر موردًا لسطر واحد على الأقل."
            Return result
        End If

        ' ToDictionary throws if two quotes share a SupplierTreeID, so callers must pass at most
        ' one quote per supplier.
        Dim quoteMap = (If(quotes, Enumerable.Empty(Of SilaRfqSupplierQuote)())).
                       Where(Function(item) item IsNot Nothing).
                       ToDictionary(Function(item) item.SupplierTreeID)
        Dim lines = SilaOrderFulfilmentService.LineProgress(connection, transaction, sheetId, fatoraId).
                    ToDictionary(Function(item) item.LineID)
        ' choices maps a line ID to a supplier ID. Lines with a non-positive supplier are ignored.
        ' Lines are grouped per supplier, and orders are created in ascending supplier ID.
        For Each group In choices.Where(Function(pair) pair.Value > 0).GroupBy(Function(pair) pair.Value).OrderBy(Function(item) item.Key)
            Dim quote As SilaRfqSupplierQuote = Nothing
            quoteMap.TryGetValue(group.Key, quote)
            Dim qtyLines As New Dictionary(Of Long, Decimal)()
            Dim priceLines As New Dictionary(Of Long, Decimal)()
            For Each selected In group
                Dim line As VelratoOrderLineProgress = Nothing
                ' Each order line takes the whole remaining quantity. Unknown or fully ordered
                ' lines drop out, and a supplier left with none gets no order.
                If lines.TryGetValue(selected.Key, line) AndAlso line.RemainingToOrder > 0 Then
                    qtyLines(selected.Key) = line.RemainingToOrder
                    Dim price As Decimal
                    ' A price is passed only for lines the supplier actually quoted. If none were
                    ' quoted, LinePrices is Nothing, and the pricing is left to the order factory.
                    If quote IsNot Nothing AndAlso quote.Prices.TryGetValue(selected.Key, price) Then priceLines(selected.Key) = price
                End If
            Next
            If qtyLines.Count = 0 Then Continue For

            ' التاريخ المتوقع في أمر الشراء = اليوم + مهلة المورد
            Dim expected As Date? = Nothing
            ' With a lead time of 5, the expected date is today plus 5 days. A missing lead time
            ' leaves the date empty, and a negative one counts as 0.
            If quote IsNot Nothing AndAlso quote.LeadDays.HasValue Then expected = Date.Today.AddDays(Math.Max(0, quote.LeadDays.Value))

            Dim created = VelratoOrderDocumentFactory.CreateFromSource(connection, transaction,
                New VelratoOrderCreateRequest() With {
                    .SourceDocType = sheetId, .SourceFatoraID = fatoraId, .Kind = SilaDocumentLinkKind.OrderFromRequest,
                    .TargetSheetID = orderSheetId, .LineQuantities = qtyLines,
                    .LinePrices = If(priceLines.Count = 0, Nothing, priceLines), .TreeID = group.Key, .ExpectedDate = expected,
                    .Note = "عرض المورد"
                }, actor, canExecute)
            ' A failed creation throws, which stops the remaining suppliers. Orders already
            ' created in this call stay in the caller's transaction.
            If Not created.Created Then Throw New InvalidOperationException(If(created.Message = String.Empty, "تعذر إنشاء أمر الشراء.", created.Message))
            result.Orders.Add(created)
            ' Once an order exists for the supplier, its invitation moves to State 3.
            Execute(connection, transaction, "UPDATE dbo.TblRfqSupplier SET State=3,EditUser=@u,EditDate=CONVERT(date,SYSDATETIME()),EditTime=CONVERT(time(7),SYSDATETIME()) WHERE RfqDocType=@d AND RfqFatoraID=@f AND SupplierTreeID=@s AND Del=0",
                    "@u", actor, "@d", sheetId, "@f", fatoraId, "@s", group.Key)
        Next
        ' A message is set only when no supplier ended up with any remaining line.
        If result.Orders.Count = 0 Then result.Message = "لا توجد سطور متبقية للموردين المختارين."
        Return result
    End Function

    ''' <summary>يختار أقل مورد سعرًا لكل سطر من العروض المسجلة.</summary>
    Public Shared Function CheapestChoices(lines As DataTable, quotes As IEnumerable(Of SilaRfqSupplierQuote)) As Dictionary(Of Long, Long)
        ' Returns a map from line ID to the supplier with the lowest quoted price for that line.
        ' Lines that nobody quoted are left out.
        Dim result As New Dictionary(Of Long, Long)()
        Dim quoteList = (If(quotes, Enumerable.Empty(Of SilaRfqSupplierQuote)())).Where(Function(item) item IsNot Nothing).ToList()
        If lines Is Nothing Then Return result
        For Each row As DataRow In lines.Rows
            Dim lineId As Long = SilaOrderWorkflowSql.ToLong(row("LineID"))
            ' Prices are compared as entered, with no currency conversion. On equal prices the
            ' shorter lead time wins, a missing lead counts as Integer.MaxValue, and any remaining
            ' tie goes to the earlier quote in the list. For example, two quotes of 5.00 with
            ' leads of 10 and none give the supplier with 10.
            Dim best = quoteList.Where(Function(item) item.Prices.ContainsKey(lineId)).
                       OrderBy(Function(item) item.Prices(lineId)).
                       ThenBy(Function(item) If(item.LeadDays.HasValue, item.LeadDays.Value, Integer.MaxValue)).FirstOrDefault()
            If best IsNot Nothing Then result(lineId) = best.SupplierTreeID
        Next
        Return result
    End Function

    ''' <summary>
    ''' These are preconditions for every write that targets a request. The quote schema must exist,
    ''' the document's book must have BookType 13 with the order workflow active, and the request
    ''' header must exist. The order matters: the header read in SaveQuotes relies on the last
    ''' check.
    ''' </summary>
    Private Shared Sub RequireRequest(connection As SqlConnection, transaction As SqlTransaction, sheetId As Long, fatoraId As Long)
        If Not SchemaReady(connection, transaction) Then Throw New InvalidOperationException("قاعدة الشركة تحتاج تحديثًا لعروض الموردين؛ أعد تسجيل الدخول.")
        If VelratoOrderWorkflowSettings.ReadBook(connection, transaction, sheetId).BookType <> 13 OrElse Not VelratoOrderWorkflowSettings.IsActiveFor(connection, transaction, sheetId) Then
            Throw New InvalidOperationException("عروض الموردين تخص طلب شراء داخل دورة الأوامر.")
        End If
        If SilaDocumentLinkService.ReadHeader(connection, transaction, sheetId, fatoraId) Is Nothing Then Throw New InvalidOperationException("طلب الشراء غير موجود.")
    End Sub

    ''' <summary>
    ''' Blank or whitespace-only text becomes DBNull. Other text is trimmed and cut to the given
    ''' length, so a 450-character note keeps its first 400 characters.
    ''' </summary>
    Private Shared Function Trimmed(value As String, length As Integer) As Object
        If String.IsNullOrWhiteSpace(value) Then Return DBNull.Value
        Dim text = value.Trim()
        Return If(text.Length > length, text.Substring(0, length), text)
    End Function
End Class
