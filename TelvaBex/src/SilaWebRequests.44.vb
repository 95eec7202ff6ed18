' Builds two side-by-side views of one document: the version stored in the company database and
' the version a branch's queued offline request proposes. It also supplies helpers for applying
' such branch document requests. ReadBranchDocComparison loads the request row and routes it by
' kind and document family. Invoices take the path inside it, receipts, journals and financial
' transactions go to BranchDocComparisonOther, and work-order deletions go to WorkOrderComparison;
' each path fills Section/Field/Value tables through AddComparison. CaptionComparison then turns
' id values into display names and field codes and sections into captions, and ComparisonCleared
' withholds company data when the actor's clearance is below the document's classification.
' BranchDocOtherKey, BranchDocOtherHeader, BranchDocKey and BranchDocNeededRights locate, lock and
' work out the rights needed for receipt, journal and financial-transaction documents.
Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Returns False on a missing actor, no view right, a missing request, an unsupported kind,
    ''' insufficient clearance or a failed delegated comparison, and True otherwise. Company rows
    ''' list every mapped stored column, while branch rows list only fields the edit body carries,
    ''' so rows pair by Section and Field, not by position.
    ''' </summary>
    Public Shared Function ReadBranchDocComparison(connectionString As String, requestId As Guid,
                                                   ByRef company As DataTable, ByRef branch As DataTable,
                                                   Optional actor As Long = -1) As Boolean
        ' Both output tables are created before any early return, so callers always receive
        ' non-Nothing tables, empty when the function returns False early.
        company = NewComparisonTable()
        branch = NewComparisonTable()
        ' The default actor of -1 means no caller identity; any negative value is refused before
        ' the sync-center service is constructed.
        If actor < 0 OrElse New SilaWebSyncCenterService(connectionString, actor).CanView() = False Then Return False
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Dim request = VelratoStoreRepository.Table(connection, Nothing,
                "SELECT Kind,Payload,LocalDate,ISNULL(SheetID,0) SheetID,ISNULL(DocumentID,0) DocumentID FROM sila_web.Request WHERE RequestID=@id",
                "@id", requestId)
            ' A missing request, or a RequestID matching more than one row, yields False.
            If request.Rows.Count <> 1 Then Return False
            Dim reqKind = Convert.ToString(request.Rows(0)("Kind"), CultureInfo.InvariantCulture)
            ' Work-order deletions are compared through WorkOrderComparison on the company table
            ' only; the branch table stays empty and is not captioned.
            If reqKind = "workorder.delete" Then
                Dim workOrderOk = WorkOrderComparison(connection,
                                                      Convert.ToString(request.Rows(0)("Payload"), CultureInfo.InvariantCulture), company)
                If workOrderOk Then CaptionComparison(connection, company)
                Return workOrderOk
            End If
            ' Any kind other than the branch document edit and delete kinds is rejected here.
            If reqKind <> BranchDocEditKind AndAlso reqKind <> BranchDocDeleteKind Then Return False
            Dim envelope = Parse(Convert.ToString(request.Rows(0)("Payload"), CultureInfo.InvariantCulture))
            ' A payload without a family is treated as "F", the invoice path below; for E, Q and T
            ' only the first character is passed on.
            Dim docFamily = If(envelope("family") Is Nothing, "F", CStr(envelope("family")))
            If docFamily = "E" OrElse docFamily = "Q" OrElse docFamily = "T" Then
                Dim otherOk = BranchDocComparisonOther(connection, connectionString, actor, requestId, envelope, reqKind, docFamily(0), company, branch)
                If otherOk Then
                    CaptionComparison(connection, company)
                    CaptionComparison(connection, branch)
                End If
                Return otherOk
            End If
            ' The key comes from the envelope's company_key when present; otherwise it starts at 0
            ' and the request's own DocumentID and SheetID are tried next.
            Dim key = If(Present(envelope, "company_key"), Id(envelope, "company_key", "company_key", False), 0L)
            ' Fallback bridge: the request's DocumentID matches TblFatora.FatoraID and its SheetID
            ' matches DocumentType, taking the lowest IDNumber when several headers match. A NULL
            ' result leaves key at 0.
            If key <= 0L AndAlso CLng(NumberOf(request.Rows(0), "DocumentID")) > 0 Then
                Dim bridge = VelratoStoreRepository.Scalar(connection, Nothing,
                    "SELECT TOP(1) IDNumber FROM dbo.TblFatora WHERE FatoraID=@d AND DocumentType=@s ORDER BY IDNumber",
                    "@d", request.Rows(0)("DocumentID"), "@s", request.Rows(0)("SheetID"))
                If bridge IsNot Nothing AndAlso Not IsDBNull(bridge) Then key = Convert.ToInt64(bridge, CultureInfo.InvariantCulture)
            End If
            ' With no key, or without exactly one matching header, the company table stays empty
            ' yet the function still returns True, so the caller sees only the branch side.
            If key > 0 Then
                Dim header = VelratoStoreRepository.Table(connection, Nothing,
                    "SELECT * FROM dbo.TblFatora WHERE IDNumber=@k", "@k", key)
                If header.Rows.Count = 1 Then
                    Dim row = header.Rows(0)
                    ' Clearance is checked before any row is added; on failure company is cleared
                    ' and False returned, with branch still empty at this point.
                    If Not ComparisonCleared(connection, connectionString, actor, row) Then
                        company.Clear()
                        Return False
                    End If
                    ' Values go in raw; id fields such as account_id and store_id are turned into
                    ' names later by CaptionComparison, which keys on these exact field codes.
                    AddComparison(company, "header", "date", row("DocumentDate"))
                    AddComparison(company, "header", "number", row("DocumentNo"))
                    AddComparison(company, "header", "account_id", row("TreeID"))
                    AddComparison(company, "header", "store_id", row("StoreID"))
                    AddComparison(company, "header", "currency_id", row("CurrID"))
                    AddComparison(company, "header", "rate", row("CurrSarf"))
                    AddComparison(company, "header", "discount", row("CurrFatoraAlkhasm"))
                    AddComparison(company, "header", "note", row("FatoraNote"))
                    AddComparison(company, "header", "total", row("CurrFatoraTotal"))
                    AddComparison(company, "header", "deleted", row("Del"))
                    Dim index = 0
                    For Each line As DataRow In VelratoStoreRepository.Table(connection, Nothing,
                        "SELECT * FROM dbo.TblFatoraHaraka WHERE FatoraID=@d AND DocumentType=@s AND ISNULL(HideRow,0)=0 ORDER BY IDNumber",
                        "@d", row("FatoraID"), "@s", row("DocumentType")).Rows
                        index += 1
                        Dim sectionName = "line " & index.ToString(CultureInfo.InvariantCulture)
                        AddComparison(company, sectionName, "item_id", line("ItemID"))
                        AddComparison(company, sectionName, "unit_id", line("UnitID"))
                        AddComparison(company, sectionName, "quantity", line("FatoraKmia"))
                        AddComparison(company, sectionName, "price", line("Sar"))
                        AddComparison(company, sectionName, "note", line("Note"))
                    Next
                End If
            End If
            ' Only edits carry a proposed body, so for deletions the branch table stays empty; a
            ' body that is not a JSON object is treated as no body.
            If reqKind = BranchDocEditKind AndAlso envelope("body") IsNot Nothing AndAlso TypeOf envelope("body") Is JObject Then
                Dim body = DirectCast(envelope("body"), JObject)
                ' The branch date comes from the request's LocalDate column rather than the
                ' payload, formatted yyyy-MM-dd; NULL gives an empty value.
                AddComparison(branch, "header", "date", If(IsDBNull(request.Rows(0)("LocalDate")),
                                                           "", Convert.ToDateTime(request.Rows(0)("LocalDate"), CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)))
                AddComparison(branch, "header", "number", If(envelope("number") Is Nothing, "", CStr(envelope("number"))))
                ' Unlike the company side, an absent body field adds no row at all, so the two
                ' tables can differ in row count.
                For Each bodyCode In New String() {"account_id", "store_id", "currency_id", "rate", "discount", "note"}
                    If body(bodyCode) IsNot Nothing Then AddComparison(branch, "header", bodyCode, CStr(body(bodyCode)))
                Next
                Dim linePosition = 0
                ' A missing or non-array lines value becomes an empty array; non-object elements
                ' are skipped without advancing linePosition, so numbering counts only object
                ' entries.
                For Each bodyLine In If(TryCast(body("lines"), JArray), New JArray()).OfType(Of JObject)()
                    linePosition += 1
                    Dim lineSection = "line " & linePosition.ToString(CultureInfo.InvariantCulture)
                    For Each bodyCode In New String() {"item_id", "unit_id", "quantity", "price", "note"}
                        If bodyLine(bodyCode) IsNot Nothing Then AddComparison(branch, lineSection, bodyCode, CStr(bodyLine(bodyCode)))
                    Next
                Next
            End If
            ' Captioning runs last because it overwrites Field codes with captions, after which no
            ' code-based lookup in it would match.
            CaptionComparison(connection, company)
            CaptionComparison(connection, branch)
            Return True
        End Using
    End Function

    ''' <summary>
    ''' For each row, a field code that has a name query in ComparisonNameSql and a value that is a
    ''' positive whole number gets that value replaced by the trimmed name the query returns. The
    ''' code is then replaced by its caption and the section by an Arabic label.
    ''' </summary>
    Private Shared Sub CaptionComparison(c As SqlConnection, t As DataTable)
        For Each row As DataRow In t.Rows
            Dim code = Convert.ToString(row("Field"), CultureInfo.InvariantCulture)
            Dim sql As String = Nothing
            Dim sourceId As Long
            ' NumberStyles.Integer rejects decimals and separators, so values like "12.0", "", "0"
            ' or negative ids are left raw and no query runs.
            If ComparisonNameSql.TryGetValue(code, sql) AndAlso Long.TryParse(Convert.ToString(row("Value"), CultureInfo.InvariantCulture), NumberStyles.Integer, CultureInfo.InvariantCulture, sourceId) AndAlso sourceId > 0 Then
                Dim display = VelratoStoreRepository.Scalar(c, Nothing, sql, "@v", sourceId)
                ' When the lookup finds no row or returns NULL, the raw id stays in place.
                If display IsNot Nothing AndAlso Not IsDBNull(display) Then
                    Dim displayText = Convert.ToString(display, CultureInfo.InvariantCulture).Trim()
                    row("Value") = displayText
                End If
            End If
            ' The name lookup above needs the original code, so the caption swap must come after
            ' it; codes without a caption keep their raw text.
            Dim caption As String = Nothing
            If ComparisonCaptions.TryGetValue(code, caption) Then row("Field") = caption
            Dim area = Convert.ToString(row("Section"), CultureInfo.InvariantCulture)
            If area = "header" Then
                row("Section") = "رأس المستند"
            ElseIf area.StartsWith("line ", StringComparison.Ordinal) Then
                row("Section") = "السطر " & area.Substring(5)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Every comparison table has the same three string columns, so AddComparison can add rows
    ''' positionally as section, field, value.
    ''' </summary>
    Private Shared Function NewComparisonTable() As DataTable
        Dim table As New DataTable("comparison")
        table.Columns.Add("Section", GetType(String))
        table.Columns.Add("Field", GetType(String))
        table.Columns.Add("Value", GetType(String))
        Return table
    End Function

    Private Shared Sub AddComparison(t As DataTable, section As String, field As String, value As Object)
        ' Nothing and DBNull both become an empty string; other values use invariant formatting
        ' and are trimmed, so a stored NULL and a missing branch value both show as empty.
        Dim formatted = If(value Is Nothing OrElse IsDBNull(value), "", Convert.ToString(value, CultureInfo.InvariantCulture)).Trim()
        t.Rows.Add(section, field, formatted)
    End Sub

    ''' <summary>
    ''' A missing result gives a generic financial-transaction rejection code with an empty message;
    ''' otherwise FinancialTxnRejection builds it from the result.
    ''' </summary>
    Private Shared Function BranchDocVoucherFail(result As SilaFinancialTxnResult) As SilaWebRejection
        Return If(result Is Nothing,
                  New SilaWebRejection("WEB_FINANCIALTXN_REJECTED", ""),
                  FinancialTxnRejection(result))
    End Function

    Private Shared Sub BranchDocHistory(c As SqlConnection, tx As SqlTransaction, user As WebUser,
                                        sheetId As Integer, documentId As Integer, documentNo As String,
                                        sheetName As String, title As String, verb As String)
        ' The description joins the verb and the bracketed sheet name and document number. It adds
        ' an Arabic phrase marking the change as made from the branch after a lost connection,
        ' then the server's local time as yyyy-MM-dd HH:mm:ss.
        Dim wasf = verb & " [ " & sheetName & " ] رقم: [ " & documentNo & " ]  من الفرع بعد انقطاع الاتصال، عند الساعة:  " & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "  "
        ' The caller's connection and transaction are passed through so the history entry belongs
        ' to the same unit of work as the document change; documentId fills both DocumentID and
        ' HistoryDocumentID.
        WriteUserHistory(c, tx, user.UserNo,
                         New Outcome() With {
                             .SheetID = sheetId,
                             .DocumentID = documentId,
                             .DocumentNo = documentNo,
                             .HistoryText = title,
                             .HistoryWasf = wasf,
                             .HistoryDocumentID = documentId
                         }, "")
    End Sub

    ''' <summary>
    ''' Returns True without loading the actor when the header has no DocumentClassification column,
    ''' labels are disabled, or the level is Normal. Only otherwise is the user loaded and the level
    ''' checked against the clearance their permissions grant.
    ''' </summary>
    Private Shared Function ComparisonCleared(c As SqlConnection, connectionString As String,
                                              actor As Long, header As DataRow) As Boolean
        If Not header.Table.Columns.Contains("DocumentClassification") Then Return True
        If Not SilaDocumentClassification.LabelEnabled() Then Return True
        Dim level = SilaDocumentClassification.Parse(header("DocumentClassification"))
        If level = SilaDocumentClassificationLevel.Normal Then Return True
        Dim user = LoadUser(c, Nothing, actor, connectionString, False)
        ' A document passes when its level is at or below the clearance derived from the actor's
        ' permissions, relying on levels being ordered.
        Return level <= SilaDocumentClassification.Clearance(Function(permission As String) user.Can(permission))
    End Function

    ''' <summary>
    ''' Fills company from a receipt (E), journal (Q) or financial transaction (T) and branch from
    ''' the edit body. Returns False only when the request row is missing or clearance fails.
    ''' </summary>
    Private Shared Function BranchDocComparisonOther(c As SqlConnection, connectionString As String,
                                                     actor As Long, requestId As Guid, envelope As JObject,
                                                     kind As String, family As Char,
                                                     company As DataTable, branch As DataTable) As Boolean
        ' When ObjectExists reports no financial transaction table, T requests return True with
        ' both tables empty rather than failing.
        If family = "T"c AndAlso Not ObjectExists(c, Nothing, "dbo.TblFinancialTxn") Then Return True
        ' The request is re-read with every column because BranchDocOtherKey needs its
        ' OfflineDevice value.
        Dim request = VelratoStoreRepository.Table(c, Nothing,
            "SELECT * FROM sila_web.Request WHERE RequestID=@id", "@id", requestId)
        If request.Rows.Count <> 1 Then Return False
        Dim facts = New BranchDocFacts() With {
            .Family = family,
            .CompanyKey = If(Present(envelope, "company_key"), Id(envelope, "company_key", "company_key", False), 0L),
            .OriginRef = If(Present(envelope, "origin_ref"), Text(envelope, "origin_ref", 40, "origin_ref"), "")
        }
        ' The envelope's company key wins, then an earlier desktop request with the same offline
        ' reference; 0 means nothing was found and leaves company empty.
        Dim key = BranchDocOtherKey(c, Nothing, request.Rows(0), facts)
        If key > 0 Then
            Dim headerSql As String
            Select Case family
                Case "Q"c : headerSql = "SELECT * FROM dbo.TblQaidNo WHERE QaidID=@k"
                Case "E"c : headerSql = "SELECT * FROM dbo.TblEsal WHERE IDNumber=@k"
                Case Else : headerSql = "SELECT * FROM dbo.TblFinancialTxn WHERE IDNumber=@k"
            End Select
            Dim header = VelratoStoreRepository.Table(c, Nothing, headerSql, "@k", key)
            If header.Rows.Count = 1 Then
                Dim row = header.Rows(0)
                If Not ComparisonCleared(c, connectionString, actor, row) Then
                    company.Clear()
                    Return False
                End If
                AddComparison(company, "header", "date", row("DocumentDate"))
                AddComparison(company, "header", "number", row("DocumentNo"))
                ' qaidKey selects the journal whose lines are listed below: a journal uses its own
                ' key, a financial transaction its linked QaidID, and a receipt stays at 0 so no
                ' lines are listed.
                Dim qaidKey = 0L
                If family = "E"c Then
                    AddComparison(company, "header", "debit_account", row("TreeID_ma"))
                    AddComparison(company, "header", "credit_account", row("TreeID_da"))
                    ' Amount prefers CurrEsalAlQema when that column exists and is not NULL, then
                    ' CurrEsalAlQema_ma when that column exists; otherwise an empty value is
                    ' added.
                    AddComparison(company, "header", "amount", If(row.Table.Columns.Contains("CurrEsalAlQema") AndAlso Not IsDBNull(row("CurrEsalAlQema")), row("CurrEsalAlQema"), If(row.Table.Columns.Contains("CurrEsalAlQema_ma"), row("CurrEsalAlQema_ma"), Nothing)))
                    If row.Table.Columns.Contains("CurrEsalAlkhasm") Then AddComparison(company, "header", "discount", row("CurrEsalAlkhasm"))
                    AddComparison(company, "header", "currency_id", If(row.Table.Columns.Contains("CurrID"), row("CurrID"), Nothing))
                    AddComparison(company, "header", "note", row("EsalNote"))
                    AddComparison(company, "header", "deleted", row("Del"))
                ElseIf family = "Q"c Then
                    qaidKey = key
                    AddComparison(company, "header", "note", row("QaidNote"))
                    AddComparison(company, "header", "deleted", row("Del"))
                Else
                    qaidKey = CLng(NumberOf(row, "QaidID"))
                    AddComparison(company, "header", "header_account", row("HeaderTreeID"))
                    AddComparison(company, "header", "currency_id", row("CurrID"))
                    AddComparison(company, "header", "note", row("Note"))
                    AddComparison(company, "header", "deleted", row("Del"))
                End If
                ' Journal lines skip deleted rows and are numbered from 1 in IDNumber order,
                ' pairing by position with the branch body's lines.
                If qaidKey > 0 Then
                    Dim index = 0
                    For Each line As DataRow In VelratoStoreRepository.Table(c, Nothing,
                        "SELECT TreeID,ma,da,Note FROM dbo.TblQaid WHERE QaidID=@q AND ISNULL(Del,0)=0 ORDER BY IDNumber",
                        "@q", qaidKey).Rows
                        index += 1
                        Dim sectionName = "line " & index.ToString(CultureInfo.InvariantCulture)
                        AddComparison(company, sectionName, "account_id", line("TreeID"))
                        AddComparison(company, sectionName, "debit", line("ma"))
                        AddComparison(company, sectionName, "credit", line("da"))
                        AddComparison(company, sectionName, "note", line("Note"))
                    Next
                End If
            End If
        End If
        If kind = BranchDocEditKind AndAlso envelope("body") IsNot Nothing AndAlso TypeOf envelope("body") Is JObject Then
            Dim body = DirectCast(envelope("body"), JObject)
            AddComparison(branch, "header", "date", If(IsDBNull(request.Rows(0)("LocalDate")), "",
                Convert.ToDateTime(request.Rows(0)("LocalDate"), CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)))
            AddComparison(branch, "header", "number", If(envelope("number") Is Nothing, "", CStr(envelope("number"))))
            If family = "E"c Then
                ' doc_type defaults to 0 when absent; only the value 9 changes the flat-body
                ' debit/credit mapping below.
                Dim docType = If(envelope("doc_type") Is Nothing, 0, CInt(envelope("doc_type")))
                ' A body with a debit object carries both sides explicitly; the amount comes from
                ' debit and falls back to credit when debit has none.
                If body("debit") IsNot Nothing AndAlso TypeOf body("debit") Is JObject Then
                    Dim debit = DirectCast(body("debit"), JObject)
                    Dim credit = DirectCast(body("credit"), JObject)
                    AddComparison(branch, "header", "debit_account", If(debit("account_id") Is Nothing, "", CStr(debit("account_id"))))
                    AddComparison(branch, "header", "credit_account", If(credit("account_id") Is Nothing, "", CStr(credit("account_id"))))
                    AddComparison(branch, "header", "amount", If(debit("amount") Is Nothing, If(credit("amount") Is Nothing, "", CStr(credit("amount"))), CStr(debit("amount"))))
                Else
                    Dim accountValue = If(body("account_id") Is Nothing, "", CStr(body("account_id")))
                    Dim cashboxValue = If(body("cashbox_id") Is Nothing, "", CStr(body("cashbox_id")))
                    ' Flat bodies map by document type: with doc_type 9 the account is debited and
                    ' the cashbox credited, and with any other value, e.g. 0, the cashbox is
                    ' debited and the account credited.
                    AddComparison(branch, "header", "debit_account", If(docType = 9, accountValue, cashboxValue))
                    AddComparison(branch, "header", "credit_account", If(docType = 9, cashboxValue, accountValue))
                    AddComparison(branch, "header", "amount", If(body("amount") Is Nothing, "", CStr(body("amount"))))
                    If body("discount") IsNot Nothing Then AddComparison(branch, "header", "discount", CStr(body("discount")))
                End If
                If body("currency_id") IsNot Nothing Then AddComparison(branch, "header", "currency_id", CStr(body("currency_id")))
            ElseIf family = "T"c Then
                If body("header_account_id") IsNot Nothing Then AddComparison(branch, "header", "header_account", CStr(body("header_account_id")))
                If body("currency_id") IsNot Nothing Then AddComparison(branch, "header", "currency_id", CStr(body("currency_id")))
            End If
            If body("note") IsNot Nothing Then AddComparison(branch, "header", "note", CStr(body("note")))
            Dim linePosition = 0
            ' Lines are read for every family, so a receipt body with lines adds branch line rows
            ' that have no company counterpart.
            For Each bodyLine In If(TryCast(body("lines"), JArray), New JArray()).OfType(Of JObject)()
                linePosition += 1
                Dim lineSection = "line " & linePosition.ToString(CultureInfo.InvariantCulture)
                If bodyLine("account_id") IsNot Nothing Then AddComparison(branch, lineSection, "account_id", CStr(bodyLine("account_id")))
                If bodyLine("debit") IsNot Nothing Then AddComparison(branch, lineSection, "debit", CStr(bodyLine("debit")))
                If bodyLine("credit") IsNot Nothing Then AddComparison(branch, lineSection, "credit", CStr(bodyLine("credit")))
                If bodyLine("note") IsNot Nothing Then AddComparison(branch, lineSection, "note", CStr(bodyLine("note")))
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reads the header inside the caller's transaction with UPDLOCK and HOLDLOCK on the document
    ''' table, keeping the row locked against concurrent updates until that transaction ends. Each
    ''' query adds FormType from TblSheet. Receipts and transactions add QaidDon from their journal,
    ''' defaulting to 0 when none is linked, and transactions add HeaderHidden from the header
    ''' account. Returns Nothing unless exactly one row matches.
    ''' </summary>
    Private Shared Function BranchDocOtherHeader(c As SqlConnection, tx As SqlTransaction, family As Char,
                                                 key As Long) As DataRow
        Dim sql As String
        Select Case family
            Case "E"c
                sql = "SELECT e.*,s.DocumentType AS FormType,ISNULL(q.QaidDon,0) AS QaidDon FROM dbo.TblEsal e " &
                      "WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblSheet s ON s.SheetID=e.DocumentType " &
                      "LEFT JOIN dbo.TblQaidNo q ON q.QaidID=e.QaidID WHERE e.IDNumber=@k"
            Case "Q"c
                sql = "SELECT n.*,s.DocumentType AS FormType FROM dbo.TblQaidNo n " &
                      "WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblSheet s ON s.SheetID=n.DocumentType WHERE n.QaidID=@k"
            Case Else
                sql = "SELECT f.*,s.DocumentType AS FormType,ISNULL(n.QaidDon,0) AS QaidDon,ISNULL(t.HideTree,0) AS HeaderHidden FROM dbo.TblFinancialTxn f " &
                      "WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType LEFT JOIN dbo.TblQaidNo n ON n.QaidID=f.QaidID " &
                      "LEFT JOIN dbo.TblTree t ON t.TreeID=f.HeaderTreeID WHERE f.IDNumber=@k"
        End Select
        Dim t = VelratoStoreRepository.Table(c, tx, sql, "@k", key)
        If t.Rows.Count <> 1 Then Return Nothing
        Return t.Rows(0)
    End Function

    Private Shared Function BranchDocOtherKey(c As SqlConnection, tx As SqlTransaction, row As DataRow,
                                              facts As BranchDocFacts) As Long
        ' An explicit company key wins; with neither a key nor an origin reference the result is
        ' 0.
        If facts.CompanyKey > 0 Then Return facts.CompanyKey
        If facts.OriginRef = "" Then Return 0
        ' Finds the most recently processed desktop request from the same offline device and
        ' offline reference. It must be done or awaiting_approval, carry a document id, and not be
        ' of a desktop.* or branch.doc.* kind.
        Dim echo = VelratoStoreRepository.Table(c, tx,
            "SELECT TOP(1) ISNULL(SheetID,0) SheetID,ISNULL(DocumentID,0) DocumentID FROM sila_web.Request " &
            "WHERE Origin='desktop' AND OfflineDevice=@d AND OfflineRef=@r AND State IN('done','awaiting_approval') " &
            "AND ISNULL(DocumentID,0)>0 AND Kind NOT LIKE 'desktop.%' AND Kind NOT LIKE 'branch.doc.%' " &
            "ORDER BY ProcessedUtc DESC", "@d", Convert.ToString(row("OfflineDevice"), CultureInfo.InvariantCulture),
            "@r", facts.OriginRef)
        If echo.Rows.Count = 0 Then Return 0
        Dim locator As String
        ' The echoed DocumentID and SheetID are matched per family against EsalID, the journal's
        ' DocumentID or FinancialTxnID, together with DocumentType. The lowest id wins when
        ' several match, and NULL or no row gives 0.
        Select Case facts.Family
            Case "E"c : locator = "SELECT TOP(1) IDNumber FROM dbo.TblEsal WHERE EsalID=@d AND DocumentType=@s ORDER BY IDNumber"
            Case "Q"c : locator = "SELECT TOP(1) QaidID FROM dbo.TblQaidNo WHERE DocumentID=@d AND DocumentType=@s ORDER BY QaidID"
            Case Else : locator = "SELECT TOP(1) IDNumber FROM dbo.TblFinancialTxn WHERE FinancialTxnID=@d AND DocumentType=@s ORDER BY IDNumber"
        End Select
        Dim bridge = VelratoStoreRepository.Scalar(c, tx, locator, "@d", echo.Rows(0)("DocumentID"), "@s", echo.Rows(0)("SheetID"))
        Return If(bridge Is Nothing OrElse IsDBNull(bridge), 0L,
                  Convert.ToInt64(bridge, CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Receipts defer to the receipt catalog by kind, and financial transactions to FinancialTxnKey
    ''' with the action trimmed and lowercased. Journals build "accounting.journal." plus the
    ''' normalised action, e.g. "EditDraft" becomes "accounting.journal.editdraft", or "" when the
    ''' catalog lacks that key.
    ''' </summary>
    Private Shared Function BranchDocKey(family As Char, kind As Integer, action As String) As String
        Select Case family
            Case "E"c : Return SilaPermissionCatalog.ReceiptPermissionKey(kind, action)
            Case "Q"c : Return If(SilaPermissionCatalog.Find("accounting.journal." & action.Trim().ToLowerInvariant()) IsNot Nothing, "accounting.journal." & action.Trim().ToLowerInvariant(), "")
            Case Else : Return FinancialTxnKey(action.Trim().ToLowerInvariant())
        End Select
    End Function

    ''' <summary>
    ''' Financial transactions always start with the access key; a deletion then needs only the
    ''' delete key. Otherwise cancel is added unless the document is waiting, then the EditDraft key
    ''' or, when that maps to "", the edit key, then approve when posting is wanted. Example: a Q
    ''' edit, not waiting, with wantsPost gives cancel, editdraft, approve.
    ''' </summary>
    Private Shared Function BranchDocNeededRights(family As Char, kind As Integer,
                                                  deleting As Boolean, waiting As Boolean,
                                                  wantsPost As Boolean) As List(Of String)
        Dim needed As New List(Of String)
        If family = "T"c Then needed.Add(FinancialTxnKey("access"))
        If deleting Then
            needed.Add(BranchDocKey(family, kind, "delete"))
            ' Returning here keeps deletions from also requiring cancel, edit or approve rights.
            Return needed
        End If
        If Not waiting Then needed.Add(BranchDocKey(family, kind, "cancel"))
        Dim editKey = BranchDocKey(family, kind, "EditDraft")
        needed.Add(If(editKey <> "", editKey, BranchDocKey(family, kind, "edit")))
        If wantsPost Then needed.Add(BranchDocKey(family, kind, "approve"))
        Return needed
    End Function

End Class
