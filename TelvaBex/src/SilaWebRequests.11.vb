' Reads and applies optional parts of a document request (expense lines, maintenance details, the
' in-transit flag, due and delivery dates) and checks credit ceilings and account natures,
' rejecting bad input with a SilaWebRejection that carries an error code and the path of the
' offending field. Execute checks availability and writability, lets a desktop row return early,
' and loads the user. ExecuteClassified then parses the payload, runs the order workflow and the
' document command, and stamps the requested classification on the written row. Every query uses
' the connection and transaction it is given, so all reads and writes here share one transaction.
' The two Require checks either throw at once or, when given a review list, add the rejection to
' it and carry on.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaWebRequests

    ' Sub-codes handed to DesktopWaits: a desktop row whose expenses
    ' cannot be written, or whose user lacks the edit right for them,
    ' waits instead of being rejected.

    Private Shared Function ReadWebExpenses(
        ByVal c As SqlConnection,
        ByVal tx As SqlTransaction,
        ByVal user As WebUser,
        ByVal body As Newtonsoft.Json.Linq.JObject,
        ByVal kind As Integer,
        ByVal lines As Newtonsoft.Json.Linq.JArray) As SilaInvoiceEntryService.WebInvoiceExpenses

        ' Any one of the three markers turns expense reading on; with none of them the method
        ' returns Nothing and the document's expenses are left alone.
        Dim hasExpenses As Boolean = Present(body, "expenses")
        Dim hasMode As Boolean = Present(body, "expense_mode")
        Dim hasLinePercents As Boolean =
            lines IsNot Nothing AndAlso
            lines.OfType(Of Newtonsoft.Json.Linq.JObject).Any(
                Function(l) Present(l, "expense_percent"))
        If Not hasExpenses AndAlso Not hasMode AndAlso Not hasLinePercents Then Return Nothing

        ' The rejection field names the first marker found, in this order: a body with only
        ' expense_mode yields "expense_mode", and one with only line percents yields "lines".
        Dim section As String =
            If(hasExpenses, "expenses",
            If(hasMode, "expense_mode", "lines"))

        ' AndAlso binds tighter than OrElse, so this fails for any kind other than 2 or 4, for a
        ' program row whose TreeJardType is not 1, or when the expense table is missing.
        If kind <> 2 AndAlso kind <> 4 OrElse NumberOf(ProgRow(c, tx, user), "TreeJardType") <> 1 _
           OrElse Not ObjectExists(c, tx, "dbo.TblFatoraExpense") Then
            ' On this branch a waiting desktop row returns Nothing, so its expenses are skipped
            ' rather than rejected.
            If DesktopWaits(DesktopExpensesNotWrittenCode, section) Then Return Nothing
            Throw New SilaWebRejection("WEB_EXPENSES_NOT_AVAILABLE", section)
        End If

        Dim perm As String = SilaPermissionCatalog.DocumentPermissionKey(kind, "edit")
        ' In VB a String compared with Nothing is true for both null and empty, so a kind without
        ' an edit key is denied. Unlike the branch above, a desktop row that waits here does not
        ' return and goes on reading the expenses.
        If perm = Nothing OrElse Not user.Can(perm) Then
            If Not DesktopWaits(DesktopExpensesRightCode, section) Then _
                Throw New SilaWebRejection("WEB_PERMISSION_DENIED", section)
        End If

        ' A mode or line percents without an expenses array is rejected, so the percents can never
        ' be read without expense lines.
        If Not hasExpenses Then _
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "expenses")

        Dim expenses As New SilaInvoiceEntryService.WebInvoiceExpenses
        Dim modeId As Integer = Id(body, "expense_mode", "expense_mode", False)
        ' Only mode ids up to 2 map onto SilaInvoiceExpenseAllocationMode; anything higher is
        ' rejected before the cast.
        If modeId > 2 Then _
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "expense_mode")
        expenses.Mode = CType(modeId, SilaInvoiceExpenseAllocationMode)

        If hasExpenses Then
            Dim array As Newtonsoft.Json.Linq.JArray = TryCast(body("expenses"), Newtonsoft.Json.Linq.JArray)
            ' At most 50 expense rows are read; 51 rejects the whole envelope.
            If array Is Nothing OrElse array.Count > 50 Then _
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "expenses")
            Dim seen As New HashSet(Of Integer)
            For index As Integer = 0 To array.Count - 1
                Dim prefix As String = "expenses[" & index.ToString(CultureInfo.InvariantCulture) & "]."
                Dim row As Newtonsoft.Json.Linq.JObject = TryCast(array(index), Newtonsoft.Json.Linq.JObject)
                If row Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "expenses")
                ' Allow is given the only field names an expense row may use, under the row's
                ' indexed prefix such as "expenses[0].".
                Allow(row, prefix,
                    "expense_id", "account_id", "currency_id", "rate", "amount", "note")
                Dim expenseId As Integer = Id(row, "expense_id", prefix & "expense_id", False)
                ' Only positive ids are checked for duplicates, so several rows with an id of 0 or
                ' less pass; two rows both naming id 7 are rejected on the second.
                If expenseId > 0 AndAlso Not seen.Add(expenseId) Then _
                    Throw New SilaWebRejection("WEB_DUPLICATE_LINE", prefix & "expense_id")
                Dim currencyId As Integer = Id(row, "currency_id", prefix & "currency_id", True)
                ' Desktop rows carry the rate with up to 4 fractional
                ' digits; web rows go through the plain amount reader.
                Dim rate As Decimal =
                    If(desktopRequestActive AndAlso Present(row, "rate"),
                       DesktopScaled(row, "rate", prefix & "rate", 4, 999999999D),
                       Amount(row, "rate", prefix & "rate", False))
                ' Any rate that reads as zero is replaced by the currency's catalog rate. A
                ' currency that is deleted or has a NULL rate is rejected on currency_id, because
                ' no rate can be found for it.
                If rate = 0D Then
                    ' A line omitting the rate takes its currency's catalog
                    ' sarf rate.
                    Dim catalog As Object = VelratoStoreRepository.Scalar(c, tx,
                        "SELECT CurrSarf FROM dbo.TblCurrency WHERE CurrID=@c AND ISNULL(Del,0)<>1",
                        "@c", currencyId)
                    If catalog Is Nothing OrElse IsDBNull(catalog) Then _
                        Throw New SilaWebRejection("WEB_ID_INVALID", prefix & "currency_id")
                    rate = Convert.ToDecimal(catalog, CultureInfo.InvariantCulture)
                End If
                ' SortOrder is one-based from the array position, so the row at expenses[0] is
                ' stored with order 1.
                expenses.Lines.Add(New VelratoInvoiceExpenseLine With {
                    .ExpenseID = expenseId,
                    .TreeID = Id(row, "account_id", prefix & "account_id", True),
                    .CurrID = currencyId,
                    .CurrSarf = rate,
                    .CurrCredit = Amount(row, "amount", prefix & "amount", True),
                    .Note = Text(row, "note", 300, prefix & "note"),
                    .SortOrder = index + 1})
            Next index
        End If

        ' Line percents are only accepted together with the ByPercentage mode.
        If hasLinePercents AndAlso expenses.Mode <> SilaInvoiceExpenseAllocationMode.ByPercentage Then _
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "expense_mode")
        If lines IsNot Nothing Then
            ' One entry is added for every element of lines, with or without a percent, so
            ' LinePercents stays position-aligned with the invoice lines.
            For index As Integer = 0 To lines.Count - 1
                Dim line As Newtonsoft.Json.Linq.JObject = TryCast(lines(index), Newtonsoft.Json.Linq.JObject)
                Dim percentName As String = "lines[" & index.ToString(CultureInfo.InvariantCulture) & "].expense_percent"
                If line IsNot Nothing AndAlso Present(line, "expense_percent") Then
                    ' Desktop rows read the percent with up to 6 fractional digits and a cap of
                    ' 100; web rows use the required amount reader.
                    Dim value As Decimal =
                        If(desktopRequestActive,
                           DesktopScaled(line, "expense_percent", percentName, 6, 100D),
                           Amount(line, "expense_percent", percentName, True))
                    ' 100 itself is allowed; 100.5 is rejected.
                    If value > 100D Then Throw New SilaWebRejection("WEB_AMOUNT_INVALID", percentName)
                    expenses.LinePercents.Add(value)
                Else
                    expenses.LinePercents.Add(Nothing)
                End If
            Next index
        End If
        Return expenses
    End Function

    Private Shared Function ReadMaintenance(
        ByVal body As Newtonsoft.Json.Linq.JObject,
        ByVal sh As DataRow) As WebMaintenance

        ' Maintenance is allowed only when the sh row's Fatora_DeviceFix is 1; otherwise its
        ' presence rejects the envelope.
        If Not Present(body, "maintenance") Then Return Nothing
        If NumberOf(sh, "Fatora_DeviceFix") <> 1 Then _
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "maintenance")
        Dim object_ As Newtonsoft.Json.Linq.JObject =
            TryCast(body("maintenance"), Newtonsoft.Json.Linq.JObject)
        If object_ Is Nothing Then _
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "maintenance")
        ' Only these five keys may appear; each text is capped at 200 characters, except mobile at
        ' 50 and note at 1000.
        Allow(object_, "maintenance.",
            "customer_name", "customer_mobile", "fix_type", "fixer_name", "note")

        Return New WebMaintenance With {
            .CustomerName = Text(object_, "customer_name", 200, "maintenance.customer_name"),
            .CustomerMobile = Text(object_, "customer_mobile", 50, "maintenance.customer_mobile"),
            .FixType = Text(object_, "fix_type", 200, "maintenance.fix_type"),
            .FixerName = Text(object_, "fixer_name", 200, "maintenance.fixer_name"),
            .Note = Text(object_, "note", 1000, "maintenance.note")}
    End Function

    Private Shared Function ReadInTransit(
        ByVal body As Newtonsoft.Json.Linq.JObject, ByVal kind As Integer) As Boolean?
        ' The flag is accepted only for kinds 13 and 18; an absent key returns Nothing so the
        ' caller can tell it apart from an explicit false.
        If Not Present(body, "in_transit") Then Return Nothing
        If kind <> 13 AndAlso kind <> 18 Then _
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "in_transit")
        Return OptionalBool(body, "in_transit", "in_transit")
    End Function

    Private Shared Sub ApplyMaintenance(
        ByVal c As SqlConnection,
        ByVal tx As SqlTransaction,
        ByVal maintenance As WebMaintenance,
        ByVal draft As VelratoInvoiceEntryDraft,
        ByVal nativeIds As IList(Of Long))

        ' No customer name (null or empty) means nothing is applied, even if the other maintenance
        ' fields are filled.
        If maintenance Is Nothing OrElse maintenance.CustomerName = Nothing Then Return
        Dim parts As String() =
            {maintenance.CustomerName, maintenance.CustomerMobile,
             maintenance.FixType, maintenance.FixerName, maintenance.Note}
        ' Empty parts are dropped before joining with two spaces: name "A", empty mobile, type
        ' "T", empty fixer, note "B" gives "A  T  B".
        Dim free As String = String.Join("  ",
            parts.Where(Function(part) part <> Nothing))
        Dim ItemNamee As String = "بيانات الصيانة: [ " & free & "] "
        For index As Integer = 0 To draft.Items.Count - 1
            ' Lines whose position has a positive native id are skipped, so only lines without one
            ' can be renamed.
            If nativeIds IsNot Nothing AndAlso index < nativeIds.Count AndAlso nativeIds(index) > 0 Then Continue For
            Dim itemType As String = Convert.ToString(VelratoStoreRepository.Scalar(c, tx,
                "SELECT ISNULL(ItemType,N'') FROM dbo.TblItem WHERE ItemID=@i", "@i", draft.Items(index).ItemId), CultureInfo.InvariantCulture)
            ' Only items whose ItemType is "1" take the maintenance text as their name; other
            ' items keep theirs.
            If itemType = "1" Then draft.Items(index).ItemName = ItemNamee
        Next index
    End Sub

    Private Shared Sub WriteMaintenanceHistory(
        ByVal c As SqlConnection,
        ByVal tx As SqlTransaction,
        ByVal user As WebUser,
        ByVal sh As DataRow,
        ByVal saved As VelratoInvoiceEntrySaveResult,
        ByVal maintenance As WebMaintenance)

        ' Matches ApplyMaintenance: without a customer name no history row is written.
        If maintenance Is Nothing OrElse maintenance.CustomerName = Nothing Then Return
        ' OBJECT_ID returns NULL when the history table does not exist, and then writing history
        ' is silently skipped.
        If IsDBNull(VelratoStoreRepository.Scalar(c, tx, "SELECT OBJECT_ID('dbo.TblUserHitory')")) Then Return
        Dim details As String =
            maintenance.CustomerName & " | " & maintenance.CustomerMobile & " | " &
            maintenance.FixType & " | " & maintenance.FixerName & " | " & maintenance.Note
        ' Commas and apostrophes are removed from the whole description, including the
        ' user-supplied details.
        Dim description As String = ("تعديل بيانات الجهاز  في [ " & TextOf(sh, "SheetName").Trim() & " ] رقم: [ " & saved.FatoraID.ToString(CultureInfo.InvariantCulture) & " ]  إلى: [ " & details & " ] من سيلا ويب").Replace(",", "").Replace("'", "")
        ' One captured instant feeds both EventDate and EventTime, so the two columns always
        ' describe the same moment.
        Dim eventAt As DateTime = DateTime.Now
        VelratoStoreRepository.Exec(c, tx, "INSERT dbo.TblUserHitory(DocumentType,DocumentID,HarakaType,EventDate,EventTime,HarakaWasf,UserNo,ComputerName) " &
            "VALUES(@s,@d,@h,@date,@time,@w,@u,N'SilaWeb')",
            "@s", saved.DocumentType, "@d", saved.FatoraID, "@h", "تعديل بيانات جهاز",
            "@date", eventAt.Date, "@time", eventAt.TimeOfDay, "@w", description, "@u", user.UserNo)
    End Sub

    Private Shared Function KeptZeroPriceLine(
        ByVal c As SqlConnection,
        ByVal tx As SqlTransaction,
        ByVal nativeId As Long,
        ByVal item As Integer) As Boolean

        ' A line with no positive native id can never be a kept zero-price line.
        If nativeId <= 0 Then Return False
        ' True only when exactly one stored line of that native id and item has zero price and
        ' zero sum; zero matches or two or more give False.
        Return CountOf(c, tx,
            "SELECT COUNT(*) FROM dbo.TblFatoraHaraka WHERE IDNumber=@n AND ItemID=@i AND ISNULL(CurrSar,0)=0 AND ISNULL(Sum,0)=0",
            "@n", nativeId, "@i", item) = 1
    End Function

    Private Shared Sub ApplyDueDate(
        ByVal c As SqlConnection,
        ByVal tx As SqlTransaction,
        ByVal user As WebUser,
        ByVal sh As DataRow,
        ByVal kind As Integer,
        ByVal sheetId As Long,
        ByVal documentId As Long,
        ByVal account As Integer)

        ' Without a positive account or the customer group link table there is no group to take a
        ' due period from.
        If account <= 0 OrElse Not ObjectExists(c, tx, "dbo.TblCustomerGroupTree") Then Return
        ' The due date is set when the sheet's FatoraSarType is 0 and the kind is 14, 15 or 16 or
        ' the user's UserSarType is 0, or else when FatoraAddSarNisba is empty.
        Dim auto As Boolean = NumberOf(sh, "FatoraSarType") = 0 AndAlso
            (kind = 14 OrElse kind = 15 OrElse
             kind = 16 OrElse user.UserSarType = 0)
        Dim empty As Boolean = TextOf(sh, "FatoraAddSarNisba") = Nothing
        If Not auto AndAlso Not empty Then Return
        ' The UPDATE runs through sp_executesql so its text is compiled only after COL_LENGTH has
        ' confirmed both columns exist. The account's highest CustomerGroupID wins; 0 or NULL days
        ' clears the due date, and 30 days gives the document date plus 30 days.
        VelratoStoreRepository.Exec(c, tx,
            "IF COL_LENGTH(N'dbo.TblFatora',N'EstehqaqDate') IS NOT NULL AND COL_LENGTH(N'dbo.TblCustomerGroup',N'CustomerEstehqaqDay') IS NOT NULL " &
            "EXEC sys.sp_executesql N'UPDATE f SET EstehqaqDate=CASE WHEN ISNULL(g.CustomerEstehqaqDay,0)=0 THEN NULL ELSE DATEADD(day,g.CustomerEstehqaqDay,f.DocumentDate) END " &
            "FROM dbo.TblFatora f CROSS APPLY(SELECT TOP(1) cg.CustomerEstehqaqDay FROM dbo.TblCustomerGroupTree gt JOIN dbo.TblCustomerGroup cg ON cg.CustomerGroupID=gt.CustomerGroupID WHERE gt.TreeID=@a ORDER BY gt.CustomerGroupID DESC) g WHERE f.FatoraID=@d AND f.DocumentType=@s',N'@a bigint,@d bigint,@s bigint',@a=@a,@d=@d,@s=@s",
            "@a", CLng(account), "@d", documentId, "@s", sheetId)
    End Sub

    Private Shared Sub ApplyDeliveryDate(
        ByVal c As SqlConnection,
        ByVal tx As SqlTransaction,
        ByVal body As Newtonsoft.Json.Linq.JObject,
        ByVal kind As Integer,
        ByVal sheetId As Long,
        ByVal documentId As Long,
        ByVal clearOnNull As Boolean)

        Dim value As Newtonsoft.Json.Linq.JToken = body("delivery_at")
        ' A missing key leaves the delivery date untouched.
        If value Is Nothing Then Return
        If value.Type = Newtonsoft.Json.Linq.JTokenType.Null Then
            ' An explicit null clears the stored date only when the caller asks for it; otherwise
            ' null is a no-op, and it never reaches the kind check below.
            If clearOnNull Then _
                VelratoStoreRepository.Exec(c, tx,
                    "IF COL_LENGTH(N'dbo.TblFatora',N'DocumentDateTaslem') IS NOT NULL " &
                    "EXEC sys.sp_executesql N'UPDATE dbo.TblFatora SET DocumentDateTaslem=NULL WHERE FatoraID=@d AND DocumentType=@s',N'@d bigint,@s bigint',@d=@d,@s=@s",
                    "@d", documentId, "@s", sheetId)
            Return
        End If
        ' A value is accepted only as a string and only for kind 1.
        If value.Type <> Newtonsoft.Json.Linq.JTokenType.String OrElse kind <> 1 Then _
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "delivery_at")
        Dim result As DateTime
        ' Exactly three layouts parse: a date alone, a date with hours and minutes, or with
        ' seconds. A date alone parses as midnight.
        If Not DateTime.TryParseExact(CStr(value).Trim(),
                {"yyyy-MM-dd", "yyyy-MM-ddTHH:mm", "yyyy-MM-ddTHH:mm:ss"},
                CultureInfo.InvariantCulture, DateTimeStyles.None, result) Then _
            Throw New SilaWebRejection("WEB_DELIVERY_DATE_INVALID", "delivery_at")
        Dim hasColumn As Object = VelratoStoreRepository.Scalar(c, tx,
            "SELECT COL_LENGTH(N'dbo.TblFatora',N'DocumentDateTaslem')")
        ' COL_LENGTH returns NULL when the column is absent, and then a non-null delivery date is
        ' rejected rather than dropped.
        If hasColumn Is Nothing OrElse IsDBNull(hasColumn) Then _
            Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "delivery_at")
        Dim sheetDate As Object = VelratoStoreRepository.Scalar(c, tx,
            "SELECT DocumentDate FROM dbo.TblFatora WHERE FatoraID=@d AND DocumentType=@s",
            "@d", documentId, "@s", sheetId)
        ' The document date is cut to its day, so a delivery on the same day as the document, even
        ' at midnight, passes; only an earlier day is rejected. A document with no date skips this
        ' check.
        If sheetDate IsNot Nothing AndAlso Not IsDBNull(sheetDate) AndAlso
           result < Convert.ToDateTime(sheetDate, CultureInfo.InvariantCulture).Date Then _
            Throw New SilaWebRejection("WEB_DELIVERY_DATE_INVALID", "delivery_at")
        VelratoStoreRepository.Exec(c, tx,
            "EXEC sys.sp_executesql N'UPDATE dbo.TblFatora SET DocumentDateTaslem=@v WHERE FatoraID=@d AND DocumentType=@s',N'@v datetime,@d bigint,@s bigint',@v=@v,@d=@d,@s=@s",
            "@v", result, "@d", documentId, "@s", sheetId)
    End Sub

    Private Shared Function AccountBalance(
        ByVal c As SqlConnection,
        ByVal tx As SqlTransaction,
        ByVal account As Integer,
        ByVal currencyId As Integer) As Decimal
        ' The base currency reads the stored TreeMelsavel. Other currencies sum Currma-Currda
        ' over entries that are neither waiting nor deleted, and no rows gives 0.
        Dim value As Object = If(currencyId = BaseCurrency(c, tx),
            VelratoStoreRepository.Scalar(c, tx, "SELECT ISNULL(TreeMelsavel,0) FROM dbo.TblTree WHERE TreeID=@a", "@a", account),
            VelratoStoreRepository.Scalar(c, tx,
            "SELECT SUM(Currma-Currda) FROM dbo.TblQaid a WHERE TreeID=@a AND CurrID=@c AND a.DocumentWait<>1 AND a.Del<>1 GROUP BY CurrID",
            "@a", account, "@c", currencyId))
        ' The SUM query returns no row at all when nothing matches, which the reader reports as
        ' Nothing.
        If value Is Nothing OrElse IsDBNull(value) Then Return 0D
        Return Convert.ToDecimal(value, CultureInfo.InvariantCulture)
    End Function

    Private Shared Sub RequireReceiptCeiling(
        ByVal c As SqlConnection,
        ByVal tx As SqlTransaction,
        ByVal user As WebUser,
        ByVal kind As Integer,
        ByVal account As Integer,
        ByVal currencyId As Integer,
        ByVal rate As Decimal,
        ByVal amount As Decimal,
        Optional ByVal review As List(Of SilaWebRejection) = Nothing)
        ' The ceiling applies only to kinds 8 and 9, and a user holding
        ' inventory.skipmaxbalance.access or a database without the group link table skips it.
        If kind <> 8 AndAlso kind <> 9 OrElse user.Can("inventory.skipmaxbalance.access") OrElse
           Not ObjectExists(c, tx, "dbo.TblCustomerGroupTree") Then Return
        ' The ceiling comes from the account's highest CustomerGroupID; a deleted account or one
        ' without a group yields NULL and no limit.
        Dim value As Object = VelratoStoreRepository.Scalar(c, tx,
            "SELECT (SELECT CustomerMaxMelsavel FROM dbo.TblCustomerGroup WHERE CustomerGroupID=(SELECT TOP(1) gt.CustomerGroupID FROM dbo.TblCustomerGroupTree gt WHERE gt.TreeID=t.TreeID AND t.Del<>1 ORDER BY gt.CustomerGroupID DESC)) FROM dbo.TblTree t WHERE t.TreeID=@a",
            "@a", account)
        If value Is Nothing OrElse IsDBNull(value) Then Return
        Dim ceiling As Decimal = Convert.ToDecimal(value, CultureInfo.InvariantCulture)
        ' A zero ceiling means no limit, and a zero rate returns before the division below could
        ' divide by zero.
        If ceiling = 0D OrElse rate = 0D Then Return
        Dim balance As Decimal = AccountBalance(c, tx, account, currencyId)
        ' The ceiling is converted into the currency by dividing by the rate: ceiling 1000 at rate
        ' 4 gives 250, so for kind 9 a balance of 200 plus 60 gives 260 and hits the limit. A
        ' positive capacity never triggers kind 8.
        Dim capacity As Decimal = ceiling / rate
        ' AndAlso binds tighter than OrElse. Kind 8 fails when a negative capacity is a floor
        ' and the balance after subtracting falls below it; kind 9 fails when the balance after
        ' adding exceeds capacity. Example: balance -200, amount 100, capacity -250 gives -300
        ' for kind 8, which is below -250, so the limit is hit.
        If kind = 8 AndAlso capacity < 0D AndAlso balance - amount < capacity OrElse
           kind = 9 AndAlso balance + amount > capacity Then
            ' With no review list the first breach throws; with one, the rejection is recorded and
            ' the caller decides.
            If review Is Nothing Then
                Throw New SilaWebRejection("WEB_CREDIT_LIMIT", "account_id")
            End If
            review.Add(New SilaWebRejection("WEB_CREDIT_LIMIT", "account_id"))
        End If
    End Sub

    Private Shared Sub RequireAccountNature(
        ByVal c As SqlConnection,
        ByVal tx As SqlTransaction,
        ByVal user As WebUser,
        ByVal debit As Integer,
        ByVal debitField As String,
        ByVal credit As Integer,
        ByVal creditField As String,
        Optional ByVal review As List(Of SilaWebRejection) = Nothing)
        ' A user holding accounting.skipaccountnature.access bypasses both checks.
        If user.Can("accounting.skipaccountnature.access") Then Return
        ' The debit account must exist with a nonzero IsMa flag; a missing account also counts as
        ' zero here.
        If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblTree WHERE TreeID=@a AND ISNULL(IsMa,0)<>0", "@a", debit) = 0 Then
            If review Is Nothing Then
                Throw New SilaWebRejection("WEB_ACCOUNT_NATURE", debitField)
            End If
            review.Add(New SilaWebRejection("WEB_ACCOUNT_NATURE", debitField))
            ' After a debit failure the credit side is not checked, so at most one rejection is
            ' added per call.
            Return
        End If
        ' The credit account must likewise have a nonzero IsDa flag.
        If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblTree WHERE TreeID=@a AND ISNULL(IsDa,0)<>0", "@a", credit) = 0 Then
            If review Is Nothing Then
                Throw New SilaWebRejection("WEB_ACCOUNT_NATURE", creditField)
            End If
            review.Add(New SilaWebRejection("WEB_ACCOUNT_NATURE", creditField))
        End If
    End Sub

    Friend Shared Function Execute(
        ByVal c As SqlConnection,
        ByVal tx As SqlTransaction,
        ByVal row As DataRow,
        ByVal settings As DataRow,
        ByVal connectionString As String) As Outcome

        ' Availability and writability are checked before anything reads the row, so every request
        ' fails early when writing is impossible.
        SilaWebAvailability.RequireAvailable()
        VelratoStoreRepository.DemandWritable(c, tx)
        Dim desktop As Boolean = IsDesktopRow(row)
        If desktop Then
            ' A non-null outcome from desktop preparation ends the request with no user loaded and
            ' no command run.
            Dim shortcut As Outcome = DesktopPrepare(c, tx, row)
            If shortcut IsNot Nothing Then Return shortcut
        End If
        ' A desktop row loads its user without the web user's checks.
        Dim user As WebUser = LoadUser(c, tx, Convert.ToInt64(row("UserNo")), connectionString, Not desktop)
        Return ExecuteClassified(c, tx, row, settings, connectionString, user)
    End Function

    Private Shared Function ExecuteClassified(
        ByVal c As SqlConnection,
        ByVal tx As SqlTransaction,
        ByVal row As DataRow,
        ByVal settings As DataRow,
        ByVal connectionString As String,
        ByVal requestUser As WebUser) As Outcome

        ' Request id, dimension context and connection string are attached to the user object so
        ' later steps can read them from it.
        Dim body As Newtonsoft.Json.Linq.JObject = Parse(CStr(row("Payload")))
        requestUser.ConnectionString = connectionString
        requestUser.RequestID = DirectCast(row("RequestID"), Guid)
        requestUser.Dims = LoadDimensionContext(c, tx, row)
        Dim action As String = CStr(row("Kind"))
        Dim family As String = ClassificationFamily(action)
        ' Memo and workorder families survive only for desktop rows; a web row with these kinds
        ' gets an empty family.
        If family = "memo" OrElse family = "workorder" Then
            ' Only desktop workorders/memos keep their classification family.
            If Not IsDesktopRow(row) Then family = ""
        End If
        requestUser.RequestedClassification = RequestedClassification(body, family, requestUser)

        ' The classification key is removed after it is read, so the command and workflow steps
        ' never see it in the payload.
        body.Remove("document_classification")
        ' A desktop row carrying the native account-entry data has it
        ' taken off the payload here, before the command runs.
        Dim accountTxn As DesktopAccountTxn = DesktopTakeAccountTxn(row, action, body)
        ' A withheld outcome is returned as it stands: nothing else
        ' touches the row.
        Dim withheld As Outcome = OrderWorkflowBeforeCommand(c, tx, requestUser, action, body)
        ' A withheld outcome stops everything after this point, including the desktop workorder
        ' take and the classification stamp.
        If withheld IsNot Nothing Then Return withheld
        ' Only once a desktop workorder actually becomes the document in
        ' hand does the native number get taken.
        DesktopWorkOrderTake(c, tx, row, body, requestUser)
        Dim result As Outcome = ExecuteDocumentCommand(c, tx, row, settings, connectionString, requestUser, body)
        ' The account-entry registration commits in the same transaction
        ' as the document write.
        DesktopRecordAccountTxn(c, tx, row, action, accountTxn, result)
        ' Finishing steps run in order after the command: desktop workorder finish, then the order
        ' workflow after-command hook, then the classification stamp.
        DesktopWorkOrderFinish(c, tx, result)
        OrderWorkflowAfterCommand(c, tx, requestUser, action, result, body)
        ' A document just written is stamped with the requested
        ' classification (not for financial transactions, memos,
        ' workorders or pos.preview).
        If requestUser.RequestedClassification.HasValue AndAlso
           family <> "financialtxn" AndAlso
           family <> "memo" AndAlso family <> "workorder" AndAlso
           action <> "pos.preview" AndAlso result IsNot Nothing AndAlso
           Not result.NoSideEffects AndAlso result.DocumentID > 0 Then
            ' Invoice families write TblFatora by FatoraID, receipt families TblEsal by EsalID,
            ' and every other family TblQaidNo by DocumentID.
            Dim table As String =
                If(family = LockFamilyInvoice, "TblFatora",
                If(family = LockFamilyReceipt, "TblEsal", "TblQaidNo"))
            Dim idColumn As String =
                If(family = LockFamilyInvoice, "FatoraID",
                If(family = LockFamilyReceipt, "EsalID", "DocumentID"))
            ' Unless exactly one row is updated, THROW raises WEB_DOCUMENT_NOT_FOUND as a SQL
            ' error, so the call fails instead of stamping zero or several rows.
            VelratoStoreRepository.Exec(c, tx,
                "UPDATE dbo." & table & " SET DocumentClassification=@level WHERE DocumentType=@s AND " &
                idColumn & "=@d; IF @@ROWCOUNT<>1 THROW 51000,N'WEB_DOCUMENT_NOT_FOUND',1;",
                "@level", CByte(requestUser.RequestedClassification.Value), "@s", result.SheetID, "@d", result.DocumentID)
        End If
        Return result
    End Function

    Private Shared Sub DemandClassifiedEditTarget(
        ByVal user As WebUser, ByVal target As DocTarget)
        ' Only documents still waiting can be edited from here; posted ones are rejected.
        If Not target.Waiting Then Throw New SilaWebRejection("WEB_EDIT_POSTED_IN_DESKTOP", "document_id")
        If SilaDocumentClassification.LabelEnabled() Then
            Dim itemLevel As SilaDocumentClassificationLevel =
                SilaDocumentClassification.Parse(target.Header("DocumentClassification"))
            ' A document above the user's clearance is reported as not found, the same answer as
            ' for a document that does not exist.
            If itemLevel > SilaDocumentClassification.Clearance(
                    Function(permission) user.Can(permission)) Then _
                Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
            ' When no level was requested, the document's current level is carried forward so the
            ' later stamp keeps it unchanged.
            If Not user.RequestedClassification.HasValue Then user.RequestedClassification = itemLevel
        End If
    End Sub

End Class
