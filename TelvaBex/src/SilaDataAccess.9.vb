' Keeps one SQL connection and transaction open while an invoice's lines are entered, then commits
' the invoice header. A session is built from a request and fills itself from one multi-table
' result with Parse. A one-shot timer and an optional cancellation token can each tear the session
' down on their own, so a single lock guards the timer, the commit flags and disposal. The commit
' helper sends history inserts, a guarded header update and a header read-back as one batch. It
' commits only after the read-back succeeds and disposes the session on every path.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Management
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports ExcelDataReader
Imports Newtonsoft.Json
Imports PrivaFen
Imports ZaldaTor.Core.DataAccess
Imports ZaldaTor.Core.Models

Partial Public Class SilaDataAccess
    Inherits PrivaFen.MainLibalary.EvnolorLibalary
    ''' <summary>
    ''' Byte-backed roles for invoice journal legs; Normal is 0, so a default-initialized value
    ''' means Normal.
    ''' </summary>
    Public Enum InvoiceJournalLegRole As Byte
        Normal = 0
        SettlementCredit = 1
        CostDebit = 2
        CostCredit = 3
        NeutralDebit = 4
        NeutralCredit = 5
    End Enum
End Class

''' <summary>
''' Parse trusts ValidationTableCount to size the validation slice of the state result, so it must
''' equal the number of result sets the validation SQL yields.
''' </summary>
Friend NotInheritable Class SilaInvoiceLineEntryRequest
    Public Property Invoice As Long
    Public Property Sheet As Long
    Public Property LineFields As IEnumerable(Of KeyValuePair(Of String, Object))
    Public Property DisplayStatements As String()
    Public Property ExcludeMarbleServices As Boolean
    Public Property ValidationSql As String = ""
    Public Property ValidationParameters As List(Of SqlParameter)
    Public Property ValidationTableCount As Integer
    Public Property KhazenaTreeID As Long
    Public Property LineFixSql As String = ""
    Public Property MutationStatements As IList(Of String)
    Public Property HistoryEntries As IList(Of VelratoUserHistoryBatchEntry)
End Class

''' <summary>
''' Signals that the document cannot take line entry; Parse raises it with the reason
''' "MANUFACTURING".
''' </summary>
Friend NotInheritable Class SilaInvoiceLineEntryNotEligibleException
    Inherits Exception
    Public Sub New(reason As String)
        MyBase.New(reason)
    End Sub
End Class

