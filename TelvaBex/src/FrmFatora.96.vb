' Routes the invoice form's data writes and reads through OBJ, picking an async or a synchronous
' call from a flag on each call. Saving the "TblFatora" header takes its own path. A pending
' two-trip entry is committed first; otherwise any pending line fix is claimed and the header is
' written. On success, the saved row and a journal snapshot become the remembered original header,
' which ReloadInvoiceOriginalHeaderFromDatabaseAsync can also refresh from the database. The
' expense save handler copies form state before awaiting its tracked work.
Imports System.ComponentModel
Imports System.Threading
Imports System.Threading.Tasks
Imports ZaldaTor.Core
Imports System.Drawing.Printing
Imports System.Printing
Imports PrivaFen
Imports System.Data.SqlClient
Imports System.Text.Json
Imports DevExpress.XtraReports
Imports DevExpress.XtraReports.UI
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices
Imports DevExpress.Spreadsheet
Imports ExcelDataReader

Imports DevExpress.XtraPrinting
Imports DevExpress.Office.Utils
Imports System.Data.DataRowExtensions
Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Function UpdateItemEntryRowByQueryAsync(useAsyncWriter As Boolean,
                                                    ByVal queryString As String,
                                                    ByVal container As Control,
                                                    Optional ByVal metadataCacheKey As String = "") As Task(Of String)
        ' The key is compared without regard to case; any other key falls through to the generic
        ' row update below.
        If String.Equals(metadataCacheKey, "TblFatora", StringComparison.OrdinalIgnoreCase) Then
            If _twoTripEntry IsNot Nothing Then
                Dim twoTripResult As String = Await CommitTwoTripHeaderAsync(container)
                ' An empty string means success; any other text is returned behind a fixed prefix.
                If twoTripResult = "" Then Return ""
                Return "لم يُحفظ الصنف: " & twoTripResult
            End If

            ' Snapshot the header's prior journal state before the write
            Dim captured As FatoraJournalContext = CaptureFatoraJournalContext()
            Dim savedHeader As DataRow = Nothing
            Dim lineFix As List(Of String) = Nothing
            ' Claim the pending line fix synchronously here so
            ' each concurrent scan reads a distinct fix-list snapshot.
            lineFix = _pendingHeaderLineFix
            _pendingHeaderLineFix = Nothing
            ' All returns True for an empty list, so an empty fix list is kept and still takes the
            ' line-fix write path.
            If lineFix IsNot Nothing _
                AndAlso Not lineFix.All(AddressOf KeyHasLineIdentityFields) Then
                ' A legacy full-grid fix cannot safely be narrowed to one
                ' row, and an incomplete snapshot cannot be claimed here.
                lineFix = Nothing
            End If

            ' The counter rises for every header write attempt, whether sync or async and whether
            ' it succeeds or not.
            _invoiceEntryWriteCount += 1

            ' The If operator runs only the chosen call, and both hand the saved row back through
            ' the callback; savedHeader stays Nothing if the callback is never invoked.
            Dim result As String = Await If(lineFix Is Nothing,
                OBJ.UpdateInvoiceHeaderCapturedAsync(container,
                                                     GetInvoiceOriginalHeader(),
                                                     Sub(savedRow As DataRow) savedHeader = savedRow,
                                                     useAsyncWriter,
                                                     CInt(FormType_Number)),
                OBJ.UpdateInvoiceHeaderWithLineFixAsync(container,
                                                     GetInvoiceOriginalHeader(),
                                                     Sub(savedRow As DataRow) savedHeader = savedRow,
                                                     useAsyncWriter,
                                                     CInt(FormType_Number),
                                                     lineFix))

            ' The original header is replaced only on success, so a failed write keeps the
            ' previous header and journal context.
            If result = "" Then RememberInvoiceOriginalHeader(savedHeader, captured)
            Return result
        End If
        ' Unlike the header path, this write does not touch the write counter.
        If useAsyncWriter Then
            Return Await OBJ.UpdateRowByQueryAsync(queryString, container, metadataCacheKey)
        End If
        ' The cached variant is used only when a non-blank key is given; the async call above
        ' receives the key as it stands.
        Return If(String.IsNullOrWhiteSpace(metadataCacheKey),
                  OBJ.UpdateRowByQuery(queryString, container),
                  OBJ.UpdateRowByQueryCached(queryString, container, metadataCacheKey))
    End Function
    Private Async Function ReloadInvoiceOriginalHeaderFromDatabaseAsync(ByVal useAsyncIO As Boolean) As Task(Of Boolean)
        Try
            ' Returning early avoids reading controls on a form that is being torn down.
            If Me.IsDisposed OrElse Me.Disposing Then Return False

            Dim invoiceID As System.Int64 = OBJ.ToDec(Me.FatoraID.Text)
            Dim documentType As System.Int64 = Me.DocumentType_Sheet
            ' Zero or negative ids mean no saved invoice to reload.
            If invoiceID <= 0 Then Return False

            Dim connectionString As String = OBJ.SQLconn.ConnectionString
            ' The connection string is read before the lambda, so a worker thread never touches
            ' OBJ.
            Dim loadHeader = Function() TableEntryReloader.Load(connectionString, invoiceID, documentType)

            ' An async session can legitimately build its table on a worker thread.
            Using dt As DataTable = If(useAsyncIO, Await Task.Run(loadHeader), loadHeader())
                ' Exactly one row is required; zero or several rows leave the remembered header
                ' unchanged.
                If dt.Rows.Count <> 1 Then Return False
                RememberInvoiceOriginalHeader(dt.Rows(0), CaptureFatoraJournalContext())
                ' The result reports whether a header is now remembered, not just that the load
                ' ran.
                Return GetInvoiceOriginalHeader() IsNot Nothing
            End Using
        Catch ex As Exception
            ' Any load failure is reported as False rather than thrown into the caller.
            Return False
        End Try
    End Function
    Private Async Function UpdateItemEntryFieldRowAsync(useAsyncWriter As Boolean,
                                                   ByVal tableName As String,
                                                   ByVal primaryKey As String,
                                                   ByVal primaryValue As String,
                                                   ByVal fields As IEnumerable(Of KeyValuePair(Of String, Object))) As Task(Of String)
        If useAsyncWriter Then
            ' Only the async field write counts toward the write counter.
            _invoiceEntryWriteCount += 1
            Return Await OBJ.UpdateFieldRowAsync(tableName, primaryKey, primaryValue, fields)
        End If
        ' The synchronous writer takes an extra False argument that the async call has no
        ' counterpart for.
        Return OBJ.UpdateFieldRow(tableName, primaryKey, primaryValue, fields, False)
    End Function

    Private Async Function LoadMaxUnitCacheAsync(useAsyncReader As Boolean, Optional ByVal SelectedItemID As System.Int64 = 0) As Task(Of Boolean)
        Dim ItemID As Object = OBJ.ToDec(SelectedItemID)
        ' With the default 0, the item id falls back to the ItemID text box.
        If ItemID = 0 Then ItemID = OBJ.ToDec(Me.ItemID.Text)
        If ItemID = 0 Then
            ResetMaxUnitCache()
            Return False
        End If
        ' A hit on the cached item skips the query and reports success.
        If MaxUnitCacheItemID = ItemID Then Return True

        ' Ordering by UnitKmia descending puts the unit with the largest UnitKmia in the first
        ' row.
        Dim maxSQL As Object = "SELECT UnitID, UnitKmia, UnitName, UnitDefult FROM TblUnity WHERE ItemID=" & ItemID & " ORDER BY UnitKmia DESC"
        Dim dt As DataTable = Await GetItemEntryDataTableAsync(useAsyncReader, maxSQL, Nothing)
        Return ApplyMaxUnitCache(CLng(ItemID), dt)
    End Function
    Private Async Sub SaveExpenseButton(sender As Object, e As EventArgs)
        ' Nothing is captured or run unless editing is allowed and the inputs validate.
        If Not InvoiceExpenseCanEdit() OrElse Not ValidateInvoiceExpenseInputs(False) Then Exit Sub

        ' Snapshot the expense inputs before yielding, so the tracked
        ' work runs with the values that were on screen at click time.
        Dim expenseInvoice = _expenseInvoice
        Dim expenseDocumentType = _expenseDocumentType
        Dim expenseConnection = _expenseConnection
        ' ToList copies both line sequences, so edits made after the click do not reach the queued
        ' work.
        Dim draftLines = InvoiceExpenseDraftLines.ToList()
        Dim expectedLines = InvoiceExpenseExpectedLines.ToList()
        Dim allocationMode = InvoiceExpenseDraftAllocationMode
        Dim allocationInputs = GetInvoiceAllocationInputs()
        Dim expenseFormType = _expenseFormType
        Dim expenseVersion = _expenseVersion
        ' The document snapshot is also taken before any await, using the same captured connection
        ' and invoice.
        Dim documentSnapshot = GetInvoiceDocumentSnapshot(expenseConnection, expenseInvoice, expenseDocumentType)

        Await RunTrackedUserItemEntryAsync(
            Function() ProcessInvoiceExpenseEntryAsync(
                expenseInvoice,
                expenseDocumentType,
                expenseConnection,
                draftLines,
                expectedLines,
                allocationMode,
                allocationInputs,
                expenseFormType,
                expenseVersion,
                documentSnapshot))
    End Sub
End Class
