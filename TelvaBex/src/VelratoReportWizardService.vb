' Shared helpers for the report wizard: they turn a period key into a date range, rebuild a
' request sentence from the chosen option and the draft's filled fields, compose the no-data
' reply, cancel a pending wizard, map category keys to display names, and recognise skip or all
' replies. Each works from its arguments, and most start from a SilaReportWizardDraft. Text going
' out passes through SilaResultFormatter.NormalizeOutgoingText, and text coming in is normalised
' twice before it is compared.
Partial Public NotInheritable Class SilaReportWizardService
    ''' <summary>
    ''' The key "all" returns a bare range with no Kind. Every other key goes through the resolver.
    ''' Known compact keys map to underscored kinds, so "thisweek" becomes "this_week". Unknown keys
    ''' pass through trimmed and lowercased, so " Last_Year " becomes "last_year".
    ''' </summary>
    Private Shared Function BuildDateRangeFromPeriodKey(periodKey As String) As VelratoPlanDateRange
        Select Case If(periodKey, "").Trim().ToLowerInvariant()
            Case "all"
                Return New VelratoPlanDateRange()
            Case "thisweek"
                Return SilaDateRangeResolver.Resolve("", New VelratoPlanDateRange() With {
                    .Kind = "this_week"
                }, Nothing)
            Case "thismonth"
                Return SilaDateRangeResolver.Resolve("", New VelratoPlanDateRange() With {
                    .Kind = "this_month"
                }, Nothing)
            Case "lastmonth"
                Return SilaDateRangeResolver.Resolve("", New VelratoPlanDateRange() With {
                    .Kind = "last_month"
                }, Nothing)
            Case "thisyear"
                Return SilaDateRangeResolver.Resolve("", New VelratoPlanDateRange() With {
                    .Kind = "this_year"
                }, Nothing)
            ' A null key lands here with an empty Kind, because it is first turned into "".
            Case Else
                Return SilaDateRangeResolver.Resolve("", New VelratoPlanDateRange() With {
                    .Kind = If(periodKey, "").Trim().ToLowerInvariant()
                }, Nothing)
        End Select
    End Function

    ''' <summary>
    ''' If there is no option, or its label is blank, the draft's original text is returned instead,
    ''' or an empty string when the draft is null. Otherwise the parts are joined with spaces in a
    ''' fixed order: the label, the date phrase, then account, item, store, cost_center, shipping
    ''' and work_order.
    ''' </summary>
    Private Shared Function BuildSyntheticUserText(draft As SilaReportWizardDraft, optionItem As SilaReportWizardOption) As String
        If optionItem Is Nothing Then
            Return SilaResultFormatter.NormalizeOutgoingText(If(draft Is Nothing, "", draft.OriginalText), Nothing)
        End If

        Dim optionText As String = GetWizardOptionDisplayLabel(optionItem.OptionKey, optionItem.Label)
        If String.IsNullOrWhiteSpace(optionText) Then
            Return SilaResultFormatter.NormalizeOutgoingText(If(draft Is Nothing, "", draft.OriginalText), Nothing)
        End If

        Dim parts As New List(Of String) From {optionText}

        If draft IsNot Nothing AndAlso draft.DateRange IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(draft.DateRange.From) Then
            ' When To is blank the end date repeats From, so a one-day range reads as From to
            ' From.
            Dim endDate As String = If(String.IsNullOrWhiteSpace(draft.DateRange.To), draft.DateRange.From, draft.DateRange.To)
            parts.Add(U("") & " " & draft.DateRange.From & " " & U("") & " " & endDate)
        End If

        Dim accountValue As String = GetSlotValue(draft, "account")
        If accountValue <> "" Then parts.Add(U("") & " " & accountValue)

        Dim itemValue As String = GetSlotValue(draft, "item")
        ' The item value is added bare, while every other slot gets a prefix.
        If itemValue <> "" Then parts.Add(itemValue)

        Dim storeValue As String = GetSlotValue(draft, "store")
        If storeValue <> "" Then parts.Add(U("") & " " & storeValue)

        Dim costCenterValue As String = GetSlotValue(draft, "cost_center")
        If costCenterValue <> "" Then parts.Add(U("") & " " & costCenterValue)

        Dim shippingValue As String = GetSlotValue(draft, "shipping")
        If shippingValue <> "" Then parts.Add(U("") & " " & shippingValue)

        Dim workOrderValue As String = GetSlotValue(draft, "work_order")
        If workOrderValue <> "" Then parts.Add(U("") & " " & workOrderValue)

        Return SilaResultFormatter.NormalizeOutgoingText(String.Join(" ", parts), Nothing)
    End Function

    ''' <summary>
    ''' A null draft gives fallback kicker and range texts, but the draft is still handed to
    ''' BuildCleanSlotSummary.
    ''' </summary>
    Private Shared Function BuildNoDataMessage(draft As SilaReportWizardDraft) As String
        Dim kickerText As String = If(draft Is Nothing, U(""), GetWizardOptionDisplayLabel(draft.OptionKey, draft.OptionLabel))
        Dim rangeText As String = If(draft Is Nothing, U(""), BuildCleanDateRangeDescription(draft.DateRange, draft.PeriodKey))
        Dim filterText As String = BuildCleanSlotSummary(draft)

        ' The profit check runs first, so an option matching both tests uses this shorter form,
        ' which has no kicker line.
        If draft IsNot Nothing AndAlso IsSalesInvoiceProfitWizardOption(draft.OptionKey) Then
            Return U("") & Environment.NewLine &
                   U("") & " " & rangeText & Environment.NewLine &
                   filterText & U("")
        End If

        If draft IsNot Nothing AndAlso IsInvoiceMovementWizardOption(draft.OptionKey) Then
            Return U("") & Environment.NewLine &
                   U("") & " " & kickerText & Environment.NewLine &
                   U("") & " " & rangeText & Environment.NewLine &
                   filterText & U("")
        End If

        Return U("") & Environment.NewLine &
               U("") & " " & kickerText & Environment.NewLine &
               U("") & " " & rangeText & Environment.NewLine &
               filterText & U("")
    End Function

    ''' <summary>
    ''' The pending session must not be null, because its SessionId and ChatId are read directly.
    ''' </summary>
    Private Shared Function BuildCancelCurrentWizardPrompt(pending As SilaPendingPlanSession, logContext As SilaAiLogContext) As SilaProcessResult
        ' The result of consuming the plan is ignored, and the pick prompt is returned either way.
        SilaAiSessionStore.TryConsumePendingPlan(pending.SessionId, pending.ChatId, Nothing, Nothing)
        Return SilaProcessResult.CreateNeedUserPick(U(""), Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Keys are trimmed and lowercased first, so " Sales_Reports" matches its case. Null or unknown
    ''' keys reach the default text.
    ''' </summary>
    Private Shared Function GetCategoryDisplayName(categoryKey As String) As String
        Select Case (If(categoryKey, "").Trim().ToLowerInvariant())
            Case "invoice_reports"
                Return U("")
            Case "invoice_movement_types"
                Return U("")
            Case "sales_reports"
                Return U("")
            Case "purchases_reports"
                Return U("")
            Case "inventory_reports"
                Return U("")
            Case "item_reports"
                Return U("")
            Case "receipt_reports"
                Return U("")
            Case "account_reports"
                Return U("")
            Case "journal_reports"
                Return U("")
            Case "final_reports"
                Return U("")
            Case Else
                Return U("")
        End Select
    End Function

    ''' <summary>
    ''' The input goes through incoming normalisation and then intent normalisation. Each candidate
    ''' is intent-normalised too, so both sides of the comparison are prepared the same way. The
    ''' literal "skip" is compared directly against the normalised input.
    ''' </summary>
    Private Shared Function IsSkipText(text As String) As Boolean
        Dim normalizedText As String = SilaIntentFrameService.NormalizeIntentText(SilaResultFormatter.NormalizeIncomingText(text, Nothing))
        Return normalizedText = SilaIntentFrameService.NormalizeIntentText(U("")) OrElse
               normalizedText = SilaIntentFrameService.NormalizeIntentText(U("")) OrElse
               normalizedText = "skip"
    End Function

    ''' <summary>
    ''' This uses the same comparison scheme as IsSkipText, with "all" as the literal fallback.
    ''' </summary>
    Private Shared Function IsAllText(text As String) As Boolean
        Dim normalizedText As String = SilaIntentFrameService.NormalizeIntentText(SilaResultFormatter.NormalizeIncomingText(text, Nothing))
        Return normalizedText = SilaIntentFrameService.NormalizeIntentText(U("")) OrElse
               normalizedText = SilaIntentFrameService.NormalizeIntentText(U("")) OrElse
               normalizedText = "all"
    End Function
End Class
