' Starts the first trip of a two-trip invoice line entry, either for new line fields or for
' quantity mutations on one existing line. Each method builds a SilaInvoiceLineEntryRequest with
' header validation SQL, display queries and line fix SQL, then sends it through
' OBJ.BeginInvoiceLineEntryAsync. It then confirms the session at once or keeps it in
' _twoTripEntry, with its authority and user number, for a later trip. Nothing means no session is
' held, an empty string means one is held and the entry gap has started, and any other string is
' an error message.
Imports System.Globalization
Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Function TryBeginTwoTripItemEntryAsync(
                                                         fields As IEnumerable(Of KeyValuePair(Of String, Object))) As Task(Of String)

        Dim session As SilaInvoiceLineEntrySession

        ' Only one session is held at a time, so while one is pending a new entry returns Nothing
        ' without writing.
        If _twoTripEntry IsNot Nothing Then
            Return Nothing
        End If
        If Not ConfirmInvoiceLineOrderDiscard() Then
            Return Nothing
        End If

        Dim invoice As Long = CType(OBJ.ToDec(FatoraID.Text, Nothing), Long)
        Dim sheet = CType(DocumentType_Sheet, Long)
        ' The display query below keeps rows whose IDNumber is above this maximum. With a maximum
        ' of 40 it appends " AND b.IDNumber>40", so it returns only lines added after the current
        ' grid. A non-positive maximum ends the attempt before any write.
        Dim maxIDNumber As Long = CurrentGridMaxIDNumber()
        If maxIDNumber <= 0 Then
            Return Nothing
        End If
        Dim originalHeader = GetInvoiceOriginalHeader()
        If originalHeader Is Nothing Then
            Return Nothing
        End If

        ' HeaderWriteReadsSql fills validationParameters and validationTableCount by reference,
        ' and the request carries them with the SQL.
        Dim authority = SilaInvoiceDraftTools.CaptureHeaderWriter(OBJ.SQLconn.ConnectionString, originalHeader, CType(FormType_Number, Integer))
        Dim userNo As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber
        Dim validationParameters = New List(Of SqlClient.SqlParameter)
        Dim validationTableCount As Integer
        Dim validationSql = authority.HeaderWriteReadsSql(userNo, validationParameters, validationTableCount)

        Dim submission = New SilaInvoiceLineEntryRequest() With {
        .Invoice = invoice,
        .Sheet = sheet,
        .LineFields = fields,
        .DisplayStatements =
         {
          BuildFillGridQuery(" AND b.IDNumber>" & maxIDNumber.ToString(CultureInfo.InvariantCulture), "", invoice, CInt(sheet), False),
          BuildFillGridTotalsQuery("", invoice, CInt(sheet))
         },
        .ExcludeMarbleServices = False,
        .ValidationSql = validationSql,
        .ValidationParameters = validationParameters,
        .ValidationTableCount = validationTableCount,
        .KhazenaTreeID = CType(OBJ.ToDec(TreeID_Khazena.Text, Nothing), Long),
        .LineFixSql = BuildInvoiceLineDimensionFixSql()
        }

        ' The counter rises before the call, so failed and ineligible attempts are counted too.
        ' The Finally logs the tripA phase for every outcome.
        _invoiceEntryWriteCount += 1
        Dim trace = Stopwatch.StartNew()
        Try
            session = Await OBJ.BeginInvoiceLineEntryAsync(submission)
        Catch blocked As SilaInvoiceLineEntryNotEligibleException
            Return Nothing
        Catch ex As Exception
            Return ex.GetBaseException.Message
        Finally
            TraceInvoiceEntryPhase("tripA", trace, "completed")
        End Try
        ' If the entry was abandoned during the await, the session is confirmed on a background
        ' task that is not awaited, and the caller gets OperationCanceledException.
        If EntryAbandoned() Then
            Task.Run(Sub() session.ConfirmEntry())
            Throw New OperationCanceledException
        End If

        ' The session is kept only when there are no ratio rows, no automatic ratios, and exactly
        ' one display row and one totals row. Otherwise it is confirmed now and Nothing is
        ' returned.
        If session.RatioRows.Rows.Count > 0 OrElse session.HasAutomaticRatios OrElse session.DisplayRows.Rows.Count <> 1 OrElse session.DisplayTotals.Rows.Count <> 1 Then
            Await Task.Run(Sub() session.ConfirmEntry())
            Return Nothing
        Else
            _twoTripEntry = session
            _twoTripAuthority = authority
            _twoTripUserNo = userNo
            StartInvoiceEntryGap()
            ' This runs after StartInvoiceEntryGap because it reads _entryGapOperation. With form
            ' CurrSar 15 and row CurrSar 0 it is True. A null row value gives False.
            _twoTripZeroPriceMismatch = _entryGapOperation IsNot Nothing AndAlso OBJ.ToDec(CurrSar.Text, Nothing) <> 0D AndAlso session.DisplayRows.Columns.Contains("CurrSar") AndAlso Not session.DisplayRows.Rows(0).IsNull("CurrSar") AndAlso OBJ.ToDec(session.DisplayRows.Rows(0)("CurrSar"), Nothing) = 0D
        End If

        Return ""
    End Function

    Private Async Function TryBeginTwoTripQuantityAsync(
                                                       lineID As Long,
                                                       mutations As IList(Of String),
                                                       history As VelratoUserHistoryBatchEntry,
                                                       Optional requiresStoreChange As Boolean = False) As Task(Of String)

        Dim session As SilaInvoiceLineEntrySession

        ' A non-positive line ID or a missing or empty mutation list returns Nothing before any
        ' header is read.
        If _twoTripEntry IsNot Nothing OrElse lineID <= 0 OrElse mutations Is Nothing OrElse mutations.Count = 0 Then
            Return Nothing
        End If

        Dim invoice As Long = CType(OBJ.ToDec(FatoraID.Text, Nothing), Long)
        Dim sheet = CType(DocumentType_Sheet, Long)
        Dim originalHeader = GetInvoiceOriginalHeader()
        If originalHeader Is Nothing Then
            Return Nothing
        End If

        Dim authority = SilaInvoiceDraftTools.CaptureHeaderWriter(OBJ.SQLconn.ConnectionString, originalHeader, CType(FormType_Number, Integer))
        ' The flag is set before HeaderWriteReadsSql runs, so it is in place when the validation
        ' SQL is built.
        If requiresStoreChange Then authority.RequireLineStoreChangePermission = True
        Dim userNo As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber
        Dim validationParameters = New List(Of SqlClient.SqlParameter)
        Dim validationTableCount As Integer
        Dim validationSql = authority.HeaderWriteReadsSql(userNo, validationParameters, validationTableCount)

        ' The display query selects only the edited line by IDNumber equality. A missing history
        ' entry leaves HistoryEntries as Nothing.
        Dim submission = New SilaInvoiceLineEntryRequest() With {
            .Invoice = invoice,
            .Sheet = sheet,
            .MutationStatements = mutations,
            .HistoryEntries = If(history IsNot Nothing, New List(Of VelratoUserHistoryBatchEntry) From {history}, Nothing),
            .DisplayStatements =
            {
             BuildFillGridQuery(" AND b.IDNumber=" & lineID.ToString(CultureInfo.InvariantCulture), "", invoice, CInt(sheet), False),
             BuildFillGridTotalsQuery("", invoice, CInt(sheet))
            },
            .ExcludeMarbleServices = False,
            .ValidationSql = validationSql,
            .ValidationParameters = validationParameters,
            .ValidationTableCount = validationTableCount,
            .KhazenaTreeID = CType(OBJ.ToDec(TreeID_Khazena.Text, Nothing), Long),
            .LineFixSql = BuildInvoiceLineDimensionFixSql()
        }

        _invoiceEntryWriteCount += 1
        Dim trace = Stopwatch.StartNew()
        Try
            session = Await OBJ.BeginInvoiceLineEntryAsync(submission)
        Catch blocked As SilaInvoiceLineEntryNotEligibleException
            Return Nothing
        Catch ex As Exception
            Return ex.GetBaseException.Message
        Finally
            TraceInvoiceEntryPhase("tripA", trace, "completed")
        End Try
        If EntryAbandoned() Then
            Task.Run(Sub() session.ConfirmEntry())
            Throw New OperationCanceledException
        End If

        If session.RatioRows.Rows.Count > 0 OrElse
           session.HasAutomaticRatios OrElse
           session.DisplayRows.Rows.Count <> 1 OrElse
           session.DisplayTotals.Rows.Count <> 1 Then
            Await Task.Run(Sub() session.ConfirmEntry())
            Return Nothing
        Else
            _twoTripEntry = session
            _twoTripAuthority = authority
            _twoTripUserNo = userNo
            ' Quantity edits never raise the price-mismatch flag. It is cleared so a value left by
            ' an earlier item entry does not carry over.
            _twoTripZeroPriceMismatch = False
            StartInvoiceEntryGap()
        End If

        Return ""
    End Function

End Class
