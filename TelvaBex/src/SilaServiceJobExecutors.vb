' Runs one claimed queue job and turns it into a SilaServiceJobOutcome, so callers always get an
' outcome back instead of an exception. Execute matches job.Kind against fixed kind strings and
' routes each one to a service call. Before that call, the ScopeKey is read through ItemScope or
' DocumentScope, and the PayloadText through the shared date-range parser or LastPurchaseFlag. Ok
' and Failed build every outcome except webserver.update, whose runner returns its own. Any
' exception thrown during dispatch is caught and reported as ResultFailed, with the exception type
' name and message as its text.
Imports System.Data.SqlClient

''' <summary>
''' Runs one claimed <see cref="VelratoServiceJob"/> in service mode. Every job is
''' company-scoped and touches no UI.
''' </summary>
Public NotInheritable Class SilaServiceJobExecutors

    ' Result codes persisted on SilaServiceJobs (0 = success).
    Private Const ResultOk As Integer = 0
    ''' <summary>
    ''' Used for caught exceptions and for a failed backdated cost replay.
    ''' </summary>
    Private Const ResultFailed As Integer = 1
    ''' <summary>
    ''' Covers a null job, an empty Kind, and a Kind that no Case matches.
    ''' </summary>
    Private Const ResultUnknownKind As Integer = 2
    ''' <summary>
    ''' A scope key or date-range payload that did not parse.
    ''' </summary>
    Private Const ResultBadScope As Integer = 3
    ''' <summary>
    ''' Only the item.cost.refresh kind returns this code.
    ''' </summary>
    Private Const ResultCostFailed As Integer = 4

    ''' <summary>
    ''' The private constructor stops instantiation; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>The single dispatch entry: one claimed job in, one outcome out.</summary>
    Public Shared Function Execute(job As VelratoServiceJob, connectionString As String) As SilaServiceJobOutcome
        ' OrElse short-circuits, so Kind is never read when job is Nothing.
        If job Is Nothing OrElse String.IsNullOrEmpty(job.Kind) Then
            Return Failed(ResultUnknownKind, "نوع مهمة غير معروف")
        End If

        Try
            Select Case job.Kind
                Case "stock.rebuild.all"
                    Dim fromDate As DateTime?
                    Dim toDate As DateTime?
                    ' The raw payload is appended to the failure text so the queue shows what was
                    ' rejected.
                    If Not VelratoServiceJobKinds.TryParseDateRangePayload(job.PayloadText, fromDate, toDate) Then
                        Return Failed(ResultBadScope, "نطاق تاريخي غير صالح: " & job.PayloadText)
                    End If

                    ' Item 0 rebuilds every item.
                    Dim work = VelratoInventoryBalanceMaintenance.Refresh(connectionString, 0, fromDate, toDate, Nothing)
                    ' The value Refresh returns goes into both the message and RowsAffected.
                    Return Ok("أعيد ترصيد " & work.ToString() & " صنفًا", work)

                Case "stock.rebuild.item"
                    ' The scope is checked before the payload, so a job with both bad gets the
                    ' scope error.
                    Dim itemID = ItemScope(job.ScopeKey)
                    If Not itemID.HasValue Then Return Failed(ResultBadScope, "نطاق مهمة غير صالح: " & job.ScopeKey)

                    Dim fromDate As DateTime?
                    Dim toDate As DateTime?
                    If Not VelratoServiceJobKinds.TryParseDateRangePayload(job.PayloadText, fromDate, toDate) Then
                        Return Failed(ResultBadScope, "نطاق تاريخي غير صالح: " & job.PayloadText)
                    End If

                    Dim work = VelratoInventoryBalanceMaintenance.Refresh(connectionString, itemID.Value, fromDate, toDate, Nothing)
                    Return Ok("أعيد ترصيد الصنف " & itemID.Value.ToString(), work)

                Case "item.cost.refresh"
                    Dim itemID = ItemScope(job.ScopeKey)
                    If Not itemID.HasValue Then Return Failed(ResultBadScope, "نطاق مهمة غير صالح: " & job.ScopeKey)

                    Dim result = SilaItemCostService.RefreshItem(connectionString, itemID.Value, LastPurchaseFlag(job.PayloadText))
                    If result.Success Then
                        ' RowsAffected is 1 when the cost actually changed and 0 when the refresh
                        ' succeeded without an update.
                        Return Ok("حُدّثت تكلفة الصنف " & itemID.Value.ToString(), If(result.Updated, 1, 0))
                    End If
                    ' When ErrorMessage is Nothing, a fixed message is used instead.
                    Return Failed(ResultCostFailed, If(result.ErrorMessage, "تعذر تحديث تكلفة الصنف."))

                Case "reminders.sync"
                    ' A job with no requesting user is synced as user 0.
                    Dim userID As Long = If(job.RequestedByUser.HasValue, job.RequestedByUser.Value, 0)
                    Dim created = SilaReminderService.SyncFromSources(connectionString, userID, Nothing)
                    Return Ok("تمت مزامنة التذكيرات (" & created.ToString() & ")", created)

                Case "ai.daily_briefing"
                    Dim sent = SilaAiBriefing.RunDue(connectionString)
                    Return Ok("سُلّم موجز الصباح (" & sent.ToString() & ")", sent)

                Case "ai.schedules"
                    Dim produced = SilaAiSchedules.RunDue(connectionString)
                    Return Ok("شُغّلت التقارير المجدولة (" & produced.ToString() & ")", produced)

                Case "webserver.update"
                    ' This branch returns the runner's outcome unchanged and does not go through
                    ' Ok or Failed.
                    Return VelratoWebServiceUpdateJob.Run(job.PayloadText)

                Case "stock.cost.backdated"
                    Dim scope = DocumentScope(job.ScopeKey)
                    If Not scope.HasValue Then Return Failed(ResultBadScope, "نطاق مهمة غير صالح: " & job.ScopeKey)

                    ' DocumentScope reads the key as sheet then invoice, but Run takes invoice
                    ' first.
                    Dim result = SilaBackdatedCostReplay.Run(connectionString, scope.Value.Invoice, scope.Value.Sheet, If(job.RequestedByUser.HasValue, job.RequestedByUser.Value, 0))
                    If result.Success Then
                        Return Ok(result.ResultText, result.ChangedMovements)
                    End If
                    Return Failed(ResultFailed, If(result.ResultText, "تعذر إعادة تكلفة المستند بتاريخ سابق."))

                Case Else
                    Return Failed(ResultUnknownKind, "نوع مهمة غير معروف: " & job.Kind)
            End Select

        Catch ex As Exception
            ' Job-level error: fail the job cleanly; never bring the worker down.
            Return Failed(ResultFailed, ex.GetType().Name & ": " & ex.Message)
        End Try
    End Function

    ''' <summary>Parses the shared item scope key ("item:{id}"); other shapes -&gt; Nothing.</summary>
    Private Shared Function ItemScope(scopeKey As String) As Long?
        ' A null or empty key yields Nothing rather than throwing.
        If String.IsNullOrEmpty(scopeKey) Then Return Nothing
        ' The prefix is case-insensitive, so "ITEM: 42" yields 42.
        If Not scopeKey.StartsWith("item:", StringComparison.OrdinalIgnoreCase) Then Return Nothing
        Dim id As Long
        ' Substring(5) drops the five-character prefix. Zero, negative, non-numeric and
        ' overflowing ids all fail, so "item:0" yields Nothing.
        If Long.TryParse(scopeKey.Substring(5).Trim(), id) AndAlso id > 0 Then Return id
        Return Nothing
    End Function

    Private Shared Function DocumentScope(scopeKey As String) As SilaServiceJobDocumentScope?
        ' The expected shape is "doc:{sheet}:{invoice}".
        If String.IsNullOrEmpty(scopeKey) OrElse Not scopeKey.StartsWith("doc:", StringComparison.OrdinalIgnoreCase) Then Return Nothing
        Dim parts = scopeKey.Substring(4).Split(":"c)
        ' There must be exactly two parts: "doc:7:12" gives sheet 7 and invoice 12, while "doc:7"
        ' and "doc:7:12:3" give Nothing.
        If parts.Length <> 2 Then Return Nothing
        Dim sheetID As Long
        Dim invoiceID As Long
        ' Both ids must parse and be positive; otherwise the scope is rejected.
        If Long.TryParse(parts(0).Trim(), sheetID) AndAlso Long.TryParse(parts(1).Trim(), invoiceID) AndAlso sheetID > 0 AndAlso invoiceID > 0 Then
            Return New SilaServiceJobDocumentScope With {.Sheet = sheetID, .Invoice = invoiceID}
        End If
        Return Nothing
    End Function

    ''' <summary>Cost refresh may optionally reference the last purchase (payload "lastPurchase=1").</summary>
    Private Shared Function LastPurchaseFlag(payload As String) As Boolean
        If String.IsNullOrEmpty(payload) Then Return False
        ' Tokens may be split by semicolons, commas or ampersands, so "a=2&lastPurchase= 1"
        ' returns True.
        For Each token In payload.Split({";"c, ","c, "&"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim trimmed = token.Trim()
            ' Only the first lastPurchase token counts; any later one is never reached.
            If trimmed.StartsWith("lastPurchase=", StringComparison.OrdinalIgnoreCase) Then
                ' Substring(13) skips "lastPurchase=". Only an exact "1" after trimming is true,
                ' so "true" gives False.
                Return trimmed.Substring(13).Trim() = "1"
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Every success carries ResultCode 0, whatever the rows count.
    ''' </summary>
    Private Shared Function Ok(text As String, rows As Integer?) As SilaServiceJobOutcome
        Return New SilaServiceJobOutcome With {.Success = True, .ResultCode = ResultOk, .ResultText = text, .RowsAffected = rows}
    End Function

    Private Shared Function Failed(code As Integer, text As String) As SilaServiceJobOutcome
        ' RowsAffected stays Nothing on failure; only the code and text are set.
        Return New SilaServiceJobOutcome With {.Success = False, .ResultCode = code, .ResultText = text}
    End Function

End Class
