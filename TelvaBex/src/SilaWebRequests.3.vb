' Handles the web request queue and the JSON it carries. Parse checks the request envelope, and
' Allow, Amount, Id and Text check single fields, each rejecting bad input with a SilaWebRejection
' code and field name. ClassifyDocument finds a document in one of four families, runs the
' visibility and permission checks, then hands the level change to
' SilaDocumentClassificationChange. ProcessNext claims one pending request in a transaction, runs
' Execute, writes the outcome back to sila_web.Request and commits, and only then releases waiting
' documents. A failure after the claim goes to Fail.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Changes one document's classification level. Cheap envelope and level checks come first,
    ''' then the document row is loaded inside the caller's transaction. The change itself is given
    ''' the connection string rather than c and tx. The Outcome has NoSideEffects set, so
    ''' ProcessNextInScope writes no user history or origin record for it.
    ''' </summary>
    Private Shared Function ClassifyDocument(c As SqlConnection, tx As SqlTransaction,
                                             user As WebUser, row As DataRow, body As JObject,
                                             connectionString As String) As Outcome
        ' The empty path means a rejected property is reported by its bare name, for example
        ' "extra".
        Allow(body, "", ClassifyFields)
        If IsDesktopRow(row) Then
            Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
        End If
        ' Text returns "" for a missing family, so an absent or blank family falls through to the
        ' final Else branch and is rejected on "family". Lowercasing makes family matching
        ' case-insensitive.
        Dim family As String = Text(body, "family", 20, "family").ToLowerInvariant()
        Dim sheetID As Integer = Id(body, "sheet_id", "sheet_id", True)
        Dim documentID As Integer = Id(body, "document_id", "document_id", True)
        ' Id accepts "0" as a valid number, so this extra check is what turns document_id 0 into
        ' WEB_ID_REQUIRED.
        If documentID <= 0 OrElse sheetID <= 0 Then Throw New SilaWebRejection("WEB_ID_REQUIRED", "document_id")
        ' The level is checked before the feature switch, so a malformed level is reported even
        ' when labels are disabled.
        Dim requestedLevel As SilaDocumentClassificationLevel = ClassifyLevel(body)
        If Not SilaDocumentClassification.LabelEnabled() Then _
            Throw New SilaWebRejection("WEB_CLASSIFICATION_DISABLED", "level")

        ' The acting user is both the target permission ceiling and the change actor.
        Dim actorClearance As SilaDocumentClassificationLevel =
            SilaDocumentClassification.Clearance(Function(levelNo) user.Can(levelNo))
        Demand(user, "documents.classification.change", "kind")
        ' The comparison uses byte values. Requesting level 2 with a clearance of 1 gives 2 > 1,
        ' which is denied here before any document is read.
        If CByte(requestedLevel) > CByte(actorClearance) Then _
            Throw New SilaWebRejection("WEB_CLASSIFICATION_DENIED", "level")

        ' These are the defaults for the lock identity passed to the classification change. Only
        ' the journal branch overrides them.
        Dim lockFamily As String = family
        Dim lockID As Long = documentID
        Dim lockBranch As Long = sheetID
        Dim row2 As DataRow
        Dim kind As Integer
        Dim permission As String
        If lockFamily = LockFamilyInvoice Then
            ' Filtering on both FatoraID and DocumentType means an id that belongs to another
            ' sheet is reported as not found. The join to TblSheet supplies FormType.
            Dim invoices As DataTable = VelratoStoreRepository.Table(c, tx,
                "SELECT f.*,s.DocumentType AS FormType FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@d AND f.DocumentType=@s",
                "@d", documentID, "@s", sheetID)
            ' Exactly one row is required, and rows whose Del column is 1 are treated as absent.
            If invoices.Rows.Count <> 1 OrElse NumberOf(invoices.Rows(0), "Del") = 1D _
                Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
            row2 = invoices.Rows(0)
            ' The visibility checks run before the kind check, so a document the user cannot see
            ' is rejected on visibility first.
            DemandBranchVisible(c, tx, user, row2)
            DemandClassifiedLevel(user, row2)
            DemandInvoiceVisible(c, tx, user, row2)
            kind = Convert.ToInt32(NumberOf(row2, "FormType"))
            ' Invoice kinds 1, 2 and 3 are accepted, plus any kind listed in StockDocumentKinds.
            If kind <> 1 AndAlso kind <> 2 AndAlso kind <> 3 AndAlso
                Array.IndexOf(StockDocumentKinds, kind) < 0 Then _
                Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "document_id")
            ' The key may come back empty for an unmapped kind. That case is rejected after the
            ' sheet check.
            permission = SilaPermissionCatalog.DocumentPermissionKey(kind, "access")
        ElseIf lockFamily = LockFamilyReceipt Then
            Dim receipts As DataTable = VelratoStoreRepository.Table(c, tx,
                "SELECT e.*,s.DocumentType AS FormType FROM dbo.TblEsal e JOIN dbo.TblSheet s ON s.SheetID=e.DocumentType WHERE e.EsalID=@d AND e.DocumentType=@s",
                "@d", documentID, "@s", sheetID)
            If receipts.Rows.Count <> 1 OrElse NumberOf(receipts.Rows(0), "Del") = 1D _
                Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
            row2 = receipts.Rows(0)
            DemandBranchVisible(c, tx, user, row2)
            DemandClassifiedLevel(user, row2)
            kind = Convert.ToInt32(NumberOf(row2, "FormType"))
            ' Only receipt kinds 8, 9, 12, 19 and 20 are accepted. DemandReceiptVisible runs after
            ' this check because it needs the kind.
            If kind <> 8 AndAlso kind <> 9 AndAlso kind <> 12 _
                AndAlso kind <> 19 AndAlso kind <> 20 _
                Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "document_id")
            DemandReceiptVisible(c, tx, user, row2, kind)
            permission = SilaPermissionCatalog.ReceiptPermissionKey(kind, "access")
        ElseIf lockFamily = "journal" Then
            ' Deleted journal rows are excluded in SQL here, not afterwards as in the invoice and
            ' receipt branches.
            Dim journals As DataTable = VelratoStoreRepository.Table(c, tx,
                "SELECT n.*,s.DocumentType AS FormType FROM dbo.TblQaidNo n JOIN dbo.TblSheet s ON s.SheetID=n.DocumentType WHERE n.DocumentType=@s AND n.DocumentID=@d AND ISNULL(n.Del,0)<>1",
                "@s", sheetID, "@d", documentID)
            If journals.Rows.Count = 0 Then _
                Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
            ' More than one journal header for one sheet and document is raised as a plain
            ' exception, not a rejection.
            If journals.Rows.Count > 1 Then Throw New InvalidOperationException("WEB_JOURNAL_IDENTITY")
            row2 = journals.Rows(0)
            DemandBranchVisible(c, tx, user, row2)
            DemandClassifiedLevel(user, row2)
            kind = Convert.ToInt32(NumberOf(row2, "FormType"))
            If kind <> 11 Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "document_id")
            permission = "accounting.journal.access"
            ' A journal is locked and classified by its QaidID with branch 0, not by the document
            ' id and sheet from the request.
            lockID = Convert.ToInt64(NumberOf(row2, "QaidID"))
            lockBranch = 0
        ElseIf lockFamily = "financialtxn" Then
            ' The table's existence is checked first, so a database without it rejects the family
            ' instead of failing the query.
            If Not ObjectExists(c, tx, "dbo.TblFinancialTxn") _
                Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
            ' The LEFT JOIN with ISNULL gives HeaderHidden 0 when no tree row matches, so such a
            ' transaction counts as not hidden.
            Dim financial As DataTable = VelratoStoreRepository.Table(c, tx,
                "SELECT f.*,ISNULL(t.HideTree,0) AS HeaderHidden FROM dbo.TblFinancialTxn f LEFT JOIN dbo.TblTree t ON t.TreeID=f.HeaderTreeID WHERE f.DocumentType=@s AND f.FinancialTxnID=@d AND f.Del=0",
                "@s", sheetID, "@d", documentID)
            If financial.Rows.Count <> 1 Then _
                Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
            row2 = financial.Rows(0)
            DemandBranchVisible(c, tx, user, row2)
            DemandClassifiedLevel(user, row2)
            ' A hidden header is reported as not found to users who cannot see hidden accounts, so
            ' its existence is not revealed.
            If NumberOf(row2, "HeaderHidden") <> 0D AndAlso Not SeesHiddenAccounts(user) Then _
                Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
            kind = FinancialTxnKind
            permission = FinancialTxnKey("access")
        Else
            Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "family")
        End If
        ' The sheet check runs for every family, using the kind that was resolved above.
        Sheet(c, tx, user, sheetID, kind)
        If permission = "" Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
        Demand(user, permission, "kind")
        ' The document's SaveUser is the owner checked against the resource part of the permission
        ' key.
        DemandOwnerOrManager(user, Convert.ToInt64(NumberOf(row2, "SaveUser")), ResourceOf(permission))

        Dim identity As New VelratoDocumentClassificationIdentity(family, lockID, lockBranch)
        Dim result As VelratoDocumentClassificationChangeResult =
            SilaDocumentClassificationChange.Execute(connectionString, user.UserNo,
                actorClearance, identity, requestedLevel, "SilaWeb")
        ' A refused change is turned into a web code through ClassifyRefusalCode and reported on
        ' "level".
        If Not result.Ok Then Throw New SilaWebRejection(ClassifyRefusalCode(result.Code), "level")
        ' Families without a DocumentNo column give an empty document number.
        Dim number2 As String = Convert.ToString(If(row2.Table.Columns.Contains("DocumentNo"),
                                                    row2("DocumentNo"), ""), CultureInfo.InvariantCulture)
        ' The levels are written as integers, for example old_level 0 and level 2 after raising a
        ' document from 0 to 2.
        Dim resultObject As New JObject(
            New JProperty("family", family),
            New JProperty("level", CInt(CByte(result.StoredLevel))),
            New JProperty("old_level", CInt(CByte(result.OldLevel))),
            New JProperty("followers", result.FollowersChanged),
            New JProperty("message", result.Message))
        ' State "done" is set explicitly, so the queue stores it unchanged. Posted is also True.
        Return New Outcome With {.State = "done", .SheetID = sheetID,
                                  .DocumentID = documentID, .DocumentNo = number2,
                                  .Posted = True, .NoSideEffects = True,
                                  .ResultCode = "document.classify",
                                  .ResultJson = resultObject.ToString(Formatting.None)}
    End Function

    ''' <summary>
    ''' The level must be a JSON integer token, so "1" as a string is rejected. NumberStyles.None
    ''' also rejects signs, so -1 fails to parse, and only 0, 1 and 2 pass.
    ''' </summary>
    Private Shared Function ClassifyLevel(body As JObject) As SilaDocumentClassificationLevel
        Dim token As JToken = body("level")
        If token Is Nothing OrElse token.Type <> JTokenType.Integer Then _
            Throw New SilaWebRejection("WEB_CLASSIFICATION_INVALID", "level")
        Dim value As Integer
        If Not Integer.TryParse(token.ToString(), NumberStyles.None,
                                CultureInfo.InvariantCulture, value) OrElse
            value < 0 OrElse value > 2 Then Throw New SilaWebRejection("WEB_CLASSIFICATION_INVALID", "level")
        Return CType(CByte(value), SilaDocumentClassificationLevel)
    End Function

    ''' <summary>
    ''' Maps refusal codes from the classification change to web codes. Any unknown code becomes
    ''' ClassifyFailedCode.
    ''' </summary>
    Private Shared Function ClassifyRefusalCode(code As String) As String
        Select Case code
            Case "ARCHIVED" : Return ClassifyArchivedCode
            Case "NOT_FOUND" : Return "WEB_DOCUMENT_NOT_FOUND"
            Case "ABOVE_CLEARANCE" : Return "WEB_CLASSIFICATION_DENIED"
            Case "NO_PERMISSION" : Return "WEB_PERMISSION_DENIED"
            Case "BUSY" : Return ClassifyBusyCode
            Case "INVALID" : Return "WEB_CLASSIFICATION_INVALID"
            Case Else : Return ClassifyFailedCode
        End Select
    End Function

    ''' <summary>
    ''' The private constructor stops instances from being made; every member shown is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Reads one request envelope. Nesting is capped at depth 16, date-like strings stay strings,
    ''' and floats become Decimal. A repeated property name is an error instead of last-wins. Any
    ''' JsonException becomes WEB_INVALID_ENVELOPE with an empty field.
    ''' </summary>
    Public Shared Function Parse(payload As String) As JObject
        Try
            Using reader As New JsonTextReader(New StringReader(payload)) With
                {
                    .MaxDepth = 16,
                    .DateParseHandling = DateParseHandling.None,
                    .FloatParseHandling = FloatParseHandling.Decimal
                }
                Dim result As JObject = JObject.Load(reader,
                    New JsonLoadSettings With {.DuplicatePropertyNameHandling =
                                               DuplicatePropertyNameHandling.Error})
                ' A true result from Read means another token follows the object, as in "{}{}",
                ' and that is rejected.
                If reader.Read() Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "")
                ' version must be the JSON string "1". A numeric 1 fails the type test.
                If result("version") Is Nothing OrElse result("version").Type <> JTokenType.String OrElse
                    CStr(result("version")) <> "1" Then
                    Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "version")
                End If
                Return result
            End Using
        Catch ex As JsonException
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "")
        End Try
    End Function

    ''' <summary>
    ''' Rejects the first property whose name is not in names, reporting path plus that name.
    ''' Matching is case-sensitive, and Contains scans the sequence for each property.
    ''' </summary>
    Private Shared Sub Allow(j As JObject, path As String,
                             names As IEnumerable(Of String))
        Dim unknown As JProperty = j.Properties().
            FirstOrDefault(Function(p) Not names.Contains(p.Name))
        If unknown IsNot Nothing Then _
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path & unknown.Name)
    End Sub

    ''' <summary>
    ''' This overload lets callers pass allowed names inline. The DirectCast picks the IEnumerable
    ''' overload, so the call does not recurse.
    ''' </summary>
    Private Shared Sub Allow(j As JObject, path As String, ParamArray names As String())
        Allow(j, path, DirectCast(names, IEnumerable(Of String)))
    End Sub

    ''' <summary>
    ''' Reads a non-negative amount with at most three decimals. A missing or null amount gives 0
    ''' unless required is set. A string is parsed with AllowDecimalPoint only, so "-1", "1,000" and
    ''' " 5" are rejected.
    ''' </summary>
    Friend Shared Function Amount(j As JObject, name As String, field As String,
                                  Optional required As Boolean = True) As Decimal
        Dim token As JToken = j(name)
        If token Is Nothing OrElse token.Type = JTokenType.Null Then
            If required Then Throw New SilaWebRejection("WEB_AMOUNT_REQUIRED", field)
            Return 0D
        End If
        Dim value As Decimal
        If token.Type = JTokenType.String Then
            If Not Decimal.TryParse(CStr(token), NumberStyles.AllowDecimalPoint,
                                    CultureInfo.InvariantCulture, value) Then
                Throw New SilaWebRejection("WEB_AMOUNT_INVALID", field)
            End If
        ElseIf token.Type = JTokenType.Integer OrElse token.Type = JTokenType.Float Then
            value = token.Value(Of Decimal)()
        Else
            Throw New SilaWebRejection("WEB_AMOUNT_INVALID", field)
        End If
        ' Rounding to three places must leave the value unchanged. "12.345" passes, while
        ' "12.3456" rounds to 12.346 and is rejected. The ceiling is 999999999999.
        If value < 0D OrElse value <> Decimal.Round(value, 3) _
                OrElse value > 999999999999D Then _
            Throw New SilaWebRejection("WEB_AMOUNT_INVALID", field)
        Return value
    End Function

    ''' <summary>
    ''' Reads a non-negative Int32 id. A missing, null or empty-string token counts as absent,
    ''' giving 0 or WEB_ID_REQUIRED. NumberStyles.None allows digits only, so "-5", " 5" and values
    ''' above Int32.MaxValue are reported as WEB_ID_INVALID.
    ''' </summary>
    Friend Shared Function Id(j As JObject, name As String, field As String,
                              Optional required As Boolean = True) As Integer
        Dim token As JToken = j(name)
        If token Is Nothing OrElse token.Type = JTokenType.Null OrElse CStr(token) = "" Then
            If required Then Throw New SilaWebRejection("WEB_ID_REQUIRED", field)
            Return 0
        End If
        Dim value As Integer
        If Not Integer.TryParse(CStr(token), NumberStyles.None,
                                CultureInfo.InvariantCulture, value) OrElse value < 0 Then
            Throw New SilaWebRejection("WEB_ID_INVALID", field)
        End If
        Return value
    End Function

    ''' <summary>
    ''' The length is checked before trimming, so surrounding spaces count toward maxLength. Missing
    ''' or null returns "", and non-string tokens are rejected.
    ''' </summary>
    Private Shared Function Text(j As JObject, name As String, maxLength As Integer,
                                 field As String) As String
        Dim token As JToken = j(name)
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return ""
        If token.Type <> JTokenType.String OrElse CStr(token).Length > maxLength Then
            Throw New SilaWebRejection("WEB_TEXT_INVALID", field)
        End If
        Return CStr(token).Trim()
    End Function

    ''' <summary>
    ''' Convenience overload for callers that do not need the processed kind.
    ''' </summary>
    Public Shared Function ProcessNext(connectionString As String) As Boolean
        Dim ignored As String = ""
        Return ProcessNext(connectionString, ignored)
    End Function

    ''' <summary>
    ''' Runs one queue step inside a company service scope. ProgDr and ProgDt are copied from the
    ''' caller's context into the new scope first. The result is False when nothing was processed
    ''' and True when a request was handled, released or recorded as failed.
    ''' </summary>
    Public Shared Function ProcessNext(connectionString As String,
                                       ByRef processedKind As String) As Boolean
        processedKind = ""
        Dim result As Boolean
        Dim outerContext As SilaExecutionUserContext = SilaExecutionUserContext.Current
        Using SilaExecutionUserContext.BeginCompanyServiceScope()
            SilaExecutionUserContext.Current.ProgDr = outerContext.ProgDr
            SilaExecutionUserContext.Current.ProgDt = outerContext.ProgDt
            result = ProcessNextInScope(connectionString, processedKind, Nothing)
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Treats the four listed kinds and any kind starting with "shift." as cashier kinds. Nothing
    ''' gives False.
    ''' </summary>
    Friend Shared Function IsCashierKind(kind As String) As Boolean
        Select Case kind
            Case "sale.invoice", "sale.return", "receipt.collection",
                 "pos.preview"
                Return True
            Case Else
                Return kind IsNot Nothing AndAlso kind.StartsWith("shift.", StringComparison.Ordinal)
        End Select
    End Function

    ''' <summary>
    ''' Peeks at the next request without claiming it: UPDLOCK is removed and READPAST kept, so
    ''' locked rows are skipped. A run-pending probe is appended as a second result set.
    ''' RunPendingSeen is called only after the peek transaction has committed.
    ''' </summary>
    Private Shared Function NextIsManufacturingLifecycle(c As SqlConnection,
                                                         connectionString As String) As Boolean
        ' READ COMMITTED is sufficient for a single ordered peek.
        Dim pendingRun As Boolean = False
        Dim result As Boolean
        Using t As SqlTransaction = c.BeginTransaction(IsolationLevel.ReadCommitted)
            Dim set1 As New DataSet
            Using cmd As New SqlCommand(
                NextRequestSql.Replace("WITH(UPDLOCK,READPAST)", "WITH(READPAST)") &
                SilaBackdatedCostReplay.RunPendingProbeSql(), c, t)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(set1)
                End Using
            End Using
            Dim first As DataTable = set1.Tables(0)
            pendingRun = set1.Tables.Count > 1 AndAlso set1.Tables(1).Rows.Count > 0
            ' True only when the peek returned exactly one row and that row is a manufacturing
            ' lifecycle request.
            result = first.Rows.Count = 1 AndAlso IsManufacturingLifecycleRow(c, t, first.Rows(0))
            t.Commit()
        End Using
        If pendingRun Then SilaBackdatedCostReplay.RunPendingSeen(connectionString)
        Return result
    End Function

    ''' <summary>
    ''' A request is a manufacturing lifecycle request when its kind is invoice approve, delete or
    ''' cancel, its payload has a sheet_id that parses as a Long, and that sheet's DocumentType is
    ''' 14. A null or missing payload, or one that fails to parse, gives False.
    ''' </summary>
    Private Shared Function IsManufacturingLifecycleRow(c As SqlConnection,
                                                        tx As SqlTransaction,
                                                        row As DataRow) As Boolean
        Dim kind As String = Convert.ToString(row("Kind"), CultureInfo.InvariantCulture)
        If kind <> "invoice.approve" AndAlso
            kind <> "invoice.delete" AndAlso
            kind <> "invoice.cancel" _
            Then Return False
        If Not row.Table.Columns.Contains("Payload") OrElse IsDBNull(row("Payload")) _
            Then Return False
        Dim sheetID As Long
        Try
            Dim payload As JObject = JObject.Parse(
                Convert.ToString(row("Payload"), CultureInfo.InvariantCulture))
            If payload("sheet_id") Is Nothing OrElse Not Long.TryParse(
                Convert.ToString(payload("sheet_id"), CultureInfo.InvariantCulture),
                NumberStyles.Integer, CultureInfo.InvariantCulture, sheetID) _
                Then Return False
        Catch ex As JsonException
            Return False
        End Try
        Return CountOf(c, tx,
            "SELECT COUNT(*) FROM dbo.TblSheet WHERE SheetID=@s AND DocumentType=14",
            "@s", sheetID) = 1
    End Function

    ''' <summary>
    ''' Processes one claimed request. A manufacturing lifecycle request is claimed under
    ''' SERIALIZABLE, everything else under READ COMMITTED. Exceptions before a request id is read
    ''' are rethrown, and later ones are recorded through Fail.
    ''' </summary>
    Private Shared Function ProcessNextInScope(connectionString As String,
                                               ByRef processedKind As String,
                                               Optional desktopDevice As String = Nothing) As Boolean
        Dim requestID As Guid = Guid.Empty
        Dim attempts As Integer = 0
        Try
            Using c As New SqlConnection(connectionString)
                c.Open()
                ' Tracks whether this connection's isolation level was raised, so the Finally
                ' block knows to reset it.
                Dim serializable As Boolean = False
                ' The next-request peek runs in its own READ COMMITTED transaction.
                Dim manufacturingNext As Boolean =
                    desktopDevice Is Nothing AndAlso
                    NextIsManufacturingLifecycle(c, connectionString)
                Using scope As SilaBackdatedCostReplay.DeferScope =
                    SilaBackdatedCostReplay.DeferUntilCommit()
                    Try
                        Using t As SqlTransaction = c.BeginTransaction(If(manufacturingNext, IsolationLevel.Serializable, IsolationLevel.ReadCommitted))
                            serializable = manufacturingNext
                            Dim claimVisible As Boolean = False
                            ' On the manufacturing path READPAST is removed but UPDLOCK kept, so
                            ' the claim waits for a locked row instead of skipping past the row
                            ' just peeked. Desktop lanes use FillWithRunProbe, which also reports
                            ' whether a pending run is visible.
                            Dim claimRows As DataTable =
                                If(desktopDevice Is Nothing,
                                   VelratoStoreRepository.Table(c, t,
                                       If(manufacturingNext,
                                          NextRequestSql.Replace(
                                              "WITH(UPDLOCK,READPAST)",
                                              "WITH(UPDLOCK)"),
                                          LaneSql(desktopDevice))),
                                   SilaBackdatedCostReplay.FillWithRunProbe(
                                       c, t, LaneSql(desktopDevice), claimVisible))
                            ' An empty queue still counts as a lane touch. It commits, passes on a
                            ' pending run seen by the probe, and returns False.
                            If claimRows.Rows.Count = 0 Then
                                SilaBackdatedCostReplay.LaneTouched(connectionString)
                                t.Commit()
                                If claimVisible Then SilaBackdatedCostReplay.RunPendingSeen(connectionString)
                                Return False
                            End If
                            Dim rr As DataRow = claimRows.Rows(0)
                            ' A manufacturing lifecycle claim belongs to its own lane:
                            ' release it here instead of processing it.
                            If Not manufacturingNext AndAlso IsManufacturingLifecycleRow(c, t, rr) Then
                                t.Rollback()
                                Return True
                            End If
                            requestID = CType(rr("RequestID"), Guid)
                            attempts = CInt(rr("Attempts"))
                            processedKind = CStr(rr("Kind"))
                            ' These two kinds raise the open transaction to SERIALIZABLE after the
                            ' claim. Setting serializable makes the Finally block reset the
                            ' connection.
                            If processedKind = "financialtxn.approve" OrElse
                                    processedKind = "stock.jard" Then
                                VelratoStoreRepository.Exec(c, t,
                                    "SET TRANSACTION ISOLATION LEVEL SERIALIZABLE")
                                serializable = True
                            End If
                            Dim warmSettings As DataTable =
                                VelratoStoreRepository.Table(c, t,
                                                          SettingsSqlFor(c, t, rr))
                            Dim settingsRows As DataRowCollection =
                                warmSettings.Rows
                            ' With no settings row the transaction commits without updating the
                            ' request, and the call returns False.
                            If settingsRows.Count = 0 Then
                                t.Commit()
                                Return False
                            End If
                            Dim processed As Outcome =
                            Execute(c, t, rr, settingsRows(0), connectionString)
                            ' The stored state is processed.State when set, otherwise "done" for
                            ' posted and "awaiting_approval" for unposted outcomes. Error columns
                            ' are cleared, Attempts is incremented, and a QaidID of 0 is stored as
                            ' NULL.
                            VelratoStoreRepository.Exec(c, t,
                    "UPDATE sila_web.Request SET State=@st,ErrorCode=NULL,ErrorField=NULL,SheetID=@s,DocumentID=@d,DocumentNo=@n,QaidID=@q,Attempts=Attempts+1,ProcessedUtc=SYSUTCDATETIME() WHERE RequestID=@id",
                    "@st", If(processed.State <> "", processed.State,
                              If(processed.Posted, "done", "awaiting_approval")), "@s", processed.SheetID, "@d",
                    processed.DocumentID, "@n", processed.DocumentNo,
                    "@q", If(processed.QaidID > 0, CType(processed.QaidID, Object), DBNull.Value),
                    "@id", requestID)
                            ' ResultCode is written alone only when there is no JSON. Otherwise
                            ' the next statement writes both together.
                            If processed.ResultCode <> "" AndAlso processed.ResultJson = "" Then
                                VelratoStoreRepository.Exec(c, t,
                                    "UPDATE sila_web.Request SET ResultCode=@r WHERE RequestID=@id",
                                    "@r", processed.ResultCode, "@id", requestID)
                            End If
                            ' COL_LENGTH guards the update, and sp_executesql keeps the UPDATE
                            ' from being compiled when the ResultJson column does not exist. In
                            ' that case neither ResultCode nor ResultJson is stored.
                            If processed.ResultJson <> "" Then
                                VelratoStoreRepository.Exec(c, t,
                                    "IF COL_LENGTH(N'sila_web.Request',N'ResultJson') IS NOT NULL " &
                                    "EXEC sys.sp_executesql N'UPDATE sila_web.Request " &
                                    "SET ResultCode=@r,ResultJson=@j WHERE RequestID=@id'," &
                                    "N'@r varchar(60),@j nvarchar(max),@id uniqueidentifier'," &
                                    "@r=@r,@j=@j,@id=@id",
                                    "@r", If(processed.ResultCode <> "",
                                             CType(processed.ResultCode, Object), DBNull.Value),
                                    "@j", processed.ResultJson, "@id", requestID)
                            End If
                            ' Outcomes flagged NoSideEffects, such as classification, get no user
                            ' history or origin record.
                            If Not processed.NoSideEffects Then
                                WriteUserHistory(c, t, CLng(rr("UserNo")),
                                    processed, CStr(rr("Kind")))
                                RecordOrigin(c, t, CStr(rr("Kind")), processed,
                                    CLng(rr("UserNo")), requestID)
                            End If
                            ' Desktop rows record the lane touch and note the run on the defer
                            ' scope before commit.
                            If IsDesktopRow(rr) Then
                                SilaBackdatedCostReplay.LaneTouched(connectionString)
                                scope.NoteRun(c, t, connectionString)
                            End If
                            ' The transaction commits before the scope. The follow-up releases
                            ' after it use the connection string, so they run after the request's
                            ' changes are committed.
                            t.Commit()
                            scope.Commit()
                            ApproveArrivedDocument(connectionString, rr, requestID,
                                processed)
                            ReleaseStockWaiters(connectionString, rr, requestID,
                                processed)
                            ReleaseManufacturingWaiters(connectionString, rr, requestID, processed)
                        End Using
                    Finally
                        EndDesktopRequest()
                        ' Return the pooled connection to the default isolation level.
                        If serializable Then
                            Try
                                VelratoStoreRepository.Exec(c, Nothing,
                                    "SET TRANSACTION ISOLATION LEVEL READ COMMITTED")
                            Catch resetEx As Exception
                                SqlConnection.ClearPool(c)
                                Trace.WriteLine("Web approval isolation reset failed: " & resetEx.GetType().Name)
                            End Try
                        End If
                    End Try
                End Using
            End Using
        Catch ex As Exception
            ' Without a request id nothing was claimed, so the error goes to the caller. Otherwise
            ' Fail receives the Attempts value read at claim time, and the method still returns
            ' True.
            If requestID = Guid.Empty Then Throw
            Fail(connectionString, requestID, attempts, ex)
        End Try
        Return True
    End Function

End Class
