' Runs a report studio form. It keeps a conversation feed of speaker and text turns and a short
' list of process steps that can be fed from any thread. It shows answer and suggestion buttons
' for questions, a source badge chosen from the report definition, and the display of a finished
' run. ResultFromTable wraps a plain DataTable as a successful run with a preview JSON of columns
' and totals. ShowResult then stores that run and a deep copy of its definition, binds the grid,
' pivot, chart and query views, and builds the status line from the same preview.
Imports System.Threading
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Grid
Imports Newtonsoft.Json.Linq

Partial Public Class FrmSilaStudio
    Inherits DevExpress.XtraEditors.XtraForm

    ' Speaker name of the user rows in the conversation.
    Friend Const SpeakerUser As String = "أنت"

    ' The current report (structure, last run and presentation data).
    Private requestCancel As CancellationTokenSource
    ''' <summary>
    ''' Set only by ShowResult, as a deep copy, so later edits to the caller's JObject do not reach
    ''' it. While it is Nothing, CurrentForBrain returns Nothing.
    ''' </summary>
    Private currentDefinition As JObject
    Private currentRun As VelratoReportRunResult
    Private resultTable As DataTable
    ''' <summary>
    ''' Reset to Nothing by every ShowResult, so nothing rendered for an earlier result outlives it.
    ''' </summary>
    Private rendered As VelratoReportStudioRendered

    ''' <summary>
    ''' Created once by InitializeConversation. AppendTurn and the row style handler assume it
    ''' already exists.
    ''' </summary>
    Private conversationRows As DataTable

    Friend WithEvents ReadyHintLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents NewReportButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RunButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PdfButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ExcelButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents WhatsAppButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TemplatesButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CloseButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl

#Region "Conversation, process panel and questions"

    ' The conversation grid is only the feed; rows are appended.
    Private Sub InitializeConversation()
        ' Who drives the row highlight. Display joins speaker and text on two lines for the grid.
        Me.conversationRows = New DataTable("conversation")
        With Me.conversationRows.Columns
            .Add("Who", GetType(String))
            .Add("Text", GetType(String))
            .Add("Display", GetType(String))
        End With
        Me.ConversationGrid.DataSource = Me.conversationRows
    End Sub

    ' One appended conversation turn.
    Friend Sub AppendTurn(who As String, text As String)
        ' Blank text is dropped, and both stored copies are trimmed: AppendTurn(SpeakerUser, "  hi
        ' ") stores Text "hi" and Display as the speaker, a newline and "hi".
        If Me.IsDisposed OrElse String.IsNullOrWhiteSpace(text) Then Return
        Me.conversationRows.Rows.Add(who, text.Trim(), who & Environment.NewLine & text.Trim())
        ' MoveLast focuses the newest row, and MakeRowVisible then scrolls to that focused row so
        ' the feed follows the latest turn.
        Me.ConversationView.MoveLast()
        Me.ConversationView.MakeRowVisible(Me.ConversationView.FocusedRowHandle)
    End Sub

    ' Highlight the user's own lines with the theme color; the answers stay plain.
    Private Sub ConversationRowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles ConversationView.RowCellStyle
        ' A handle with no data row yields Nothing and is left unstyled.
        Dim row As DataRow = Me.ConversationView.GetDataRow(e.RowHandle)
        If row Is Nothing Then Return
        If CStr(row("Who")) = SpeakerUser Then
            e.Appearance.BackColor = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.PrimaryColor, 0.1F)
        End If
    End Sub

    ' A new step of the process (marshalled to the UI thread): the previous step
    ' is marked done, the new one is added as active, and at most 4 are kept,
    ' newest last.
    Friend Sub ReportStep(text As String)
        If Me.IsDisposed OrElse String.IsNullOrWhiteSpace(text) Then Return
        ' A call from another thread is posted to the UI thread with BeginInvoke and does not
        ' wait. If the handle is not created yet, the step is dropped.
        If Me.InvokeRequired Then
            If Me.IsHandleCreated Then
                Me.BeginInvoke(New Action(Of String)(AddressOf Me.ReportStep), text)
                Return
            End If
            Return
        End If
        ' The previous step is closed as done (image 1) before the new one is added as active
        ' (image 0). A step already marked failed keeps its image because MarkLastStep only
        ' touches image 0.
        Me.MarkLastStep(1)
        Me.StepsList.Items.Add(New ImageListBoxItem(text.Trim(), 0))
        ' Oldest steps are removed from the front: with four shown, adding a fifth removes index 0
        ' and four remain.
        Do While Me.StepsList.ItemCount > 4
            Me.StepsList.Items.RemoveAt(0)
        Loop
        ' Each item takes 24 pixels plus 8 overall, so four steps give 4 * 24 + 8 = 104.
        Me.StepsList.Height = Me.StepsList.ItemCount * 24 + 8
        Me.StepsList.Visible = True
        Me.Status(text)
    End Sub

    ' Close the running step at success or failure.
    Friend Sub FinishSteps(failed As Boolean)
        ' Failure sets image 2 and success image 1. If the last step is already closed, nothing
        ' changes.
        Me.MarkLastStep(If(failed, 2, 1))
    End Sub

    ' Reset the steps before every new request.
    Friend Sub ClearSteps()
        Me.StepsList.Items.Clear()
        Me.StepsList.Visible = False
    End Sub

    ' Mark the last step with the given image only while it is still active (image 0).
    Private Sub MarkLastStep(imageIndex As Integer)
        ' An empty list has no step to close.
        If Me.StepsList.ItemCount = 0 Then Return
        Dim last As ImageListBoxItem = Me.StepsList.Items(Me.StepsList.ItemCount - 1)
        If last.ImageIndex = 0 Then
            last.ImageIndex = imageIndex
            Me.StepsList.Refresh()
        End If
    End Sub

    Private Sub StopClicked(sender As Object, e As EventArgs) Handles StopButton.Click
        Try
            ' Status is shown even when no request is running. If Cancel throws
            ' ObjectDisposedException, it is swallowed and the status text is skipped.
            If Me.requestCancel IsNot Nothing Then Me.requestCancel.Cancel()
            Me.Status("يوقف الطلب…")
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    ' The definition to send to the brain: the report as it stands right now
    ' (after UI edits); a broken state is sent as the last valid definition.
    Private Function CurrentForBrain() As JObject
        ' With no report shown yet there is nothing to send.
        If Me.currentDefinition Is Nothing Then Return Nothing
        Try
            Return Me.ComposeDefinition()
        Catch ex As ArgumentException
            ' When composing throws ArgumentException, a deep copy of the stored definition is
            ' returned so the receiver cannot change the stored one.
            Return DirectCast(Me.currentDefinition.DeepClone(), JObject)
        End Try
    End Function

    ' Show the question's answers as buttons; when there are more than fit,
    ' the last button offers the rest.
    Private pendingChoices As JArray

    Private Sub ShowChoices(question As String, choices As JArray)
        Me.pendingQuestion = If(question, "")
        ' Only JObject items with a non-blank label are kept, and a Nothing list becomes empty.
        ' The indices used by the buttons and the picker refer to this filtered array.
        Me.pendingChoices = New JArray((If(choices, New JArray())).OfType(Of JObject)().Where(Function(item) Not String.IsNullOrWhiteSpace(CStr(item("label")))))
        Dim buttons = Me.ChoiceButtons()
        Dim shown = Math.Min(Me.pendingChoices.Count, buttons.Length)
        For i = 0 To buttons.Length - 1
            ' Only the last button turns into the "more" button, and only when choices outnumber
            ' buttons. With six choices, buttons 1 to 3 show the first three labels and button 4
            ' offers the rest. With exactly four, all four show labels.
            Dim more = Me.pendingChoices.Count > buttons.Length AndAlso i = buttons.Length - 1
            buttons(i).Visible = i < shown
            If i < shown Then
                buttons(i).Text = If(more, "اختيارات أخرى…", CStr(Me.pendingChoices(i)("label")))
                buttons(i).ToolTip = If(more, "عرض بقية الاختيارات", CStr(Me.pendingChoices(i)("label")))
            End If
        Next
        ' Each visible button takes 32 pixels plus 4. With no valid choice the panel is hidden.
        Me.ChoicesPanel.Height = shown * 32 + 4
        Me.ChoicesPanel.Visible = shown > 0
    End Sub

    ''' <summary>
    ''' Clearing pendingChoices also ends any question the buttons were answering.
    ''' </summary>
    Private Sub HideChoices()
        Me.pendingChoices = Nothing
        Me.pendingQuestion = ""
        Me.ChoicesPanel.Visible = False
    End Sub

    Private Function ChoiceButtons() As SimpleButton()
        Return {Me.ChoiceButton1, Me.ChoiceButton2, Me.ChoiceButton3, Me.ChoiceButton4}
    End Function

    ' Open the picker over the whole answer list; Nothing when it is cancelled
    ' or the pick is not valid.
    Private Function PickFromAllChoices() As JObject
        ' Each id is the choice's index as an invariant-culture string, which is parsed back
        ' below.
        Dim entities As New JArray()
        For i As Integer = 0 To Me.pendingChoices.Count - 1
            entities.Add(New JObject(New JProperty("id", i.ToString(System.Globalization.CultureInfo.InvariantCulture)),
                                     New JProperty("label", CStr(Me.pendingChoices(i)("label")))))
        Next
        Using picker As New FrmReportStudioChoice()
            picker.ConfigureEntities(If(Me.pendingQuestion = "", "اختر الإجابة", Me.pendingQuestion), entities)
            If picker.ShowDialog(Me) <> DialogResult.OK Then Return Nothing
            Dim index As Integer
            ' A non-numeric or out-of-range id gives Nothing rather than an exception.
            If Not Integer.TryParse(picker.SelectedId, index) OrElse index < 0 OrElse index >= Me.pendingChoices.Count Then Return Nothing
            Return DirectCast(Me.pendingChoices(index), JObject)
        End Using
    End Function

    Private Sub ApplySuggestions(items As JArray)
        Dim suggestions As New List(Of String)()
        If items IsNot Nothing Then
            ' Only non-blank string tokens count, trimmed. Objects, numbers and nulls in the array
            ' are ignored.
            suggestions.AddRange(items.Where(Function(item) item.Type = JTokenType.String AndAlso Not String.IsNullOrWhiteSpace(CStr(item))).Select(Function(item) CStr(item).Trim()))
        End If
        ' When the list is missing or has no usable entry, DefaultSuggestions is used instead.
        If suggestions.Count = 0 Then suggestions.AddRange(FrmSilaStudio.DefaultSuggestions)
        Dim buttons = {Me.SuggestionButton1, Me.SuggestionButton2, Me.SuggestionButton3, Me.SuggestionButton4}
        For i As Integer = 0 To buttons.Length - 1
            ' Buttons past the list are hidden and cleared. Suggestions beyond the fourth are not
            ' shown.
            buttons(i).Visible = i < suggestions.Count
            buttons(i).Text = If(i < suggestions.Count, suggestions(i), "")
            buttons(i).ToolTip = If(i < suggestions.Count, suggestions(i), "")
        Next
    End Sub

