' These routines handle a web invoice after its rows are saved. They rebuild item commissions,
' save expense lines and their percentage allocations, post the document, compute header totals,
' insert serial numbers and load the posting context. Commission rows written by
' RefreshWebItemCommissions are read back by AppendWebCommissionLegs, which turns each one into a
' pair of journal lines. Several steps first probe the schema with OBJECT_ID or COL_LENGTH and
' quietly exit when a table or column is absent. Queries here run on the caller's connection and
' transaction; only the backdated-cost notification gets the connection string instead.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions

Partial Public NotInheritable Class SilaInvoiceEntryService

    ''' <summary>
    ''' Rebuilds the item-derived commission rows of a main-form-type-1 invoice: it deletes the old
    ''' ones, then inserts one row per visible line and commission definition of its item. In
    ''' single-branch mode it inserts one row per branch.
    ''' </summary>
    Private Shared Sub RefreshWebItemCommissions(c As SqlConnection, tx As SqlTransaction,
                                                 result As VelratoInvoiceEntrySaveResult,
                                                 mainFormType As Integer, actor As Integer)
        If mainFormType <> 1 Then Exit Sub
        ' R is 1 only when the commission table and the three linking columns exist. K and M
        ' report optional columns, so the filters below are added only when the query can
        ' reference them.
        Dim flags = ExecuteDataTable(c, tx,
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblItemNisba',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblFatoraNisba',N'ItemID') IS NOT NULL AND COL_LENGTH(N'dbo.TblFatoraNisba',N'ItemNisbaID') IS NOT NULL AND COL_LENGTH(N'dbo.TblFatoraNisba',N'FatoraHarakaID') IS NOT NULL THEN 1 ELSE 0 END R," &
            "CASE WHEN COL_LENGTH(N'dbo.TblItemNisba',N'NisbaKind') IS NOT NULL THEN 1 ELSE 0 END K," &
            "CASE WHEN COL_LENGTH(N'dbo.TblFatoraHaraka',N'MarbleGroupID') IS NOT NULL THEN 1 ELSE 0 END M")
        If ReadInt(flags.Rows(0), "R") <> 1 Then Exit Sub
        ' When NisbaKind exists, only kind 0 (or NULL) definitions become commissions.
        Dim kindSql = If(ReadInt(flags.Rows(0), "K") = 1, "AND ISNULL(n.NisbaKind,0)=0 ", "")
        ' A line with a MarbleGroupID is kept only when its item's ItemType converts to an int
        ' other than 1. A NULL conversion makes the comparison unknown, so such a line is dropped.
        Dim marbleSql = If(ReadInt(flags.Rows(0), "M") = 1, "AND (h.MarbleGroupID IS NULL OR TRY_CONVERT(int,i.ItemType)<>1) ", "")
        ' Only rows tied to a commission definition are removed, so rows with a NULL ItemNisbaID
        ' survive. Clearing first keeps repeated saves from duplicating rows.
        ExecuteNonQuery(c, tx,
            "DELETE FROM dbo.TblFatoraNisba WHERE FatoraID=@f AND DocumentType=@s AND ItemNisbaID IS NOT NULL",
            New SqlParameter("@f", result.FatoraID), New SqlParameter("@s", result.DocumentType))
        ' Each line joins to every definition of its item. Ordering by line, then definition,
        ' decides which definition wins a branch in single-branch mode.
        Dim commissions = ExecuteDataTable(c, tx,
            "SELECT h.IDNumber AS FatoraHarakaID,h.ItemID,ISNULL(NULLIF(h.ItemName,''),i.ItemName) AS ItemName," &
            "ISNULL(h.Kmia,0) AS Kmia,ISNULL(h.Sum,0) AS ItemSum,n.IDNumber AS ItemNisbaID,n.TreeID,n.ItemNisbaQema " &
            "FROM dbo.TblFatoraHaraka h JOIN dbo.TblItemNisba n ON h.ItemID=n.ItemID LEFT JOIN dbo.TblItem i ON h.ItemID=i.ItemID " &
            "WHERE h.FatoraID=@f AND h.DocumentType=@s AND (h.HideRow=0 OR h.HideRow IS NULL) " & kindSql & marbleSql & "ORDER BY h.IDNumber ASC,n.IDNumber ASC",
            New SqlParameter("@f", result.FatoraID), New SqlParameter("@s", result.DocumentType))
        If commissions.Rows.Count = 0 Then Exit Sub
        ' The sheet and branch names only feed note text. A header TreeID of 0 fails the LEFT JOIN
        ' condition and yields an empty branch name.
        Dim sheet = ExecuteDataTable(c, tx,
            "SELECT ISNULL(s.SheetName,N'') SheetName,ISNULL(t.TreeName,N'') TreeName " &
            "FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType LEFT JOIN dbo.TblTree t ON t.TreeID=f.TreeID AND ISNULL(f.TreeID,0)<>0 " &
            "WHERE f.FatoraID=@f AND f.DocumentType=@s",
            New SqlParameter("@f", result.FatoraID), New SqlParameter("@s", result.DocumentType))
        Dim sheetName = ReadString(sheet.Rows(0), "SheetName").Trim(),
            branchName = ReadString(sheet.Rows(0), "TreeName").Trim()
        ' With SetNisbaTreeByFatora = 1, each branch gets one row for the whole invoice. That row
        ' stores the raw rate text instead of a computed amount, and its FatoraHarakaID is 0.
        Dim singleBranch = WebProgSetting(c, tx, actor, "SetNisbaTreeByFatora") = 1,
            branches As New HashSet(Of Long), invariant = CultureInfo.InvariantCulture,
            invoice = result.FatoraID.ToString(invariant),
            history = ExecuteDataTable(c, tx, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblUserHitory',N'U') IS NULL THEN 0 ELSE 1 END R").Rows(0)
        For Each row As DataRow In commissions.Rows
            Dim harakaId = CLng(ToDecimal(row("FatoraHarakaID"))),
                nisbaId = CLng(ToDecimal(row("ItemNisbaID"))),
                itemId = CLng(ToDecimal(row("ItemID"))),
                treeId = CLng(ToDecimal(row("TreeID"))),
                raw = If(IsDBNull(row("ItemNisbaQema")), "", Convert.ToString(row("ItemNisbaQema"), invariant)).Trim()
            ' Rows missing an id or a rate are skipped. In single-branch mode HashSet.Add returns
            ' False for a branch already seen, so only its first definition is written.
            If harakaId = 0 OrElse nisbaId = 0 OrElse itemId = 0 OrElse treeId = 0 OrElse raw = "" OrElse (singleBranch AndAlso Not branches.Add(treeId)) Then Continue For
            ' Only the text before "%" is parsed, e.g. "2.5%" gives 2.5 and "abc" gives 0.
            Dim percent = raw.Contains("%"), number = LeadingNumber(If(percent, raw.Split("%"c)(0), raw))
            ' In per-line mode, "10%" on ItemSum 250 gives "25.000", and "1.5" with Kmia 4 gives
            ' "6.000". In single-branch mode the rate itself is stored, as "10.00 %" or "1.500",
            ' and AppendWebCommissionLegs later resolves the percent against the invoice net.
            Dim qty = If(singleBranch, If(percent, number.ToString("0.00", invariant) & " %", number.ToString("0.000", invariant)), (
                If(percent, ToDecimal(row("ItemSum")) * (number / 100D), number * ToDecimal(row("Kmia")))).ToString("0.000", invariant))
            Dim itemName = ReadString(row, "ItemName").Trim(),
                itemText = If(singleBranch, "", " للصنف [ " & itemId.ToString(invariant) & " - " & itemName & " ]"),
                note = (If(percent, "نسبة [ " & number.ToString("0.00", invariant) & " % ]", "قيمة [ " & number.ToString("0.000", invariant) & " ]")) &
                       itemText & " من [ " & sheetName & " ] رقم: [ " & invoice & " ]"
            If branchName <> "" Then note &= " - [ " & branchName & " ]"
            ' Commas in the note become spaces before insertion. FatoraHarakaID links the row to
            ' its line only in per-line mode.
            InsertRow(c, tx, "TblFatoraNisba", New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                {"FatoraID", result.FatoraID}, {"DocumentType", result.DocumentType}, {"TreeID", treeId}, {"NisbaQema", qty},
                {"NisbaNote", note.Replace(",", " ")}, {"ItemID", itemId}, {"ItemNisbaID", nisbaId},
                {"FatoraHarakaID", If(singleBranch, 0L, harakaId)}}, "")
            ' A history entry is written per inserted commission, and only when the history table
            ' exists. Commas and apostrophes are stripped from the description.
            If ReadInt(history, "R") = 1 Then
                Dim now = DateTime.Now, message = "إضافة نسبة الصنف: [ " & itemId.ToString(invariant) & " - " & itemName & " ]  إلى [ " & sheetName & " ] رقم: [ " & invoice & " ] من سيلا ويب"
                ExecuteNonQuery(c, tx, "INSERT dbo.TblUserHitory(DocumentType,DocumentID,HarakaType,EventDate,EventTime,HarakaWasf,UserNo,ComputerName) VALUES(@s,@f,@h,@date,@time,@w,@u,N'SilaWeb')",
                    New SqlParameter("@s", result.DocumentType), New SqlParameter("@f", result.FatoraID), New SqlParameter("@h", "إضافة نسبة صنف"), New SqlParameter("@date", now.Date), New SqlParameter("@time", now.TimeOfDay), New SqlParameter("@w", message.Replace(",", "").Replace("'", "")), New SqlParameter("@u", actor))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Nothing means the request carried no expense data, so stored expenses are left untouched.
    ''' </summary>
    Private Shared Sub SaveWebExpenses(c As SqlConnection, tx As SqlTransaction, result As VelratoInvoiceEntrySaveResult,
                                       expenses As WebInvoiceExpenses)
        If expenses Is Nothing Then Exit Sub
        ' Stored lines are loaded once, used to match incoming ids and passed on to SaveLines.
        Dim existing = VelratoInvoiceExpenseService.LoadLines(c, tx, result.FatoraID, result.DocumentType)
        For Each expense In expenses.Lines
            expense.FatoraID = result.FatoraID : expense.DocumentType = result.DocumentType
            ' An incoming line with a positive ExpenseID must match a stored line. Its RowVersion,
            ' template and source product are then copied from the stored row, overriding whatever
            ' the request sent.
            If expense.ExpenseID > 0 Then
                Dim current = existing.FirstOrDefault(Function(x) x.ExpenseID = expense.ExpenseID)
                If current Is Nothing Then Throw New SilaWebRejection("WEB_EXPENSE_NOT_FOUND", "expenses")
                expense.RowVersion = current.RowVersion : expense.TemplateExpenseID = current.TemplateExpenseID : expense.SourceProductID = current.SourceProductID
            End If
        Next
        ' Percents align by index with the saved line ids. This check sits outside the Try, so a
        ' mismatch escapes as an InvalidOperationException rather than WEB_EXPENSE_INVALID.
        If expenses.LinePercents.Any(Function(p) p.HasValue) AndAlso expenses.LinePercents.Count <> result.LineIds.Count Then Throw New InvalidOperationException("WEB_LINE_IDENTITY_ALIGNMENT")
        Try
            VelratoInvoiceExpenseService.SaveLines(c, tx, result.FatoraID, result.DocumentType, expenses.Lines, expenses.Mode,
                                                    existing)
            ' Per-line percentages are saved only in ByPercentage mode and only when at least one
            ' is given.
            If expenses.Mode = SilaInvoiceExpenseAllocationMode.ByPercentage AndAlso
               expenses.LinePercents.Any(Function(p As Decimal?) p.HasValue) Then
                Dim percents As New Dictionary(Of Long, VelratoInvoiceExpenseAllocationInput)()
                ' Index i maps a draft line to its saved id. For example, LinePercents [40, null,
                ' 60] with LineIds [11, 12, 13] gives {11: 40, 13: 60}.
                For i = 0 To result.LineIds.Count - 1
                    If expenses.LinePercents(i).HasValue Then percents(result.LineIds(i)) = New VelratoInvoiceExpenseAllocationInput() With {
                        .Percent = expenses.LinePercents(i).Value}
                Next
                VelratoInvoiceExpenseService.SaveAllocationInputs(c, tx, result.FatoraID, result.DocumentType, percents)
            End If
        Catch ex As DBConcurrencyException
            Throw New SilaWebRejection("WEB_DOCUMENT_CHANGED", "expenses")
        Catch ex As InvalidOperationException
            Throw New SilaWebRejection("WEB_EXPENSE_INVALID", "expenses")
        Catch ex As ArgumentException
            Throw New SilaWebRejection("WEB_EXPENSE_INVALID", "expenses")
        End Try
    End Sub

    Private Shared Function WebProgSetting(c As SqlConnection, tx As SqlTransaction, actor As Integer,
                                           column As String) As Integer
        ' The user's group row takes priority over the global row; a missing
        ' row or column reads as 0.
        Dim dt = ExecuteDataTable(c, tx,
            "DECLARE @g bigint=ISNULL((SELECT TOP(1) GroupNo FROM dbo.TblUser WHERE UserNo=@u),0); " &
            "SELECT TOP(1) * FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0) IN(@g,0) " &
            "ORDER BY CASE WHEN ISNULL(ProgGroupNo,0)=@g AND @g<>0 THEN 0 ELSE 1 END,IDNumber",
            New SqlParameter("@u", actor))
        ' SELECT * is used, so the requested column is checked against the returned schema. Ties
        ' between candidate rows go to the lowest IDNumber.
        If dt.Rows.Count = 0 OrElse Not dt.Columns.Contains(column) Then Return 0
        Return ReadInt(dt.Rows(0), column)
    End Function
    ''' <summary>
    ''' Returns the number at the start of the trimmed text, or 0. For example, " 12.5kg" gives
    ''' 12.5, ".5" gives 0.5, "5." gives 5, "1e3" gives 1, and Nothing or "abc" gives 0.
    ''' </summary>
    Private Shared Function LeadingNumber(text As String) As Decimal
        Dim m = Regex.Match(If(text, "").Trim(), "^[-+]?\d*\.?\d+")
        Dim d As Decimal
        Return If(m.Success AndAlso Decimal.TryParse(m.Value, NumberStyles.Float, CultureInfo.InvariantCulture, d), d, 0D)
    End Function

    ''' <summary>
    ''' Adds two journal legs per stored commission row of a main-form-type-1 invoice, moving each
    ''' amount between the sheet's commission account and the commission's branch.
    ''' </summary>
    Private Shared Sub AppendWebCommissionLegs(c As SqlConnection, tx As SqlTransaction,
                                               ctx As SilaInvoiceApprovalContext,
                                               lines As List(Of SilaInvoiceQaidLine), actor As Integer)
        If ctx.MainFormType <> 1 Then Exit Sub
        Dim meta = ExecuteDataTable(c, tx,
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblFatoraNisba',N'U') IS NULL THEN 0 ELSE 1 END HasTable," &
            "ISNULL(s.TreeID_MandobMasrof,0) TreeID_MandobMasrof,ISNULL(f.FatoraType,0) FatoraType " &
            "FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
            "WHERE f.FatoraID=@f AND f.DocumentType=@s",
            New SqlParameter("@f", ctx.FatoraID), New SqlParameter("@s", ctx.SheetId))
        ' Exits unless exactly one header row matches and the commission table exists.
        If meta.Rows.Count <> 1 OrElse ReadInt(meta.Rows(0), "HasTable") <> 1 Then Exit Sub
        ' The account is resolved by ReadTreeSetting from the sheet row together with the tree
        ' static row. A non-positive result means commissions are not journalised.
        Dim mandobId = ReadTreeSetting(meta.Rows(0), LoadTreeStaticRow(c, tx), "TreeID_MandobMasrof")
        If mandobId <= 0 Then Exit Sub
        Dim mode = WebProgSetting(c, tx, actor, "SetMandobSarNisbaPay")
        ' Mode 0 always posts. Mode 1 posts only when FatoraType is 0. Any other mode posts
        ' nothing.
        If Not (mode = 0 OrElse (mode = 1 AndAlso ReadInt(meta.Rows(0), "FatoraType") = 0)) Then Exit Sub
        Dim commissions = ExecuteDataTable(c, tx,
            "SELECT ISNULL(TreeID,0) TreeID,CONVERT(nvarchar(4000),NisbaQema) NisbaQema," &
            "ISNULL(CONVERT(nvarchar(4000),NisbaNote),N'') NisbaNote FROM dbo.TblFatoraNisba WHERE FatoraID=@f AND DocumentType=@s ORDER BY IDNumber",
            New SqlParameter("@f", ctx.FatoraID), New SqlParameter("@s", ctx.SheetId))
        For Each row As DataRow In commissions.Rows
            ' Rates with "%" apply to ctx.Net. For example, "5%" with Net 200 gives 10, while
            ' "7.5" gives 7.5.
            Dim textValue = If(IsDBNull(row("NisbaQema")), "", CStr(row("NisbaQema"))),
                amount = If(textValue.Contains("%"), ctx.Net * (LeadingNumber(textValue.Split("%"c)(0)) / 100D), LeadingNumber(textValue))
            If amount = 0D OrElse ReadInt(row, "TreeID") <= 0 Then Continue For
            ' The local amount is the document amount times CurrSarf, e.g. 10 × 1.5 = 15.
            Dim note = ReadString(row, "NisbaNote").Trim(), commissionLocal = amount * ctx.CurrSarf
            ' Both legs carry the same values in mirrored positions, one on the sheet's account
            ' and one on the branch, so each pair balances. Both share the note.
            AddQaidLine(lines, mandobId, commissionLocal, 0D, amount, 0D, note)
            AddQaidLine(lines, ReadInt(row, "TreeID"), 0D, commissionLocal, 0D, amount, note)
        Next
    End Sub

    Private Shared Sub PostWebDocument(c As SqlConnection, tx As SqlTransaction,
                                       result As VelratoInvoiceEntrySaveResult, actor As Integer, cashBoxId As Integer)
        Dim formType = ExecuteDataTable(c, tx, "SELECT DocumentType FROM TblSheet WHERE SheetID=@s",
            New SqlParameter("@s", result.DocumentType))
        ' Only sheets of DocumentType 2 or 4, with TreeJardType = 1, take the atomic purchase
        ' path. Everything else goes through PostWebInvoice.
        If formType.Rows.Count = 1 AndAlso (ReadInt(formType.Rows(0), "DocumentType") = 2 OrElse ReadInt(formType.Rows(0), "DocumentType") = 4) AndAlso LoadProgramSettingInt(c, tx, "TreeJardType", 0) = 1 Then
            PostWebPurchaseAtomic(c, tx, result, actor, cashBoxId)
        Else
            PostWebInvoice(c, tx, result, actor, cashBoxId)
        End If
        ' The notification runs after posting with only the connection string. Any exception it
        ' throws is swallowed, so the posting result stands regardless.
        Try
            SilaBackdatedCostReplay.NotifySaved(c.ConnectionString, result.FatoraID, result.DocumentType, actor)
        Catch ex As Exception
        End Try
    End Sub

    Private Shared Sub PostWebPurchaseAtomic(c As SqlConnection, tx As SqlTransaction,
                                             result As VelratoInvoiceEntrySaveResult, actor As Integer, cashBoxId As Integer)
        ' UPDLOCK with HOLDLOCK keeps the header row locked until the transaction ends, so it
        ' cannot change between this read and SaveWithin.
        Dim raw = ExecuteDataTable(c, tx,
            "SELECT ISNULL(f.TreeID_Khazena,0) TreeID_Khazena,ISNULL(f.ExpenseAllocationMode,0) ExpenseAllocationMode," &
            "ISNULL(s.StopFatoraQaid,0) StopFatoraQaid,ISNULL(s.Fatora_Masrof,0) Fatora_Masrof,ISNULL(f.TreeID_2,0) TreeID_2,s.DocumentType AS FormType FROM TblFatora f WITH(UPDLOCK,HOLDLOCK) " &
            "JOIN TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@f AND f.DocumentType=@s",
            New SqlParameter("@f", result.FatoraID), New SqlParameter("@s", result.DocumentType))
        If raw.Rows.Count <> 1 Then Throw New InvalidOperationException("WEB_POSTING_CONTEXT")
        ' The purchase debit account is overridden with TreeID_2 only when the sheet sets
        ' Fatora_Masrof = 1. Otherwise it is 0.
        Dim purchaseDebit = If(ReadInt(raw.Rows(0), "Fatora_Masrof") = 1, ReadInt(raw.Rows(0), "TreeID_2"), 0L)
        ' The base currency comes from the first global settings row, or 0 when there is none. The
        ' document snapshot captured here is what SaveWithin expects to find.
        Dim c2 = ExecuteDataTable(c, tx, "SELECT TOP(1) ISNULL(CurrID,0) CurrID FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber"), request = New SilaInvoicePostingRequest() With {
            .FatoraID = result.FatoraID, .SheetID = result.DocumentType, .FormType = ReadInt(raw.Rows(0), "FormType"),
            .ExpectedDocumentSnapshot = SilaInvoiceDocumentPostingService.CaptureSnapshot(c, tx, result.FatoraID,
                result.DocumentType, ReadInt(raw.Rows(0), "FormType"), True),
            .DocumentWait = 0, .ExpectedDocumentWait = 1, .BaseCurrencyID = If(c2.Rows.Count = 1, ReadInt(c2.Rows(0), "CurrID"), 0L),
            .CostAsLastPurchase = LoadProgramSettingInt(c, tx, "CostAsSarShra", 0) <> 0,
            .AllocationMode = CType(ReadInt(raw.Rows(0), "ExpenseAllocationMode"), SilaInvoiceExpenseAllocationMode),
            .SuppressJournal = ReadInt(raw.Rows(0), "StopFatoraQaid") = 1,
            .PurchaseDebitAccountOverride = purchaseDebit}
        ' The request's cash box is used only when the header lacks one. The allocation mode is
        ' always echoed into the header values.
        If ReadInt(raw.Rows(0), "TreeID_Khazena") <= 0 AndAlso cashBoxId > 0 Then request.HeaderValues("TreeID_Khazena") = cashBoxId
        request.HeaderValues("ExpenseAllocationMode") = CInt(request.AllocationMode)
        Dim posted = SilaInvoiceDocumentPostingService.SaveWithin(c, tx, request) : result.QaidID = CInt(posted.QaidID)
    End Sub

    ''' <summary>
    ''' Returns True when the TblTalabyaNo table exists and either the program setting (group row
    ''' before global) or the sheet's own flag enables restaurant mode.
    ''' </summary>
    Private Shared Function WebRestaurantBook(c As SqlConnection, tx As SqlTransaction, sheet As DataRow, actor As Integer) As Boolean
        Dim raw = ExecuteDataTable(c, tx,
            "DECLARE @g bigint=ISNULL((SELECT TOP(1) GroupNo FROM dbo.TblUser WHERE UserNo=@u),0); " &
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblTalabyaNo',N'U') IS NULL THEN 0 ELSE 1 END HasTable," &
            "ISNULL((SELECT TOP(1) ISNULL(ps.SystemEdit_Resturant,0) FROM dbo.TblProgSetting ps WHERE ISNULL(ps.ProgGroupNo,0) IN(@g,0) " &
            "ORDER BY CASE WHEN ISNULL(ps.ProgGroupNo,0)=@g AND @g<>0 THEN 0 ELSE 1 END),0) ProgResturant",
            New SqlParameter("@u", actor))
        If raw.Rows.Count <> 1 OrElse ReadInt(raw.Rows(0), "HasTable") <> 1 Then Return False
        Return ReadInt(raw.Rows(0), "ProgResturant") = 1 OrElse ReadInt(sheet, "Fatora_Resturant") = 1
    End Function


    ''' <summary>
    ''' Example: lines totalling 100.0004 round to 100.000. With discount 10 the net is 90. A
    ''' walk-in with card 30 gets paid 60 and remaining 0. At rate 2, LocalNet is 180. Otherwise
    ''' paid and card are 0 and the whole net remains. The discount itself is not rounded.
    ''' </summary>
    Friend Shared Function WebInvoiceHeaderAmounts(draft As VelratoInvoiceEntryDraft, walkIn As Boolean, cardAmount As Decimal) As WebInvoiceAmounts
        Dim total = Decimal.Round(draft.Items.Sum(Function(l) l.LineTotal), 3),
            netTotal = Decimal.Round(total - draft.Discount, 3),
            rate = draft.CurrSarf, card = If(walkIn, cardAmount, 0D),
            paid = If(walkIn, netTotal - card, 0D)
        Return New WebInvoiceAmounts() With {.Total = total, .Discount = draft.Discount, .Net = netTotal, .Paid = paid,
            .Card = card, .Rate = rate, .Remaining = Decimal.Round(netTotal - paid - card, 3),
            .LocalTotal = Decimal.Round(total * rate, 3), .LocalDiscount = Decimal.Round(draft.Discount * rate, 3),
            .LocalNet = Decimal.Round(netTotal * rate, 3), .LocalPaid = Decimal.Round(paid * rate, 3),
            .LocalCard = Decimal.Round(card * rate, 3), .LocalRemaining = Decimal.Round((netTotal - paid - card) * rate, 3)}
    End Function
    Private Shared Sub InsertWebSerials(c As SqlConnection, tx As SqlTransaction, draft As VelratoInvoiceEntryDraft,
                                        result As VelratoInvoiceEntrySaveResult, line As VelratoInvoiceEntryLineDraft, idNumber As Long)
        ' Lines without serials add nothing.
        If line.Serials Is Nothing OrElse line.Serials.Count = 0 Then Exit Sub
        ' Each serial row is flagged 1 or 0 as a purchase-side or sale-side movement, according to
        ' the main form type.
        Dim shra = If(VelratoSerialNumberEntry.IsShraDocument(draft.MainFormType), 1D, 0D), pay = If(VelratoSerialNumberEntry.IsPayDocument(draft.MainFormType), 1D, 0D)
        For Each serial In line.Serials
            ' One row per serial, tied to the saved line through idNumber.
            InsertRow(c, tx, "TblSerialNumber", New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                {"ItemIDNumber", idNumber}, {"SerialItemID", line.ItemId}, {"DocumentType", result.DocumentType},
                {"FatoraID", result.FatoraID}, {"SerialNumber", serial}, {"SerialKmiaShra", shra}, {"SerialKmiaPay", pay}}, "")
        Next
    End Sub

    ''' <summary>
    ''' Loads the approval context through LoadApprovalContextForUpdate and rejects it when absent
    ''' or when the main form type is outside 1, 2, 3, 4, 6, 10, 15 and 16.
    ''' </summary>
    Private Shared Function LoadWebInvoicePostingContext(c As SqlConnection, tx As SqlTransaction, result As VelratoInvoiceEntrySaveResult, cashBoxId As Integer) As SilaInvoiceApprovalContext
        Dim ctx = LoadApprovalContextForUpdate(c, tx, New SilaInvoiceApprovalDraft() With {.FatoraID = result.FatoraID, .SheetId = result.DocumentType})
        If ctx Is Nothing OrElse
           (ctx.MainFormType <> 1 AndAlso ctx.MainFormType <> 2 AndAlso ctx.MainFormType <> 3 AndAlso
            ctx.MainFormType <> 4 AndAlso ctx.MainFormType <> 6 AndAlso ctx.MainFormType <> 10 AndAlso
            ctx.MainFormType <> 15 AndAlso ctx.MainFormType <> 16) Then
            Throw New InvalidOperationException("WEB_POSTING_CONTEXT")
        End If
        ' Posting is refused when automatic item and account balances are switched off for this
        ' document.
        If ctx.SkipSetItemOrHesabMelsavel Then
            Throw New InvalidOperationException("WEB_AUTOMATIC_BALANCES_DISABLED")
        End If
        ' A positive cash box replaces the context account. In that case the card account and card
        ' amount are also loaded from the header when exactly one header row matches.
        If cashBoxId > 0 Then
            ctx.AccountId = cashBoxId
            Dim card = ExecuteDataTable(c, tx, "SELECT ISNULL(TreeID_Card,0) TreeID_Card,ISNULL(CurrFatoraAlmadfoCard,0) CurrFatoraAlmadfoCard FROM TblFatora WHERE FatoraID=@f AND DocumentType=@s",
                                        New SqlParameter("@f", result.FatoraID), New SqlParameter("@s", result.DocumentType))
            If card.Rows.Count = 1 Then
                ctx.CardTreeID = ReadInt(card.Rows(0), "TreeID_Card")
                ctx.CardAmount = ToDecimal(card.Rows(0)("CurrFatoraAlmadfoCard"))
            End If
        End If
        Return ctx
    End Function

End Class