''' <summary>
''' The state fields are snapshots taken by Parse; _gate serializes the timer, MarkCommitted and
''' Dispose so a rollback and a commit cannot interleave.
''' </summary>
Friend NotInheritable Class SilaInvoiceLineEntrySession
    Implements IDisposable
    Private ReadOnly _gate As New Object
    Private _disposed As Boolean
    Private _timeout As System.Threading.Timer
    Private ReadOnly lossRegistration As CancellationTokenRegistration
    Friend ReadOnly Property LossToken As CancellationToken
    Friend ReadOnly Property Connection As SqlConnection
    Friend ReadOnly Property Request As SilaInvoiceLineEntryRequest
    Friend Property Transaction As SqlTransaction
    Friend Property TransactionOpen As Boolean
    Friend Property CommitSent As Boolean
    Friend Property Committed As Boolean
    Friend Property Keyed As Boolean
    Friend Property Results As DataSet
    Friend Property FormType As Integer
    Friend Property RatioSchemaReady As Boolean
    Friend Property RatioRows As DataTable
    Friend Property HasAutomaticRatios As Boolean
    Friend Property DisplayRows As DataTable
    Friend Property DisplayTotals As DataTable
    Friend Property OrderStamp As String
    Friend Property OrderReady As Boolean
    Friend Property ValidationTables As List(Of DataTable)
    Friend Property KhazenaExists As Boolean
    Friend Property CurrentHeader As DataRow
    Friend Sub New(connection As SqlConnection, request As SilaInvoiceLineEntryRequest, Optional loss As CancellationToken = Nothing)
        _Connection = connection
        _Request = request
        _LossToken = loss
        ' Register runs callbacks on the thread that cancels, so the close is pushed to Task.Run
        ' to keep slow network teardown off that thread.
        If loss.CanBeCanceled Then lossRegistration = loss.Register(Sub() Task.Run(Sub() DropLostConnection()))
    End Sub
    ''' <summary>
    ''' Clearing the pool stops other code from reusing pooled connections that may be broken; close
    ''' failures are only traced, while OutOfMemoryException still propagates.
    ''' </summary>
    Private Sub DropLostConnection()
        Try
            SqlConnection.ClearPool(Connection)
            Connection.Close()
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.TraceWarning("SILA_BRANCH_ITEM_CLOSE " + ex.GetType().Name)
        End Try
    End Sub
    Friend Sub StartTimeout()
        SyncLock _gate
            If _disposed Then Return
            ' Fires once after 60 seconds (the period is Infinite) and disposes the session, which
            ' rolls back an uncommitted transaction; a disposed session gets no timer.
            _timeout = New System.Threading.Timer(Sub(state) Dispose(), Nothing, 60000, Timeout.Infinite)
        End SyncLock
    End Sub
    ''' <summary>
    ''' Returns True only while the session is neither disposed nor past its transaction, which lets
    ''' the caller see whether the timeout already ended the session.
    ''' </summary>
    Friend Function StopTimeout() As Boolean
        SyncLock _gate
            If _timeout IsNot Nothing Then
                _timeout.Dispose()
                _timeout = Nothing
            End If
            Return Not _disposed AndAlso TransactionOpen
        End SyncLock
    End Function
    ''' <summary>
    ''' Table layout: guard tables from index 0, a one-row SchemaReady flag at 5, ratio rows at 6,
    ''' an automatic-ratio count at 7, S opening-stamp tables, two display tables, V validation
    ''' tables, a khazena table and a one-row header. With displayCount 2 and V = 1, the expected
    ''' count is 8+S+2+1+2 = 13+S.
    ''' </summary>
    Friend Sub Parse(all As DataSet, displayCount As Integer, isKeyed As Boolean, ready As Boolean)
        Results = all
        Keyed = isKeyed
        OrderReady = ready
        Dim expectedTables = 8 + SilaInvoiceLineOrderService.OpeningStampSourceCount + displayCount + Request.ValidationTableCount + 2
        If all.Tables.Count <> expectedTables Then Throw New InvalidOperationException("تعذر قراءة حالة المستند.")
        FormType = SilaInvoiceDocumentPostingService.ValidateInvoiceMutationGuardTables(all, 0, Request.Invoice, Request.Sheet)
        If FormType = 14 Then Throw New SilaInvoiceLineEntryNotEligibleException("MANUFACTURING")
        ' Exactly one flag row is required; zero or several rows mean the ratio setup step did not
        ' report cleanly.
        If all.Tables(5).Rows.Count <> 1 Then Throw New InvalidOperationException("تعذر قراءة نتيجة تجهيز نسب الأصناف.")
        RatioSchemaReady = Convert.ToInt32(all.Tables(5).Rows(0)("SchemaReady"), CultureInfo.InvariantCulture) = 1
        ' Copies detach each snapshot from the DataSet so it stays valid after the result set is
        ' released.
        RatioRows = all.Tables(6).Copy()
        RatioRows.TableName = "ItemRatios"
        ' Automatic ratios count only when the schema is ready and the first cell of table 7 is
        ' above zero.
        HasAutomaticRatios = RatioSchemaReady AndAlso Convert.ToInt64(all.Tables(7).Rows(0)(0), CultureInfo.InvariantCulture) > 0L
        Dim index = 8
        Dim openingStampTables = New List(Of DataTable)
        For offset = 0 To SilaInvoiceLineOrderService.OpeningStampSourceCount - 1
            openingStampTables.Add(all.Tables(index + offset))
        Next
        OrderStamp = SilaInvoiceLineOrderService.DigestOpeningStampTables(openingStampTables)
        index += SilaInvoiceLineOrderService.OpeningStampSourceCount
        ' Runs after the total-count check, so a wrong displayCount fails either there or here.
        If displayCount <> 2 Then Throw New InvalidOperationException("INVOICE_DISPLAY_SHAPE")
        DisplayRows = all.Tables(index).Copy()
        ' "Table" and "Table1" are the names a DataAdapter gives the first two result sets, so
        ' these copies look like a direct fill.
        DisplayRows.TableName = "Table"
        DisplayTotals = all.Tables(index + 1).Copy()
        DisplayTotals.TableName = "Table1"
        For Each displayTable In {DisplayRows, DisplayTotals}
            ' The stamp and ready flag travel with each display table, so whoever receives them
            ' can compare the stamp later.
            displayTable.ExtendedProperties("InvoiceLineOrderStamp") = OrderStamp
            displayTable.ExtendedProperties("InvoiceLineOrderReady") = OrderReady
        Next
        index += displayCount
        ValidationTables = New List(Of DataTable)
        For offset = 0 To Request.ValidationTableCount - 1
            ValidationTables.Add(all.Tables(index + offset))
        Next
        index += Request.ValidationTableCount
        ' Any row at all in this table counts as the khazena existing.
        KhazenaExists = all.Tables(index).Rows.Count > 0
        index += 1
        ' A missing or duplicated header is treated as a concurrency failure; the copy keeps the
        ' row usable once the DataSet is gone.
        If all.Tables(index).Rows.Count <> 1 Then Throw New DBConcurrencyException("تعذر التقاط رأس المستند المحفوظ.")
        CurrentHeader = all.Tables(index).Copy().Rows(0)
    End Sub
    ''' <summary>
    ''' Taken under the lock so a racing Dispose sees Committed and skips the rollback.
    ''' </summary>
    Friend Sub MarkCommitted()
        SyncLock _gate
            Committed = True
            TransactionOpen = False
        End SyncLock
    End Sub
    ''' <summary>
    ''' Idempotent: the first call stops the timer, removes the loss callback and drops a lost
    ''' connection. It rolls back only when nothing was committed and the transaction is still bound
    ''' to a connection. If that fails, it clears the pool and swallows the error, then always
    ''' disposes the transaction and connection.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        SyncLock _gate
            If _disposed Then Return
            _disposed = True
            If _timeout IsNot Nothing Then
                _timeout.Dispose()
                _timeout = Nothing
            End If
            lossRegistration.Dispose()
            Try
                If LossToken.IsCancellationRequested Then DropLostConnection()
                If Not Committed AndAlso Transaction IsNot Nothing AndAlso Transaction.Connection IsNot Nothing Then Transaction.Rollback()
            Catch
                Try
                    SqlConnection.ClearPool(Connection)
                Catch
                End Try
            Finally
                TransactionOpen = False
                If Transaction IsNot Nothing Then Transaction.Dispose()
                If Connection IsNot Nothing Then Connection.Dispose()
            End Try
        End SyncLock
    End Sub