#End Region

#Region "Honest labels"

    Friend Const BadgeOfficial As String = "تقرير سيلا رسمي"
    Friend Const BadgeVerified As String = "من بيانات سيلا الموثقة"
    Friend Const BadgeFree As String = "تحليل حر"

    ''' <summary>
    ''' Picks the badge from source.kind and group_by. With no definition or no source object, kind
    ''' is "" and the result is verified. A source without kind counts as "semantic", also verified.
    ''' A "catalog" kind with a non-empty group_by is verified, while "query" and "analysis" are
    ''' free.
    ''' </summary>
    Friend Shared Function BadgeFor(definition As JObject) As String
        Dim source As JObject = If(definition Is Nothing, Nothing, TryCast(definition("source"), JObject))
        Dim kind As String = If(source Is Nothing, "", If(CStr(source("kind")), "semantic"))
        Select Case kind
            Case "query", "analysis"
                Return BadgeFree
            Case Else
                Dim groupBy = TryCast(definition("group_by"), JArray)
                ' A catalog without grouping is an official report; anything else is verified data.
                If kind = "catalog" AndAlso (groupBy Is Nothing OrElse groupBy.Count = 0) Then
                    Return BadgeOfficial
                End If
                Return BadgeVerified
        End Select
    End Function

#End Region

