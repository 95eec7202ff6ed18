' Reads a saved invoice back from the database for printing and refuses to return data when the
' stored document no longer matches what the form captured. Every guarded read takes an
' InvoicePrintReadContext, which carries the journal connection string, the invoice ID, the
' document type and the saved header row, and calls IsSavedInvoicePrintOutputAllowed before and
' after the database work. Kitchen data follows a fixed order: check permission, open a
' serializable transaction, re-read and compare the header, validate its journal entry, run the
' caller's query, commit, then check again. The remaining helpers fill missing totals, choose a
' print query builder and turn a header DataRow into a FatoraPrintSnapshot, mapping missing
' columns and DBNull to defaults.
Imports ZaldaTor.Core.Data

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Runs the caller's reader only after the invoice header has been re-read and matched and its
    ''' journal has passed validation, all inside one transaction. The returned table belongs to the
    ''' caller, who must dispose it. If any later step fails, the table is disposed here and the
    ''' exception is rethrown.
    ''' </summary>
    Private Function ReadSavedKitchenPrintData(
        ByVal context As InvoicePrintReadContext,
        ByVal reader As Func(Of SqlClient.SqlConnection, SqlClient.SqlTransaction, DataTable)) As DataTable
        ' The first check runs with False, before any connection is opened; the same check runs
        ' again with True once the transaction is closed.
        If Not IsSavedInvoicePrintOutputAllowed(context, False) Then Throw New DBConcurrencyException("تغيرت صلاحيات طباعة الطلبية.")
        Dim result As DataTable = Nothing
        Try
            Using connection As SqlClient.SqlConnection = New SqlClient.SqlConnection(context.Journal.ConnectionString)
                connection.Open()
                ' Serializable isolation keeps the range locks taken by the header, journal and
                ' reader queries until commit, so the rows compared here cannot be changed by
                ' other sessions while the reader runs.
                Using transaction As SqlClient.SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    Using header As DataTable = New DataTable()
                        Using journal As DataTable = New DataTable()
                            Using command As SqlClient.SqlCommand = New SqlClient.SqlCommand(SavedInvoiceHeaderSql(context), connection, transaction)
                                Using adapter As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(command)
                                    ' InvoiceMinimumRowHeight is used as the command timeout,
                                    ' which SqlCommand counts in seconds.
                                    command.CommandTimeout = InvoiceMinimumRowHeight
                                    adapter.Fill(header)
                                End Using
                            End Using
                            ' Exactly one header row is required, so a missing invoice or a
                            ' duplicated key both abort. The row must also pass the authorization
                            ' check and equal the header captured in context.SavedHeaderRow.
                            If header.Rows.Count <> 1 OrElse Not IsInvoicePrintHeaderAuthorized(context, header.Rows(0)) OrElse
                               Not IsSavedInvoiceHeaderSame(context.SavedHeaderRow, header.Rows(0)) Then Throw New DBConcurrencyException("تغيرت النسخة المحفوظة لطباعة الطلبية.")
                            Using command As SqlClient.SqlCommand = New SqlClient.SqlCommand(SavedInvoiceJournalSql(context), connection, transaction)
                                Using adapter As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(command)
                                    command.CommandTimeout = InvoiceMinimumRowHeight
                                    adapter.Fill(journal)
                                End Using
                            End Using
                            ' An empty string means the journal is acceptable; any other text
                            ' aborts the read, with that text as the exception message.
                            Dim journalError As String = SavedPrintJournalError(header.Rows(0), journal)
                            If journalError <> "" Then Throw New InvalidOperationException(journalError)
                            ' The reader gets the same connection and transaction, so its query
                            ' runs under the locks already held on the header and journal rows.
                            result = reader(connection, transaction)
                        End Using
                    End Using
                    ' Only reads happen in this transaction, so committing ends it and releases
                    ' the serializable locks.
                    transaction.Commit()
                End Using
            End Using
            ' The second check covers changes made while the data was being read. If it throws,
            ' the Catch block disposes the result that was already built.
            If Not IsSavedInvoicePrintOutputAllowed(context, True) Then Throw New DBConcurrencyException("تغير المستند أثناء إعداد طباعة الطلبية.")
            Return result
        Catch
            ' result stays Nothing until the reader has returned, so this only disposes a table
            ' that a later step rejected.
            If result IsNot Nothing Then result.Dispose()
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Collects the invoice rows' ItemID values into a HashSet, so repeated items are queried once.
    ''' It then fetches their effective printers through the guarded transactional read and converts
    ''' the rows into a map keyed by item ID.
    ''' </summary>
    Private Function ReadSavedInvoicePrinterMap(
        ByVal context As InvoicePrintReadContext,
        ByVal rows As DataTable) As Dictionary(Of Long, SilaTalabyaPrintPlanner.EffectivePrinterPair)
        If rows Is Nothing Then Throw New ArgumentNullException(NameOf(rows))
        Dim menuIDs As HashSet(Of Long) = New HashSet(Of Long)()
        For Each row As DataRow In rows.Rows
            menuIDs.Add(CLng(OBJ.ToDec(row("ItemID"), Nothing)))
        Next
        Using data As DataTable = ReadSavedKitchenPrintData(context,
                Function(connection, transaction) SilaTalabyaPrintPlanner.FetchEffectivePrinterRows(connection, menuIDs, transaction))
            ' The map is built before the Using block disposes the fetched table.
            Return SilaTalabyaPrintPlanner.PrinterMapFromRows(data)
        End Using
    End Function
    ''' <summary>
    ''' Returns the named column of the first result row as invariant-culture text; for example, a
    ''' decimal 1.5 gives "1.5" whatever the UI culture. No rows, a missing column or a NULL value
    ''' all give "". The query runs outside any transaction, so the permission checks before and
    ''' after it are the only guard.
    ''' </summary>
    Private Function ReadSavedInvoicePrintValue(ByVal sql As String, ByVal column As String,
        ByVal context As InvoicePrintReadContext) As String
        If Not IsSavedInvoicePrintOutputAllowed(context, False) Then Throw New DBConcurrencyException("تغير سياق طباعة الفاتورة.")
        Using data As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection(sql,
                InvoiceMinimumRowHeight, context.Journal.ConnectionString, Nothing)
            If Not IsSavedInvoicePrintOutputAllowed(context, True) Then
                Throw New DBConcurrencyException("تغير المستند أثناء قراءة إعدادات الطباعة.")
            End If
            If data.Rows.Count = 0 OrElse Not data.Columns.Contains(column) OrElse data.Rows(0).IsNull(column) Then Return ""
            Return Convert.ToString(data.Rows(0)(column), System.Globalization.CultureInfo.InvariantCulture)
        End Using
    End Function
    ''' <summary>
    ''' Writes nothing and returns False once printing is no longer allowed; otherwise it logs
    ''' against the journal's document type and invoice ID.
    ''' </summary>
    Private Function AddSavedInvoicePrintHistory(ByVal context As InvoicePrintReadContext,
        ByVal action As String, ByVal details As String) As Boolean
        If Not IsSavedInvoicePrintOutputAllowed(context, False) Then Return False
        SetUserHistory(context.Journal.DocumentType, context.Journal.FatoraID, action, details)
        Return True
    End Function
    Private Function SavedInvoiceHeaderSql(ByVal context As InvoicePrintReadContext) As String
        ' The mobile number drops one leading zero before ContCode is prefixed; for example,
        ' ContCode "12" and MobileNo "0345" give "12345". A header with no linked tree gives "".
        Return "SELECT (tr.TreeNum+N'-'+tr.TreeName) AS __SilaPrintTreeName, " &
        "(tr.TreeNum+N'-'+tr.TreeName) AS TreeName, tr.TreeName AS PrintTreeOnlyName, cur.CurrName AS __SilaPrintCurrencyName, cur.CurrName AS PrintCurrName, storeMain.StoreName AS PrintStoreName, " &
        "storeFrom.StoreName AS PrintFromStoreName, storeTo.StoreName AS PrintToStoreName, ftc.TreeCostName AS FromTreeCostName, ttc.TreeCostName AS ToTreeCostName, roomItem.ItemName AS PrintRoomName, " &
        "CASE WHEN tr.TreeID IS NULL THEN N'' ELSE ISNULL(tr.ContCode,N'')+CASE WHEN LEFT(ISNULL(tr.MobileNo,N''),1)='0' THEN SUBSTRING(ISNULL(tr.MobileNo,N''),2,LEN(ISNULL(tr.MobileNo,N''))-1) ELSE ISNULL(tr.MobileNo,N'') END END AS PrintMobileNo, " &
        "(CONVERT(nvarchar,a.GarmetraAmalID)+' - '+garmetraAmal.GarmetraAmalName) AS PrintGarmetraAmalName, a.*,s.DocumentType AS __SilaInvoiceType FROM dbo.TblFatora a INNER JOIN dbo.TblSheet s ON s.SheetID=a.DocumentType " &
        "LEFT JOIN dbo.TblTree tr ON tr.TreeID=a.TreeID " &
        "LEFT JOIN dbo.TblCurrency cur ON cur.CurrID=a.CurrID " &
        "LEFT JOIN dbo.TblStore storeMain ON storeMain.StoreID=a.StoreID " &
        "LEFT JOIN dbo.TblStore storeFrom ON storeFrom.StoreID=a.FromStoreID " &
        "LEFT JOIN dbo.TblStore storeTo ON storeTo.StoreID=a.ToStoreID " &
        "LEFT JOIN dbo.TblTreeCost ftc ON ftc.TreeCostID=a.FromTreeCostID " &
        "LEFT JOIN dbo.TblTreeCost ttc ON ttc.TreeCostID=a.ToTreeCostID " &
        "LEFT JOIN dbo.TblItem roomItem ON roomItem.ItemID=a.RoomID " &
        "LEFT JOIN dbo.TblGarmetraAmal garmetraAmal ON garmetraAmal.GarmetraAmalID=a.GarmetraAmalID " &
        "WHERE a.FatoraID=" & context.Journal.FatoraID.ToString(System.Globalization.CultureInfo.InvariantCulture) &
        " AND a.DocumentType=" & context.Journal.DocumentType.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' Counts the journal rows linked to the invoice by QaidID, document ID and document type,
    ''' skipping waiting and deleted rows, and sums ma minus da. The ISNULL around SUM gives a
    ''' balance of 0 when no rows match.
    ''' </summary>
    Private Function SavedInvoiceJournalSql(ByVal context As InvoicePrintReadContext) As String
        Return "SELECT COUNT(*) AS QaidRows,ISNULL(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)),0) AS QaidBalance FROM dbo.TblQaid q INNER JOIN dbo.TblFatora a ON a.QaidID=q.QaidID AND a.FatoraID=q.DocumentID AND a.DocumentType=q.DocumentType WHERE a.FatoraID=" &
               context.Journal.FatoraID.ToString(System.Globalization.CultureInfo.InvariantCulture) &
               " AND a.DocumentType=" & context.Journal.DocumentType.ToString(System.Globalization.CultureInfo.InvariantCulture) &
               " AND q.DocumentWait<>1 AND q.Del<>1"
    End Function
    ''' <summary>
    ''' Headers that are deleted, waiting or have no QaidID skip journal validation. Otherwise the
    ''' query result must be a single row with a non-zero row count and a zero balance. For example,
    ''' ma totals of 100 against da totals of 90 give a balance of 10, which stops printing.
    ''' </summary>
    Private Function SavedPrintJournalError(ByVal header As DataRow, ByVal witness As DataTable) As String
        If GetPrintDecimal(header, "Del") = 1 OrElse GetPrintDecimal(header, "DocumentWait") = 1 OrElse
           GetPrintDecimal(header, "QaidID") = 0 Then Return ""
        If witness Is Nothing OrElse witness.Rows.Count <> 1 OrElse GetPrintDecimal(witness.Rows(0), "QaidRows") = 0 Then
            Return "لم يكتمل حفظ قيد الفاتورة، تم إيقاف الطباعة حتى لا يظهر رصيد غير صحيح."
        End If
        If GetPrintDecimal(witness.Rows(0), "QaidBalance") <> 0 Then
            Return "قيد الفاتورة غير متوازن، تم إيقاف الطباعة حتى تُراجع الفاتورة ويكتمل قيدها."
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Acts only when some row has a NULL CurrFatoraTotal. It sums Sum over the invoice's visible
    ''' lines and fills only the cells that are NULL. Any failure is captured and swallowed, which
    ''' can leave rows partly filled.
    ''' </summary>
    Private Shared Sub FillMissingPrintTotals(ByVal rows As DataTable, ByVal context As InvoicePrintReadContext)
        Try
            If rows Is Nothing OrElse rows.Rows.Count = 0 OrElse
                Not rows.Columns.Contains("CurrFatoraTotal") Then Return
            If Not rows.Rows.Cast(Of DataRow)().Any(Function(row) row.IsNull("CurrFatoraTotal")) Then
                Return
            End If

            Dim invoiceTotal As Decimal = 0D
            ' The connection comes from the context rather than the form, which lets this Shared
            ' method run without form state.
            Using connection As SqlClient.SqlConnection = New SqlClient.SqlConnection(context.Journal.ConnectionString),
                command As SqlClient.SqlCommand = New SqlClient.SqlCommand(
                    "SELECT ISNULL(SUM(ISNULL(b.[Sum],0)),0) FROM dbo.TblFatoraHaraka b " &
                    "WHERE b.FatoraID=@invoice AND b.DocumentType=@sheet " &
                    "AND (b.HideRow=0 OR b.HideRow IS NULL)", connection)
                command.Parameters.Add("@invoice", SqlDbType.BigInt).Value = context.Journal.FatoraID
                command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = context.Journal.DocumentType
                command.CommandTimeout = InvoiceMinimumRowHeight
                connection.Open()
                ' Both ISNULL wrappers make ExecuteScalar return 0 rather than DBNull when no
                ' visible lines exist.
                invoiceTotal = Convert.ToDecimal(command.ExecuteScalar(), System.Globalization.CultureInfo.InvariantCulture)
            End Using

            For Each row As DataRow In rows.Rows
                ' A row that already has a total keeps it; only NULL totals take the summed
                ' invoice total.
                Dim total = If(row.IsNull("CurrFatoraTotal"), invoiceTotal,
                    OBJ.ToDec(row("CurrFatoraTotal"), Nothing))
                Dim discount = If(rows.Columns.Contains("CurrFatoraAlkhasm") AndAlso
                                  Not row.IsNull("CurrFatoraAlkhasm"),
                    OBJ.ToDec(row("CurrFatoraAlkhasm"), Nothing), 0D)
                SetMissingPrintValue(row, "CurrFatoraTotal", total)
                SetMissingPrintValue(row, "CurrFatoraAlkhasm", 0D)
                SetMissingPrintValue(row, "CurrFatoraAlsafy", total - discount)
            Next
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "Invoice.PrintMissingTotals", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Never overwrites a value and ignores columns the table lacks. String columns get "n3" text
    ''' in the current culture, for example "1,234.500" under en-US. Any other column type goes
    ''' through Convert.ChangeType, and a type a Decimal cannot convert to throws.
    ''' </summary>
    Private Shared Sub SetMissingPrintValue(ByVal row As DataRow, ByVal column As String, ByVal value As Decimal)
        If row.Table.Columns.Contains(column) AndAlso row.IsNull(column) Then
            Dim columnType As Type = row.Table.Columns(column).DataType
            If columnType Is GetType(String) Then
                row(column) = value.ToString("n3")
            Else
                row(column) = Convert.ChangeType(value, columnType, System.Globalization.CultureInfo.InvariantCulture)
            End If
        End If
    End Sub
    ''' <summary>
    ''' With a print context, branch info comes from the saved header's BranchID over the captured
    ''' connection string. Without one, it comes from the form's BranchID text box.
    ''' </summary>
    Private Function GetFatoraInfoTable(Optional ByVal printContext As InvoicePrintReadContext = Nothing) As DataTable
        If printContext IsNot Nothing Then
            If Not IsSavedInvoicePrintOutputAllowed(printContext, False) Then
                Throw New InvalidOperationException("تغير المستند أو شركة الطباعة.")
            End If
            Return VelratoBranchInfoProvider.ReadInfoCaptured(GetPrintDecimal(printContext.SavedHeaderRow, "BranchID"), printContext.Journal.ConnectionString)
        End If
        Return VelratoBranchInfoProvider.ReadInfo(BranchID.Text)
    End Function
    Private Function IsFatoraFormUnavailableForPrint() As Boolean
        Return IsDisposed OrElse Disposing
    End Function
    ''' <summary>
    ''' A user number of 0 returns "" without querying. A Nothing source uses the default read path;
    ''' otherwise the given connection string is used. A missing row or a NULL path gives "".
    ''' </summary>
    Private Function GetUserSignPath(ByVal userNo As Long, Optional capturedSource As String = Nothing) As String
        If userNo = 0 Then Return ""
        Dim sql As String = "SELECT UserSingPath FROM TblUser WHERE UserNo=" & userNo
        Dim dtUserSignPath As DataTable = If(capturedSource Is Nothing,
            VelratoReadOnlyDataLoader.ExecuteDataTable(sql, InvoiceMinimumRowHeight),
            VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection(sql, InvoiceMinimumRowHeight, capturedSource, Nothing))
        If IsNothing(dtUserSignPath) OrElse dtUserSignPath.Rows.Count = 0 OrElse
           IsDBNull(dtUserSignPath.Rows(0)("UserSingPath")) Then Return ""
        Return dtUserSignPath.Rows(0)("UserSingPath").ToString()
    End Function
    ''' <summary>
    ''' Uses the deleted-document builder only when the form shows Del as 1 and the requested ID and
    ''' type are the form's current document. Any other document goes to the normal builder.
    ''' </summary>
    Private Function BuildFatoraPrintQuery(ByVal selectedSarTotal As String, ByVal selectedFatoraID As Long, ByVal selectedDocumentType As Long, Optional ByVal extraWhere As String = "", Optional ByVal includeBarcode As Boolean = True) As String
        If OBJ.ToDec(Del.Text, Nothing) = 1 AndAlso selectedFatoraID = CLng(OBJ.ToDec(FatoraID.Text, Nothing)) AndAlso selectedDocumentType = CLng(DocumentType_Sheet) Then
            Return SilaFatoraPrintQueryBuilder.BuildDeletedDocumentPrintQuery(selectedSarTotal, selectedFatoraID, selectedDocumentType, extraWhere, includeBarcode)
        End If
        Return SilaFatoraPrintQueryBuilder.BuildFatoraPrintQuery(selectedSarTotal, selectedFatoraID, selectedDocumentType, extraWhere, includeBarcode)
    End Function
    ''' <summary>
    ''' Folds a missing row, a missing table, a missing column and DBNull into Nothing, so the text,
    ''' decimal and date helpers share one way of falling back to a default.
    ''' </summary>
    Private Function GetPrintValue(ByVal row As DataRow, ByVal columnName As String) As Object
        If IsNothing(row) OrElse IsNothing(row.Table) OrElse
           Not row.Table.Columns.Contains(columnName) Then Return Nothing
        Dim itemValue As Object = row(columnName)
        If IsNothing(itemValue) OrElse IsDBNull(itemValue) Then Return Nothing
        Return itemValue
    End Function
    Private Function GetPrintText(ByVal row As DataRow, ByVal columnName As String, Optional ByVal defaultValue As String = "") As String
        Dim itemValue As Object = GetPrintValue(row, columnName)
        If IsNothing(itemValue) Then Return defaultValue
        Return itemValue.ToString()
    End Function
    ''' <summary>
    ''' The default applies only when the value is absent; a present value always goes through
    ''' OBJ.ToDec.
    ''' </summary>
    Private Function GetPrintDecimal(ByVal row As DataRow, ByVal columnName As String, Optional ByVal defaultValue As Decimal = 0D) As Decimal
        Dim itemValue As Object = GetPrintValue(row, columnName)
        If IsNothing(itemValue) Then Return defaultValue
        Return OBJ.ToDec(itemValue, Nothing)
    End Function
    ''' <summary>
    ''' An absent value gives "". A present value must convert with CDate, or the call throws.
    ''' </summary>
    Private Function GetPrintDateText(ByVal row As DataRow, ByVal columnName As String, ByVal formatText As String) As String
        Dim itemValue As Object = GetPrintValue(row, columnName)
        If IsNothing(itemValue) Then Return ""
        Return Format(CDate(itemValue), formatText)
    End Function
    ''' <summary>
    ''' Only the values 0 to 3 have a label; any other value prints as "".
    ''' </summary>
    Private Function GetFatoraTypePrintText(ByVal fatoraTypeValue As Long) As String
        Select Case fatoraTypeValue
            Case 0 : Return "خالص"
            Case 1 : Return "غير خالص"
            Case 2 : Return "فاتورة حجز"
            Case 3 : Return "في الطريق"
            Case Else : Return ""
        End Select
    End Function
    ''' <summary>
    ''' Reads the first row only, except for the FatoraPCs fallback, which sums FatoraKmia over all
    ''' rows. An empty or Nothing table returns a default snapshot. Print-prefixed aliases from the
    ''' header query are preferred, falling back to the raw column and then to "".
    ''' </summary>
    Private Function BuildFatoraPrintSnapshot(ByVal fatoraDT As DataTable) As FatoraPrintSnapshot
        Dim snapshot As New FatoraPrintSnapshot
        If IsNothing(fatoraDT) OrElse fatoraDT.Rows.Count = 0 Then Return snapshot
        Dim row As DataRow = fatoraDT.Rows(0)

        snapshot.FatoraID = Convert.ToInt64(GetPrintDecimal(row, "FatoraID"))
        ' With a numbering prefix set, the display number is built from DocumentNo; without one,
        ' it is the invoice ID as invariant text.
        snapshot.DisplayNo = If(Sheet_NumberPrefix <> "", VelratoDocumentNumbering.DisplayNumber(GetPrintText(row, "DocumentNo", ""), snapshot.FatoraID), snapshot.FatoraID.ToString(System.Globalization.CultureInfo.InvariantCulture))
        snapshot.TreeID = Convert.ToInt64(GetPrintDecimal(row, "TreeID"))
        snapshot.CurrID = Convert.ToInt64(GetPrintDecimal(row, "CurrID"))
        ' A missing exchange rate defaults to 1 rather than 0.
        snapshot.CurrSarf = GetPrintDecimal(row, "CurrSarf", 1D)
        snapshot.TreeName = GetPrintText(row, "TreeName", "")
        snapshot.TreeOnlyName = GetPrintText(row, "PrintTreeOnlyName", "")
        snapshot.MobileNo = GetPrintText(row, "PrintMobileNo", "")
        snapshot.FatoraNote = GetPrintText(row, "FatoraNote", "").Trim()
        snapshot.FatoraDetailsNote = GetPrintText(row, "FatoraDetailsNote", "").Trim()
        snapshot.FatoraPCs = GetPrintText(row, "FatoraPCs", "")
        ' A blank FatoraPCs falls back to the FatoraKmia column total; for example, rows of 2 and
        ' 3.5 give 5.5, passed through OBJ.ToDec with "n3".
        If snapshot.FatoraPCs.Trim() = "" Then snapshot.FatoraPCs = CStr(OBJ.ToDec(GetPrintRowsSum(fatoraDT, "FatoraKmia"), "n3"))
        snapshot.CurrFatoraAlsafy = GetPrintDecimal(row, "CurrFatoraAlsafy")
        snapshot.StoreName = GetPrintText(row, "PrintStoreName", GetPrintText(row, "StoreName", ""))
        snapshot.FromStoreName = GetPrintText(row, "PrintFromStoreName", GetPrintText(row, "FromStoreName", ""))
        snapshot.ToStoreName = GetPrintText(row, "PrintToStoreName", GetPrintText(row, "ToStoreName", ""))
        snapshot.FromTreeCostID = Convert.ToInt64(GetPrintDecimal(row, "FromTreeCostID"))
        snapshot.FromTreeCostName = GetPrintText(row, "FromTreeCostName", "")
        snapshot.ToTreeCostName = GetPrintText(row, "ToTreeCostName", "")
        snapshot.FromStoreAmen = GetPrintText(row, "FromStoreAmen", "").Trim()
        snapshot.ToStoreAmen = GetPrintText(row, "ToStoreAmen", "").Trim()
        snapshot.HajezID = GetPrintText(row, "HajezID", "")
        snapshot.RoomName = GetPrintText(row, "PrintRoomName", GetPrintText(row, "RoomName", "")).Trim()
        snapshot.CheckInDateText = GetPrintDateText(row, "CheckInDate", CStr(SysDateFormat))
        snapshot.CheckOutDateText = GetPrintDateText(row, "CheckOutDate", CStr(SysDateFormat))
        snapshot.RealCheckOutDateText = GetPrintDateText(row, "RealCheckOutDate", CStr(SysDateFormat))
        snapshot.EstehqaqInfo = BuildPrintDateInfo(row)
        snapshot.GarmetraAmalID = Convert.ToInt64(GetPrintDecimal(row, "GarmetraAmalID"))
        snapshot.GarmetraAmalName = GetPrintText(row, "PrintGarmetraAmalName", GetPrintText(row, "GarmetraAmalName", ""))
        snapshot.TypeFatora = GetPrintText(row, "TypeFatora", "").Trim()
        snapshot.GroupFatora = GetPrintText(row, "GroupFatora", "").Trim()
        snapshot.AltasnefFatora = GetPrintText(row, "AltasnefFatora", "").Trim()
        snapshot.TalabyaID = Convert.ToInt64(GetPrintDecimal(row, "TalabyaID"))
        snapshot.TreeID_Card = Convert.ToInt64(GetPrintDecimal(row, "TreeID_Card"))
        snapshot.CurrFatoraAlmadfoCard = GetPrintDecimal(row, "CurrFatoraAlmadfoCard")
        snapshot.FatoraTypeText = GetFatoraTypePrintText(Convert.ToInt64(GetPrintDecimal(row, "FatoraType")))
        ' A missing column falls back to SysCurrName here, and a value that is blank after
        ' trimming falls back on the next line.
        snapshot.CurrName = GetPrintText(row, "PrintCurrName", CStr(SysCurrName)).Trim()
        If snapshot.CurrName = "" Then snapshot.CurrName = CStr(SysCurrName)
        ' Appends the exchange rate to the currency name, formatted through OBJ.ToDec with "n4".
        snapshot.CurrDisplayName = snapshot.CurrName & " - " & OBJ.ToDec(snapshot.CurrSarf, "n4")
        snapshot.EntajTaslemInfo = BuildEntajPrintInfo(row, False)
        snapshot.EntajInfo = BuildEntajPrintInfo(row, True)
        Return snapshot
    End Function
    ''' <summary>
    ''' Returns 0 when the table is Nothing or lacks the column. Every row's value is converted with
    ''' OBJ.ToDec and added.
    ''' </summary>
    Private Function GetPrintRowsSum(ByVal dataTable As DataTable, ByVal columnName As String) As Decimal
        If IsNothing(dataTable) OrElse Not dataTable.Columns.Contains(columnName) Then Return 0D
        Dim total As Decimal = 0D
        For Each row As DataRow In dataTable.Rows
            total += OBJ.ToDec(row(columnName), Nothing)
        Next
        Return total
    End Function
    ''' <summary>
    ''' A due date takes precedence over a delivery date. The delivery form also shows the time and
    ''' the day name, which ToString("dddd") writes in the current culture. With neither date
    ''' present, the result is "".
    ''' </summary>
    Private Function BuildPrintDateInfo(ByVal row As DataRow) As String
        Dim estehqaq As Object = GetPrintValue(row, "EstehqaqDate")
        If Not IsNothing(estehqaq) Then
            Return "   تاريخ الإستحقاق : " & Format(CDate(estehqaq), CStr(SysDateFormat))
        End If

        Dim delivery As Object = GetPrintValue(row, "DocumentDateTaslem")
        If Not IsNothing(delivery) Then
            Dim deliveryDate As Date = CDate(delivery)
            Return "   تاريخ الإستلام : " & Format(deliveryDate, CStr(SysDateFormat & " HH:mm:ss")) & " " & deliveryDate.ToString("dddd")
        End If

        Return ""
    End Function
End Class