End Class

Partial Public Class SilaDataAccess
    Inherits PrivaFen.MainLibalary.EvnolorLibalary

    Partial Friend NotInheritable Class InvoiceLineEntryCommit
        ''' <summary>
        ''' Session must hold the open transaction; EarlyHeader supplies the column schema used to
        ''' filter DesiredFields.
        ''' </summary>
        Public Session As SilaInvoiceLineEntrySession
        Public DesiredFields As IDictionary(Of String, Object)
        Public EarlyHeader As DataRow

        Friend Function Run() As DataRow
            Try
                Using command = New SqlCommand("", Session.Connection, Session.Transaction)
                    command.CommandTimeout = 60
                    Dim sql = New StringBuilder()
                    ' A null history list counts as empty, and null entries are dropped before any
                    ' inserts are appended.
                    Dim historyRows = If(Session.Request.HistoryEntries, New List(Of VelratoUserHistoryBatchEntry)()).Where(Function(row) row IsNot Nothing).ToList()
                    If historyRows.Count > 0 Then AppendUserHistoryInserts(command, sql, historyRows)
                    Dim assignments = New List(Of String)()
                    For Each field In DesiredFields
                        ' Fields are silently skipped when the header schema lacks the column,
                        ' when they are one of the key columns, or when the column is read-only or
                        ' auto-increment.
                        If EarlyHeader.Table.Columns.Contains(field.Key) AndAlso Not field.Key.Equals("FatoraID", StringComparison.OrdinalIgnoreCase) AndAlso Not field.Key.Equals("DocumentType", StringComparison.OrdinalIgnoreCase) AndAlso Not field.Key.Equals("IDNumber", StringComparison.OrdinalIgnoreCase) AndAlso Not EarlyHeader.Table.Columns(field.Key).ReadOnly AndAlso Not EarlyHeader.Table.Columns(field.Key).AutoIncrement Then
                            ' Parameters are numbered by position, so three kept fields give @v0,
                            ' @v1 and @v2.
                            Dim parameter = "@v" + assignments.Count.ToString(CultureInfo.InvariantCulture)
                            ' Doubling "]" keeps a column name such as a]b quoted as [a]]b].
                            assignments.Add("[" + field.Key.Replace("]", "]]") + "]=" + parameter)
                            ' A null value is sent as DBNull, because AddWithValue cannot send
                            ' Nothing as SQL NULL.
                            command.Parameters.AddWithValue(parameter, If(field.Value, DBNull.Value))
                        End If
                    Next
                    ' History inserts go first in the same batch and transaction. If the update,
                    ' or the row check when no field is writable, does not hit exactly one row,
                    ' error 51000 aborts the batch. The header is then read back under HOLDLOCK.
                    Dim updateSql = If(assignments.Count = 0, "IF (SELECT COUNT(*) FROM dbo.TblFatora WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet)<>1 THROW 51000,N'تغير المستند قبل الحفظ.',1; ", "UPDATE dbo.TblFatora SET " + String.Join(",", assignments) + " WHERE FatoraID=@invoice AND DocumentType=@sheet; IF @@ROWCOUNT<>1 THROW 51000,N'تغير المستند قبل الحفظ.',1; ")
                    ' The SELECT is the only statement that returns rows, so a good run yields
                    ' exactly one result set.
                    command.CommandText = sql.ToString() + updateSql + "SELECT * FROM dbo.TblFatora WITH(HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet;"
                    command.Parameters.Add("@invoice", SqlDbType.BigInt).Value = Session.Request.Invoice
                    command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = Session.Request.Sheet
                    ' CommitSent is set just before execution, so it is True whenever the batch
                    ' may have reached the server, even if Fill then throws.
                    SilaCompanyLinkState.GuardOperation(Session.LossToken)
                    Session.CommitSent = True
                    Using results = New DataSet()
                        Using adapter = New SqlDataAdapter(command)
                            adapter.Fill(results)
                            ' More than one result set or any row count other than one aborts
                            ' before commit; the Finally then rolls back through Dispose.
                            If results.Tables.Count <> 1 OrElse results.Tables(0).Rows.Count <> 1 Then Throw New DBConcurrencyException("تعذر التقاط رأس المستند المحفوظ.")
                            Dim afterHeader = results.Tables(0).Copy().Rows(0)
                            ' The link is checked again after the read so a loss during execution
                            ' prevents the commit.
                            SilaCompanyLinkState.GuardOperation(Session.LossToken)
                            Session.Transaction.Commit()
                            Session.MarkCommitted()
                            Return afterHeader
                        End Using
                    End Using
                End Using
            Finally
                ' After a commit, Committed keeps Dispose from rolling back; on any failure before
                ' that, Dispose undoes the whole batch.
                Session.Dispose()
            End Try
        End Function
    End Class
End Class