#Region "Results"

    ''' <summary>
    ''' Taken from the preview's totals by ShowResult. It is Nothing when the preview has none.
    ''' </summary>
    Private totalsJson As JObject

    ' Wrap a ready table as a successful run: the table itself and a preview
    ' JSON with the columns, the totals and a copy of the definition.
    Friend Shared Function ResultFromTable(definition As JObject, table As DataTable) As VelratoReportRunResult
        ' Both arguments are required. The result shares the table itself, and only the definition
        ' is deep-copied.
        If definition Is Nothing OrElse table Is Nothing Then Throw New ArgumentNullException()

        ' Captions the definition gives to the source columns.
        Dim captions As New Dictionary(Of String, String)(StringComparer.Ordinal)
        ' Captions are matched to column names case-sensitively. A later entry with the same key
        ' overwrites an earlier one, and a missing caption is stored as "" so the fallback below
        ' applies.
        For Each entity As JObject In If(TryCast(definition("columns"), JArray), New JArray()).OfType(Of JObject)()
            If Not String.IsNullOrWhiteSpace(CStr(entity("key"))) Then captions(CStr(entity("key"))) = If(CStr(entity("caption")), "")
        Next
        Dim layout = TryCast(definition("layout"), JObject)
        ' Totals default to on. Only an explicit false for show_totals turns them off, while a
        ' missing layout, key or null value keeps them.
        Dim showTotals As Boolean = layout Is Nothing OrElse layout("show_totals") Is Nothing OrElse layout.Value(Of Boolean?)("show_totals").GetValueOrDefault(True)

        Dim columns As New JArray()
        Dim totals As New JObject()
        For Each column As DataColumn In table.Columns
            Dim caption As String = Nothing
            ' Caption order: the definition's caption, then the column's own Caption, then its
            ' ColumnName.
            If Not captions.TryGetValue(column.ColumnName, caption) OrElse String.IsNullOrWhiteSpace(caption) Then caption = If(String.IsNullOrWhiteSpace(column.Caption), column.ColumnName, column.Caption)
            ' Numeric columns map to "number", Date to "date" and everything else to "text".
            Dim numeric As Boolean = IsNumericType(column.DataType)
            columns.Add(New JObject(New JProperty("key", column.ColumnName),
                                    New JProperty("caption", caption),
                                    New JProperty("type", If(numeric, "number", If(column.DataType Is GetType(Date), "date", "text")))))
            ' Only numeric measure columns get a total, and only when the layout shows totals.
            If numeric AndAlso showTotals AndAlso IsMeasureName(column.ColumnName) Then
                ' DBNull cells are skipped, and the others are summed as Decimal using the
                ' invariant culture. Two rows of 2.5 and one DBNull total 5.
                Dim sum As Decimal = 0D
                For Each row As DataRow In table.Rows
                    If Not IsDBNull(row(column)) Then sum += Convert.ToDecimal(row(column), System.Globalization.CultureInfo.InvariantCulture)
                Next
                totals(column.ColumnName) = CType(sum, JToken)
            End If
        Next

        ' The rows array stays empty, since the data travels in the table. The run is declared
        ' complete and verified with no messages, and generated_at uses local time.
        Dim preview As New JObject(New JProperty("columns", columns),
                                   New JProperty("rows", New JArray()),
                                   New JProperty("totals", totals),
                                   New JProperty("row_count", table.Rows.Count),
                                   New JProperty("complete", True),
                                   New JProperty("generated_at", Date.Now.ToString("yyyy-MM-ddTHH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)),
                                   New JProperty("validation", New JObject(New JProperty("state", "verified"), New JProperty("messages", New JArray()))))

        ' OutputTable and RawTable are the same instance.
        Return New VelratoReportRunResult() With {
            .Ok = True,
            .OutputTable = table,
            .RawTable = table,
            .PreviewJson = New JObject(New JProperty("definition", definition.DeepClone()), New JProperty("preview", preview))}
    End Function

    ' Show the current report state and its table.
    Friend Sub ShowResult(definition As JObject, run As VelratoReportRunResult, explanation As String)
        ' Only a successful run with an output table can be shown. Anything else throws before any
        ' state changes.
        If definition Is Nothing OrElse run Is Nothing OrElse Not run.Ok OrElse run.OutputTable Is Nothing Then
            Throw New ArgumentException("لا توجد نتيجة لعرضها.")
        End If

        Me.currentDefinition = DirectCast(definition.DeepClone(), JObject)
        Me.currentRun = run
        Me.rendered = Nothing
        ' State is replaced first and delivery invalidated, so nothing prepared for the previous
        ' result is reused.
        InvalidateDelivery()

        Dim preview = TryCast(If(run.PreviewJson Is Nothing, Nothing, run.PreviewJson("preview")), JObject)
        ' The presentation table follows the preview's column list when there is one.
        Me.resultTable = BuildPresentationTable(run.OutputTable, TryCast(If(preview Is Nothing, Nothing, preview("columns")), JArray))
        Me.totalsJson = TryCast(If(preview Is Nothing, Nothing, preview("totals")), JObject)

        Dim layout = TryCast(definition("layout"), JObject)
        ' Same show_totals rule as ResultFromTable: only an explicit false hides totals.
        BindResultGrid(layout Is Nothing OrElse layout("show_totals") Is Nothing OrElse layout.Value(Of Boolean?)("show_totals").GetValueOrDefault(True))
        BindPivot()
        BindChart(TryCast(definition("chart"), JObject))

        Dim narrative As String = If(preview Is Nothing, "", If(preview.Value(Of String)("narrative"), "")).Trim()
        ' A narrative from the preview takes priority over the explanation passed in.
        Me.ExplainBox.Text = If(narrative <> "", narrative, If(explanation, "").Trim())
        BindQuery(definition)

        Dim title As String = If(CStr(definition("title")), "").Trim()
        Me.ResultTitleLabel.Text = If(title = "", "النتيجة", title)
        Me.SetBadge(BadgeFor(definition))
        Me.SetReconciliation(Nothing)
        Me.EmptyHintLabel.Visible = False
        Me.ResultGrid.Visible = True
        ' Parameters are read from the stored copy, not from the caller's definition.
        Me.ShowParameters(Me.currentDefinition)
        Me.RefreshCommandState()
        Me.Status(Me.ResultSummary(preview))
    End Sub

    Private Function ResultSummaryText() As String
        ' Empty until a result with a preview JSON has been shown.
        If Me.resultTable Is Nothing OrElse Me.currentRun Is Nothing OrElse Me.currentRun.PreviewJson Is Nothing Then Return ""
        Return Me.ResultSummary(TryCast(Me.currentRun.PreviewJson("preview"), JObject))
    End Function

    ' The status line after a result: rows, completeness, and a plain-language
    ' caution from the validation.
    Private Function ResultSummary(preview As JObject) As String
        ' The row count uses invariant grouping, so 12345 rows show as 12,345.
        Dim summary As String = "عدد الصفوف: " & Me.resultTable.Rows.Count.ToString("#,##0", System.Globalization.CultureInfo.InvariantCulture)
        If preview Is Nothing Then Return summary

        ' Totals that cover only part of the data are never shown as truths.
        If preview("complete") IsNot Nothing AndAlso preview("complete").Type = JTokenType.Boolean AndAlso Not CBool(preview("complete")) Then
            summary &= " | البيانات غير مكتملة؛ ضيّق الفترة لترى المجاميع."
        End If

        ' Only a first validation message without Latin code words is shown.
        Dim validation = TryCast(preview("validation"), JObject)
        Dim messages = If(validation Is Nothing, Nothing, TryCast(validation("messages"), JArray))
        If messages IsNot Nothing AndAlso messages.Count > 0 Then
            Dim firstMessage As String = CStr(messages(0))
            ' Any run of two or more Latin letters or underscores rejects the message. A message
            ' containing "row_count" is dropped, while one with a single Latin letter is still
            ' shown.
            If Not String.IsNullOrWhiteSpace(firstMessage) AndAlso Not System.Text.RegularExpressions.Regex.IsMatch(firstMessage, "[A-Za-z_]{2,}") Then summary &= " | " & firstMessage.Trim()
        End If
        Return summary
    End Function

#End Region

End Class
