' Re-prices and rewrites the journal legs (TblQaid rows) behind currency receipt documents in
' TblEsal, always inside a transaction the caller supplies. RebuildWaitingDesktopCurrencySale
' re-prices the credit side of a waiting offline sale at the currency's current cost. It rewrites
' the existing legs in place and adds or drops the currency-difference leg. ReplaceWebCurrencyEsal
' rewrites a whole document, regenerates all its legs, then recalculates the affected currencies
' through RecalculateCurrencyCost and refreshes accounts and journal. CurrencyDecimal reads every
' numeric column with nulls mapped to zero.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaReceiptEntryService
    Partial Private Class SilaReceiptSideRule
    End Class
#Region "Web Waiting Currency Desktop Rebuild"
    ''' <summary>
    ''' Re-prices a waiting offline currency sale at the credit currency's present cost, but only
    ''' when its existing legs match the expected layout exactly; any unrecognised case returns
    ''' quietly without writing, and only the missing profit/loss accounts case throws.
    ''' </summary>
    Friend Shared Sub RebuildWaitingDesktopCurrencySale(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal esalId As Integer, ByVal sheetId As Integer, ByVal baseCurrencyId As Integer)
        If c Is Nothing OrElse tx Is Nothing Then Throw New InvalidOperationException("WEB_TRANSACTION_REQUIRED")
        ' The whole select is skipped when TblEsal has no OfflineRef column, which yields no rows
        ' and so an early exit. UPDLOCK/HOLDLOCK keeps the row locked until the transaction ends.
        ' MomentCost is -1 when the credit currency has no TblCurrency row, so that case can be
        ' told apart from a zero cost.
        Dim e = VelratoStoreRepository.Table(c, tx, "IF COL_LENGTH(N'dbo.TblEsal',N'OfflineRef') IS NOT NULL EXEC sys.sp_executesql N'SELECT ISNULL(e.QaidID,0) QaidID,ISNULL(e.TreeID_ma,0) TreeID_ma,ISNULL(e.TreeCostID_ma,0) TreeCostID_ma,ISNULL(e.CurrID_ma,0) CurrID_ma,ISNULL(e.CurrSarf_ma,0) CurrSarf_ma,ISNULL(e.CurrCost_ma,0) CurrCost_ma,ISNULL(e.CurrEsalAlQema_ma,0) CurrEsalAlQema_ma,ISNULL(e.EsalAlQema_ma,0) EsalAlQema_ma,ISNULL(e.TreeID_da,0) TreeID_da,ISNULL(e.TreeCostID_da,0) TreeCostID_da,ISNULL(e.CurrID_da,0) CurrID_da,ISNULL(e.CurrSarf_da,0) CurrSarf_da,ISNULL(e.CurrCost_da,0) CurrCost_da,ISNULL(e.CurrEsalAlQema_da,0) CurrEsalAlQema_da,ISNULL(e.EsalAlQema_da,0) EsalAlQema_da,ISNULL(e.SumCurrCost_da,0) SumCurrCost_da,ISNULL(e.TreeID_Customer,0) TreeID_Customer,ISNULL(e.IsReEnterQema_ma,0) IsReEnterQema_ma,ISNULL(e.EsalNote,N'''') EsalNote,ISNULL((SELECT MAX(ISNULL(cu.CurrCost,0)) FROM dbo.TblCurrency cu WHERE cu.CurrID=e.CurrID_da),-1) MomentCost FROM dbo.TblEsal e WITH(UPDLOCK,HOLDLOCK) WHERE e.EsalID=@e AND e.DocumentType=@s AND ISNULL(e.Del,0)=0 AND ISNULL(e.DocumentWait,0)=1 AND e.OfflineRef IS NOT NULL AND e.EditUser IS NULL',N'@e bigint,@s bigint',@e=@e,@s=@s",
            "@e", esalId, "@s", sheetId)
        If e.Rows.Count <> 1 OrElse Convert.ToInt64(e.Rows(0)("QaidID"), System.Globalization.CultureInfo.InvariantCulture) <= 0 Then Exit Sub

        ' Write access is demanded only after the document is known to qualify, so documents that
        ' are not eligible return without that check.
        VelratoStoreRepository.DemandWritable(c, tx)
        Dim qaidId = Convert.ToInt32(e.Rows(0)("QaidID"), System.Globalization.CultureInfo.InvariantCulture)
        Dim r = e.Rows(0)
        Dim creditCurrency = CInt(CurrencyDecimal(r("CurrID_da")))
        ' Base-currency credits carry no exchange difference, and a missing currency row
        ' (MomentCost -1) gives no rate to use, so both leave the document untouched.
        If creditCurrency <= 0 OrElse creditCurrency = baseCurrencyId OrElse CurrencyDecimal(r("MomentCost")) < 0D Then Exit Sub

        Dim rate = CurrencyDecimal(r("MomentCost"))
        ' The cost is rounded to 3 places, away from zero, to match the rounded stored CurrCost_da
        ' it is compared with below. A non-positive result falls back to the document's own
        ' CurrSarf_da rate.
        rate = Decimal.Round(rate, 3, MidpointRounding.AwayFromZero)
        If rate <= 0D Then rate = CurrencyDecimal(r("CurrSarf_da"))
        Dim amount = CurrencyDecimal(r("CurrEsalAlQema_da"))
        Dim sumCost = CurrencySumCost(amount, rate)
        ' If both the total cost and the rounded rate already match what is stored, the legs are
        ' already correct and nothing is rewritten.
        If sumCost = CurrencyDecimal(r("SumCurrCost_da")) AndAlso rate = Decimal.Round(CurrencyDecimal(r("CurrCost_da")), 3, MidpointRounding.AwayFromZero) Then Exit Sub

        Dim direct = CurrencyDecimal(r("IsReEnterQema_ma")) <> 0D
        Dim customerId = CInt(CurrencyDecimal(r("TreeID_Customer")))
        Dim creditLocal = CurrencyDecimal(r("EsalAlQema_da"))
        Dim oldLegs As New List(Of Integer)()
        ' Leg IDs are read in IDNumber order, so the non-charge legs come first and any charge
        ' legs form the tail.
        For Each lq As DataRow In VelratoStoreRepository.Table(c, tx, "SELECT IDNumber FROM dbo.TblQaid WHERE QaidID=@q ORDER BY IDNumber", "@q", qaidId).Rows
            oldLegs.Add(Convert.ToInt32(lq("IDNumber"), System.Globalization.CultureInfo.InvariantCulture))
        Next

        Dim chargeLegCount = 0
        ' When the charge table is absent, an empty result with the same column shape is returned,
        ' so chargeLegCount stays 0.
        Dim chargeRows = VelratoStoreRepository.Table(c, tx, "IF OBJECT_ID(N'dbo.TblCurrencyEsalCharge', N'U') IS NULL SELECT CAST(0 AS decimal(18,3)) A, 0 B, 0 C, 0 D, 0 E, CAST(0 AS decimal(18,4)) F WHERE 1=0 ELSE SELECT Amount A,ISNULL(TreeID,0) B,ISNULL(PayTreeID,0) C,ISNULL(LoadOnCost,0) D,ISNULL(CurrID,0) E,ISNULL(CurrSarf,0) F FROM dbo.TblCurrencyEsalCharge WHERE DocumentType=@s AND EsalID=@e ORDER BY SortOrder, ChargeID", "@s", sheetId, "@e", esalId)
        If chargeRows.Rows.Count > 0 Then
            Dim charges As New List(Of SilaCurrencyEsalChargeLine)()
            For Each ch As DataRow In chargeRows.Rows
                charges.Add(New SilaCurrencyEsalChargeLine With {
                    .Amount = CurrencyDecimal(ch("A")),
                    .TreeID = Convert.ToInt64(ch("B"), System.Globalization.CultureInfo.InvariantCulture),
                    .PayTreeID = Convert.ToInt64(ch("C"), System.Globalization.CultureInfo.InvariantCulture),
                    .LoadOnCost = Convert.ToInt32(ch("D"), System.Globalization.CultureInfo.InvariantCulture) <> 0,
                    .CurrID = Convert.ToInt64(ch("E"), System.Globalization.CultureInfo.InvariantCulture),
                    .CurrSarf = CurrencyDecimal(ch("F"))
                })
            Next
            ' Only the number of legs the charges produce is needed here, to know how many
            ' trailing rows belong to them.
            chargeLegCount = SilaCurrencyEsalChargeService.BuildLegs(charges, False, baseCurrencyId).Legs.Count
        End If
        ' Two base legs, two more unless the value is direct, and two more when a customer account
        ' is set. For example, not direct with a customer gives 2+2+2 = 6.
        Dim normalLegCount = 2 + If(direct, 0, 2) + If(customerId > 0, 2, 0)
        ' The existing legs must equal the normal count, plus one difference leg if the stored
        ' local value differed from the stored total cost, plus the charge legs. With 6 normal
        ' legs, a difference and 2 charge legs, 9 rows are expected; any other count aborts
        ' without changes.
        If oldLegs.Count <> normalLegCount + If(creditLocal <> CurrencyDecimal(r("SumCurrCost_da")), 1, 0) + chargeLegCount OrElse chargeLegCount > oldLegs.Count Then Exit Sub

        Dim legsWithoutCharge = oldLegs.Take(oldLegs.Count - chargeLegCount).ToList()
        ' The difference leg is needed after re-pricing only when the local credit value differs
        ' from the new total cost.
        Dim targetLegCount = normalLegCount + If(creditLocal <> sumCost, 1, 0)
        ' The first TblTreeStatic row by IDNumber supplies the currency profit (Rebah) and loss
        ' (Khasara) accounts. With no row, both stay 0.
        Dim ids = VelratoStoreRepository.Table(c, tx, "SELECT TOP(1) ISNULL(TreeID_CurrencyRebah,0) Rebah,ISNULL(TreeID_CurrencyKhasara,0) Khasara FROM dbo.TblTreeStatic ORDER BY IDNumber")
        Dim profit = Convert.ToInt32(If(ids.Rows.Count = 1, CurrencyDecimal(ids.Rows(0)("Rebah")), 0D))
        Dim loss = Convert.ToInt32(If(ids.Rows.Count = 1, CurrencyDecimal(ids.Rows(0)("Khasara")), 0D))
        ' Missing profit/loss accounts only matter when a difference leg must exist. The message
        ' asks the user to set both accounts in the chart-of-accounts settings first.
        If targetLegCount > normalLegCount AndAlso (profit <= 0 OrElse loss <= 0) Then Throw New InvalidOperationException("حدد حسابي أرباح وخسائر فروق العملة في «إعدادات دليـل الحسابات» قبل اعتماد إذن البيع.")

        ' Stores the new rate and total cost on the document before its legs are rebuilt from the
        ' draft below.
        VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblEsal SET CurrCost_da=@k,SumCurrCost_da=@sum WHERE EsalID=@e AND DocumentType=@s", "@k", rate, "@sum", sumCost, "@e", esalId, "@s", sheetId)
        Dim legs As New SilaCurrencyEsalDraft With {
            .Kind = 20, .SheetId = sheetId, .BaseCurrencyId = baseCurrencyId,
            .DebitAccountId = CInt(CurrencyDecimal(r("TreeID_ma"))), .DebitCostCenterId = CInt(CurrencyDecimal(r("TreeCostID_ma"))),
            .DebitCurrID = CInt(CurrencyDecimal(r("CurrID_ma"))), .DebitRate = CurrencyDecimal(r("CurrSarf_ma")), .DebitCost = CurrencyDecimal(r("CurrCost_ma")),
            .DebitCurrAmount = CurrencyDecimal(r("CurrEsalAlQema_ma")), .DebitLocal = CurrencyDecimal(r("EsalAlQema_ma")),
            .CreditAccountId = CInt(CurrencyDecimal(r("TreeID_da"))), .CreditCostCenterId = CInt(CurrencyDecimal(r("TreeCostID_da"))),
            .CreditCurrID = creditCurrency, .CreditRate = CurrencyDecimal(r("CurrSarf_da")), .CreditCost = rate,
            .CreditCurrAmount = amount, .CreditLocal = creditLocal, .CustomerAccountId = customerId, .DirectValue = direct,
            .ProfitAccountId = profit, .LossAccountId = loss,
            .Note = Convert.ToString(r("EsalNote"), System.Globalization.CultureInfo.InvariantCulture)
        }
        ' The non-charge leg IDs are handed over with waiting flag 1, and the charge legs are left
        ' out of that list.
        InsertCurrencyLegs(c, tx, legs, qaidId, esalId, sumCost, 1, legsWithoutCharge, Nothing, Nothing)
        ' Dropping the difference leg removes the last non-charge leg, which is where that leg
        ' sits in this layout.
        If targetLegCount < legsWithoutCharge.Count Then
            VelratoStoreRepository.Exec(c, tx, "DELETE FROM dbo.TblQaid WHERE QaidID=@q AND IDNumber=@id", "@q", qaidId, "@id", legsWithoutCharge(legsWithoutCharge.Count - 1))
        ElseIf targetLegCount > legsWithoutCharge.Count Then
            ' Adding a difference leg creates rows above the last old IDNumber, so those rows must
            ' be completed and repositioned.
            Dim tableColumns = LoadColumns(c, tx, "TblQaid")
            ' Only the optional columns that really exist in TblQaid are copied from the first old
            ' leg onto the new rows.
            Dim copyColumns = (New String() {"BranchID", "ProjectID", "ProjectItemID"}).Where(Function(n) tableColumns.Contains(n)).ToList()
            If copyColumns.Count > 0 Then
                VelratoStoreRepository.Exec(c, tx, "UPDATE n SET " & String.Join(",", copyColumns.Select(Function(n) "n." & n & "=f." & n)) &
                    " FROM dbo.TblQaid n JOIN dbo.TblQaid f ON f.IDNumber=@first WHERE n.QaidID=@q AND n.IDNumber>@last",
                    "@first", oldLegs(0), "@q", qaidId, "@last", oldLegs(oldLegs.Count - 1))
            End If
            ' Charge legs must stay the last rows, so the new leg's content is rotated ahead of them.
            If chargeLegCount > 0 Then
                ' Every column except IDNumber is shifted down one position among the rows from
                ' the first charge leg onward, and the first row takes the last row's content. For
                ' example, rows 10, 11 and 12 holding charge A, charge B and the new leg end up as
                ' the new leg, A and B.
                Dim moveColumns = tableColumns.Where(Function(n) Not String.Equals(n, "IDNumber", StringComparison.OrdinalIgnoreCase)).ToList()
                VelratoStoreRepository.Exec(c, tx, ";WITH o AS (SELECT *,ROW_NUMBER() OVER(ORDER BY IDNumber) rn,COUNT(*) OVER() cnt FROM dbo.TblQaid WHERE QaidID=@q AND IDNumber>=@firstCharge) UPDATE t SET " &
                    String.Join(",", moveColumns.Select(Function(n) "t.[" & n & "]=s.[" & n & "]")) &
                    " FROM dbo.TblQaid t JOIN o d ON d.IDNumber=t.IDNumber JOIN o s ON s.rn=CASE WHEN d.rn=1 THEN d.cnt ELSE d.rn-1 END",
                    "@q", qaidId, "@firstCharge", oldLegs(legsWithoutCharge.Count))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks up the credit currency's current cost for a waiting offline document whose sheet is of
    ''' document type 20, using its own connection with no transaction or locks.
    ''' </summary>
    Friend Shared Function WaitingDesktopCurrencySaleMomentCost(ByVal source As String, ByVal esalId As Long, ByVal sheetId As Long) As Decimal?
        ' Blank connection strings and non-positive IDs return Nothing without touching the
        ' database.
        If String.IsNullOrWhiteSpace(source) OrElse esalId <= 0 OrElse sheetId <= 0 Then Return Nothing
        Using connection As New SqlConnection(source)
            connection.Open()
            Using command As New SqlCommand("IF COL_LENGTH(N'dbo.TblEsal',N'OfflineRef') IS NOT NULL EXEC sys.sp_executesql N'SELECT ISNULL(cu.CurrCost,0) FROM dbo.TblEsal e JOIN dbo.TblSheet sh ON sh.SheetID=e.DocumentType AND sh.DocumentType=20 JOIN dbo.TblCurrency cu ON cu.CurrID=e.CurrID_da WHERE e.EsalID=@e AND e.DocumentType=@s AND ISNULL(e.Del,0)=0 AND ISNULL(e.DocumentWait,0)=1 AND e.OfflineRef IS NOT NULL AND e.EditUser IS NULL',N'@e bigint,@s bigint',@e=@e,@s=@s", connection)
                command.Parameters.AddWithValue("@e", esalId)
                command.Parameters.AddWithValue("@s", sheetId)
                Dim value = command.ExecuteScalar()
                ' No row comes back when the document does not qualify or the OfflineRef column is
                ' missing (the IF has no ELSE), so ExecuteScalar gives Nothing.
                If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
                Return Convert.ToDecimal(value, System.Globalization.CultureInfo.InvariantCulture)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Replaces a web-edited receipt (kind 19 or 20) in full by updating the document row, deleting
    ''' all its legs and inserting fresh ones, then refreshing the currency costs, accounts and
    ''' journal it touched.
    ''' </summary>
    Friend Shared Function ReplaceWebCurrencyEsal(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal esalId As Integer, ByVal d As SilaCurrencyEsalDraft, ByVal userId As Integer) As VelratoReceiptEntrySaveResult
        If c Is Nothing OrElse tx Is Nothing Then Throw New InvalidOperationException("WEB_TRANSACTION_REQUIRED")
        VelratoStoreRepository.DemandWritable(c, tx)
        If d.Kind <> 19 AndAlso d.Kind <> 20 Then Throw New InvalidOperationException("WEB_KIND_NOT_AVAILABLE")
        If d.DebitAccountId <= 0 OrElse d.CreditAccountId <= 0 Then Throw New InvalidOperationException("WEB_ACCOUNT_UNAVAILABLE")
        ' The two sides must carry the same positive local value, so the regenerated journal
        ' balances.
        If d.DebitLocal <= 0D OrElse d.DebitLocal <> d.CreditLocal Then Throw New InvalidOperationException("WEB_AMOUNT_REQUIRED")

        Dim current = VelratoStoreRepository.Table(c, tx, "SELECT DocumentNo,ISNULL(QaidID,0) QaidID,ISNULL(CurrID_ma,0) OldMa,ISNULL(CurrID_da,0) OldDa FROM dbo.TblEsal WITH(UPDLOCK,HOLDLOCK) WHERE EsalID=@e AND DocumentType=@s AND ISNULL(Del,0)=0", "@e", esalId, "@s", d.SheetId)
        If current.Rows.Count <> 1 Then Throw New InvalidOperationException("WEB_DOCUMENT_CHANGED")
        Dim qaidId = Convert.ToInt32(current.Rows(0)("QaidID"), System.Globalization.CultureInfo.InvariantCulture)
        If qaidId <= 0 Then Throw New InvalidOperationException("WEB_POSTING_CONTEXT")
        ' Documents with commission or expense charges are refused with a message directing the
        ' edit to the desktop program, because the legs are regenerated here without charges.
        If HasCurrencyEsalCharges(c, tx, esalId, d.SheetId) Then Throw New InvalidOperationException("هذا الإذن فيه عمولات ومصاريف؛ عدّله من برنامج سيلا.")

        ' The old currencies and leg accounts are captured before the legs are deleted, so they
        ' can still be recalculated and refreshed afterwards.
        Dim oldCurrencyIds = New Integer() {Convert.ToInt32(current.Rows(0)("OldMa"), System.Globalization.CultureInfo.InvariantCulture), Convert.ToInt32(current.Rows(0)("OldDa"), System.Globalization.CultureInfo.InvariantCulture)}
        Dim woodIds = VelratoStoreRepository.Table(c, tx, "SELECT DISTINCT TreeID FROM dbo.TblQaid WHERE QaidID=@q AND TreeID>0", "@q", qaidId)
        Dim debitCost = CurrencySumCost(d.DebitCurrAmount, d.DebitCost)
        Dim creditCost = CurrencySumCost(d.CreditCurrAmount, d.CreditCost)
        Dim changed As Integer
        Dim now = DateTime.Now
        ' Besides the new values, this clears any delete markers and stamps EditUser. A non-null
        ' EditUser also stops RebuildWaitingDesktopCurrencySale from matching this document later.
        Using command = VelratoStoreRepository.Cmd(c, tx, "UPDATE dbo.TblEsal SET TreeID_ma=@ma,TreeID_da=@da,TreeName_da=@dname,TreeCostID_ma=NULLIF(@ccma,0),TreeCostID_da=NULLIF(@ccda,0),CurrID_ma=@cma,CurrSarf_ma=@rma,CurrCost_ma=@kma,CurrEsalAlQema_ma=@ama,EsalAlQema_ma=@lma,SumCurrCost_ma=@sma,CurrID_da=@cda,CurrSarf_da=@rda,CurrCost_da=@kda,CurrEsalAlQema_da=@ada,EsalAlQema_da=@lda,SumCurrCost_da=@sda,IsReEnterQema_ma=@direct,TreeID_Customer=NULLIF(@cust,0),EsalNote=@note,Del=0,EditUser=@u,EditDate=@date,EditTime=@time,DeleteUser=NULL,DeleteDate=NULL,DeleteTime=NULL WHERE EsalID=@e AND DocumentType=@s AND ISNULL(Del,0)=0",
            "@ma", d.DebitAccountId, "@da", d.CreditAccountId, "@dname", d.CreditAccountName, "@ccma", d.DebitCostCenterId, "@ccda", d.CreditCostCenterId,
            "@cma", d.DebitCurrID, "@rma", d.DebitRate, "@kma", d.DebitCost, "@ama", d.DebitCurrAmount, "@lma", d.DebitLocal, "@sma", debitCost,
            "@cda", d.CreditCurrID, "@rda", d.CreditRate, "@kda", d.CreditCost, "@ada", d.CreditCurrAmount, "@lda", d.CreditLocal, "@sda", creditCost,
            "@direct", If(d.DirectValue, 1, 0), "@cust", d.CustomerAccountId, "@note", d.Note, "@u", userId, "@date", now.Date, "@time", now.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), "@e", esalId, "@s", d.SheetId)
            changed = command.ExecuteNonQuery()
        End Using
        ' The update must hit exactly one row. Anything else means the document was deleted or
        ' changed since it was read.
        If changed <> 1 Then Throw New InvalidOperationException("WEB_DOCUMENT_CHANGED")

        VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblQaidNo SET EditUser=@u,EditDate=@date,EditTime=@time WHERE QaidID=@q", "@u", userId, "@date", now.Date, "@time", now.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), "@q", qaidId)
        VelratoStoreRepository.Exec(c, tx, "DELETE FROM dbo.TblQaid WHERE QaidID=@q", "@q", qaidId)
        ' All legs are inserted fresh with waiting flag 0 and no existing leg IDs, since every old
        ' leg was just deleted.
        InsertCurrencyLegs(c, tx, d, qaidId, esalId, creditCost, 0, Nothing, Nothing, Nothing)
        Dim refreshedCurrencies As New HashSet(Of Integer)()
        For Each currencyId In New Integer() {d.DebitCurrID, d.CreditCurrID, oldCurrencyIds(0), oldCurrencyIds(1)}
            ' HashSet.Add returns False for a repeat, so each distinct currency, old or new, is
            ' recalculated once.
            If currencyId > 0 AndAlso refreshedCurrencies.Add(currencyId) Then RecalculateCurrencyCost(c, tx, currencyId, d.BaseCurrencyId)
        Next
        For Each w As DataRow In woodIds.Rows
            ' Only accounts that appeared in the deleted legs are refreshed here, before the
            ' journal itself.
            SilaInventoryAtomicOperations.RefreshAccount(Convert.ToInt64(w("TreeID"), System.Globalization.CultureInfo.InvariantCulture), c, tx)
        Next
        SilaInventoryAtomicOperations.RefreshJournal(qaidId, c, tx)
        Return New VelratoReceiptEntrySaveResult With {.EsalID = esalId, .QaidID = qaidId, .DocumentType = d.SheetId, .DocumentNo = Convert.ToString(current.Rows(0)("DocumentNo"), System.Globalization.CultureInfo.InvariantCulture)}
    End Function

    ''' <summary>
    ''' Returns False when the charge table does not exist, so databases without it are treated as
    ''' having no charges.
    ''' </summary>
    Private Shared Function HasCurrencyEsalCharges(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal esalId As Integer, ByVal sheetId As Integer) As Boolean
        Dim value = VelratoStoreRepository.Table(c, tx, "IF OBJECT_ID(N'dbo.TblCurrencyEsalCharge', N'U') IS NULL SELECT 0 AS found ELSE SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblCurrencyEsalCharge WHERE DocumentType=@s AND EsalID=@e) THEN 1 ELSE 0 END AS found", "@s", sheetId, "@e", esalId)
        Return value.Rows.Count = 1 AndAlso Convert.ToInt32(value.Rows(0)("found"), System.Globalization.CultureInfo.InvariantCulture) = 1
    End Function

    ''' <summary>
    ''' Updates the leg with that IDNumber in place when idNumber is positive, otherwise inserts a
    ''' new leg. Either way, Del is reset to 0.
    ''' </summary>
    Private Shared Sub InsertCurrencyQaidRow(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal qaidId As Integer, ByVal sheetId As Integer,
                                             ByVal esalId As Integer, ByVal treeId As Integer, ByVal costCenterId As Integer, ByVal ma As Decimal,
                                             ByVal da As Decimal, ByVal currMa As Decimal, ByVal currDa As Decimal,
                                             ByVal currId As Integer, ByVal currSarf As Decimal, ByVal currCost As Decimal,
                                             ByVal note As String, Optional ByVal wait As Integer = 0, Optional ByVal idNumber As Integer = 0)
        If idNumber > 0 Then
            Dim changed As Integer
            ' The match is also limited to the same QaidID, document type and document, so an ID
            ' from another entry is never overwritten.
            Using command = VelratoStoreRepository.Cmd(c, tx, "UPDATE dbo.TblQaid SET TreeID=@tree,TreeCostID=@cc,Currma=@cma,Currda=@cda,ma=@ma,da=@da,DocumentWait=@wait,Note=@note,CurrID=@cur,CurrSarf=@rate,CurrCost=@cost,Del=0 WHERE IDNumber=@id AND QaidID=@q AND DocumentType=@s AND DocumentID=@e", "@tree", treeId, "@cc", costCenterId, "@cma", currMa, "@cda", currDa, "@ma", ma, "@da", da, "@wait", wait, "@note", note, "@cur", currId, "@rate", currSarf, "@cost", currCost, "@id", idNumber, "@q", qaidId, "@s", sheetId, "@e", esalId)
                changed = command.ExecuteNonQuery()
            End Using
            ' Exactly one row must change. Otherwise the leg vanished or belongs elsewhere, and
            ' the transaction's work is aborted.
            If changed <> 1 Then Throw New InvalidOperationException("WEB_DOCUMENT_CHANGED")
            Exit Sub
        End If

        ' The dictionary ignores case, so the column names match however InsertRow compares them.
        InsertRow(c, tx, "TblQaid", New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"QaidID", qaidId}, {"DocumentType", sheetId}, {"DocumentID", esalId}, {"TreeID", treeId},
            {"TreeCostID", costCenterId}, {"Currma", currMa}, {"Currda", currDa}, {"ma", ma}, {"da", da},
            {"DocumentWait", wait}, {"Note", note}, {"CurrID", currId}, {"CurrSarf", currSarf},
            {"CurrCost", currCost}, {"Del", 0}
        }, "")
    End Sub

    ''' <summary>
    ''' Recomputes a currency's weighted average cost (CurrCost) and held quantity (CurrMelsavel) by
    ''' replaying, in document-date order, every posted and non-deleted leg in that currency on
    ''' accounts kept in that currency.
    ''' </summary>
    Friend Shared Sub RecalculateCurrencyCost(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal currId As Integer, ByVal baseCurrencyId As Integer)
        If currId > 0 Then
            Dim mawj = 0D, curmo = 0D
            If currId = baseCurrencyId Then
                ' The base currency is fixed at cost 1 with quantity 0, without reading any legs.
                curmo = 1D
            Else
                Dim ds As DataTable
                Using SilaClassifiedCostReadScope.Enter(c, tx, False)
                    ds = VelratoStoreRepository.Table(c, tx, "SELECT s.DocumentType, Currma, Currda, CurrCost, CurrSarf FROM TblQaidNo a JOIN TblQaid b ON a.QaidID=b.QaidID JOIN TblTree c ON b.TreeID=c.TreeID JOIN TblSheet s ON a.DocumentType=s.SheetID WHERE b.CurrID=@cur AND c.TreeCurrID=@cur AND b.DocumentWait<>1 AND b.Del<>1 ORDER BY a.DocumentDate ASC", "@cur", currId)
                End Using
                For Each r As DataRow In ds.Rows
                    Dim ma = CurrencyDecimal(r("Currma")), da = CurrencyDecimal(r("Currda"))
                    Dim mov = ma + da
                    ' A leg's own cost is preferred; a zero cost falls back to its exchange rate.
                    Dim kst = If(CurrencyDecimal(r("CurrCost")) <> 0D, CurrencyDecimal(r("CurrCost")), CurrencyDecimal(r("CurrSarf")))
                    If ma <> 0D Then
                        ' Debits raise the balance and blend their cost into the average, unless
                        ' the balance was not positive, in which case the cost restarts at the
                        ' leg's cost. For example, 100 units at 3.5 and then 50 at 3.8 give 150
                        ' units at (350+190)/150 = 3.6.
                        Dim old = mawj : mawj += mov : curmo = If(old > 0D, ((old * curmo) + (mov * kst)) / mawj, kst)
                    Else
                        ' Credits reduce the balance but leave the average cost unchanged.
                        ' Continuing the example, a credit of 30 leaves 120 units at 3.6.
                        mawj += ma : mawj -= da
                    End If
                Next
            End If
            ' A currency with no qualifying legs is written with cost 0 and quantity 0.
            VelratoStoreRepository.Exec(c, tx, "UPDATE TblCurrency SET CurrCost=@cost, CurrMelsavel=@qty WHERE CurrID=@cur", "@cost", curmo, "@qty", mawj, "@cur", currId)
        End If
    End Sub

    ''' <summary>
    ''' Null and DBNull become 0, and conversion uses the invariant culture so results do not depend
    ''' on the server's locale.
    ''' </summary>
    Private Shared Function CurrencyDecimal(ByVal value As Object) As Decimal
        If value Is Nothing OrElse IsDBNull(value) Then Return 0D
        Return Convert.ToDecimal(value, System.Globalization.CultureInfo.InvariantCulture)
    End Function
#End Region
End Class
