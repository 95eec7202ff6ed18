' Turns entity suggestions into Telegram inline keyboards and copies a processing result into the
' outgoing Telegram reply. BuildPicker makes one button per usable option plus an end-pick button,
' and every piece of callback data is checked against Telegram's 64-byte UTF-8 limit before a
' button is made. Account-like options take their label from a TblTree/ViewTree lookup when it
' returns a row; other options use a code plus a shortened name. VelratoTelegramResponseBuilder is
' separate from the picker and only maps result fields onto a TelegramResponse.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Telegram.Bot.Types.ReplyMarkups

''' <summary>
''' Carries the text, keyboard markup and pending plan session produced for one suggestion reply;
''' the defaults leave the text empty and the rest Nothing.
''' </summary>
Public Class VelratoSuggestionBuildResult
    Public Property MessageText As String = ""
    Public Property ReplyMarkup As Object = Nothing
    Public Property PendingSession As SilaPendingPlanSession = Nothing
End Class

Public NotInheritable Class VelratoTelegramInlinePicker
    ''' <summary>
    ''' Telegram accepts callback_data of 1 to 64 bytes, counted in UTF-8 and not in characters.
    ''' </summary>
    Private Const MaxTelegramCallbackDataBytes As Integer = 64

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Callback data takes the form "pick|session|type|id". Options that are Nothing or have an
    ''' EntityId of zero or less get no button. Returns Nothing when options is Nothing or when no
    ''' row survives.
    ''' </summary>
    Public Shared Function BuildPicker(sessionId As String, entityType As String, options As IEnumerable(Of VelratoSuggestionOption), Optional logContext As SilaAiLogContext = Nothing) As InlineKeyboardMarkup
        If options Is Nothing Then Return Nothing

        Dim rows As New List(Of InlineKeyboardButton())
        ' The session id and entity type are trimmed, and the type is lower-cased, so they match
        ' the Select Case lists in the label helpers.
        Dim safeSessionId = If(sessionId, "").Trim()
        Dim safeEntityType = If(entityType, "").Trim().ToLowerInvariant()

        For Each optionItem In options
            If optionItem IsNot Nothing AndAlso optionItem.EntityId > 0 Then
                Dim label = BuildDisplayLabel(optionItem, safeEntityType, logContext)
                If String.IsNullOrWhiteSpace(label) Then
                    label = "#" & optionItem.EntityId.ToString()
                End If
                Dim callbackData = "pick|" & safeSessionId & "|" & safeEntityType & "|" & optionItem.EntityId.ToString()
                ' A button whose data is too long is dropped silently. For example, a 32-character
                ' session id with "invoice_draft_account" and id 12345 gives 5+32+1+21+1+5 = 65
                ' bytes, so that option disappears from the keyboard.
                If ValidateCallbackData(callbackData, logContext, "pick") Then
                    rows.Add(New InlineKeyboardButton() {InlineKeyboardButton.WithCallbackData(SilaResultFormatter.NormalizeOutgoingText(label, logContext), callbackData)})
                End If
            End If
        Next

        ' The end-pick row is added only when a session id exists. Its trailing "0" stands in the
        ' id slot so the data keeps four fields.
        If safeSessionId <> "" Then
            Dim endCallbackData = "endpick|" & safeSessionId & "|" & safeEntityType & "|0"
            If ValidateCallbackData(endCallbackData, logContext, "endpick") Then
                rows.Add(New InlineKeyboardButton() {InlineKeyboardButton.WithCallbackData(U(""), endCallbackData)})
            End If
        End If

        If rows.Count = 0 Then Return Nothing
        Return New InlineKeyboardMarkup(CType(rows, IEnumerable(Of IEnumerable(Of InlineKeyboardButton))))
    End Function

    Public Shared Function BuildCallbackButton(label As String, callbackData As String, Optional logContext As SilaAiLogContext = Nothing) As InlineKeyboardButton
        ' Unlike BuildPicker, which skips bad data, this throws. Callers must therefore keep
        ' callback data non-empty and within 64 bytes.
        If Not ValidateCallbackData(callbackData, logContext, BuildSafePurposeForLog(label, Nothing)) Then
            Throw New ArgumentException("Telegram inline callback_data is too long or empty.")
        End If

        Dim buttonLabel = If(label, "").Trim()
        ' If normalization fails, the trimmed raw label is kept. A label that ends up blank
        ' becomes "..." because a button needs visible text.
        Try
            buttonLabel = SilaResultFormatter.NormalizeOutgoingText(buttonLabel, logContext)
        Catch ex As Exception
        End Try
        If String.IsNullOrWhiteSpace(buttonLabel) Then buttonLabel = "..."
        Return InlineKeyboardButton.WithCallbackData(buttonLabel, callbackData)
    End Function

    Public Shared Function ValidateCallbackData(callbackData As String, Optional logContext As SilaAiLogContext = Nothing, Optional purpose As String = "") As Boolean
        Dim data = If(callbackData, "")
        ' The limit is applied to the UTF-8 byte count, so a label with Arabic or other non-ASCII
        ' text reaches it in fewer characters than ASCII does.
        Dim byteCount = Encoding.UTF8.GetByteCount(data)
        BuildSafePurposeForLog(purpose, logContext)
        If data = "" OrElse byteCount > MaxTelegramCallbackDataBytes Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Returns "callback_button" when normalization throws, when the text is empty, or when it
    ''' looks like mojibake. Otherwise it joins line breaks into spaces and keeps at most 48
    ''' characters.
    ''' </summary>
    Private Shared Function BuildSafePurposeForLog(value As String, Optional logContext As SilaAiLogContext = Nothing) As String
        Dim purpose = If(value, "").Trim()
        Try
            purpose = SilaResultFormatter.NormalizeOutgoingText(purpose, logContext).Trim()
        Catch ex As Exception
            Return "callback_button"
        End Try

        If purpose = "" Then Return "callback_button"
        If SilaResultFormatter.DetectMojibakeArabic(purpose) Then Return "callback_button"

        purpose = purpose.Replace(vbCr, " ").Replace(vbLf, " ").Trim()
        If purpose.Length > 48 Then purpose = purpose.Substring(0, 48).Trim()
        Return purpose
    End Function

    ''' <summary>
    ''' Account-like types try the database label first. Everything else, or a failed lookup, builds
    ''' "code - name". The name gets 36 characters when a code is present and 44 when it is not, so
    ''' the joined text usually fits the final 52-character cap.
    ''' </summary>
    Private Shared Function BuildDisplayLabel(optionItem As VelratoSuggestionOption, entityType As String, logContext As SilaAiLogContext) As String
        If optionItem Is Nothing Then Return ""

        If IsAccountDisplayEntityType(entityType) AndAlso optionItem.EntityId > 0 Then
            Dim parentLabel = TryBuildAccountParentDisplayLabel(optionItem, logContext)
            If Not String.IsNullOrWhiteSpace(parentLabel) Then
                Return TruncateDisplayText(parentLabel, 52)
            End If
        End If

        Dim labelText = CompactDisplayText(If(optionItem.Label, "")).Trim()
        Dim code = SelectDisplayCode(optionItem, entityType)
        ' With code "1201" and a 60-character label, the name becomes 35 characters plus "…". The
        ' display is then "1201 - " plus 36 characters, 43 in total.
        Dim name = TruncateDisplayText(labelText, If(code = "", 44, 36))
        Dim display = ""
        If code <> "" AndAlso name <> "" Then
            display = code & " - " & name
        ElseIf name <> "" Then
            display = name
        ElseIf code <> "" Then
            display = code
        ElseIf optionItem.EntityId > 0 Then
            display = "#" & optionItem.EntityId.ToString()
        End If
        display = TruncateDisplayText(display, 52)
        Return display
    End Function

    Private Shared Function IsAccountDisplayEntityType(entityType As String) As Boolean
        Select Case If(entityType, "").Trim().ToLowerInvariant()
            Case "account", "tree", "customer", "supplier", "mandob", "salesperson",
                 "receipt_draft_credit_account", "receipt_draft_debit_account",
                 "invoice_draft_account", "journal_draft_account", "journal_draft_parent_account"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Looks up the tree row by EntityId and skips rows removed by the optional soft-delete
    ''' predicate. The parent is the deepest non-empty level of ViewTree, checking TreeName_3 first.
    ''' For example, "1201", "Cash" and parent "Assets" give "Assets - 1201 Cash"; without a parent
    ''' the result is "1201 - Cash". Any exception returns "" so the caller falls back.
    ''' </summary>
    Private Shared Function TryBuildAccountParentDisplayLabel(optionItem As VelratoSuggestionOption, logContext As SilaAiLogContext) As String
        Try
            Dim softDeletePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "t", "Del")
            Dim table = SilaSqlExecutor.ExecuteLookup(
                "SELECT TOP 1" & vbCrLf &
                "  ISNULL(t.TreeNum, N'') AS TreeNum," & vbCrLf &
                "  ISNULL(t.TreeName, N'') AS TreeName," & vbCrLf &
                "  COALESCE(NULLIF(v.TreeName_3, N''), NULLIF(v.TreeName_2, N''), NULLIF(v.TreeName_1, N''), N'') AS ParentName" & vbCrLf &
                "FROM TblTree t WITH (NOLOCK)" & vbCrLf &
                "LEFT JOIN ViewTree v WITH (NOLOCK) ON v.TreeID = t.TreeID" & vbCrLf &
                "WHERE " & softDeletePredicate & vbCrLf &
                "  AND t.TreeID = @tree_id",
                New SqlParameter() {New SqlParameter("@tree_id", SqlDbType.Int) With {.Value = optionItem.EntityId}},
                logContext)
            If table Is Nothing OrElse table.Rows.Count = 0 Then Return ""

            Dim row = table.Rows(0)
            Dim treeNum = Convert.ToString(row("TreeNum")).Trim()
            Dim treeName = Convert.ToString(row("TreeName")).Trim()
            Dim parentName = Convert.ToString(row("ParentName")).Trim()
            If treeNum = "" AndAlso treeName = "" Then Return ""

            Dim numberAndName = (treeNum & " " & treeName).Trim()
            Return If(parentName <> "",
                      parentName & " - " & numberAndName,
                      If(treeNum <> "" AndAlso treeName <> "", treeNum & " - " & treeName, numberAndName))
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Shared Function SelectDisplayCode(optionItem As VelratoSuggestionOption, entityType As String) As String
        If optionItem Is Nothing Then Return ""

        Dim normalizedType = If(entityType, "").Trim().ToLowerInvariant()
        Dim secondary = CompactDisplayText(If(optionItem.SecondaryLabel, "")).Trim()

        ' Sheet and document types always show the numeric id as the code. The listed entity
        ' groups prefer SecondaryLabel and fall back to the id. Only unknown types with no
        ' secondary label and an id of zero or less get no code.
        Select Case normalizedType
            Case "document_type", "sheet", "receipt_draft_sheet", "invoice_draft_sheet", "invoice_approval_sheet"
                Return optionItem.EntityId.ToString()
            Case "item", "invoice_draft_item"
                If secondary <> "" Then Return secondary
                Return optionItem.EntityId.ToString()
            Case "account", "tree", "customer", "supplier", "mandob", "salesperson",
                 "receipt_draft_credit_account", "receipt_draft_debit_account",
                 "invoice_draft_account", "journal_draft_account", "journal_draft_parent_account"
                If secondary <> "" Then Return secondary
                Return optionItem.EntityId.ToString()
            Case "cost_center", "tree_cost", "receipt_draft_cost_center", "invoice_draft_cost_center"
                If secondary <> "" Then Return secondary
                Return optionItem.EntityId.ToString()
            Case "store", "shipping_company", "shipping", "receipt_draft_currency", "invoice_draft_store", "invoice_draft_currency"
                If secondary <> "" Then Return secondary
                Return optionItem.EntityId.ToString()
            Case Else
                If secondary <> "" Then
                    Return secondary
                ElseIf optionItem.EntityId > 0 Then
                    Return optionItem.EntityId.ToString()
                Else
                    Return ""
                End If
        End Select
    End Function

    Private Shared Function CompactDisplayText(value As String) As String
        ' Turns tabs and line breaks into spaces, then collapses every whitespace run to one
        ' space, so a label always shows on a single line.
        Return Regex.Replace(If(value, "").Replace(vbTab, " ").Replace(vbCr, " ").Replace(vbLf, " "), "\s+", " ").Trim()
    End Function

    ''' <summary>
    ''' The limit is never below 4. Longer text keeps limit-1 characters, trims trailing spaces and
    ''' adds "…", so the result never exceeds the limit. For example, 60 characters with a limit of
    ''' 52 become 51 characters plus "…".
    ''' </summary>
    Private Shared Function TruncateDisplayText(value As String, maxLength As Integer) As String
        Dim text = CompactDisplayText(value)
        Dim limit = Math.Max(4, maxLength)
        If text.Length <= limit Then Return text
        Return text.Substring(0, Math.Max(1, limit - 1)).TrimEnd() & "…"
    End Function

    ''' <summary>
    ''' Reads space- or tab-separated hexadecimal code points and appends one character for each
    ''' part that parses. Parts that do not parse are skipped, and empty input gives "".
    ''' </summary>
    Private Shared Function U(hexText As String) As String
        Dim value = If(hexText, "").Trim()
        If value = "" Then Return ""

        Dim parts = value.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        Dim builder As New StringBuilder()
        For Each part In parts
            Dim code As Integer
            If Integer.TryParse(part, NumberStyles.HexNumber, CultureInfo.InvariantCulture, code) Then
                builder.Append(ChrW(code))
            End If
        Next
        Return builder.ToString()
    End Function
End Class

Public NotInheritable Class VelratoTelegramResponseBuilder
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Copies the token counts, costs, model name and request count without change. Only the
    ''' message text and captions pass through the formatter.
    ''' </summary>
    Public Shared Function Build(result As SilaProcessResult) As TelegramResponse
        Dim response As New TelegramResponse() With {
            .ParseMode = Nothing,
            .ReplyMarkup = Nothing,
            .Text = "",
            .DocumentCaption = Nothing,
            .DocumentFileName = Nothing,
            .DocumentMimeType = Nothing,
            .DocumentPath = Nothing,
            .Documents = New List(Of SilaTelegramDocumentAttachment)()
        }

        ' A missing result still yields a reply with a fixed Arabic fallback message, so the
        ' caller always has something to send.
        If result Is Nothing Then
            response.Text = "تعذر تجهيز الرد."
            Return response
        End If

        response.RequestId = If(result.RequestId, "")
        response.ReplyMarkup = result.ReplyMarkup
        response.Text = SilaResultFormatter.NormalizeOutgoingText(If(result.MessageText, ""), Nothing)
        response.InputTokens = result.InputTokens
        response.OutputTokens = result.OutputTokens
        response.CachedTokens = result.CachedTokens
        response.ReasoningTokens = result.ReasoningTokens
        response.ActualTokens = result.ActualTokens
        response.EstimatedTokens = result.EstimatedTokens
        response.ActualCostUsd = result.ActualCostUsd
        response.EstimatedCostUsd = result.EstimatedCostUsd
        response.ModelName = If(result.ModelName, "")
        response.AiRequestCount = result.AiRequestCount

        If Not String.IsNullOrWhiteSpace(result.DocumentPath) Then
            response.DocumentPath = result.DocumentPath
            ' The caption falls back to the message text only when DocumentCaption is Nothing,
            ' because an empty string is kept as it is. The MIME type defaults to application/pdf
            ' in the same way.
            response.DocumentCaption = SilaResultFormatter.CleanTelegramReportCaption(If(result.DocumentCaption, result.MessageText))
            response.DocumentFileName = If(result.DocumentFileName, "")
            response.DocumentMimeType = If(result.DocumentMimeType, "application/pdf")
        End If

        ' Entries that are Nothing are skipped. Each attachment's caption falls back to the
        ' result's message text in the same way as the single document.
        If result.Documents IsNot Nothing AndAlso result.Documents.Count > 0 Then
            For Each document In result.Documents
                If document IsNot Nothing Then
                    response.Documents.Add(New SilaTelegramDocumentAttachment() With {
                        .DocumentPath = If(document.DocumentPath, ""),
                        .DocumentCaption = SilaResultFormatter.CleanTelegramReportCaption(If(document.DocumentCaption, result.MessageText)),
                        .DocumentFileName = If(document.DocumentFileName, ""),
                        .DocumentMimeType = If(document.DocumentMimeType, "application/pdf"),
                        .NativeSilaReport = document.NativeSilaReport
                    })
                End If
            Next
        End If

        Return response
    End Function
End Class
