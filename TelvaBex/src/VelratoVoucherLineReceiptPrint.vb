' Builds a print-ready receipt report for one line of a saved financial voucher and shows it in a
' modal preview. BuildAsync runs ReadSnapshot on a worker thread. ReadSnapshot reads the voucher
' header and picks one of its entry lines by account, amount and occurrence index. In the same
' serializable transaction it also gathers the receipt book, display names, phone and signature
' path. BuildAsync then loads an optional saved layout, fills a single TblEsal-shaped row through
' FillReceiptRow, sets report parameters and applies the balance policy, returning a Built that
' owns the report. ShowPreview displays that Built, and disposing the Built releases the report.
Imports System.Data.SqlClient

Friend NotInheritable Class VelratoVoucherLineReceiptPrint
    Friend Const NotSavedText As String = "هذا البند غير محفوظ بعد؛ احفظ السند ثم اطبع البند."
    Friend Const SaveFirstText As String = "احفظ السند ثم اطبع البند."

    ''' <summary>
    ''' Result of BuildAsync: the report, its one-row data table and the header values that
    ''' ShowPreview copies into FrmReport. Dispose releases only the report and sets it to Nothing,
    ''' so a second Dispose does nothing and ShowPreview then returns early.
    ''' </summary>
    Friend NotInheritable Class Built
        Implements IDisposable
        Public Property Report As RptEsal
        Public Property Data As DataTable
        ''' <summary>
        ''' Set to 8 when the matched line is incoming and 9 otherwise.
        ''' </summary>
        Public Property ReceiptType As Integer
        ''' <summary>
        ''' Zero when no receipt book was found; in that case BuildAsync applies no saved layout.
        ''' </summary>
        Public Property BookSheetId As Long
        Public Property BookName As String = ""
        Public Property Title As String = ""
        Public Property DocumentNo As String = ""
        ''' <summary>
        ''' Holds the matched line's account (Snapshot.LineTree), not the header account.
        ''' </summary>
        Public Property PartyAccountId As Long
        Public Property Phone As String = ""
        Public Sub Dispose() Implements IDisposable.Dispose
            If Report IsNot Nothing Then
                Report.Dispose()
                Report = Nothing
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Everything ReadSnapshot reads inside one transaction. The Main fields come from the voucher
    ''' header and the Line fields from the matched entry line.
    ''' </summary>
    Private NotInheritable Class Snapshot
        Public Header As DataRow
        Public Line As DataRow
        Public Book As DataRow
        Public Names As DataRow
        Public Phone As String = ""
        Public SignaturePath As String = ""
        ''' <summary>
        ''' True when the matched line's Currda is positive. FillReceiptRow uses it to decide which
        ''' account goes on the _ma side and which on the _da side.
        ''' </summary>
        Public IsIncoming As Boolean
        Public MainTree As Long
        Public LineTree As Long
        ''' <summary>
        ''' Amount comes from Currda or Currma of the matched line; BaseAmount comes from its da or
        ''' ma column, chosen by the same direction.
        ''' </summary>
        Public Amount As Decimal
        Public BaseAmount As Decimal
        Public MainCost As Long
        Public LineCost As Long
        ''' <summary>
        ''' Taken from the line's ProjectID, or from the header's when the line has none or a
        ''' non-positive one.
        ''' </summary>
        Public ProjectId As Long
    End Class

    ''' <summary>
    ''' Opens its own connection for callers outside a transaction. A non-positive id returns an
    ''' empty string without touching the database.
    ''' </summary>
    Friend Shared Function ContactPhone(cs As String, treeId As Long) As String
        If treeId <= 0 Then Return ""
        Using connection As New SqlConnection(cs)
            connection.Open()
            Return ContactPhone(connection, Nothing, treeId)
        End Using
    End Function

    ''' <summary>
    ''' Joins ContCode with MobileNo after dropping one leading zero, with nulls read as empty. For
    ''' example, ContCode 966 and MobileNo 0501234567 give 966501234567. A tree id with no row
    ''' yields an empty string.
    ''' </summary>
    Private Shared Function ContactPhone(connection As SqlConnection, tx As SqlTransaction,
                                         treeId As Long) As String
        If treeId <= 0 Then Return ""
        Dim contact = ReadTable(connection, tx,
                                "SELECT TOP(1) ISNULL(ContCode, N'') + CASE " &
                                "WHEN LEFT(ISNULL(MobileNo, N''), 1) = '0' THEN " &
                                "SUBSTRING(ISNULL(MobileNo, N''), 2, LEN(ISNULL(MobileNo, N'')) - 1) " &
                                "ELSE ISNULL(MobileNo, N'') END AS MobileNo " &
                                "FROM dbo.TblTree WHERE TreeID=@t",
                                Param("@t", treeId))
        If contact.Rows.Count = 0 Then Return ""
        Return Convert.ToString(contact.Rows(0)("MobileNo"), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Fills FrmReport's shared fields before showing it modally over owner. The title is Title, or
    ''' BookName when Title is empty, followed by a fixed suffix. Does nothing for a Nothing or
    ''' already-disposed Built.
    ''' </summary>
    Friend Shared Sub ShowPreview(built As Built, owner As IWin32Window)
        If built Is Nothing OrElse built.Report Is Nothing Then Return
        FrmReport.DocumentTitel =
            If(built.Title = "", built.BookName, built.Title) & " رقـم "
        FrmReport.DocumentNo = built.DocumentNo
        FrmReport.HesabNum = built.PartyAccountId.
            ToString(Globalization.CultureInfo.InvariantCulture)
        FrmReport.reciver_number = built.Phone
        ' Pages are generated before the viewer is bound, so the viewer shows a built document.
        built.Report.CreateDocument()
        FrmReport.docViewer.DocumentSource = built.Report
        FrmReport.docViewer.Refresh()
        FrmReport.ShowDialog(owner)
    End Sub

    ''' <summary>
    ''' Copies the snapshot into a receipt row. Any column the table lacks is skipped silently by
    ''' SetValue.
    ''' </summary>
    Private Shared Sub FillReceiptRow(row As DataRow, snap As Snapshot, receiptType As Integer,
                                     bookId As Long, currencyId As Long,
                                     currencyName As String)
        Dim header = snap.Header
        Dim names = snap.Names
        Dim incoming = snap.IsIncoming
        ' For an incoming line, the header account is written to _ma and the line account to _da;
        ' for an outgoing line they swap. For example, MainTree 100 and LineTree 200 give
        ' TreeID_ma=100, TreeID_da=200 when incoming, and TreeID_ma=200, TreeID_da=100 when
        ' outgoing.
        Dim mainTree = If(incoming, snap.MainTree, snap.LineTree)
        Dim lineTree = If(incoming, snap.LineTree, snap.MainTree)
        Dim mainCost = If(incoming, snap.MainCost, snap.LineCost)
        Dim lineCost = If(incoming, snap.LineCost, snap.MainCost)
        ' The line's note wins; a blank or whitespace-only line note falls back to the header
        ' note.
        Dim note = Text(snap.Line, "Note")
        If note.Trim = "" Then note = Text(header, "Note")
        Dim exchangeRate = Num(header, "CurrSarf")
        ' A missing or zero rate becomes 1, so the row never carries a zero rate.
        If exchangeRate = 0 Then exchangeRate = 1
        SetValue(row, "EsalID", Num(header, "FinancialTxnID"))
        SetValue(row, "FatoraID", 0L)
        SetValue(row, "FatoraType", 0L)
        SetValue(row, "ItemID", 0L)
        SetValue(row, "QaidID", Num(header, "QaidID"))
        SetValue(row, "DocumentNo", Text(header, "DocumentNo"))
        SetValue(row, "DocumentType", bookId)
        SetValue(row, "DocumentDate",
                 Convert.ToDateTime(header("DocumentDate"), Globalization.CultureInfo.InvariantCulture).Date)
        SetValue(row, "TreeID_ma", mainTree)
        SetValue(row, "TreeID_da", lineTree)
        SetValue(row, "TreeCostID_ma", mainCost)
        SetValue(row, "TreeCostID_da", lineCost)
        ' Unlike the sided cost fields, this one ignores direction: it uses the line cost if it is
        ' positive, otherwise the header cost.
        SetValue(row, "TreeCostID", If(snap.LineCost > 0, snap.LineCost, snap.MainCost))
        SetValue(row, "CurrEsalAlQema", snap.Amount)
        SetValue(row, "EsalAlQema", snap.BaseAmount)
        SetValue(row, "CurrEsalAlkhasm", 0D)
        SetValue(row, "EsalAlkhasm", 0D)
        SetValue(row, "EsalNote", note)
        SetValue(row, "SaveUser", Num(header, "SaveUser"))
        ' Only the date part is stored, and only when the header has a SaveDate.
        If Not header.IsNull("SaveDate") Then
            SetValue(row, "SaveDate",
                     Convert.ToDateTime(header("SaveDate"), Globalization.CultureInfo.InvariantCulture).Date)
        End If
        If header.Table.Columns.Contains("SaveTime") AndAlso
           Not header.IsNull("SaveTime") Then
            Dim saveTime As Object = header("SaveTime")
            ' A TimeSpan is cut to whole seconds, so 10:15:30.750 becomes 10:15:30. A Date value
            ' is left to SetValue, which takes its TimeOfDay for a TimeSpan column.
            If TypeOf saveTime Is TimeSpan Then
                Dim time = CType(saveTime, TimeSpan)
                saveTime = New TimeSpan(time.Hours, time.Minutes, time.Seconds)
            End If
            SetValue(row, "SaveTime", saveTime)
        End If
        SetValue(row, "Del", 0)
        SetValue(row, "DocumentWait", Num(header, "DocumentWait"))
        SetValue(row, "ShiftID", Num(header, "ShiftID"))
        ' One currency and one exchange rate are written to the overall, _ma and _da fields alike.
        SetValue(row, "CurrID", currencyId)
        SetValue(row, "CurrSarf", exchangeRate)
        SetValue(row, "CurrID_ma", currencyId)
        SetValue(row, "CurrID_da", currencyId)
        SetValue(row, "CurrSarf_ma", exchangeRate)
        SetValue(row, "CurrSarf_da", exchangeRate)
        ' Branch and project are written only when positive; otherwise the new row keeps the
        ' column's default.
        If Num(header, "BranchID") > 0 Then
            SetValue(row, "BranchID", Num(header, "BranchID"))
        End If
        If snap.ProjectId > 0 Then
            SetValue(row, "ProjectID", snap.ProjectId)
        End If
        ' Names follow the same side swap as the account and cost ids above.
        SetValue(row, "TreeName_ma", If(incoming, Text(names, "MainName"), Text(names, "LineName")))
        SetValue(row, "TreeName_da", If(incoming, Text(names, "LineName"), Text(names, "MainName")))
        SetValue(row, "TreeCostName_ma",
                 If(incoming, Text(names, "MainCostName"), Text(names, "LineCostName")))
        SetValue(row, "TreeCostName_da",
                 If(incoming, Text(names, "LineCostName"), Text(names, "MainCostName")))
        SetValue(row, "ProjectName", Text(names, "ProjectName"))
        SetValue(row, "BranchName", Text(names, "BranchName"))
        ' These two columns exist only because BuildAsync's template query adds them.
        SetValue(row, "__VelratoBalanceCurrencyName", currencyName)
        SetValue(row, "__VelratoReceiptType", receiptType)
    End Sub

    ''' <summary>
    ''' Leaves the column untouched for a null row, a missing column, or a Nothing/DBNull value.
    ''' Otherwise it assigns directly when the types match, writes invariant text into string
    ''' columns and takes TimeOfDay for a Date going into a TimeSpan column. Anything else goes
    ''' through Convert.ChangeType, so Decimal 5 becomes 5L in an Int64 column, and an inconvertible
    ''' value throws.
    ''' </summary>
    Private Shared Sub SetValue(row As DataRow, name As String, value As Object)
        If row Is Nothing OrElse Not row.Table.Columns.Contains(name) OrElse
           value Is Nothing OrElse IsDBNull(value) Then Return
        Dim column = row.Table.Columns(name)
        If column.DataType Is value.GetType() Then
            row(name) = value
        ElseIf column.DataType Is GetType(String) Then
            row(name) = Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
        ElseIf column.DataType Is GetType(TimeSpan) AndAlso TypeOf value Is Date Then
            row(name) = DirectCast(value, Date).TimeOfDay
        Else
            row(name) = Convert.ChangeType(value, column.DataType, Globalization.CultureInfo.InvariantCulture)
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing for a zero amount, non-positive ids, a missing or deleted voucher, a voucher
    ''' without QaidID, or no matching line. The serializable transaction makes every read see one
    ''' consistent state. An early Return disposes the transaction without Commit.
    ''' </summary>
    Private Shared Function ReadSnapshot(cs As String, sheet As Long, txn As Long,
                                         treeId As Long, amount As Decimal,
                                         occurrence As Integer, userNo As Long) As Snapshot
        If amount = 0 OrElse sheet <= 0 OrElse txn <= 0 Then Return Nothing
        Dim result As New Snapshot
        Using connection As New SqlConnection(cs)
            connection.Open()
            Using tx = connection.BeginTransaction(IsolationLevel.Serializable)
                ' Only vouchers whose sheet has DocumentType 25 are found; the join also supplies
                ' SheetName, CurrName and QaidDon (0 when there is no TblQaidNo row).
                Dim masters = ReadTable(connection, tx,
                                        "SELECT f.*,ISNULL(n.QaidDon,0) AS QaidDon," &
                                        "s.SheetName,c.CurrName FROM dbo.TblFinancialTxn f " &
                                        "JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
                                        "AND s.DocumentType=25 LEFT JOIN dbo.TblQaidNo n " &
                                        "ON n.QaidID=f.QaidID LEFT JOIN dbo.TblCurrency c " &
                                        "ON c.CurrID=f.CurrID WHERE f.DocumentType=@s " &
                                        "AND f.FinancialTxnID=@id",
                                        Param("@s", sheet), Param("@id", txn))
                ' Exactly one voucher row is required, and its Del must be zero.
                If masters.Rows.Count <> 1 OrElse Num(masters.Rows(0), "Del") <> 0 Then Return Nothing
                Dim header = masters.Rows(0)
                Dim qaid = Convert.ToInt64(Num(header, "QaidID"))
                Dim mainTree = Convert.ToInt64(Num(header, "HeaderTreeID"))
                If qaid <= 0 Then Return Nothing
                Dim lines = ReadTable(connection, tx,
                                      "SELECT q.* FROM dbo.TblQaid q WHERE q.QaidID=@q " &
                                      "ORDER BY q.IDNumber",
                                      Param("@q", qaid))
                ' The sign of amount picks the side. A negative amount matches lines with Currma
                ' equal to its magnitude and Currda zero, and a positive amount matches the
                ' reverse. For example, -250 gives debit 250 and credit 0.
                Dim debit = If(amount < 0, -amount, 0D)
                Dim credit = If(amount > 0, amount, 0D)
                Dim seen = 0
                Dim match As DataRow = Nothing
                ' Lines are scanned in IDNumber order, and occurrence is a zero-based index among
                ' the qualifying ones. This lets two lines with the same account and amount be
                ' told apart: occurrence 1 skips the first qualifying line and takes the second.
                For Each candidate As DataRow In lines.Rows
                    ' Any line whose document type or id differs from the voucher aborts with an
                    ' exception instead of printing.
                    If Num(candidate, "DocumentType") <> sheet OrElse Num(candidate, "DocumentID") <> txn Then
                        Throw New InvalidOperationException("سطور القيد لا تطابق هوية السند؛ لم تتم الطباعة.")
                    End If
                    ' Deleted lines are skipped only when the table has a Del column.
                    If lines.Columns.Contains("Del") AndAlso Num(candidate, "Del") = 1 Then Continue For
                    ' Lines on the header account itself never qualify. A treeId of zero or less
                    ' accepts any other account.
                    If Convert.ToInt64(Num(candidate, "TreeID")) = mainTree Then Continue For
                    If treeId > 0 AndAlso Convert.ToInt64(Num(candidate, "TreeID")) <> treeId Then Continue For
                    ' Both sides are compared after rounding to three decimals, so differences
                    ' beyond that precision are ignored.
                    If Decimal.Round(Num(candidate, "Currma"), 3) <> Decimal.Round(debit, 3) OrElse
                       Decimal.Round(Num(candidate, "Currda"), 3) <> Decimal.Round(credit, 3) Then Continue For
                    If seen = occurrence Then
                        match = candidate
                        Exit For
                    End If
                    seen += 1
                Next
                If match Is Nothing Then Return Nothing
                result.Header = header
                result.Line = match
                ' Any positive Currda marks the line as incoming; otherwise it is outgoing.
                result.IsIncoming = Num(match, "Currda") > 0
                result.MainTree = mainTree
                result.LineTree = Convert.ToInt64(Num(match, "TreeID"))
                result.Amount = If(result.IsIncoming, Num(match, "Currda"), Num(match, "Currma"))
                result.BaseAmount = If(result.IsIncoming, Num(match, "da"), Num(match, "ma"))
                result.MainCost = Convert.ToInt64(Num(header, "HeaderTreeCostID"))
                result.LineCost = Convert.ToInt64(Num(match, "TreeCostID"))
                result.ProjectId = If(lines.Columns.Contains("ProjectID"),
                                     Convert.ToInt64(Num(match, "ProjectID")), 0)
                If result.ProjectId <= 0 Then result.ProjectId = Convert.ToInt64(Num(header, "ProjectID"))
                ' Takes the first non-deleted sheet of type 8 (incoming) or 9 (outgoing) inside
                ' the branch scope condition. When a user is known, it is limited to sheets linked
                ' to that user's group. Sheets whose EsalTreeID_ma or EsalTreeID_da equals the
                ' header account come first, then the lowest SheetID. With no row, Book stays
                ' Nothing.
                Dim bookSql = "SELECT TOP(1) * FROM dbo.TblSheet WHERE ISNULL(Del,0)<>1 AND " &
                              "DocumentType=@t" & VelratoBranchScope.BookCondition("BranchID") &
                              If(userNo <> 0,
                                 " AND SheetID IN (SELECT SheetID FROM dbo.TblGroupAndSheet " &
                                 "WHERE GroupNo=(SELECT GroupNo FROM dbo.TblUser WHERE UserNo=@u))",
                                 "") &
                              " ORDER BY CASE WHEN ISNULL(EsalTreeID_ma,0)=@m OR " &
                              "ISNULL(EsalTreeID_da,0)=@m THEN 0 ELSE 1 END,SheetID"
                Dim bookParameters As New List(Of SqlParameter) From {
                    Param("@t", If(result.IsIncoming, 8L, 9L)), Param("@m", mainTree)}
                If userNo <> 0 Then bookParameters.Add(Param("@u", userNo))
                Dim books = ReadTable(connection, tx, bookSql, bookParameters.ToArray())
                If books.Rows.Count > 0 Then result.Book = books.Rows(0)
                ' The {0} is filled with a parameter name, giving a TreeNum-TreeName subquery for
                ' that account that is passed to AccountDisplaySql.
                Dim treeName = "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID={0})"
                Dim namesSql = "SELECT " & VelratoPartyLinkService.AccountDisplaySql("@main", String.Format(Globalization.CultureInfo.InvariantCulture, treeName, "@main")) & " AS MainName, " &
                               VelratoPartyLinkService.AccountDisplaySql("@line", String.Format(Globalization.CultureInfo.InvariantCulture, treeName, "@line")) & " AS LineName, " &
                               "(SELECT TreeCostName FROM TblTreeCost WHERE " &
                               "TreeCostID=@mc) AS MainCostName, (SELECT TreeCostName FROM " &
                               "TblTreeCost WHERE TreeCostID=@lc) AS LineCostName, (SELECT " &
                               "ProjectName FROM TblProject WHERE ProjectID=@p) AS ProjectName, " &
                               "(SELECT BranchName FROM TblBranch WHERE " &
                               "BranchID=@b) AS BranchName, " &
                               "(SELECT CurrName FROM dbo.TblCurrency WHERE CurrID=@cur) AS CurrName"
                ' A voucher without a currency is named in the system currency.
                Dim voucherCurrencyId = Convert.ToInt64(Num(header, "CurrID"))
                If voucherCurrencyId <= 0 Then voucherCurrencyId = CLng(SysCurrID)
                Dim names = ReadTable(connection, tx, namesSql,
                                      Param("@main", result.MainTree),
                                      Param("@line", result.LineTree),
                                      Param("@mc", result.MainCost),
                                      Param("@lc", result.LineCost),
                                      Param("@p", result.ProjectId),
                                      Param("@b", Convert.ToInt64(Num(header, "BranchID"))),
                                      Param("@cur", voucherCurrencyId))
                ' The names query has no FROM clause, so it always returns one row. A subquery
                ' that finds nothing gives NULL, which Text later reads as an empty string.
                result.Names = names.Rows(0)
                ' Read through the same connection and transaction, for the matched line's
                ' account.
                result.Phone = ContactPhone(connection, tx, result.LineTree)
                ' The signature path is only looked up for a nonzero user number; otherwise it
                ' stays empty.
                If userNo <> 0 Then
                    Dim user = ReadTable(connection, tx,
                                         "SELECT UserSingPath FROM dbo.TblUser " &
                                         "WHERE UserNo=@u",
                                         Param("@u", userNo))
                    If user.Rows.Count > 0 Then
                        result.SignaturePath = Text(user.Rows(0), "UserSingPath")
                    End If
                End If
                tx.Commit()
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Shows the live balance only when it is not hidden, present, complete and current; otherwise
    ''' it uses the fallback. When hidden, or when neither is available, it hides the balance
    ''' fields. The wording depends on the sign and the value shows three decimals: a fallback of
    ''' 1500.5 prints 1,500.500 under an en-US culture, in red with no branch prefix. A negative
    ''' amount prints in green.
    ''' </summary>
    Private Shared Sub ApplyReceiptBranchBalanceOutputPolicyWithFallback(report As DevExpress.XtraReports.UI.XtraReport,
                                                                         balance As SilaScopedAccountBalanceResult,
                                                                         currencyName As String,
                                                                         hideBalance As Boolean,
                                                                         fallbackAmount As Nullable(Of Decimal))
        If report Is Nothing Then Throw New ArgumentNullException(NameOf(report))
        Dim availableBalance = Not hideBalance AndAlso balance IsNot Nothing AndAlso
             balance.IsComplete AndAlso SilaScopedAccountBalance.IsCurrent(balance)
        If hideBalance OrElse (Not availableBalance AndAlso Not fallbackAmount.HasValue) Then
            VelratoCustomerPrintFields.HideUnavailableBalance(report)
            Return
        End If
        Dim amount = If(availableBalance, balance.Amount.Value, fallbackAmount.Value)
        Dim text = If(amount >= 0,
                      "الرصيد عليكـم عند طباعة الإيصال : [ ",
                      "الرصيد لـكـم عند طباعة الإيصال : [ ") & amount.ToString("n3") & " ] " & currencyName
        ' Only a live balance carries the branch name prefix; a fallback amount never does.
        Dim prefix = If(availableBalance, SilaScopedAccountBalance.PrintBranchName(balance), "")
        If prefix <> "" Then prefix &= " — "
        report.Parameters("LblTreeMelsavel").Value = prefix & text
        Dim label = TryCast(report.FindControl("XrLblTreeMelsavel", True), DevExpress.XtraReports.UI.XRLabel)
        If label IsNot Nothing Then label.ForeColor = If(amount >= 0, Color.Red, Color.Green)
    End Sub

    ''' <summary>
    ''' Every query parameter here is a BigInt built from a Long.
    ''' </summary>
    Private Shared Function Param(name As String, value As Long) As SqlParameter
        Return New SqlParameter(name, SqlDbType.BigInt) With {.Value = value}
    End Function

    ''' <summary>
    ''' Fills a new table from the query, enlisting in tx when it is not Nothing. Callers pass an
    ''' already opened connection.
    ''' </summary>
    Private Shared Function ReadTable(connection As SqlConnection, tx As SqlTransaction,
                                      sql As String,
                                      ParamArray parameters() As SqlParameter) As DataTable
        Using command As New SqlCommand(sql, connection, tx)
            If parameters IsNot Nothing Then command.Parameters.AddRange(parameters)
            Dim result As New DataTable
            Using adapter As New SqlDataAdapter(command)
                adapter.Fill(result)
            End Using
            Return result
        End Using
    End Function

    ''' <summary>
    ''' A missing row, missing column or null value yields an empty string.
    ''' </summary>
    Private Shared Function Text(row As DataRow, field As String) As String
        If row Is Nothing OrElse Not row.Table.Columns.Contains(field) OrElse row.IsNull(field) Then _
            Return ""
        Return Convert.ToString(row(field), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' A missing row, missing column or null value yields 0; a non-numeric value throws from
    ''' Convert.ToDecimal.
    ''' </summary>
    Private Shared Function Num(row As DataRow, field As String) As Decimal
        If row Is Nothing OrElse Not row.Table.Columns.Contains(field) OrElse row.IsNull(field) Then _
            Return 0
        Return Convert.ToDecimal(row(field), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Throws for an empty connection string. It returns Nothing when ReadSnapshot finds no
    ''' matching line, so callers must check for Nothing before showing or disposing.
    ''' </summary>
    Friend Shared Async Function BuildAsync(cs As String, sheet As Long, txn As Long,
                                            treeId As Long, amount As Decimal,
                                            occurrence As Integer) As Task(Of Built)
        If String.IsNullOrWhiteSpace(cs) Then Throw New ArgumentException("Company source required.", NameOf(cs))
        Dim userNo As Long = CLng(OBJ.ToDec(User, Nothing))
        ' The blocking database reads run on the thread pool.
        Dim snap = Await Task.Run(Function() ReadSnapshot(cs, sheet, txn, treeId, amount,
                                                          occurrence, userNo))
        If snap Is Nothing Then Return Nothing
        Dim header = snap.Header
        Dim receiptType = If(snap.IsIncoming, 8, 9)
        Dim bookSheetId = If(snap.Book Is Nothing, 0L, Convert.ToInt64(Num(snap.Book, "SheetID")))
        ' Without a book, the name is a built-in default for type 8 or type 9.
        Dim bookName = If(snap.Book Is Nothing,
                          If(receiptType = 8, "إيصال قبض", "إيصال صرف"),
                          Text(snap.Book, "SheetName"))
        ' Collapses runs of spaces, non-breaking spaces, tabs and line breaks into single spaces
        ' and trims the ends, so "  Cash  Voucher " becomes "Cash Voucher".
        Dim title = String.Join(" ", Text(header, "SheetName").
                                Split(New Char() {" "c, ChrW(160), ControlChars.Tab, ControlChars.Cr, ControlChars.Lf},
                                      StringSplitOptions.RemoveEmptyEntries))
        If title = "" Then title = "سند مالي"
        Dim documentNo = Text(header, "DocumentNo")
        ' Keeps the text before the first hyphen, trimmed, so "USD - Dollar" becomes "USD".
        Dim currencyName = Text(snap.Names, "CurrName").Split("-"c)(0).Trim()
        Dim voucherCurrencyId = Convert.ToInt64(Num(header, "CurrID"))
        Dim sysCurrencyId = CLng(SysCurrID)
        Dim snapshotCs = cs
        ' Captured once and reused for the amount in words and for output binding.
        Dim numberFormat = VelratoNumberFormat.Capture(snapshotCs)
        Dim built As New Built With {.ReceiptType = receiptType, .BookSheetId = bookSheetId,
                                     .BookName = bookName, .Title = title,
                                     .DocumentNo = documentNo, .PartyAccountId = snap.LineTree,
                                     .Phone = snap.Phone}
        ' The report is attached before the Try, so the Catch's Dispose releases it on any failure
        ' below.
        Dim report As New RptEsal
        built.Report = report
        Try
            If bookSheetId > 0 Then
                FrmReportsDesigner.ApplyLayoutFromXmlBytes(report,
                                                           Await FrmReportsDesigner.LoadLayoutXmlBytesReadOnlyCapturedAsync("RptEsal",
                                                                                                                             bookSheetId,
                                                                                                                             snapshotCs))
            End If
            ' TOP(0) returns no rows but gives the TblEsal columns plus the display and helper
            ' columns; the single row is built locally. The system currency id is embedded as
            ' invariant text for vouchers without a currency.
            Dim table = Await VelratoReadOnlyDataLoader.ExecuteCapturedDataTableAsync(
                    "SELECT TOP(0) CONVERT(nvarchar(max),N'') AS TreeName_ma, " &
                    "CONVERT(nvarchar(max),N'') AS TreeName_da, (SELECT TreeCostName " &
                    "FROM TblTreeCost WHERE TreeCostID=a.TreeCostID_ma) AS " &
                    "TreeCostName_ma, (SELECT TreeCostName FROM TblTreeCost WHERE " &
                    "TreeCostID=a.TreeCostID_da) AS TreeCostName_da, (SELECT ProjectName " &
                    "FROM TblProject WHERE ProjectID=a.ProjectID) AS ProjectName, (SELECT " &
                    "BranchName FROM TblBranch WHERE BranchID=a.BranchID) AS BranchName, " &
                    "(SELECT CurrName FROM dbo.TblCurrency WHERE CurrID=CASE " &
                    "WHEN ISNULL(a.CurrID,0)=0 THEN " &
                    sysCurrencyId.ToString(System.Globalization.CultureInfo.InvariantCulture) &
                    " ELSE a.CurrID END) AS __VelratoBalanceCurrencyName, " &
                    "s.DocumentType AS __VelratoReceiptType, a.* FROM TblEsal a INNER JOIN " &
                    "TblSheet s ON s.SheetID=a.DocumentType", snapshotCs, 30, Nothing)
            If table Is Nothing Then
                Throw New InvalidOperationException("تعذر قراءة تركيب الإيصال.")
            End If
            Dim row = table.NewRow()
            FillReceiptRow(row, snap, receiptType, bookSheetId, voucherCurrencyId,
                           currencyName)
            table.Rows.Add(row)
            built.Data = table
            report.DataSource = table
            Dim Rptitle = ""
            Dim RptSubtitle = ""
            Dim Adress = ""
            Dim Titleh_2 = ""
            Dim SubTitelh_2 = ""
            Dim Adressh_2 = ""
            Dim No = ""
            Dim logmode As Decimal = -1
            ' Keyed by the row's BranchID as text. When no branch was written, DBNull converts to
            ' an empty string.
            Dim dt = VelratoBranchInfoProvider.ReadInfo(Convert.ToString(table.Rows(0)("BranchID"), Globalization.CultureInfo.InvariantCulture))
            Dim rptimg = ""
            If Not IsNothing(dt) Then
                If dt.Rows.Count > 0 Then
                    Rptitle = dt.Rows(0)("Titel").ToString
                    RptSubtitle = dt.Rows(0)("SubTitel").ToString
                    Adress = dt.Rows(0)("Adress").ToString
                    Titleh_2 = dt.Rows(0)("Titel_2").ToString
                    SubTitelh_2 = dt.Rows(0)("SubTitel_2").ToString
                    Adressh_2 = dt.Rows(0)("Adress_2").ToString
                    No = dt.Rows(0)("Note").ToString
                    ' The default of -1 leaves the logo alignment unchanged; 0, 1 and 2 choose
                    ' center, right and left.
                    logmode = CDec(OBJ.ToDec(dt.Rows(0)("LogoSetting"), Nothing))
                    If dt.Columns.Contains("ImagePath") Then rptimg = Convert.ToString(dt.Rows(0)("ImagePath"), Globalization.CultureInfo.InvariantCulture)
                End If
            End If
            report.Logo.ImageUrl = Application.StartupPath & "\rsc\" & rptimg
            report.Parameters("FatoraTitel").Value = Rptitle
            report.Parameters("FatoraSubTitel").Value = RptSubtitle
            report.Parameters("Adress").Value = Adress
            report.Parameters("FatoraTitel_2").Value = Titleh_2
            report.Parameters("FatoraSubTitel_2").Value = SubTitelh_2
            report.Parameters("Adress_2").Value = Adressh_2
            report.Parameters("Note").Value = No
            If logmode = 0 Then
                report.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleCenter
            ElseIf logmode = 1 Then
                report.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleRight
            ElseIf logmode = 2 Then
                report.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleLeft
            End If
            report.UserSingImage.ImageUrl = Application.StartupPath & "\rsc\" & snap.SignaturePath
            ' When the user has a signature path, the text signature label is hidden in favor of
            ' the image.
            If snap.SignaturePath <> "" Then report.XrLabelUserSing.Visible = False
            report.Parameters("ReportTitel").Value = title & " - " & currencyName
            report.Parameters("UserName").Value = UserCaption
            ' Combined with the side swap in FillReceiptRow, TreeName always receives the matched
            ' line's account name and TreeName2 the header account's, for both type 8 and type 9.
            If receiptType = 8 OrElse receiptType = 12 Then
                report.Parameters("TreeName").Value = table.Rows(0)("TreeName_da")
                report.Parameters("TreeName2").Value = table.Rows(0)("TreeName_ma")
            ElseIf receiptType = 9 Then
                report.Parameters("TreeName").Value = table.Rows(0)("TreeName_ma")
                report.Parameters("TreeName2").Value = table.Rows(0)("TreeName_da")
            End If
            ' Words are built from the line amount in the voucher currency.
            report.Parameters("CharTotal").Value = VelratoNumberDisplayHooks.AmountWords(
                    numberFormat, snap.Amount, currencyName, "جزء", Function(a, c, p) OBJ.NumericStrings(a, c, p))
            ' The balance is hidden when the book's flag or the program setting HideTreeMelsavel
            ' equals 1.
            Dim hideTreeBalance As Boolean = (snap.Book IsNot Nothing AndAlso Num(snap.Book, "ChEsalSarfDriver") = 1) OrElse
                                          (ProgDr IsNot Nothing AndAlso CDec(OBJ.ToDec(ProgDr("HideTreeMelsavel"), Nothing)) = 1)
            Dim balanceCurrencyId = voucherCurrencyId
            If balanceCurrencyId <= 0 Then balanceCurrencyId = sysCurrencyId
            Dim balance = Await SilaScopedAccountBalance.ReadCurrentAsync(snapshotCs, snap.LineTree,
                                                                          balanceCurrencyId, sysCurrencyId)
            Dim balanceCurrency = Convert.ToString(table.Rows(0)("__VelratoBalanceCurrencyName"),
                                                   Globalization.CultureInfo.InvariantCulture)
            Dim fallbackBalance As Nullable(Of Decimal) = Nothing
            ' The fallback is read only when the balance is not hidden, a line account exists, the
            ' session is not restricted, and the live balance is missing, incomplete or not
            ' current. A failure is logged and leaves the fallback empty, so printing continues.
            If Not hideTreeBalance AndAlso snap.LineTree > 0 AndAlso
               Not SilaDocumentClassification.IsRestrictedSession() AndAlso
               (balance Is Nothing OrElse Not balance.IsComplete OrElse
                Not SilaScopedAccountBalance.IsCurrent(balance)) Then
                Try
                    fallbackBalance = Await Task.Run(
                        Function() SilaInventoryAtomicOperations.ReadAccountBalance(
                            snapshotCs, snap.LineTree, balanceCurrencyId, sysCurrencyId))
                Catch ex As Exception
                    VelratoFailureDiagnostics.Capture(ex, "VoucherLineReceipt.PrintBalanceFallback", "", Nothing)
                End Try
            End If
            ApplyReceiptBranchBalanceOutputPolicyWithFallback(report, balance, balanceCurrency,
                hideTreeBalance, fallbackBalance)
            report.Parameters("Sig").Value = "اسم المستلم والتوقيع"
            ' Applies when a user row exists and PaperType minus 1 equals 1, that is PaperType 2:
            ' landscape A5, fitted to one page width, with 20-unit side margins.
            If Not IsNothing(UserDr) AndAlso ProgDr IsNot Nothing AndAlso
               CDec(OBJ.ToDec(ProgDr("PaperType"), Nothing)) - 1 = 1 Then
                report.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A5
                report.Landscape = True
                report.PrintingSystem.Document.AutoFitToPagesWidth = 1
                report.Margins.Right = 20
                report.Margins.Left = 20
            End If
            ' With neither a current balance nor a fallback, the balance fields are hidden
            ' whatever the policy call above did.
            If Not SilaScopedAccountBalance.IsCurrent(balance) AndAlso Not fallbackBalance.HasValue Then
                VelratoCustomerPrintFields.HideUnavailableBalance(report)
            End If
            VelratoNumberDisplayHooks.BindOutput(report,
                    New VelratoNumberDisplayHooks.OutputContext(numberFormat, Nothing, Nothing))
            VelratoNumberDisplayHooks.PrepareBound(report)
            ' The state word is chosen from the header's Del flag, QaidDon, and whether
            ' DocumentWait equals 1.
            VelratoDocumentStateMark.ApplyReportWord(
                    report, VelratoDocumentStateMark.SelectWord(Num(header, "Del") <> 0,
                                                            Num(header, "QaidDon") <> 0,
                                                            Num(header, "DocumentWait") = 1))
            report.DisplayName = title & " رقـم " & documentNo
            Return built
        Catch
            built.Dispose()
            Throw
        End Try
    End Function

End Class
