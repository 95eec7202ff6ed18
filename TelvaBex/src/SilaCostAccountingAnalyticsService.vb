' Turns free-text chat requests about cost-center analytics into a parsed draft, matches the named
' cost centers against the database, and answers with a failure, a Telegram inline picker or a
' result. TryProcessMessage is the entry point: an exact wizard phrase shows six mode buttons,
' while a keyword-matched request becomes a SilaCostAccountingDraft through BuildDraft and is
' checked by ResolveDraft. When a cost center is ambiguous, the draft is serialized into a pending
' session. ProcessDraftPick later restores it, fills the picked slot and runs ResolveDraft again,
' and wizard buttons come back through ProcessCallback. The other members build SQL-backed tables
' for summary, account-breakdown and missing-cost-center reports. All user-facing and keyword text
' is read through T from a table of Base64-encoded UTF-8 strings.
Option Strict On
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Telegram.Bot.Types.ReplyMarkups

''' <summary>
''' The class holds only shared members and keeps no state of its own between calls. Everything that
''' must survive from one chat turn to the next lives in the session store, either as a pending
''' session or as the draft serialized into it.
''' </summary>
Public NotInheritable Class SilaCostAccountingAnalyticsService
    ''' <summary>
    ''' Entity type tags saved as PendingEntityType on pending sessions. IsCostAccountingPendingType
    ''' and ProcessDraftPick compare them against input that has been trimmed and lowercased, so
    ''' these values must stay lowercase or they will never match.
    ''' </summary>
    Private Const EntityCostCenter As String = "cost_accounting_cost_center"
    ''' <summary>
    ''' Tags a picker for the second cost center of a comparison, so ProcessDraftPick writes the
    ''' pick into the Second* fields of the draft instead of the first ones.
    ''' </summary>
    Private Const EntitySecondCostCenter As String = "cost_accounting_second_cost_center"
    ''' <summary>
    ''' Tags a wizard session. Its PendingPlanJson is only an empty JSON object, so ProcessDraftPick
    ''' has no cost-center slot to fill for it and rejects this type.
    ''' </summary>
    Private Const EntityWizard As String = "cost_accounting_wizard"
    ''' <summary>
    ''' First segment of every wizard callback string built in BuildWizard. ProcessCallback refuses
    ''' data whose first segment differs, ignoring case and surrounding spaces.
    ''' </summary>
    Private Const CallbackAction As String = "ca"

    ''' <summary>
    ''' Maps text keys to Base64-encoded UTF-8 strings, looked up with case-insensitive keys. Keys
    ''' starting with "kw" are keyword terms used for request detection and SQL LIKE patterns, "col"
    ''' keys are column captions, and the rest are prompts and titles. Values are decoded again on
    ''' every T call, and no decoded value is cached.
    ''' </summary>
    Private Shared ReadOnly Texts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"wizardTitle", "2KfZhNmF2K3Yp9iz2KjYqSDYp9mE2KrYrdmE2YrZhNmK2Kk="},
        {"wizardMessage", "2KfYrtiq2LEg2YbZiNi5INin2YTYqtit2YTZitmEINij2Ygg2KfZg9iq2Kgg2LfZhNio2YMg2YXYqNin2LTYsdipINmF2KvZhDog2KrZgtix2YrYsSDYsdio2K3ZitipINmF2LHZg9iyINiq2YPZhNmB2Kkg2YHYsdi5IDEg2LTZh9ixIDQu"},
        {"profitBtn", "2LHYqNit2YrYqSDZhdix2YPYsiDYqtmD2YTZgdip"},
        {"expenseBtn", "2YXYtdix2YjZgdin2Kog2YXYsdmD2LIg2KrZg9mE2YHYqQ=="},
        {"revenueBtn", "2KXZitix2KfYr9in2Kog2YXYsdmD2LIg2KrZg9mE2YHYqQ=="},
        {"compareBtn", "2YXZgtin2LHZhtipINmF2LHYp9mD2LIg2KrZg9mE2YHYqQ=="},
        {"summaryBtn", "2YXZhNiu2LUg2KPYr9in2KEg2KfZhNmF2LHYp9mD2LI="},
        {"missingBtn", "2K3YsdmD2KfYqiDYqNiv2YjZhiDZhdix2YPYsiDYqtmD2YTZgdip"},
        {"examplesTitle", "2KPZhdir2YTYqSDZgtin2KjZhNipINmE2YTYqti32KjZitmCOg=="},
        {"profitExample", "2KrZgtix2YrYsSDYsdio2K3ZitipINmF2LHZg9iyINiq2YPZhNmB2Kkg2YHYsdi5IDEg2LTZh9ixIDQ="},
        {"expenseExample", "2K3ZhNmEINmF2LXYsdmI2YHYp9iqINmF2LHZg9iyINiq2YPZhNmB2Kkg2KfZhNil2K/Yp9ix2Kkg2YXZhiAyMDI2LTAxLTAxINil2YTZiSAyMDI2LTA0LTMw"},
        {"revenueExample", "2KXZitix2KfYr9in2Kog2YjZhdi12LHZiNmB2KfYqiDZhdix2YPYsiDYqtmD2YTZgdipINin2YTZiNix2LTYqSDYtNmH2LEgNQ=="},
        {"compareExample", "2YLYp9ix2YYg2LHYqNit2YrYqSDZhdix2YPYsiDYqtmD2YTZgdipINmB2LHYuSAxINmF2Lkg2YHYsdi5IDIg2LTZh9ixIDQ="},
        {"summaryExample", "2KfYudi32YbZiiDZhdmE2K7YtSDYo9iv2KfYoSDZhdix2KfZg9iyINin2YTYqtmD2YTZgdipINi02YfYsSA0"},
        {"missingInvoiceExample", "2YXYpyDYp9mE2YHZiNin2KrZitixINin2YTYqtmKINmE2Kcg2YrZiNis2K8g2YTZh9inINmF2LHZg9iyINiq2YPZhNmB2KnYnw=="},
        {"missingJournalExample", "2YXYpyDYp9mE2YLZitmI2K8g2KfZhNiq2Yog2YTYpyDZitmI2KzYryDZhNmH2Kcg2YXYsdmD2LIg2KrZg9mE2YHYqdif"},
        {"chooseCostCenter", "2KfYrtiq2LEg2YXYsdmD2LIg2KfZhNiq2YPZhNmB2Kk6"},
        {"chooseFirstCostCenter", "2KfYrtiq2LEg2YXYsdmD2LIg2KfZhNiq2YPZhNmB2Kkg2KfZhNij2YjZhDo="},
        {"chooseSecondCostCenter", "2KfYrtiq2LEg2YXYsdmD2LIg2KfZhNiq2YPZhNmB2Kkg2KfZhNir2KfZhtmKOg=="},
        {"notFoundCost", "2YTZhSDYo9is2K8g2YXYsdmD2LIg2KrZg9mE2YHYqSDZhdi32KfYqNmC2KfZiyDZhNmAIA=="},
        {"clarifyCost", "2KfZg9iq2Kgg2KfYs9mFINmF2LHZg9iyINin2YTYqtmD2YTZgdipINio2LTZg9mEINij2YjYttitLg=="},
        {"needCost", "2K3Yr9ivINmF2LHZg9iyINin2YTYqtmD2YTZgdipLiDZhdir2KfZhDog2KrZgtix2YrYsSDYsdio2K3ZitipINmF2LHZg9iyINiq2YPZhNmB2Kkg2YHYsdi5IDEg2LTZh9ixIDQu"},
        {"needCompare", "2K3Yr9ivINmF2LHZg9iy2Yog2KfZhNiq2YPZhNmB2Kkg2YTZhNmF2YLYp9ix2YbYqS4g2YXYq9in2YQ6INmC2KfYsdmGINix2KjYrdmK2Kkg2YXYsdmD2LIg2KrZg9mE2YHYqSDZgdix2LkgMSDZhdi5INmB2LHYuSAyINi02YfYsSA0Lg=="},
        {"noData", "2YTYpyDYqtmI2KzYryDYqNmK2KfZhtin2Kog2KrYrdmE2YrZhNmK2Kkg2YXYt9in2KjZgtipINmE2YTZgdiq2LHYqSDYp9mE2YXYrdiv2K/YqS4="},
        {"pdfFail", "2KrZhSDYqtis2YfZitiyINin2YTYqNmK2KfZhtin2KrYjCDZhNmD2YYg2KrYudiw2LEg2KrZiNmE2YrYryDZhdmE2YEgUERGINmE2YTZhdit2KfYs9io2Kkg2KfZhNiq2K3ZhNmK2YTZitipLg=="},
        {"ready", "2KrZhSDYqtis2YfZitiyINiq2YLYsdmK2LEg2KfZhNmF2K3Yp9iz2KjYqSDYp9mE2KrYrdmE2YrZhNmK2Kku"},
        {"title", "2KfZhNmF2K3Yp9iz2KjYqSDYp9mE2KrYrdmE2YrZhNmK2Kk="},
        {"profitabilityTitle", "2KrZgtix2YrYsSDYsdio2K3ZitipINmF2LHZg9iyINiq2YPZhNmB2Kk="},
        {"expenseTitle", "2KrZgtix2YrYsSDZhdi12LHZiNmB2KfYqiDZhdix2YPYsiDYqtmD2YTZgdip"},
        {"revenueTitle", "2KrZgtix2YrYsSDYpdmK2LHYp9iv2KfYqiDZhdix2YPYsiDYqtmD2YTZgdip"},
        {"compareTitle", "2YXZgtin2LHZhtipINmF2LHYp9mD2LIg2KrZg9mE2YHYqQ=="},
        {"summaryTitle", "2YXZhNiu2LUg2KPYr9in2KEg2YXYsdin2YPYsiDYp9mE2KrZg9mE2YHYqQ=="},
        {"varianceTitle", "2KrYrdmE2YrZhCDYp9mG2K3Ysdin2YEg2YXYsdmD2LIg2KrZg9mE2YHYqQ=="},
        {"missingInvoicesTitle", "2YHZiNin2KrZitixINio2K/ZiNmGINmF2LHZg9iyINiq2YPZhNmB2Kk="},
        {"missingJournalsTitle", "2YLZitmI2K8g2KjYr9mI2YYg2YXYsdmD2LIg2KrZg9mE2YHYqQ=="},
        {"period", "2KfZhNmB2KrYsdip"},
        {"costCenter", "2YXYsdmD2LIg2KfZhNiq2YPZhNmB2Kk="},
        {"firstCostCenter", "2KfZhNmF2LHZg9iyINin2YTYo9mI2YQ="},
        {"secondCostCenter", "2KfZhNmF2LHZg9iyINin2YTYq9in2YbZig=="},
        {"defaultMonthNote", "2KrZhSDYp9iz2KrYrtiv2KfZhSDYp9mE2LTZh9ixINin2YTYrdin2YTZiiDZhNij2YYg2KfZhNmB2KrYsdipINmE2YUg2KrYsNmD2LEg2YHZiiDYp9mE2LfZhNioLg=="},
        {"colMetric", "2KfZhNio2YbYrw=="},
        {"colValue", "2KfZhNmC2YrZhdip"},
        {"colNotes", "2YXZhNin2K3YuNin2Ko="},
        {"colCostCenter", "2YXYsdmD2LIg2KfZhNiq2YPZhNmB2Kk="},
        {"colRevenue", "2KfZhNil2YrYsdin2K/Yp9iq"},
        {"colExpenses", "2KfZhNmF2LXYsdmI2YHYp9iq"},
        {"colProfit", "2KfZhNix2KjYrSDYo9mIINin2YTYudis2LI="},
        {"colMargin", "2KfZhNmH2KfZhdi0"},
        {"colInvoices", "2KfZhNmB2YjYp9iq2YrYsQ=="},
        {"colJournalDebit", "2YXYr9mK2YYg2KfZhNmC2YrZiNiv"},
        {"colJournalCredit", "2K/Yp9im2YYg2KfZhNmC2YrZiNiv"},
        {"colNet", "2KfZhNi12KfZgdmK"},
        {"colDocument", "2KfZhNmF2LPYqtmG2K8="},
        {"colDate", "2KfZhNiq2KfYsdmK2K4="},
        {"colAccount", "2KfZhNit2LPYp9io"},
        {"colStatement", "2KfZhNio2YrYp9mG"},
        {"colDebit", "2YXYr9mK2YY="},
        {"colCredit", "2K/Yp9im2YY="},
        {"colReason", "2KfZhNmF2YTYp9it2LjYqQ=="},
        {"revenueMetric", "2KXZitix2KfYr9in2Kog2KrZgtiv2YrYsdmK2Kk="},
        {"expenseMetric", "2YXYtdix2YjZgdin2Kog2KrZgtiv2YrYsdmK2Kk="},
        {"invoiceMetric", "2KXYrNmF2KfZhNmKINin2YTZgdmI2KfYqtmK2LE="},
        {"debitMetric", "2KXYrNmF2KfZhNmKINmF2K/ZitmGINin2YTZgtmK2YjYrw=="},
        {"creditMetric", "2KXYrNmF2KfZhNmKINiv2KfYptmGINin2YTZgtmK2YjYrw=="},
        {"netMetric", "2LXYp9mB2Yog2KfZhNmC2YrZiNiv"},
        {"profitMetric", "2YXYpNi02LEg2KfZhNix2KjYrdmK2Kk="},
        {"invoiceNoCost", "2YHYp9iq2YjYsdipINio2K/ZiNmGINmF2LHZg9iyINiq2YPZhNmB2Kk="},
        {"journalNoCost", "2YLZitivINio2K/ZiNmGINmF2LHZg9iyINiq2YPZhNmB2Kk="},
        {"routeSelected", "2KrZhSDYp9iu2KrZitin2LEg2YXYs9in2LEg2KfZhNmF2K3Yp9iz2KjYqSDYp9mE2KrYrdmE2YrZhNmK2Kku"},
        {"kwAnalytical", "2KfZhNmF2K3Yp9iz2KjYqSDYp9mE2KrYrdmE2YrZhNmK2Kk="},
        {"kwAnalysis", "2KrYrdmE2YrZhA=="},
        {"kwCostCenters", "2YXYsdin2YPYsiDYp9mE2KrZg9mE2YHYqQ=="},
        {"kwCostCenter", "2YXYsdmD2LIg2KrZg9mE2YHYqQ=="},
        {"kwCosts", "2KrZg9mE2YHYqQ=="},
        {"kwProfit", "2LHYqNit2YrYqQ=="},
        {"kwExpense", "2YXYtdix2YjZgdin2Ko="},
        {"kwExpense2", "2YXYtdix2YjZgQ=="},
        {"kwRevenue", "2KXZitix2KfYr9in2Ko="},
        {"kwRevenue2", "2KfZitix2KfYr9in2Ko="},
        {"kwCompare", "2YLYp9ix2YY="},
        {"kwCompare2", "2YXZgtin2LHZhtip"},
        {"kwPerformance", "2KPYr9in2KE="},
        {"kwPerformance2", "2KfYr9in2KE="},
        {"kwVariance", "2KfZhtit2LHYp9mB"},
        {"kwSummary", "2YXZhNiu2LU="},
        {"kwNoCost", "2KjYr9mI2YYg2YXYsdmD2LIg2KrZg9mE2YHYqQ=="},
        {"kwNoCost2", "2YTYpyDZitmI2KzYryDZhNmH2Kcg2YXYsdmD2LIg2KrZg9mE2YHYqQ=="},
        {"kwInvoices", "2YHZiNin2KrZitix"},
        {"kwInvoice", "2YHYp9iq2YjYsdip"},
        {"kwJournals", "2YLZitmI2K8="},
        {"kwJournal", "2YLZitiv"},
        {"kwMost", "2KPZg9ir2LE="},
        {"kwLeast", "2KPZgtmE"},
        {"kwWith", "2YXYuQ=="},
        {"kwWorkOrder", "2KPZhdixINi52YXZhA=="},
        {"kwWorkOrderDef", "2KPZhdixINin2YTYudmF2YQ="},
        {"kwProject", "2YXYtNix2YjYuQ=="},
        {"kwMovement", "2K3YsdmD2Kk="},
        {"kwReport", "2KrZgtix2YrYsQ=="},
        {"kwStatement", "2YPYtNmBINit2LPYp9io"},
        {"kwSales", "2YXYqNmK2LnYp9iq"},
        {"kwReceipts", "2KXZiti12KfZhNin2Ko="}
    }

    ''' <summary>
    ''' The private constructor stops instances from being created, because every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns True when this service has taken ownership of the message, and result then holds a
    ''' refusal, a picker, a failure or the export outcome. It returns False with result Nothing
    ''' when the text is empty or does not look like a cost-accounting request, so the caller can
    ''' route the message elsewhere.
    ''' </summary>
    Public Shared Function TryProcessMessage(chatId As Long, userText As String, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing

        ' A null userText becomes an empty string here, so an all-whitespace message ends as ""
        ' and is declined.
        Dim text = (If(userText, "")).Trim()
        If text = "" Then
            Return False
        End If

        ' The wizard phrase is checked before the keyword test and before the restriction check.
        ' An exact wizard phrase therefore always shows the mode buttons, even to a reader who
        ' would be refused below.
        If IsWizardRequest(text) Then
            result = BuildWizard(chatId, text, logContext)
            Return True
        End If

        If Not LooksLikeCostAccountingRequest(text) Then
            Return False
        End If

        ' A result other than Nothing is a refusal for the current reader. It is returned as
        ' handled, so no draft is built and no query runs.
        Dim restrictionResult = SilaTelegramSecrecy.RestrictedReaderRefusal()
        If restrictionResult IsNot Nothing Then
            result = restrictionResult
            Return True
        End If

        ' BuildDraft only parses the text. ResolveDraft then fills in the cost-center ids, or
        ' returns False with pendingResult set to a failure message or a picker to show instead.
        Dim draft = BuildDraft(text, logContext)
        Dim pendingResult As SilaProcessResult = Nothing
        If Not ResolveDraft(chatId, draft, logContext, pendingResult) Then
            result = pendingResult
            Return True
        End If

        result = BuildAndExport(draft, logContext)
        Return True
    End Function

    ''' <summary>
    ''' Trims the name and compares it with CallbackAction ignoring case. A null name compares as an
    ''' empty string and gives False.
    ''' </summary>
    Public Shared Function IsCallbackAction(actionName As String) As Boolean
        Return String.Equals((If(actionName, "")).Trim(), CallbackAction, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' True for any of the three pending types this class creates. The input is trimmed and
    ''' lowercased first, so "Cost_Accounting_Wizard " still matches.
    ''' </summary>
    Public Shared Function IsCostAccountingPendingType(entityType As String) As Boolean
        Dim cleanType = (If(entityType, "")).Trim().ToLowerInvariant()
        Return cleanType = EntityCostCenter OrElse cleanType = EntitySecondCostCenter OrElse cleanType = EntityWizard
    End Function

    ''' <summary>
    ''' Handles wizard button taps. The callback data must split on "|" into exactly four segments,
    ''' whose first segment is CallbackAction, as in "ca|&lt;session&gt;|summary|0". The mode token
    ''' only chooses which guidance message to return; no draft is built and no query runs.
    ''' </summary>
    Public Shared Function ProcessCallback(chatId As Long, callbackData As String, logContext As SilaAiLogContext) As SilaProcessResult
        Dim parts = (If(callbackData, "")).Split("|"c)
        If parts.Length <> 4 OrElse Not IsCallbackAction(parts(0)) Then
            Return SilaProcessResult.CreateFailure(T("clarifyCost"), "")
        End If

        Dim sessionId = parts(1).Trim()
        Dim modeToken = parts(2).Trim().ToLowerInvariant()
        Dim pending As SilaPendingPlanSession = Nothing
        Dim message As String = ""
        ' The session must still exist in the store for this same chat id. A lookup that fails or
        ' returns Nothing gives the needCost failure.
        If Not SilaAiSessionStore.TryGetPendingPlan(sessionId, chatId, pending, message) OrElse pending Is Nothing Then
            Return SilaProcessResult.CreateFailure(T("needCost"), "")
        End If

        ' The session is removed before the mode token is checked, so even an unknown token uses
        ' it up. A second tap on any button of the same keyboard then fails with needCost.
        SilaAiSessionStore.RemovePendingPlan(sessionId)

        ' These are wizard tokens, not draft modes: "profit" here corresponds to the draft mode
        ' "profitability", and "compare" corresponds to "comparison".
        If modeToken = "profit" OrElse modeToken = "expense" OrElse modeToken = "revenue" _
            OrElse modeToken = "compare" OrElse modeToken = "summary" OrElse modeToken = "missing" Then
            Return SilaProcessResult.CreateSuccess(BuildWizardModeMessage(modeToken), "", 0, EntityWizard, "", "", "", "application/pdf")
        End If

        Return SilaProcessResult.CreateFailure(T("clarifyCost"), "")
    End Function

    ''' <summary>
    ''' Continues a request after the user picks a cost center from a picker built by
    ''' BuildCostCenterPicker. It rebuilds the draft from the session JSON, writes the pick into the
    ''' slot named by entityType, then runs the same resolution and export path that
    ''' TryProcessMessage uses.
    ''' </summary>
    Public Shared Function ProcessDraftPick(chatId As Long, pending As SilaPendingPlanSession, entityType As String, entityId As Integer, logContext As SilaAiLogContext) As SilaProcessResult
        If pending Is Nothing Then
            Return SilaProcessResult.CreateFailure(T("needCost"), "")
        End If

        Dim draft As SilaCostAccountingDraft = Nothing
        Try
            ' Any deserialization exception is swallowed. A broken payload and a JSON "null"
            ' payload both leave draft as Nothing and are handled just below.
            draft = JsonConvert.DeserializeObject(Of SilaCostAccountingDraft)(pending.PendingPlanJson)
        Catch
            draft = Nothing
        End Try

        ' A session that cannot be restored is removed, so the user starts over instead of tapping
        ' a dead picker again.
        If draft Is Nothing Then
            SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
            Return SilaProcessResult.CreateFailure(T("needCost"), "")
        End If

        ' Only the two cost-center types are accepted here. A wizard type or any other value fails
        ' with clarifyCost and leaves the session in the store.
        Dim cleanType = (If(entityType, "")).Trim().ToLowerInvariant()
        If cleanType <> EntityCostCenter AndAlso cleanType <> EntitySecondCostCenter Then
            Return SilaProcessResult.CreateFailure(T("clarifyCost"), "")
        End If

        ' The picked id is checked again against the database. If it is not found or has no Id,
        ' the failure quotes the raw id and the session is kept.
        Dim pickedCostCenter = VelratoCostCenterResolver.LookupById(entityId, logContext)
        If pickedCostCenter Is Nothing OrElse Not pickedCostCenter.Id.HasValue Then
            Return SilaProcessResult.CreateFailure(T("notFoundCost") & entityId.ToString(CultureInfo.InvariantCulture) & "." & vbCrLf & T("clarifyCost"), "")
        End If

        ' The second slot is filled only for the second-cost-center type. Any other accepted type
        ' fills the first slot.
        If cleanType = EntitySecondCostCenter Then
            draft.SecondCostCenterId = pickedCostCenter.Id.Value
            draft.SecondCostCenterName = If(pickedCostCenter.Name, "")
        Else
            draft.CostCenterId = pickedCostCenter.Id.Value
            draft.CostCenterName = If(pickedCostCenter.Name, "")
        End If

        ' The session is removed only after the draft has received a valid pick.
        SilaAiSessionStore.RemovePendingPlan(pending.SessionId)

        Dim pendingResult As SilaProcessResult = Nothing
        ' ResolveDraft runs again on the updated draft. In comparison mode the first id is now
        ' above zero, so it moves on to the second cost center and may return a new picker tied to
        ' a new session.
        If Not ResolveDraft(chatId, draft, logContext, pendingResult) Then
            Return pendingResult
        End If

        ' In this path the restriction check runs after cost-center resolution, so a restricted
        ' reader may first see another picker before being refused.
        Dim restrictionResult = SilaTelegramSecrecy.RestrictedReaderRefusal()
        If restrictionResult IsNot Nothing Then
            Return restrictionResult
        End If

        Return BuildAndExport(draft, logContext)
    End Function

    ''' <summary>
    ''' Saves a wizard session and returns a keyboard with one mode button per row, followed by the
    ''' general examples text. The session id is embedded in every callback, so ProcessCallback can
    ''' find and remove the session when any button is tapped.
    ''' </summary>
    Private Shared Function BuildWizard(chatId As Long, userText As String, logContext As SilaAiLogContext) As SilaProcessResult
        ' The "N" format gives 32 hex digits with no dashes, and the first 16 are used as the
        ' session id. This keeps the id short inside callback strings.
        Dim pending As New SilaPendingPlanSession() With {
            .SessionId = Guid.NewGuid().ToString("N").Substring(0, 16),
            .ChatId = chatId,
            .UserText = userText,
            .PendingEntityType = EntityWizard,
            .PendingPlanJson = "{}"
        }
        SilaAiSessionStore.SavePendingPlan(pending)

        Dim rows As New List(Of InlineKeyboardButton())()
        ' Every callback has the form "ca|<session>|<token>|0". The fixed trailing "0" makes the
        ' four segments that ProcessCallback requires.
        rows.Add({
            VelratoTelegramInlinePicker.BuildCallbackButton(T("profitBtn"), "ca|" & pending.SessionId & "|profit|0", logContext)
        })
        rows.Add({
            VelratoTelegramInlinePicker.BuildCallbackButton(T("expenseBtn"), "ca|" & pending.SessionId & "|expense|0", logContext)
        })
        rows.Add({
            VelratoTelegramInlinePicker.BuildCallbackButton(T("revenueBtn"), "ca|" & pending.SessionId & "|revenue|0", logContext)
        })
        rows.Add({
            VelratoTelegramInlinePicker.BuildCallbackButton(T("compareBtn"), "ca|" & pending.SessionId & "|compare|0", logContext)
        })
        rows.Add({
            VelratoTelegramInlinePicker.BuildCallbackButton(T("summaryBtn"), "ca|" & pending.SessionId & "|summary|0", logContext)
        })
        rows.Add({
            VelratoTelegramInlinePicker.BuildCallbackButton(T("missingBtn"), "ca|" & pending.SessionId & "|missing|0", logContext)
        })

        Dim markup As New InlineKeyboardMarkup(rows)
        Return SilaProcessResult.CreateNeedUserPick(T("wizardMessage") & vbCrLf & vbCrLf & BuildExamplesText(), markup, pending)
    End Function

    ''' <summary>
    ''' Decides whether free text is a cost-accounting request by testing normalized keyword terms.
    ''' The rules run in a fixed order, and the first rule that applies returns the answer. Text
    ''' that matches none of them gives False.
    ''' </summary>
    Private Shared Function LooksLikeCostAccountingRequest(text As String) As Boolean
        Dim normalizedText = Normalize(text)
        If normalizedText = "" Then Return False
        ' Operational reports about sales, invoices, receipts or journals are declined first, so
        ' the keyword rules below never see them.
        If IsProtectedOperationalReport(normalizedText) Then
            Return False
        End If

        ' A "no cost center" phrase settles the answer on its own. It counts only when invoice or
        ' journal words are also present, and the later rules are not tried in either case.
        If ContainsTerm(normalizedText, "kwNoCost") OrElse ContainsTerm(normalizedText, "kwNoCost2") Then
            Return ContainsAnyTerm(normalizedText, "kwInvoices", "kwInvoice", "kwJournals", "kwJournal")
        End If

        ' The general analytics phrase or the plural cost-centers term is enough by itself.
        If ContainsAnyTerm(normalizedText, "kwAnalytical", "kwCostCenters") Then
            Return True
        End If

        ' The singular cost-center term needs an analytic word next to it, such as profit,
        ' expense, revenue, compare, performance, variance, summary, most or least.
        If ContainsTerm(normalizedText, "kwCostCenter") AndAlso ContainsAnyTerm(normalizedText, "kwProfit", "kwExpense", "kwRevenue", "kwRevenue2", "kwCompare", "kwCompare2", "kwPerformance", "kwPerformance2", "kwVariance", "kwSummary", "kwMost", "kwLeast") Then
            Return True
        End If

        ' Work-order or project words need a profit, expense, revenue, performance, summary or
        ' report word before the text counts.
        If ContainsAnyTerm(normalizedText, "kwWorkOrder", "kwWorkOrderDef", "kwProject") AndAlso ContainsAnyTerm(normalizedText, "kwProfit", "kwExpense", "kwRevenue", "kwRevenue2", "kwPerformance", "kwPerformance2", "kwSummary", "kwReport") Then
            Return True
        End If

        ' Compare words alone are not enough; one of profit, expense, revenue or performance must
        ' also appear.
        If ContainsAnyTerm(normalizedText, "kwCompare", "kwCompare2") AndAlso ContainsAnyTerm(normalizedText, "kwProfit", "kwExpense", "kwRevenue", "kwPerformance") Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' The whole normalized text must equal one of three phrases exactly, not merely contain it.
    ''' Longer sentences therefore go through keyword detection instead of opening the wizard.
    ''' </summary>
    Private Shared Function IsWizardRequest(text As String) As Boolean
        Dim normalized = Normalize(text)
        If normalized = "" Then Return False
        Return normalized = Term("kwAnalytical") OrElse normalized = Term("kwCostCenters") _
            OrElse normalized = Normalize(T("kwAnalysis") & " " & T("kwCostCenters"))
    End Function

    ''' <summary>
    ''' True only when a movement, report or statement word appears, no analytic word appears, and a
    ''' sales, invoice, receipt or journal word appears. A single analytic word is enough to keep
    ''' the request here.
    ''' </summary>
    Private Shared Function IsProtectedOperationalReport(normalizedText As String) As Boolean
        If Not ContainsAnyTerm(normalizedText, "kwMovement", "kwReport", "kwStatement") Then
            Return False
        End If

        If ContainsAnyTerm(normalizedText, "kwProfit", "kwExpense", "kwRevenue", "kwRevenue2", "kwCompare", "kwCompare2",
                           "kwSummary", "kwPerformance", "kwPerformance2", "kwNoCost", "kwNoCost2") Then
            Return False
        End If

        Return ContainsAnyTerm(normalizedText, "kwSales", "kwInvoices", "kwInvoice", "kwReceipts", "kwJournals", "kwJournal")
    End Function

    ''' <summary>
    ''' Builds the draft in a fixed order. The date range comes first, then the mode and the
    ''' missing-target, then the work order id. A work order id above zero overrides the detected
    ''' mode. Cost-center phrases are extracted last, because ExtractCostCenterTexts depends on the
    ''' final mode.
    ''' </summary>
    Private Shared Function BuildDraft(text As String, logContext As SilaAiLogContext) As SilaCostAccountingDraft
        Dim draft As New SilaCostAccountingDraft() With {
            .OriginalText = (If(text, "")).Trim()
        }

        ApplyDateRange(draft, logContext)
        draft.Mode = DetectMode(draft.OriginalText)
        draft.MissingTarget = DetectMissingTarget(draft.OriginalText)
        draft.WorkOrderId = ExtractWorkOrderId(draft.OriginalText)
        ' Any positive id found by ExtractWorkOrderId switches the draft to work_order mode,
        ' whatever DetectMode chose.
        If draft.WorkOrderId > 0 Then
            draft.Mode = "work_order"
        End If
        ExtractCostCenterTexts(draft)
        Return draft
    End Function

    ''' <summary>
    ''' Uses the range found by SilaDateRangeResolver only when both ends are non-blank. Otherwise
    ''' it falls back to the current month up to today and sets UsedDefaultDate, which later adds a
    ''' note to the report header.
    ''' </summary>
    Private Shared Sub ApplyDateRange(draft As SilaCostAccountingDraft, logContext As SilaAiLogContext)
        Dim draftRange = SilaDateRangeResolver.Resolve(draft.OriginalText, New VelratoPlanDateRange(), logContext)
        ' A range with only one end counts as no range at all and gets the default below.
        If draftRange IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(draftRange.From) AndAlso Not String.IsNullOrWhiteSpace(draftRange.To) Then
            draft.FromDate = draftRange.From
            draft.ToDate = draftRange.To
            draft.UsedDefaultDate = False
            Return
        End If

        ' For example, on the 17th of a month the default runs from day 1 to day 17 of that month.
        ' Both ends are formatted as yyyy-MM-dd with the invariant culture, so ParseDateOrToday
        ' can read them back.
        Dim today = Date.Today
        draft.FromDate = New Date(today.Year, today.Month, 1).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        draft.ToDate = today.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        draft.UsedDefaultDate = True
    End Sub

    ''' <summary>
    ''' Checks modes in priority order and returns the first match. A text with both a compare word
    ''' and an expense word gives "comparison", and a text that matches nothing gives
    ''' "profitability".
    ''' </summary>
    Private Shared Function DetectMode(text As String) As String
        Dim normalized = Normalize(text)
        If ContainsAnyTerm(normalized, "kwNoCost", "kwNoCost2") Then
            Return "missing"
        End If
        If ContainsAnyTerm(normalized, "kwCompare", "kwCompare2") Then
            Return "comparison"
        End If
        If ContainsTerm(normalized, "kwVariance") Then
            Return "variance"
        End If
        If ContainsAnyTerm(normalized, "kwSummary", "kwPerformance", "kwPerformance2", "kwMost", "kwLeast") Then
            Return "summary"
        End If
        If ContainsAnyTerm(normalized, "kwExpense", "kwExpense2") Then
            Return "expense"
        End If
        If ContainsAnyTerm(normalized, "kwRevenue", "kwRevenue2") Then
            Return "revenue"
        End If
        Return "profitability"
    End Function

    ''' <summary>
    ''' Invoices are checked first, so a text that mentions both invoices and journals gives
    ''' "invoices". A text that mentions neither gives "all".
    ''' </summary>
    Private Shared Function DetectMissingTarget(text As String) As String
        Dim normalized = Normalize(text)
        If ContainsAnyTerm(normalized, "kwInvoices", "kwInvoice") Then Return "invoices"
        If ContainsAnyTerm(normalized, "kwJournals", "kwJournal") Then Return "journals"
        Return "all"
    End Function

    ''' <summary>
    ''' Fills the cost-center phrases of the draft from the original text, with date expressions
    ''' removed. Summary, missing and work_order drafts keep empty phrases, because ResolveDraft
    ''' does not need a cost center for them.
    ''' </summary>
    Private Shared Sub ExtractCostCenterTexts(draft As SilaCostAccountingDraft)
        If draft Is Nothing OrElse draft.Mode = "summary" OrElse draft.Mode = "missing" OrElse draft.Mode = "work_order" Then Return

        ' Date expressions are removed first so that their words and digits do not end up inside
        ' the cost-center phrase that is sent to the resolver.
        Dim textPart = SilaDateRangeResolver.StripDateExpressions(If(draft.OriginalText, ""))
        textPart = Regex.Replace(textPart, "\s+", " ").Trim()

        If draft.Mode = "comparison" Then
            ' In comparison mode the text is split at the first standalone "with" term. Without
            ' that separator the whole text becomes the first phrase, the second stays empty, and
            ' ResolveDraft then answers with needCompare.
            Dim parts = SplitByArabicWith(textPart)
            If parts.Length >= 2 Then
                draft.CostCenterText = CleanCostCenterText(parts(0))
                draft.SecondCostCenterText = CleanCostCenterText(parts(1))
                Return
            End If
            draft.CostCenterText = CleanCostCenterText(textPart)
            Return
        End If

        draft.CostCenterText = CleanCostCenterText(textPart)
    End Sub

    ''' <summary>
    ''' Splits the text in two around the first "with" term, which must have a space on both sides.
    ''' Text such as "A &lt;with&gt; B" gives {"A", "B"}. Without a match it returns a one-element
    ''' array holding the whole value.
    ''' </summary>
    Private Shared Function SplitByArabicWith(value As String) As String()
        Dim separator = " " & T("kwWith") & " "
        Dim index = (If(value, "")).IndexOf(separator, StringComparison.OrdinalIgnoreCase)
        If index < 0 Then Return {If(value, "")}

        ' Any later occurrences of the separator stay inside the second part.
        Return {value.Substring(0, index), value.Substring(index + separator.Length)}
    End Function

    ''' <summary>
    ''' Removes keyword terms, ISO-style dates, extra spaces and trailing punctuation, so that
    ''' mostly the cost-center name remains.
    ''' </summary>
    Private Shared Function CleanCostCenterText(value As String) As String
        Dim cleaned = If(value, "")
        Dim removableTerms = New String() {
            "kwAnalytical", "kwCostCenters", "kwCostCenter", "kwProfit", "kwExpense",
            "kwExpense2", "kwRevenue", "kwRevenue2", "kwCompare", "kwCompare2",
            "kwPerformance", "kwPerformance2", "kwVariance", "kwSummary", "kwReport", "kwCosts"
        }
        For Each key In removableTerms
            ' The terms are removed from the raw text with a plain case-sensitive Replace, not
            ' from normalized text. A spelling that matched only after NormalizeArabic stays in
            ' the phrase.
            cleaned = cleaned.Replace(T(key), " ")
        Next
        ' Dates written as four digits, dash, two digits, dash, two digits are removed even if the
        ' date resolver did not strip them.
        cleaned = Regex.Replace(cleaned, "\b\d{4}-\d{2}-\d{2}\b", " ")
        ' Extra spaces are collapsed, then leading and trailing spaces, periods, commas, colons
        ' and the Arabic question mark are trimmed.
        cleaned = Regex.Replace(cleaned, "\s+", " ").Trim(" "c, "."c, ","c, ":"c, "؟"c)
        Return cleaned
    End Function

    ''' <summary>
    ''' Returns 0 unless a work-order or project word is present, so plain numbers in other
    ''' requests, such as cost-center numbers, are never read as work order ids.
    ''' </summary>
    Private Shared Function ExtractWorkOrderId(text As String) As Integer
        If Not ContainsAnyTerm(Normalize(text), "kwWorkOrder", "kwWorkOrderDef", "kwProject") Then Return 0

        ' Date expressions are stripped first, then the first run of digits left in the text is
        ' taken. Digits beyond Integer range fail TryParse
        ' and give 0, which leaves the mode unchanged.
        Dim textPart = SilaDateRangeResolver.StripDateExpressions(If(text, ""))
        ' Numeric dates with "/", "-" or "." separators are also blanked out, so their digits are
        ' not taken as the id.
        textPart = Regex.Replace(textPart, "\d{1,4}[\/\-\.]\d{1,2}[\/\-\.]\d{1,4}", " ")
        Dim match = Regex.Match(textPart, "(\d+)", RegexOptions.CultureInvariant)
        If Not match.Success Then Return 0

        Dim id As Integer = 0
        Return If(Integer.TryParse(match.Groups(1).Value, id), id, 0)
    End Function

    ''' <summary>
    ''' Returns True when the draft has everything its mode needs. Otherwise it returns False with
    ''' result set to a failure or to a picker. The draft is changed in place when a cost center
    ''' resolves, so a later call skips any slot whose id is already above zero.
    ''' </summary>
    Private Shared Function ResolveDraft(chatId As Long, draft As SilaCostAccountingDraft, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing
        If draft Is Nothing Then
            result = SilaProcessResult.CreateFailure(T("needCost"), "")
            Return False
        End If

        ' Work-order drafts need no cost center. A zero id here gets
        ' BuildWizardModeMessage("work_order"), which falls through to the general examples text.
        If draft.Mode = "work_order" Then
            If draft.WorkOrderId <= 0 Then
                result = SilaProcessResult.CreateFailure(BuildWizardModeMessage("work_order"), "")
                Return False
            End If
            Return True
        End If

        ' Both phrases must be present before any lookup runs. The first cost center is resolved
        ' before the second, so the user picks them in that order when both are ambiguous.
        If draft.Mode = "comparison" Then
            If draft.CostCenterText = "" OrElse draft.SecondCostCenterText = "" Then
                result = SilaProcessResult.CreateFailure(T("needCompare"), "")
                Return False
            End If

            ' The check on the id lets a draft restored by ProcessDraftPick skip the slot that was
            ' already picked.
            If draft.CostCenterId <= 0 Then
                Dim firstResult = ResolveOneCostCenter(chatId, draft, draft.CostCenterText, EntityCostCenter, logContext)
                If firstResult IsNot Nothing Then
                    result = firstResult
                    Return False
                End If
            End If

            If draft.SecondCostCenterId <= 0 Then
                Dim secondResult = ResolveOneCostCenter(chatId, draft, draft.SecondCostCenterText, EntitySecondCostCenter, logContext)
                If secondResult IsNot Nothing Then
                    result = secondResult
                    Return False
                End If
            End If

            Return True
        End If

        ' Summary and missing reports cover all cost centers, so no lookup is needed.
        If draft.Mode = "summary" OrElse draft.Mode = "missing" Then Return True

        ' The other modes need a phrase or an id already picked. Having neither gives the needCost
        ' prompt.
        If draft.CostCenterText = "" AndAlso draft.CostCenterId <= 0 Then
            result = SilaProcessResult.CreateFailure(T("needCost"), "")
            Return False
        End If

        If draft.CostCenterId <= 0 Then
            Dim costResult = ResolveOneCostCenter(chatId, draft, draft.CostCenterText, EntityCostCenter, logContext)
            If costResult IsNot Nothing Then
                result = costResult
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Resolves one phrase and returns Nothing on success, after writing the id and name into the
    ''' slot chosen by pendingType. On an ambiguous match it returns a picker. When nothing matches
    ''' it returns a failure that quotes the phrase.
    ''' </summary>
    Private Shared Function ResolveOneCostCenter(chatId As Long, draft As SilaCostAccountingDraft, sourceText As String, pendingType As String, logContext As SilaAiLogContext) As SilaProcessResult
        Dim resolution = VelratoCostCenterResolver.Resolve(New VelratoEntityRef("cost_center") With {.Text = sourceText}, logContext)

        ' On success resolution.ResolvedEntity.Id.Value is read directly, so a resolved entity is
        ' expected to carry an id.
        If resolution IsNot Nothing AndAlso resolution.IsResolved Then
            If pendingType = EntitySecondCostCenter Then
                draft.SecondCostCenterId = resolution.ResolvedEntity.Id.Value
                draft.SecondCostCenterName = If(resolution.ResolvedEntity.Name, "")
            Else
                draft.CostCenterId = resolution.ResolvedEntity.Id.Value
                draft.CostCenterName = If(resolution.ResolvedEntity.Name, "")
            End If
            Return Nothing
        End If

        If resolution IsNot Nothing AndAlso resolution.Suggestions IsNot Nothing AndAlso resolution.Suggestions.Count > 0 Then
            Dim options As New List(Of VelratoSuggestionOption)()
            For Each [option] In resolution.Suggestions
                ' Suggestions that are Nothing or have an id of zero or less are dropped. If every
                ' suggestion is dropped, BuildCostCenterPicker receives an empty list and answers
                ' with clarifyCost.
                If [option] IsNot Nothing AndAlso [option].EntityId > 0 Then
                    options.Add(New VelratoSuggestionOption() With {
                        .EntityType = pendingType,
                        .EntityId = [option].EntityId,
                        .Label = [option].Label,
                        .SecondaryLabel = [option].SecondaryLabel,
                        .Score = [option].Score,
                        .MatchMode = [option].MatchMode
                    })
                End If
            Next
            ' Each option is tagged with pendingType, so the pick that comes back tells
            ' ProcessDraftPick which slot to fill.
            Return BuildCostCenterPicker(chatId, draft, options, pendingType, logContext)
        End If

        Return SilaProcessResult.CreateFailure(T("notFoundCost") & """" & sourceText & """." & vbCrLf & T("clarifyCost"), "")
    End Function

    ''' <summary>
    ''' Saves the whole draft as JSON in a new pending session and returns an inline picker for it.
    ''' ProcessDraftPick restores the draft from this JSON, so every field set so far, including
    ''' dates and a first cost center already picked, survives the round trip.
    ''' </summary>
    Private Shared Function BuildCostCenterPicker(chatId As Long, draft As SilaCostAccountingDraft, options As List(Of VelratoSuggestionOption), pendingType As String, logContext As SilaAiLogContext) As SilaProcessResult
        If options Is Nothing OrElse options.Count = 0 Then
            Return SilaProcessResult.CreateFailure(T("clarifyCost"), "")
        End If

        Dim pending As New SilaPendingPlanSession() With {
            .SessionId = Guid.NewGuid().ToString("N").Substring(0, 16),
            .ChatId = chatId,
            .UserText = draft.OriginalText,
            .PendingPlanJson = JsonConvert.SerializeObject(draft),
            .PendingEntityType = pendingType,
            .Options = options
        }
        SilaAiSessionStore.SavePendingPlan(pending)

        ' The picker keyboard is tied to the session id and entity type, so a tap leads back to
        ' this session.
        Dim markup = VelratoTelegramInlinePicker.BuildPicker(pending.SessionId, pendingType, options, logContext)
        ' The prompt depends on the slot. The second slot gets the second-cost-center prompt, the
        ' first slot of a comparison gets the first-cost-center prompt, and every other case gets
        ' the plain choose prompt.
        Dim prompt = If(pendingType = EntitySecondCostCenter, T("chooseSecondCostCenter"), If(draft.Mode = "comparison", T("chooseFirstCostCenter"), T("chooseCostCenter")))
        Return SilaProcessResult.CreateNeedUserPick(prompt, markup, pending)
    End Function

    ''' <summary>
    ''' Returns a failure result with a fixed message for every draft. None of the report builders
    ''' below is called from here.
    ''' </summary>
    Private Shared Function BuildAndExport(draft As SilaCostAccountingDraft, logContext As SilaAiLogContext) As SilaProcessResult
        Return SilaProcessResult.CreateFailure("لم يكتمل ربط هذا التحليل بالتقرير الأصلي؛ لا يمكن إصدار أرقام موثوقة منه حاليًا. استخدم التقرير الأصلي من قائمة التقارير.", "")
    End Function

    ''' <summary>
    ''' Loads the per-cost-center totals, adds derived revenue, profit and margin columns, sorts the
    ''' rows, and writes one formatted row per cost center, a total row and a footer. Returns
    ''' Nothing when there is no data, so the caller can show the noData text.
    ''' </summary>
    Private Shared Function BuildSummaryReport(draft As SilaCostAccountingDraft, logContext As SilaAiLogContext) As SilaGenericTableReport
        Dim data = LoadCostCenterSummaryData(draft, logContext)
        If data Is Nothing OrElse data.Rows.Count = 0 Then
            Return Nothing
        End If

        ' The calculations must run before sorting, because the sort may use ProfitAmount, which
        ' exists only after ApplySummaryCalculations.
        ApplySummaryCalculations(data)
        SortSummaryRows(data, draft)

        Dim report = CreateBaseReport(GetTitleForMode(draft), draft)
        AddColumn(report, "cost_center", T("colCostCenter"), "right", 190)
        AddColumn(report, "revenue", T("colRevenue"), "center", 100)
        AddColumn(report, "expenses", T("colExpenses"), "center", 100)
        AddColumn(report, "profit", T("colProfit"), "center", 105)
        AddColumn(report, "margin", T("colMargin"), "center", 70)
        AddColumn(report, "invoice_total", T("colInvoices"), "center", 105)
        AddColumn(report, "journal_debit", T("colJournalDebit"), "center", 100)
        AddColumn(report, "journal_credit", T("colJournalCredit"), "center", 100)
        AddColumn(report, "notes", T("colNotes"), "right", 170)

        ' Totals are added up from the raw decimals of each row, not from the formatted cells, so
        ' rounding in FormatMoney does not build up in the total row.
        Dim totals As New DecimalTotals()
        For Each row As DataRow In data.Rows
            Dim outputRow As New SilaGenericTableRow()
            outputRow.Cells.Add(SafeString(row, "TreeCostName"))
            outputRow.Cells.Add(FormatMoney(SafeDecimal(row, "EffectiveRevenue")))
            outputRow.Cells.Add(FormatMoney(SafeDecimal(row, "ExpenseAmount")))
            outputRow.Cells.Add(FormatMoney(SafeDecimal(row, "ProfitAmount")))
            outputRow.Cells.Add(FormatPercent(SafeDecimal(row, "MarginPercent")))
            outputRow.Cells.Add(FormatMoney(SafeDecimal(row, "InvoiceTotal")))
            outputRow.Cells.Add(FormatMoney(SafeDecimal(row, "JournalDebit")))
            outputRow.Cells.Add(FormatMoney(SafeDecimal(row, "JournalCredit")))
            outputRow.Cells.Add(BuildSummaryNote(row))
            report.Rows.Add(outputRow)
            totals.Add(row)
        Next

        ' The total row is added after the data rows and is marked as RowKind "total".
        ' SourceRowCount counts only data rows.
        AddSummaryTotalRow(report, totals)
        report.SourceRowCount = data.Rows.Count
        AddSummaryFooter(report, totals)
        Return report
    End Function

    ''' <summary>
    ''' Lists accounts with their debit, credit and net amounts for one cost center, limited to
    ''' expense accounts or, in revenue mode, to revenue and sales accounts. A final total row sums
    ''' each money column. Returns Nothing when the query gives no rows.
    ''' </summary>
    Private Shared Function BuildAccountBreakdownReport(draft As SilaCostAccountingDraft, logContext As SilaAiLogContext) As SilaGenericTableReport
        Dim data = LoadAccountBreakdownData(draft, logContext)
        If data Is Nothing OrElse data.Rows.Count = 0 Then
            Return Nothing
        End If

        Dim report = CreateBaseReport(GetTitleForMode(draft), draft)
        AddColumn(report, "account", T("colAccount"), "right", 220)
        AddColumn(report, "debit", T("colDebit"), "center", 105)
        AddColumn(report, "credit", T("colCredit"), "center", 105)
        AddColumn(report, "net", T("colNet"), "center", 105)
        AddColumn(report, "statement", T("colStatement"), "right", 260)

        Dim totalDebit As Decimal = 0D
        Dim totalCredit As Decimal = 0D
        Dim totalNet As Decimal = 0D

        For Each row As DataRow In data.Rows
            Dim outputRow As New SilaGenericTableRow()
            outputRow.Cells.Add(SafeString(row, "AccountName"))
            outputRow.Cells.Add(FormatMoney(SafeDecimal(row, "DebitAmount")))
            outputRow.Cells.Add(FormatMoney(SafeDecimal(row, "CreditAmount")))
            outputRow.Cells.Add(FormatMoney(SafeDecimal(row, "NetAmount")))
            outputRow.Cells.Add(SafeString(row, "SampleNote"))
            report.Rows.Add(outputRow)

            totalDebit += SafeDecimal(row, "DebitAmount")
            totalCredit += SafeDecimal(row, "CreditAmount")
            totalNet += SafeDecimal(row, "NetAmount")
        Next

        ' The total row reuses the colNet caption as its label. Its statement cell stays empty so
        ' the row still has one cell per column.
        Dim totalRow As New SilaGenericTableRow() With {.RowKind = "total"}
        totalRow.Cells.Add(T("colNet"))
        totalRow.Cells.Add(FormatMoney(totalDebit))
        totalRow.Cells.Add(FormatMoney(totalCredit))
        totalRow.Cells.Add(FormatMoney(totalNet))
        totalRow.Cells.Add("")
        report.Rows.Add(totalRow)

        report.SourceRowCount = data.Rows.Count
        Return report
    End Function

    ''' <summary>
    ''' Turns the combined missing-cost-center table into report rows in the order it was filled,
    ''' with invoices first and then journals. Returns Nothing when neither query found anything.
    ''' </summary>
    Private Shared Function BuildMissingCostCenterReport(draft As SilaCostAccountingDraft, logContext As SilaAiLogContext) As SilaGenericTableReport
        Dim data = LoadMissingCostCenterData(draft, logContext)
        If data Is Nothing OrElse data.Rows.Count = 0 Then
            Return Nothing
        End If

        Dim report = CreateBaseReport(GetTitleForMode(draft), draft)
        AddColumn(report, "reason", T("colReason"), "right", 150)
        AddColumn(report, "date", T("colDate"), "center", 90)
        AddColumn(report, "document", T("colDocument"), "center", 110)
        AddColumn(report, "account", T("colAccount"), "right", 190)
        AddColumn(report, "value", T("colValue"), "center", 100)
        AddColumn(report, "statement", T("colStatement"), "right", 260)

        For Each row As DataRow In data.Rows
            Dim outputRow As New SilaGenericTableRow()
            outputRow.Cells.Add(SafeString(row, "Reason"))
            ' AppendMissingInvoices and AppendMissingJournals store Date.MinValue for a null date,
            ' and FormatDateValue shows that as an empty cell.
            outputRow.Cells.Add(FormatDateValue(row("DocumentDate")))
            outputRow.Cells.Add(SafeString(row, "DocumentCaption"))
            outputRow.Cells.Add(SafeString(row, "AccountName"))
            outputRow.Cells.Add(FormatMoney(SafeDecimal(row, "Amount")))
            outputRow.Cells.Add(SafeString(row, "NoteText"))
            report.Rows.Add(outputRow)
        Next

        report.SourceRowCount = data.Rows.Count
        Return report
    End Function

    ''' <summary>
    ''' Builds and runs one SQL query that returns invoice and journal totals per cost center.
    ''' Optional filters are joined in as SQL fragments, while values are passed as parameters. The
    ''' rows returned then pass through the cost-center permission filter before the caller sees
    ''' them.
    ''' </summary>
    Private Shared Function LoadCostCenterSummaryData(draft As SilaCostAccountingDraft, logContext As SilaAiLogContext) As DataTable
        ' Each soft-delete predicate comes from the schema inspector and is joined into the WHERE
        ' clause as it is. It depends on whether the Del column exists on the table.
        Dim invoiceSoftDeletePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblFatora", "f", "Del")
        Dim journalHeaderSoftDeletePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaid", "q", "Del")
        Dim journalNoSoftDeletePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaidNo", "n", "Del")
        ' The sheet and owner permission conditions may come back blank. They are added to the
        ' invoice WHERE list only when they are not blank.
        Dim invoiceSheetCondition = SilaPermissionService.BuildCurrentSheetPermissionCondition("f.DocumentType", logContext, "cost_accounting")
        Dim invoiceOwnerCondition = SilaPermissionService.BuildCurrentInvoiceOwnerCondition("f.SaveUser", "f.FatoraType", logContext)
        Dim costCenterCondition = ""
        Dim journalCostCenterCondition = ""
        Dim workOrderCondition = ""
        Dim journalWorkOrderCondition = ""
        Dim parameters = BuildBaseParameters(draft)

        ' Comparison mode limits both the cost-center list and the journal aggregate to the two
        ' chosen ids. Other modes add the filter only when a first id was picked, so a summary
        ' draft covers every cost center.
        If draft.Mode = "comparison" Then
            costCenterCondition = " AND c.TreeCostID IN (@cost_center_id, @second_cost_center_id) "
            journalCostCenterCondition = " AND q.TreeCostID IN (@cost_center_id, @second_cost_center_id) "
            parameters.Add(New SqlParameter("@cost_center_id", SqlDbType.Int) With {.Value = draft.CostCenterId})
            parameters.Add(New SqlParameter("@second_cost_center_id", SqlDbType.Int) With {.Value = draft.SecondCostCenterId})
        ElseIf draft.CostCenterId > 0 Then
            costCenterCondition = " AND c.TreeCostID = @cost_center_id "
            journalCostCenterCondition = " AND q.TreeCostID = @cost_center_id "
            parameters.Add(New SqlParameter("@cost_center_id", SqlDbType.Int) With {.Value = draft.CostCenterId})
        End If

        ' The work order filter applies to both invoices and journals. ISNULL maps a missing work
        ' order to 0, which can never equal a positive id.
        If draft.WorkOrderId > 0 Then
            workOrderCondition = " AND ISNULL(f.GarmetraAmalID, 0) = @work_order_id "
            journalWorkOrderCondition = " AND ISNULL(q.GarmetraAmalID, 0) = @work_order_id "
            parameters.Add(New SqlParameter("@work_order_id", SqlDbType.Int) With {.Value = draft.WorkOrderId})
        End If

        ' Invoices count only if they fall inside the date range, have a DocumentWait value other
        ' than 1, and carry a cost center other than 0.
        Dim invoiceWhere = New List(Of String)() From {
            invoiceSoftDeletePredicate,
            "CONVERT(date, f.DocumentDate) >= @from_date",
            "CONVERT(date, f.DocumentDate) <= @to_date",
            "ISNULL(f.DocumentWait, 0) <> 1",
            "ISNULL(f.TreeCostID, 0) <> 0"
        }
        If Not String.IsNullOrWhiteSpace(invoiceSheetCondition) Then
            invoiceWhere.Add(invoiceSheetCondition)
        End If
        If Not String.IsNullOrWhiteSpace(invoiceOwnerCondition) Then
            invoiceWhere.Add(invoiceOwnerCondition)
        End If

        ' InvoiceAgg adds up the net invoice amount (FatoraAlsafy) per cost center. JournalAgg
        ' classifies each journal line by its account tree names. A name matching the expense
        ' pattern adds debit minus credit to ExpenseAmount, and a name matching the revenue or
        ' sales pattern adds credit minus debit to RevenueAmount; a line can count in both. The
        ' outer query keeps at most 200 cost centers that are not deleted or hidden and that have
        ' any invoice or journal activity.
        Dim sql = _
            "WITH InvoiceAgg AS (
    SELECT
      f.TreeCostID,
      COUNT(1) AS InvoiceCount,
      CAST(ISNULL(SUM(ISNULL(f.FatoraAlsafy, 0)), 0) AS decimal(18,3)) AS InvoiceTotal
    FROM TblFatora f WITH (NOLOCK)
    WHERE " & String.Join(" AND ", invoiceWhere.ToArray()) & "
      " & workOrderCondition & "
    GROUP BY f.TreeCostID
),
JournalAgg AS (
    SELECT
      q.TreeCostID,
      CAST(ISNULL(SUM(ISNULL(q.ma, 0)), 0) AS decimal(18,3)) AS JournalDebit,
      CAST(ISNULL(SUM(ISNULL(q.da, 0)), 0) AS decimal(18,3)) AS JournalCredit,
      CAST(ISNULL(SUM(CASE WHEN IsExpense = 1 THEN ISNULL(q.ma, 0) - ISNULL(q.da, 0) ELSE 0 END), 0) AS decimal(18,3)) AS ExpenseAmount,
      CAST(ISNULL(SUM(CASE WHEN IsRevenue = 1 THEN ISNULL(q.da, 0) - ISNULL(q.ma, 0) ELSE 0 END), 0) AS decimal(18,3)) AS RevenueAmount
    FROM (
      SELECT
        q.TreeCostID,
        q.ma,
        q.da,
        CASE
          WHEN ISNULL(v.TreeName_1, N'') LIKE @expense_like
            OR ISNULL(v.TreeName_2, N'') LIKE @expense_like
            OR ISNULL(v.TreeName_3, N'') LIKE @expense_like
            OR ISNULL(t.TreeName, N'') LIKE @expense_like
          THEN 1 ELSE 0
        END AS IsExpense,
        CASE
          WHEN ISNULL(v.TreeName_1, N'') LIKE @revenue_like
            OR ISNULL(v.TreeName_2, N'') LIKE @revenue_like
            OR ISNULL(v.TreeName_3, N'') LIKE @revenue_like
            OR ISNULL(t.TreeName, N'') LIKE @revenue_like
            OR ISNULL(v.TreeName_1, N'') LIKE @sales_like
            OR ISNULL(v.TreeName_2, N'') LIKE @sales_like
            OR ISNULL(t.TreeName, N'') LIKE @sales_like
          THEN 1 ELSE 0
        END AS IsRevenue
      FROM TblQaid q WITH (NOLOCK)
      JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID
      LEFT JOIN TblTree t WITH (NOLOCK) ON t.TreeID = q.TreeID
      LEFT JOIN ViewTree v WITH (NOLOCK) ON v.TreeID = q.TreeID
      WHERE " & journalHeaderSoftDeletePredicate & "
        AND " & journalNoSoftDeletePredicate & "
        AND CONVERT(date, n.DocumentDate) >= @from_date
        AND CONVERT(date, n.DocumentDate) <= @to_date
        AND ISNULL(q.DocumentWait, 0) <> 1
        AND ISNULL(q.TreeCostID, 0) <> 0
        " & journalCostCenterCondition & "
        " & journalWorkOrderCondition & "
    ) q
    GROUP BY q.TreeCostID
)
SELECT TOP 200
  c.TreeCostID,
  ISNULL(c.TreeCostName, N'') AS TreeCostName,
  ISNULL(c.TreeCostNo, N'') AS TreeCostNo,
  ISNULL(i.InvoiceCount, 0) AS InvoiceCount,
  ISNULL(i.InvoiceTotal, 0) AS InvoiceTotal,
  ISNULL(j.JournalDebit, 0) AS JournalDebit,
  ISNULL(j.JournalCredit, 0) AS JournalCredit,
  ISNULL(j.ExpenseAmount, 0) AS ExpenseAmount,
  ISNULL(j.RevenueAmount, 0) AS RevenueAmount
FROM TblTreeCost c WITH (NOLOCK)
LEFT JOIN InvoiceAgg i ON i.TreeCostID = c.TreeCostID
LEFT JOIN JournalAgg j ON j.TreeCostID = c.TreeCostID
WHERE ISNULL(c.Del, 0) <> 1
  AND ISNULL(c.HideTreeCost, 0) <> 1
  " & costCenterCondition & "
  AND (ISNULL(i.InvoiceCount, 0) <> 0 OR ISNULL(i.InvoiceTotal, 0) <> 0 OR ISNULL(j.JournalDebit, 0) <> 0 OR ISNULL(j.JournalCredit, 0) <> 0)
ORDER BY c.TreeCostName"

        ' The LIKE patterns wrap the decoded keyword terms in "%" wildcards, so any account name
        ' containing the term matches. These parameters are added after the SQL text is built,
        ' which is fine because they are matched by name.
        parameters.Add(New SqlParameter("@expense_like", SqlDbType.NVarChar, 100) With {
            .Value = "%" & T("kwExpense2") & "%"}
        )
        parameters.Add(New SqlParameter("@revenue_like", SqlDbType.NVarChar, 100) With {
            .Value = "%" & T("kwRevenue2") & "%"}
        )
        parameters.Add(New SqlParameter("@sales_like", SqlDbType.NVarChar, 100) With {
            .Value = "%" & T("kwSales") & "%"}
        )

        Return SilaPermissionService.FilterCostCenterRows(
            SilaSqlExecutor.ExecuteLookup(sql, parameters, logContext),
            logContext
        )
    End Function

    ''' <summary>
    ''' Lists debit, credit and net amounts per account for the first cost center, limited to
    ''' expense accounts or to revenue and sales accounts, with the top 100 accounts ordered by
    ''' absolute net size.
    ''' </summary>
    Private Shared Function LoadAccountBreakdownData(draft As SilaCostAccountingDraft, logContext As SilaAiLogContext) As DataTable
        Dim journalSoftDeletePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaid", "q", "Del")
        Dim journalNoSoftDeletePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaidNo", "n", "Del")
        Dim parameters = BuildBaseParameters(draft)
        ' The cost-center parameter is always added. With an id of 0 the filter
        ' ISNULL(q.TreeCostID, 0) = 0 selects journal lines that have no cost center.
        parameters.Add(New SqlParameter("@cost_center_id", SqlDbType.Int) With {.Value = draft.CostCenterId})
        parameters.Add(New SqlParameter("@expense_like", SqlDbType.NVarChar, 100) With {
            .Value = "%" & T("kwExpense2") & "%"}
        )
        parameters.Add(New SqlParameter("@revenue_like", SqlDbType.NVarChar, 100) With {
            .Value = "%" & T("kwRevenue2") & "%"}
        )
        parameters.Add(New SqlParameter("@sales_like", SqlDbType.NVarChar, 100) With {
            .Value = "%" & T("kwSales") & "%"}
        )

        Dim accountFilter As String
        ' Revenue mode matches revenue or sales names at any of the checked tree levels. Every
        ' other mode matches only expense names.
        If draft.Mode = "revenue" Then
            accountFilter = "(ISNULL(v.TreeName_1, N'') LIKE @revenue_like
  OR ISNULL(v.TreeName_2, N'') LIKE @revenue_like
  OR ISNULL(v.TreeName_3, N'') LIKE @revenue_like
  OR ISNULL(t.TreeName, N'') LIKE @revenue_like
  OR ISNULL(v.TreeName_1, N'') LIKE @sales_like
  OR ISNULL(v.TreeName_2, N'') LIKE @sales_like
  OR ISNULL(t.TreeName, N'') LIKE @sales_like)"
        Else
            accountFilter = "(ISNULL(v.TreeName_1, N'') LIKE @expense_like
  OR ISNULL(v.TreeName_2, N'') LIKE @expense_like
  OR ISNULL(v.TreeName_3, N'') LIKE @expense_like
  OR ISNULL(t.TreeName, N'') LIKE @expense_like)"
        End If

        ' Under SQL Server's default null-concatenation setting, a null TreeNum or TreeName makes
        ' the joined label null, and the name alone is used instead. NetAmount follows the mode
        ' sign, while HAVING and ORDER BY always use debit minus credit, so accounts with a net of
        ' zero are left out.
        Dim sql = _
            "SELECT TOP 100
  COALESCE(NULLIF(t.TreeNum + N' - ' + t.TreeName, N''), ISNULL(t.TreeName, N'')) AS AccountName,
  CAST(ISNULL(SUM(ISNULL(q.ma, 0)), 0) AS decimal(18,3)) AS DebitAmount,
  CAST(ISNULL(SUM(ISNULL(q.da, 0)), 0) AS decimal(18,3)) AS CreditAmount,
  CAST(ISNULL(SUM(CASE WHEN @mode = N'revenue' THEN ISNULL(q.da, 0) - ISNULL(q.ma, 0) ELSE ISNULL(q.ma, 0) - ISNULL(q.da, 0) END), 0) AS decimal(18,3)) AS NetAmount,
  MAX(ISNULL(q.Note, N'')) AS SampleNote
FROM TblQaid q WITH (NOLOCK)
JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID
LEFT JOIN TblTree t WITH (NOLOCK) ON t.TreeID = q.TreeID
LEFT JOIN ViewTree v WITH (NOLOCK) ON v.TreeID = q.TreeID
WHERE " & journalSoftDeletePredicate & "
  AND " & journalNoSoftDeletePredicate & "
  AND CONVERT(date, n.DocumentDate) >= @from_date
  AND CONVERT(date, n.DocumentDate) <= @to_date
  AND ISNULL(q.DocumentWait, 0) <> 1
  AND ISNULL(q.TreeCostID, 0) = @cost_center_id
  AND " & accountFilter & "
GROUP BY t.TreeNum, t.TreeName
HAVING ABS(ISNULL(SUM(ISNULL(q.ma, 0) - ISNULL(q.da, 0)), 0)) > 0
ORDER BY ABS(ISNULL(SUM(ISNULL(q.ma, 0) - ISNULL(q.da, 0)), 0)) DESC"

        ' @mode lets the SQL flip the sign of the net amount: credit minus debit for revenue,
        ' debit minus credit for anything else.
        parameters.Add(New SqlParameter("@mode", SqlDbType.NVarChar, 20) With {.Value = draft.Mode})

        Return SilaSqlExecutor.ExecuteLookup(sql, parameters, logContext)
    End Function

    ''' <summary>
    ''' Fills one typed table from the invoice query, the journal query or both, depending on
    ''' MissingTarget. Each query is capped at 100 rows, so "all" can give up to 200 rows.
    ''' </summary>
    Private Shared Function LoadMissingCostCenterData(draft As SilaCostAccountingDraft, logContext As SilaAiLogContext) As DataTable
        Dim result = CreateMissingTable()

        If draft.MissingTarget = "invoices" OrElse draft.MissingTarget = "all" Then
            AppendMissingInvoices(result, draft, logContext)
        End If
        If draft.MissingTarget = "journals" OrElse draft.MissingTarget = "all" Then
            AppendMissingJournals(result, draft, logContext)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Column order matters here, because both append methods add rows by position with Rows.Add.
    ''' </summary>
    Private Shared Function CreateMissingTable() As DataTable
        Dim result As New DataTable()
        result.Columns.Add("Reason", GetType(String))
        result.Columns.Add("DocumentDate", GetType(Date))
        result.Columns.Add("DocumentCaption", GetType(String))
        result.Columns.Add("AccountName", GetType(String))
        result.Columns.Add("Amount", GetType(Decimal))
        result.Columns.Add("NoteText", GetType(String))
        Return result
    End Function

    ''' <summary>
    ''' Adds invoices in the date range that have no cost center (TreeCostID null or 0), each
    ''' labelled with the invoiceNoCost reason. The same sheet and owner permission conditions as
    ''' the summary query apply, but with their own permission context tag.
    ''' </summary>
    Private Shared Sub AppendMissingInvoices(target As DataTable, draft As SilaCostAccountingDraft, logContext As SilaAiLogContext)
        Dim invoiceSoftDeletePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblFatora", "f", "Del")
        Dim invoiceSheetCondition = SilaPermissionService.BuildCurrentSheetPermissionCondition("f.DocumentType", logContext, "cost_accounting_missing")
        Dim invoiceOwnerCondition = SilaPermissionService.BuildCurrentInvoiceOwnerCondition("f.SaveUser", "f.FatoraType", logContext)
        Dim whereParts As New List(Of String)() From {
            invoiceSoftDeletePredicate,
            "CONVERT(date, f.DocumentDate) >= @from_date",
            "CONVERT(date, f.DocumentDate) <= @to_date",
            "ISNULL(f.DocumentWait, 0) <> 1",
            "ISNULL(f.TreeCostID, 0) = 0"
        }
        If Not String.IsNullOrWhiteSpace(invoiceSheetCondition) Then
            whereParts.Add(invoiceSheetCondition)
        End If
        If Not String.IsNullOrWhiteSpace(invoiceOwnerCondition) Then
            whereParts.Add(invoiceOwnerCondition)
        End If

        ' The caption is the sheet name, or the numeric document type when no name is set,
        ' followed by " #" and the invoice id. Rows are ordered by date and then id.
        Dim sql = _
            "SELECT TOP 100
  CAST(f.DocumentDate AS date) AS DocumentDate,
  COALESCE(NULLIF(s.SheetName, N''), CONVERT(NVARCHAR(20), f.DocumentType)) + N' #' + CONVERT(NVARCHAR(30), f.FatoraID) AS DocumentCaption,
  COALESCE(NULLIF(t.TreeNum + N' - ' + t.TreeName, N''), ISNULL(t.TreeName, N''), N'') AS AccountName,
  CAST(ISNULL(f.FatoraAlsafy, 0) AS decimal(18,3)) AS Amount,
  COALESCE(NULLIF(f.Note, N''), NULLIF(f.FatoraNote, N''), N'') AS NoteText
FROM TblFatora f WITH (NOLOCK)
LEFT JOIN TblSheet s WITH (NOLOCK) ON s.SheetID = f.DocumentType
LEFT JOIN TblTree t WITH (NOLOCK) ON t.TreeID = f.TreeID
WHERE " & String.Join(" AND ", whereParts.ToArray()) & "
ORDER BY f.DocumentDate ASC, f.FatoraID ASC"

        ' BuildBaseParameters is called again here because a SqlParameter cannot be shared by two
        ' commands. Each query gets new instances.
        Dim dt = SilaSqlExecutor.ExecuteLookup(sql, BuildBaseParameters(draft), logContext)
        For Each row As DataRow In dt.Rows
            target.Rows.Add(T("invoiceNoCost"), SafeDate(row, "DocumentDate"), SafeString(row, "DocumentCaption"),
                            SafeString(row, "AccountName"), SafeDecimal(row, "Amount"), SafeString(row, "NoteText"))
        Next
    End Sub

    ''' <summary>
    ''' Adds journal lines in the date range that have no cost center, each labelled with the
    ''' journalNoCost reason. Only the sheet permission condition applies here, with no owner
    ''' condition.
    ''' </summary>
    Private Shared Sub AppendMissingJournals(target As DataTable, draft As SilaCostAccountingDraft, logContext As SilaAiLogContext)
        Dim journalSoftDeletePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaid", "q", "Del")
        Dim journalNoSoftDeletePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaidNo", "n", "Del")
        Dim journalSheetCondition = SilaPermissionService.BuildCurrentSheetPermissionCondition("q.DocumentType", logContext, "journal_movement")
        Dim whereParts As New List(Of String)() From {
            journalSoftDeletePredicate,
            journalNoSoftDeletePredicate,
            "CONVERT(date, n.DocumentDate) >= @from_date",
            "CONVERT(date, n.DocumentDate) <= @to_date",
            "ISNULL(q.DocumentWait, 0) <> 1",
            "ISNULL(q.TreeCostID, 0) = 0"
        }
        If Not String.IsNullOrWhiteSpace(journalSheetCondition) Then
            whereParts.Add(journalSheetCondition)
        End If

        ' Amount is debit minus credit for each line, so credit lines show as negative values.
        Dim sql = _
            "SELECT TOP 100
  CAST(n.DocumentDate AS date) AS DocumentDate,
  COALESCE(NULLIF(s.SheetName, N''), CONVERT(NVARCHAR(20), q.DocumentType)) + N' #' + CONVERT(NVARCHAR(30), q.QaidID) AS DocumentCaption,
  COALESCE(NULLIF(t.TreeNum + N' - ' + t.TreeName, N''), ISNULL(t.TreeName, N''), N'') AS AccountName,
  CAST(ISNULL(q.ma, 0) - ISNULL(q.da, 0) AS decimal(18,3)) AS Amount,
  COALESCE(NULLIF(q.Note, N''), NULLIF(q.RecNote, N''), N'') AS NoteText
FROM TblQaid q WITH (NOLOCK)
JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID
LEFT JOIN TblSheet s WITH (NOLOCK) ON s.SheetID = q.DocumentType
LEFT JOIN TblTree t WITH (NOLOCK) ON t.TreeID = q.TreeID
WHERE " & String.Join(" AND ", whereParts.ToArray()) & "
ORDER BY n.DocumentDate ASC, q.QaidID ASC"

        Dim dt = SilaSqlExecutor.ExecuteLookup(sql, BuildBaseParameters(draft), logContext)
        For Each row As DataRow In dt.Rows
            target.Rows.Add(T("journalNoCost"), SafeDate(row, "DocumentDate"), SafeString(row, "DocumentCaption"),
                            SafeString(row, "AccountName"), SafeDecimal(row, "Amount"), SafeString(row, "NoteText"))
        Next
    End Sub

    ''' <summary>
    ''' Builds the two date parameters that every query shares. A blank or unreadable date becomes
    ''' today, so the range is never left without bounds.
    ''' </summary>
    Private Shared Function BuildBaseParameters(draft As SilaCostAccountingDraft) As List(Of SqlParameter)
        Return New List(Of SqlParameter)() From {
            New SqlParameter("@from_date", SqlDbType.Date) With {.Value = ParseDateOrToday(draft.FromDate)},
            New SqlParameter("@to_date", SqlDbType.Date) With {.Value = ParseDateOrToday(draft.ToDate)}
        }
    End Function

    ''' <summary>
    ''' Builds an empty report with a title, a PDF file name and header lines for the period, the
    ''' chosen cost centers, the work order and the default-date note. Each line appears only when
    ''' its value applies.
    ''' </summary>
    Private Shared Function CreateBaseReport(title As String, draft As SilaCostAccountingDraft) As SilaGenericTableReport
        ' The file name carries the cleaned mode and a local timestamp, for example
        ' "cost_accounting_summary_<yyyyMMdd_HHmmss>.pdf". The timestamp goes down to the second,
        ' so two reports made in the same second get the same name.
        Dim report As New SilaGenericTableReport() With {
            .Title = title,
            .Caption = title,
            .FileName = "cost_accounting_" & SafeFilePart(draft.Mode) & "_" & Date.Now.ToString("yyyyMMdd_HHmmss", CultureInfo.InvariantCulture) & ".pdf",
            .ExecutedAt = Date.Now,
            .SuppressFooter = False,
            .UseGrayHeader = True,
            .Rows = New List(Of SilaGenericTableRow)(),
            .Columns = New List(Of SilaGenericTableColumn)()
        }

        ' The period line shows the draft date strings as they are stored, not dates parsed again.
        report.MetadataLines.Add(T("period") & ": " & draft.FromDate & " - " & draft.ToDate)
        If draft.CostCenterId > 0 Then
            report.MetadataLines.Add(T("costCenter") & ": " & draft.CostCenterName)
        End If
        If draft.SecondCostCenterId > 0 Then
            report.MetadataLines.Add(T("secondCostCenter") & ": " & draft.SecondCostCenterName)
        End If
        If draft.WorkOrderId > 0 Then
            report.MetadataLines.Add(T("kwWorkOrder") & ": " & draft.WorkOrderId.ToString(CultureInfo.InvariantCulture))
        End If
        If draft.UsedDefaultDate Then
            report.MetadataLines.Add(T("defaultMonthNote"))
        End If
        Return report
    End Function

    Private Shared Sub AddColumn(report As SilaGenericTableReport, fieldName As String, caption As String, alignment As String, width As Integer)
        report.Columns.Add(New SilaGenericTableColumn() With {
            .FieldName = fieldName,
            .Caption = caption,
            .Alignment = alignment,
            .Width = width
        })
    End Sub

    ''' <summary>
    ''' Maps the draft mode to a decoded report title, ignoring case. Modes without their own title,
    ''' such as work_order and profitability, get the profitability title.
    ''' </summary>
    Private Shared Function GetTitleForMode(draft As SilaCostAccountingDraft) As String
        Select Case (If(draft.Mode, "")).ToLowerInvariant()
            Case "expense"
                Return T("expenseTitle")
            Case "revenue"
                Return T("revenueTitle")
            Case "comparison"
                Return T("compareTitle")
            Case "summary"
                Return T("summaryTitle")
            Case "variance"
                Return T("varianceTitle")
            Case "missing"
                ' A missing-cost-center report uses the journals title only for a journals-only
                ' target. Both "invoices" and "all" use the invoices title.
                Return If(draft.MissingTarget = "journals", T("missingJournalsTitle"), T("missingInvoicesTitle"))
            Case Else
                Return T("profitabilityTitle")
        End Select
    End Function

    ''' <summary>
    ''' Adds three derived columns to each row. Effective revenue is the journal revenue when it is
    ''' not zero, and the invoice total otherwise. Profit is effective revenue minus expenses, and
    ''' margin is profit as a percentage of the absolute revenue.
    ''' </summary>
    Private Shared Sub ApplySummaryCalculations(data As DataTable)
        EnsureDecimalColumn(data, "EffectiveRevenue")
        EnsureDecimalColumn(data, "ProfitAmount")
        EnsureDecimalColumn(data, "MarginPercent")

        For Each row As DataRow In data.Rows
            Dim invoiceTotal = SafeDecimal(row, "InvoiceTotal")
            Dim revenueAmount = SafeDecimal(row, "RevenueAmount")
            Dim expenseAmount = SafeDecimal(row, "ExpenseAmount")
            ' Example: RevenueAmount 0 and InvoiceTotal 500 give an effective revenue of 500. A
            ' non-zero journal revenue, even a negative one, is used ahead of the invoice total.
            Dim effectiveRevenue = If(Math.Abs(revenueAmount) > 0D, revenueAmount, invoiceTotal)
            Dim profitAmount = effectiveRevenue - expenseAmount
            row("EffectiveRevenue") = effectiveRevenue
            row("ProfitAmount") = profitAmount
            ' Example: revenue 1000 and expense 750 give profit 250 and margin 25.00. Revenue -200
            ' and expense 100 give profit -300 and margin -150.00. Zero revenue gives a margin of
            ' 0 instead of dividing by zero.
            row("MarginPercent") = If(effectiveRevenue <> 0D, Decimal.Round((profitAmount / Math.Abs(effectiveRevenue)) * 100D, 2), 0D)
        Next
    End Sub

    ''' <summary>
    ''' Chooses a sort order from the mode and from keywords, then rewrites the table in that order.
    ''' The checks are tried in order, so expense mode or a "most" word wins over "least". Summary
    ''' and comparison sort by profit from highest to lowest, and anything else sorts by name.
    ''' </summary>
    Private Shared Sub SortSummaryRows(data As DataTable, draft As SilaCostAccountingDraft)
        If data Is Nothing OrElse data.Rows.Count = 0 Then Return

        Dim sortExpression As String = "TreeCostName ASC"
        Dim normalized = Normalize(draft.OriginalText)
        If draft.Mode = "expense" OrElse ContainsTerm(normalized, "kwMost") Then
            sortExpression = "ExpenseAmount DESC, TreeCostName ASC"
        ElseIf ContainsTerm(normalized, "kwLeast") Then
            sortExpression = "ProfitAmount ASC, TreeCostName ASC"
        ElseIf draft.Mode = "summary" OrElse draft.Mode = "comparison" Then
            sortExpression = "ProfitAmount DESC, TreeCostName ASC"
        End If

        ' DataView.ToTable copies the rows in sorted order. The original table is then cleared and
        ' filled again, so the caller's reference now holds the sorted rows.
        Dim view = data.DefaultView
        view.Sort = sortExpression
        Dim sorted = view.ToTable()
        data.Clear()
        For Each row As DataRow In sorted.Rows
            data.ImportRow(row)
        Next
    End Sub

    ''' <summary>
    ''' Adds the column only if it is missing, so running the calculations twice on the same table
    ''' does not throw.
    ''' </summary>
    Private Shared Sub EnsureDecimalColumn(data As DataTable, columnName As String)
        If data.Columns.Contains(columnName) Then Return
        data.Columns.Add(columnName, GetType(Decimal))
    End Sub

    ''' <summary>
    ''' Gives at most one note per row. Zero revenue is reported only when the invoice total is also
    ''' zero, and is checked before zero expense. A row with both at zero therefore shows only the
    ''' revenue note.
    ''' </summary>
    Private Shared Function BuildSummaryNote(row As DataRow) As String
        Dim revenue = SafeDecimal(row, "EffectiveRevenue")
        Dim expense = SafeDecimal(row, "ExpenseAmount")
        If revenue = 0D AndAlso SafeDecimal(row, "InvoiceTotal") = 0D Then
            Return T("revenueMetric") & ": 0"
        End If
        If expense = 0D Then
            Return T("expenseMetric") & ": 0"
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Writes the total row. Its margin is worked out from the summed profit and revenue, not
    ''' averaged from the rows. Example: rows with revenue 1000, profit 250 and revenue 500, profit
    ''' -50 give 200 over 1500, which is 13.33%.
    ''' </summary>
    Private Shared Sub AddSummaryTotalRow(report As SilaGenericTableReport, totals As DecimalTotals)
        Dim row As New SilaGenericTableRow() With {.RowKind = "total"}
        row.Cells.Add(T("colNet"))
        row.Cells.Add(FormatMoney(totals.Revenue))
        row.Cells.Add(FormatMoney(totals.Expense))
        row.Cells.Add(FormatMoney(totals.Profit))
        row.Cells.Add(FormatPercent(If(totals.Revenue <> 0D, Decimal.Round((totals.Profit / Math.Abs(totals.Revenue)) * 100D, 2), 0D)))
        row.Cells.Add(FormatMoney(totals.InvoiceTotal))
        row.Cells.Add(FormatMoney(totals.JournalDebit))
        row.Cells.Add(FormatMoney(totals.JournalCredit))
        row.Cells.Add("")
        report.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Adds three footer items with totals for revenue, expenses and profit. Only the profit item
    ''' is highlighted.
    ''' </summary>
    Private Shared Sub AddSummaryFooter(report As SilaGenericTableReport, totals As DecimalTotals)
        report.FooterItems.Add(New SilaReportFooterItem() With {.Caption = T("colRevenue"), .ValueText = FormatMoney(totals.Revenue), .ValueKind = "money", .Highlight = False})
        report.FooterItems.Add(New SilaReportFooterItem() With {.Caption = T("colExpenses"), .ValueText = FormatMoney(totals.Expense), .ValueKind = "money", .Highlight = False})
        report.FooterItems.Add(New SilaReportFooterItem() With {.Caption = T("colProfit"), .ValueText = FormatMoney(totals.Profit), .ValueKind = "money", .Highlight = True})
    End Sub

    ''' <summary>
    ''' Builds the guidance text for a wizard token. Profit, expense and revenue ask for a cost
    ''' center and show one example. Compare shows the needCompare prompt, summary and missing show
    ''' examples only, and any other token gets the full examples list.
    ''' </summary>
    Private Shared Function BuildWizardModeMessage(mode As String) As String
        Select Case (If(mode, "")).ToLowerInvariant()
            Case "profit"
                Return T("needCost") & vbCrLf & T("examplesTitle") & vbCrLf & T("profitExample")
            Case "expense"
                Return T("needCost") & vbCrLf & T("examplesTitle") & vbCrLf & T("expenseExample")
            Case "revenue"
                Return T("needCost") & vbCrLf & T("examplesTitle") & vbCrLf & T("revenueExample")
            Case "compare"
                Return T("needCompare")
            Case "summary"
                Return T("examplesTitle") & vbCrLf & T("summaryExample")
            Case "missing"
                Return T("examplesTitle") & vbCrLf & T("missingInvoiceExample") & vbCrLf & T("missingJournalExample")
            Case Else
                Return BuildExamplesText()
        End Select
    End Function

    ''' <summary>
    ''' Lists five sample requests: profit, expense, compare, summary and missing invoices. The
    ''' revenue and missing-journal examples appear only in the text for their own wizard mode.
    ''' </summary>
    Private Shared Function BuildExamplesText() As String
        Return T("examplesTitle") & vbCrLf _
            & "- " & T("profitExample") & vbCrLf _
            & "- " & T("expenseExample") & vbCrLf _
            & "- " & T("compareExample") & vbCrLf _
            & "- " & T("summaryExample") & vbCrLf _
            & "- " & T("missingInvoiceExample")
    End Function

    ''' <summary>
    ''' Returns True on the first key whose term appears in value. A null key array gives False.
    ''' </summary>
    Private Shared Function ContainsAnyTerm(value As String, ParamArray keys() As String) As Boolean
        If keys Is Nothing Then Return False
        For Each key In keys
            If ContainsTerm(value, key) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Expects value to be normalized already, since only the term is normalized here. Contains is
    ''' an ordinal substring test, so a term also matches inside longer words.
    ''' </summary>
    Private Shared Function ContainsTerm(value As String, key As String) As Boolean
        Dim source = (If(value, ""))
        Dim termText = Term(key)
        If termText = "" Then Return False
        Return source.Contains(termText)
    End Function

    ''' <summary>
    ''' Decodes and normalizes a keyword so it can be compared with normalized user text. A key
    ''' missing from Texts comes back from T as the key itself, so it is that key name that gets
    ''' searched for.
    ''' </summary>
    Private Shared Function Term(key As String) As String
        Return Normalize(T(key))
    End Function

    ''' <summary>
    ''' Runs Arabic normalization, then lowercases with the invariant culture and trims. Null input
    ''' gives an empty string.
    ''' </summary>
    Private Shared Function Normalize(value As String) As String
        Return VelratoCanonicalTerms.NormalizeArabic(If(value, "")).ToLowerInvariant().Trim()
    End Function

    ''' <summary>
    ''' Looks up the key and decodes its Base64 UTF-8 value. If the key is missing or the value is
    ''' not valid Base64, it returns the key itself, so the failure shows up in output instead of
    ''' throwing.
    ''' </summary>
    Private Shared Function T(key As String) As String
        Dim encoded = ""
        If Texts.TryGetValue(If(key, ""), encoded) Then
            Try
                Return Encoding.UTF8.GetString(Convert.FromBase64String(encoded))
            Catch
            End Try
        End If
        Return If(key, "")
    End Function

    ''' <summary>
    ''' Tries the invariant culture first, which reads the yyyy-MM-dd strings that ApplyDateRange
    ''' writes, then the current culture, and finally falls back to today. The time of day is always
    ''' dropped.
    ''' </summary>
    Private Shared Function ParseDateOrToday(value As String) As Date
        Dim result As Date
        If Date.TryParse(If(value, ""), CultureInfo.InvariantCulture, DateTimeStyles.None, result) Then
            Return result.Date
        End If
        If Date.TryParse(If(value, ""), CultureInfo.CurrentCulture, DateTimeStyles.None, result) Then
            Return result.Date
        End If
        Return Date.Today
    End Function

    ''' <summary>
    ''' Returns 0 for a null row, a missing column, DBNull, text that cannot be parsed, or any
    ''' exception. Callers can therefore add up columns without checking each one.
    ''' </summary>
    Private Shared Function SafeDecimal(row As DataRow, columnName As String) As Decimal
        Try
            If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return 0D
            If row(columnName) Is DBNull.Value Then Return 0D
            Dim value As Decimal
            ' The value is turned into text and parsed with the invariant culture first, then with
            ' the current culture. NumberStyles.Any also accepts thousands separators and currency
            ' symbols.
            If Decimal.TryParse(Convert.ToString(row(columnName), CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, value) Then
                Return value
            End If
            If Decimal.TryParse(Convert.ToString(row(columnName), CultureInfo.CurrentCulture), NumberStyles.Any, CultureInfo.CurrentCulture, value) Then
                Return value
            End If
        Catch
        End Try
        Return 0D
    End Function

    ''' <summary>
    ''' Returns an empty string for a missing column, DBNull or any exception. Other values are
    ''' converted with the current culture, passed through the outgoing-text normalizer and trimmed.
    ''' </summary>
    Private Shared Function SafeString(row As DataRow, columnName As String) As String
        Try
            If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return ""
            If row(columnName) Is DBNull.Value Then Return ""
            Return SilaResultFormatter.NormalizeOutgoingText(Convert.ToString(row(columnName), CultureInfo.CurrentCulture), Nothing).Trim()
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Date.MinValue marks a missing, null or unconvertible date. FormatDateValue later turns this
    ''' value into an empty cell.
    ''' </summary>
    Private Shared Function SafeDate(row As DataRow, columnName As String) As Date
        Try
            If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row(columnName) Is DBNull.Value Then
                Return Date.MinValue
            End If
            Return Convert.ToDateTime(row(columnName), CultureInfo.CurrentCulture).Date
        Catch
            Return Date.MinValue
        End Try
    End Function

    ''' <summary>
    ''' Formats a cell value as yyyy-MM-dd. A value that is not a date and cannot be parsed is shown
    ''' as its raw text, while null, DBNull and Date.MinValue give an empty string.
    ''' </summary>
    Private Shared Function FormatDateValue(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""

        Dim parsed As Date
        If TypeOf value Is Date Then
            parsed = DirectCast(value, Date)
        ElseIf Not Date.TryParse(Convert.ToString(value, CultureInfo.CurrentCulture), parsed) Then
            Return Convert.ToString(value, CultureInfo.CurrentCulture)
        End If

        If parsed = Date.MinValue Then Return ""
        Return parsed.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Formats with three decimals and the current culture's separators, so 1234.5 shows as
    ''' "1,234.500" under a culture that uses commas for thousands.
    ''' </summary>
    Private Shared Function FormatMoney(value As Decimal) As String
        Return value.ToString("N3", CultureInfo.CurrentCulture)
    End Function

    ''' <summary>
    ''' Formats with two decimals and appends "%", so 25 becomes "25.00%".
    ''' </summary>
    Private Shared Function FormatPercent(value As Decimal) As String
        Return value.ToString("N2", CultureInfo.CurrentCulture) & "%"
    End Function

    ''' <summary>
    ''' Lowercases the value and replaces every run of characters other than a-z, 0-9, "_" or "-"
    ''' with a single "_", then trims leading and trailing underscores. For example "Work Order"
    ''' becomes "work_order" and a blank value becomes "report".
    ''' </summary>
    Private Shared Function SafeFilePart(value As String) As String
        Dim result = (If(value, "")).Trim().ToLowerInvariant()
        If result = "" Then result = "report"
        result = Regex.Replace(result, "[^a-z0-9_\-]+", "_", RegexOptions.CultureInvariant)
        Return result.Trim("_"c)
    End Function

    ''' <summary>
    ''' Running sums for the summary total row and footer. Add reads the derived columns, so rows
    ''' must pass through ApplySummaryCalculations before they are added.
    ''' </summary>
    Private Class DecimalTotals
        Public Revenue As Decimal
        Public Expense As Decimal
        Public Profit As Decimal
        Public InvoiceTotal As Decimal
        Public JournalDebit As Decimal
        Public JournalCredit As Decimal

        ''' <summary>
        ''' Each column is read through SafeDecimal, so a missing or null value adds 0 instead of
        ''' throwing.
        ''' </summary>
        Public Sub Add(row As DataRow)
            Revenue += SafeDecimal(row, "EffectiveRevenue")
            Expense += SafeDecimal(row, "ExpenseAmount")
            Profit += SafeDecimal(row, "ProfitAmount")
            InvoiceTotal += SafeDecimal(row, "InvoiceTotal")
            JournalDebit += SafeDecimal(row, "JournalDebit")
            JournalCredit += SafeDecimal(row, "JournalCredit")
        End Sub
    End Class
End Class
