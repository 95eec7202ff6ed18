' Checks chat requests and the data they return against the permissions of the authenticated chat
' session. An async-local chat id set by SetCurrentChatId lets the ForCurrentContext, Filter and
' Build*Condition helpers find the session without taking it as a parameter. When no chat id is
' set or no session is found, most of those helpers are permissive: they return True, the input
' unchanged, or an empty SQL fragment. AuthorizeRawMessage and AuthorizePlan take the chat id
' explicitly and deny when there is no session. Permissions resolve to numeric security values,
' where nonzero grants, and sheet access also reads TblSheet and TblGroupAndSheet.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Linq
Imports System.Text.RegularExpressions
Imports System.Threading

Public NotInheritable Class SilaPermissionService
    ''' <summary>
    ''' Nullable so that "no chat set" is distinct from every id, including 0. AsyncLocal gives each
    ''' async flow its own value: a value set before awaits or child tasks start flows into them,
    ''' but a value changed inside a child does not flow back to the caller.
    ''' </summary>
    Private Shared ReadOnly _currentChatId As New AsyncLocal(Of Long?)()

    ''' <summary>
    ''' Only shared members exist, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Every later context-based check in the same async flow uses this id until ClearCurrentChatId
    ''' runs or another id is set.
    ''' </summary>
    Public Shared Sub SetCurrentChatId(chatId As Long)
        _currentChatId.Value = chatId
    End Sub

    ''' <summary>
    ''' After this, context-based helpers fall back to their permissive no-session results.
    ''' </summary>
    Public Shared Sub ClearCurrentChatId()
        _currentChatId.Value = Nothing
    End Sub

    ''' <summary>
    ''' The session is reset to Nothing first, so a False result never leaves a stale value behind.
    ''' No auth lookup runs when no chat id is set.
    ''' </summary>
    Public Shared Function TryGetCurrentSession(ByRef session As SilaTelegramAuthSession, Optional logContext As SilaAiLogContext = Nothing) As Boolean
        session = Nothing
        If Not _currentChatId.Value.HasValue Then Return False
        Return SilaTelegramAuthService.TryGetAuthenticatedSession(_currentChatId.Value.Value, session, logContext)
    End Function

    Public Shared Function AuthorizeRawMessage(chatId As Long, userText As String, logContext As SilaAiLogContext, ByRef denyMessage As String) As Boolean
        denyMessage = ""

        Dim session As SilaTelegramAuthSession = Nothing
        If Not SilaTelegramAuthService.TryGetAuthenticatedSession(chatId, session, logContext) Then
            denyMessage = "يجب تسجيل الدخول أولاً."
            Return False
        End If

        ' The text is normalized and lower-cased here because ContainsAny normalizes its tokens
        ' the same way before matching. Null text is treated as empty. Text that matches no group
        ' returns "", and then only a login is required.
        Dim group As String = DetectRawPermissionGroup(VelratoCanonicalTerms.NormalizeArabic(If(userText, "")).ToLowerInvariant())
        If group = "" Then Return True
        If IsFeatureAllowed(session, group) Then Return True

        ' The two report groups get a report-specific denial; every other group gets the generic
        ' request denial.
        If group = "final_report" OrElse group = "trial_balance" Then
            denyMessage = "لا تملك صلاحية عرض هذا التقرير."
        Else
            denyMessage = "لا تملك صلاحية تنفيذ هذا الطلب."
        End If
        Return False
    End Function

    ''' <summary>
    ''' Checks run in a fixed order: login, feature group, document_type sheet filter, invoice form
    ''' type, then the profit measure. The first failure sets denyMessage and stops, so later checks
    ''' never run for that plan.
    ''' </summary>
    Public Shared Function AuthorizePlan(chatId As Long, plan As SilaQueryPlan, logContext As SilaAiLogContext, ByRef denyMessage As String) As Boolean
        denyMessage = ""

        Dim session As SilaTelegramAuthSession = Nothing
        If Not SilaTelegramAuthService.TryGetAuthenticatedSession(chatId, session, logContext) Then
            denyMessage = "يجب تسجيل الدخول أولاً."
            Return False
        End If

        Dim group As String = DetectPlanPermissionGroup(plan)
        If group <> "" AndAlso Not IsFeatureAllowed(session, group) Then
            If group = "final_report" OrElse group = "trial_balance" Then
                denyMessage = "لا تملك صلاحية عرض هذا التقرير."
            Else
                denyMessage = "لا تملك صلاحية تنفيذ هذا الطلب."
            End If
            Return False
        End If

        ' The document_type filter value is passed to CanUseSheet as a sheet id. A missing or
        ' unparsable filter yields 0, which skips this check.
        Dim documentType As Integer = ExtractDocumentTypeFilter(plan)
        If documentType > 0 AndAlso Not CanUseSheet(session, documentType, logContext) Then
            denyMessage = "لا تملك صلاحية استخدام هذا الدفتر."
            Return False
        End If

        Dim invoiceFormType As Integer = ExtractInvoiceFormTypeNumberFilter(plan)
        If invoiceFormType > 0 Then
            ' Passing an empty table name means only the numeric switch of GetSheetPermissionName
            ' applies. For example, 2 maps to "BarFatoraShra". A number with no mapping yields ""
            ' and passes.
            Dim permissionName As String = GetSheetPermissionName(invoiceFormType, "")
            If permissionName <> "" AndAlso Not HasPermission(session, permissionName) Then
                denyMessage = "لا تملك صلاحية عرض هذا النوع من الفواتير."
                Return False
            End If
        End If

        If plan IsNot Nothing Then
            ' CanViewCostAndProfit resolves its session from the async-local chat id rather than
            ' from chatId. It returns True when no current chat id is set.
            If String.Equals(If(plan.Measure, ""), "sales_invoice_profit_report", StringComparison.OrdinalIgnoreCase) _
               AndAlso Not CanViewCostAndProfit(logContext) Then
                denyMessage = "لا تملك صلاحية عرض أرباح فواتير المبيعات."
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns True when no current session exists, so the check only restricts inside a chat
    ''' context.
    ''' </summary>
    Public Shared Function CanUseSheetForCurrentContext(sheetId As Integer, Optional logContext As SilaAiLogContext = Nothing) As Boolean
        Dim session As SilaTelegramAuthSession = Nothing
        If Not TryGetCurrentSession(session, logContext) Then Return True
        Return CanUseSheet(session, sheetId, logContext)
    End Function

    ''' <summary>
    ''' Applies two layers. First, the permission derived from the sheet's DocumentType and
    ''' TblNoName. Second, group assignment, which is enforced only when the session's group has at
    ''' least one TblGroupAndSheet row. A missing or deleted sheet is denied. Each call can run up
    ''' to three queries.
    ''' </summary>
    Public Shared Function CanUseSheet(session As SilaTelegramAuthSession, sheetId As Integer, Optional logContext As SilaAiLogContext = Nothing) As Boolean
        If session Is Nothing OrElse sheetId <= 0 Then Return False

        Dim sheetInfo As DataRow = LoadSheetInfo(sheetId, logContext)
        If sheetInfo Is Nothing Then Return False

        Dim documentType As Integer = SafeToInt(sheetInfo, "DocumentType")
        Dim tblNoName As String = SafeToString(sheetInfo, "TblNoName")
        Dim permissionName As String = GetSheetPermissionName(documentType, tblNoName)
        If permissionName <> "" AndAlso Not HasPermission(session, permissionName) Then Return False

        ' Example: group 4 has rows only for sheets 10 and 12. Sheet 11 then fails because rows
        ' exist but none matches. A group with no rows at all skips this check entirely.
        If HasGroupSheetRows(session.GroupNo, logContext) AndAlso Not IsSheetAssignedToGroup(session.GroupNo, sheetId, logContext) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns a new table with the same schema that holds only the usable rows; dt itself is not
    ''' modified. With no session or no SheetID column, the same dt instance is returned unfiltered.
    ''' Rows with SheetID &lt;= 0 are dropped. CanUseSheet runs once per row, so queries scale with
    ''' the row count.
    ''' </summary>
    Public Shared Function FilterSheetRows(dt As DataTable, Optional logContext As SilaAiLogContext = Nothing) As DataTable
        If dt Is Nothing Then Return New DataTable()

        Dim session As SilaTelegramAuthSession = Nothing
        If Not TryGetCurrentSession(session, logContext) Then Return dt
        If Not dt.Columns.Contains("SheetID") Then Return dt

        Dim dst As DataTable = dt.Clone()
        For Each row As DataRow In dt.Rows
            Dim sheetId As Integer = SafeToInt(row, "SheetID")
            If sheetId > 0 AndAlso CanUseSheet(session, sheetId, logContext) Then
                dst.ImportRow(row)
            End If
        Next

        Return dst
    End Function

    ''' <summary>
    ''' Null entries and entries with EntityId &lt;= 0 are dropped, and EntityId is checked as a
    ''' sheet id. Without a session, the original list instance is returned.
    ''' </summary>
    Public Shared Function FilterSheetOptions(options As List(Of VelratoSuggestionOption), Optional logContext As SilaAiLogContext = Nothing) As List(Of VelratoSuggestionOption)
        If options Is Nothing Then Return New List(Of VelratoSuggestionOption)()

        Dim session As SilaTelegramAuthSession = Nothing
        If Not TryGetCurrentSession(session, logContext) Then Return options

        Dim dst As New List(Of VelratoSuggestionOption)()
        For Each option1 In options
            If option1 Is Nothing OrElse option1.EntityId <= 0 Then Continue For
            If CanUseSheet(session, option1.EntityId, logContext) Then dst.Add(option1)
        Next

        Return dst
    End Function

    ''' <summary>
    ''' Builds "expression IN (ids)" from the sheet ids assigned to the session's group. An empty
    ''' result means no restriction, which happens with no session, a blank expression, or a group
    ''' with no assignments; this matches CanUseSheet treating such groups as unrestricted. The
    ''' expression is concatenated verbatim, so it must be a column expression supplied by code.
    ''' </summary>
    Public Shared Function BuildCurrentSheetPermissionCondition(
            documentTypeExpression As String,
            Optional logContext As SilaAiLogContext = Nothing,
            Optional source As String = "") As String
        Dim session As SilaTelegramAuthSession = Nothing
        If Not TryGetCurrentSession(session, logContext) Then Return ""

        Dim cleanExpr As String = If(documentTypeExpression, "").Trim()
        If source Is Nothing Then source = ""
        source = source.Trim()

        If String.IsNullOrWhiteSpace(cleanExpr) Then Return ""

        ' An empty list, including one left by a failed query, produces no condition.
        Dim assignedSheetIds As List(Of Integer) = LoadAssignedSheetIds(session.GroupNo, logContext)
        If assignedSheetIds.Count = 0 Then Return ""

        ' Example: expression "s.SheetID" with ids 3 and 7 gives "s.SheetID IN (3, 7)". Ids use
        ' invariant formatting so that no culture-specific digits or separators enter the SQL.
        Return cleanExpr & " IN (" & String.Join(", ", assignedSheetIds.ConvertAll(Function(id) id.ToString(CultureInfo.InvariantCulture)).ToArray()) & ")"
    End Function

    ''' <summary>
    ''' Restricts invoices to their saver only when ShowAllDocument is 0. The default of 1 means an
    ''' absent setting leaves invoices unrestricted. Example: UserNo 15 with "f.SaveUser" and
    ''' "f.FatoraType" gives "(f.SaveUser = 15 OR ISNULL(f.FatoraType, 0) = 2)". Rows of type 2 stay
    ''' visible whoever saved them.
    ''' </summary>
    Public Shared Function BuildCurrentInvoiceOwnerCondition(
            saveUserExpression As String,
            fatoraTypeExpression As String,
            Optional logContext As SilaAiLogContext = Nothing) As String
        Dim session As SilaTelegramAuthSession = Nothing
        If Not TryGetCurrentSession(session, logContext) Then Return ""
        If GetSecurityValue(session, "ShowAllDocument", 1) <> 0 Then Return ""
        If String.IsNullOrWhiteSpace(saveUserExpression) Then Return ""

        If String.IsNullOrWhiteSpace(fatoraTypeExpression) Then
            Return saveUserExpression & " = " & session.UserNo.ToString(CultureInfo.InvariantCulture)
        End If

        Return "(" & saveUserExpression & " = " & session.UserNo.ToString(CultureInfo.InvariantCulture) & " OR ISNULL(" & fatoraTypeExpression & ", 0) = 2)"
    End Function

    ''' <summary>
    ''' Same rule as the invoice owner condition, but with no type exception. Example: UserNo 15
    ''' with "r.SaveUser" gives "r.SaveUser = 15".
    ''' </summary>
    Public Shared Function BuildCurrentReceiptOwnerCondition(
            saveUserExpression As String,
            Optional logContext As SilaAiLogContext = Nothing) As String
        Dim session As SilaTelegramAuthSession = Nothing
        If Not TryGetCurrentSession(session, logContext) Then Return ""
        If GetSecurityValue(session, "ShowAllDocument", 1) <> 0 Then Return ""
        If String.IsNullOrWhiteSpace(saveUserExpression) Then Return ""

        Return saveUserExpression & " = " & session.UserNo.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' When ShowHideTree is 0, rows flagged HideTree = 1 are excluded; a NULL flag counts as
    ''' visible. Alias "t" gives "ISNULL(t.HideTree, 0) &lt;&gt; 1", and a blank alias leaves the
    ''' column unqualified.
    ''' </summary>
    Public Shared Function BuildCurrentTreeVisibilityCondition(aliasName As String, Optional logContext As SilaAiLogContext = Nothing) As String
        Dim session As SilaTelegramAuthSession = Nothing
        If Not TryGetCurrentSession(session, logContext) Then Return ""
        If GetSecurityValue(session, "ShowHideTree", 1) <> 0 Then Return ""

        Dim prefix As String = If(aliasName, "").Trim()
        If prefix <> "" Then prefix &= "."
        Return "ISNULL(" & prefix & "HideTree, 0) <> 1"
    End Function

    ''' <summary>
    ''' Permissive without a session. The store check itself uses only session fields and runs no
    ''' query.
    ''' </summary>
    Public Shared Function CanUseStoreForCurrentContext(storeId As Integer, Optional logContext As SilaAiLogContext = Nothing) As Boolean
        Dim session As SilaTelegramAuthSession = Nothing
        If Not TryGetCurrentSession(session, logContext) Then Return True
        Return CanUseStore(session, storeId)
    End Function

    ''' <summary>
    ''' Rows whose StoreID is missing or &lt;= 0 are dropped, because CanUseStore denies
    ''' non-positive ids.
    ''' </summary>
    Public Shared Function FilterStoreRows(dt As DataTable, Optional logContext As SilaAiLogContext = Nothing) As DataTable
        If dt Is Nothing Then Return New DataTable()

        Dim session As SilaTelegramAuthSession = Nothing
        If Not TryGetCurrentSession(session, logContext) Then Return dt
        If Not dt.Columns.Contains("StoreID") Then Return dt

        Dim dst As DataTable = dt.Clone()
        For Each row As DataRow In dt.Rows
            If CanUseStore(session, SafeToInt(row, "StoreID")) Then dst.ImportRow(row)
        Next

        Return dst
    End Function

    ''' <summary>
    ''' Permissive without a session, like the store check.
    ''' </summary>
    Public Shared Function CanUseCostCenterForCurrentContext(costCenterId As Integer, Optional logContext As SilaAiLogContext = Nothing) As Boolean
        Dim session As SilaTelegramAuthSession = Nothing
        If Not TryGetCurrentSession(session, logContext) Then Return True
        Return CanUseCostCenter(session, costCenterId)
    End Function

    ''' <summary>
    ''' Rows whose TreeCostID is missing or &lt;= 0 are dropped, because CanUseCostCenter denies
    ''' non-positive ids.
    ''' </summary>
    Public Shared Function FilterCostCenterRows(dt As DataTable, Optional logContext As SilaAiLogContext = Nothing) As DataTable
        If dt Is Nothing Then Return New DataTable()

        Dim session As SilaTelegramAuthSession = Nothing
        If Not TryGetCurrentSession(session, logContext) Then Return dt
        If Not dt.Columns.Contains("TreeCostID") Then Return dt

        Dim dst As DataTable = dt.Clone()
        For Each row As DataRow In dt.Rows
            If CanUseCostCenter(session, SafeToInt(row, "TreeCostID")) Then dst.ImportRow(row)
        Next

        Return dst
    End Function

    ''' <summary>
    ''' Both flags must agree: ShowSarPay (default 1) must be nonzero and HideFatoraDetails (default
    ''' 0) must be zero. Example: ShowSarPay = 1 with HideFatoraDetails = 1 returns False.
    ''' </summary>
    Public Shared Function CanViewCostAndProfit(Optional logContext As SilaAiLogContext = Nothing) As Boolean
        Dim session As SilaTelegramAuthSession = Nothing
        If Not TryGetCurrentSession(session, logContext) Then Return True
        If GetSecurityValue(session, "ShowSarPay", 1) = 0 Then Return False
        If GetSecurityValue(session, "HideFatoraDetails", 0) <> 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' A blank name means nothing is required, so it returns True. Otherwise the value defaults to
    ''' 0, so an absent permission is denied.
    ''' </summary>
    Public Shared Function HasPermission(session As SilaTelegramAuthSession, permissionName As String) As Boolean
        If String.IsNullOrWhiteSpace(permissionName) Then Return True
        Return GetSecurityValue(session, permissionName, 0) <> 0
    End Function

    ''' <summary>
    ''' Unlike the ForCurrentContext helpers, this denies with the login message when there is no
    ''' current session or UserNo &lt;= 0. denyMessage is optional ByRef, so callers may ignore it.
    ''' </summary>
    Public Shared Function CanUseFinalReports(Optional logContext As SilaAiLogContext = Nothing, Optional ByRef denyMessage As String = "") As Boolean
        denyMessage = ""

        Dim session As SilaTelegramAuthSession = Nothing
        If Not TryGetCurrentSession(session, logContext) OrElse session Is Nothing OrElse session.UserNo <= 0 Then
            denyMessage = "يجب تسجيل الدخول أولاً."
            Return False
        End If

        Dim canUseReport As Boolean = HasPermission(session, "BarFinalReport")
        If Not canUseReport Then
            denyMessage = "لا تملك صلاحية عرض هذا التقرير."
        End If

        Return canUseReport
    End Function

    ''' <summary>
    ''' Mirrors CanUseFinalReports but checks "BarMezanAlmoraja" and gives its own denial text.
    ''' </summary>
    Public Shared Function CanUseTrialBalanceReports(Optional logContext As SilaAiLogContext = Nothing, Optional ByRef denyMessage As String = "") As Boolean
        denyMessage = ""

        Dim session As SilaTelegramAuthSession = Nothing
        If Not TryGetCurrentSession(session, logContext) OrElse session Is Nothing OrElse session.UserNo <= 0 Then
            denyMessage = "يجب تسجيل الدخول أولاً."
            Return False
        End If

        Dim canUseReport As Boolean = HasPermission(session, "BarMezanAlmoraja")
        If Not canUseReport Then
            denyMessage = "لا تملك صلاحية عرض ميزان المراجعة."
        End If

        Return canUseReport
    End Function

    ''' <summary>
    ''' Expects text that is already normalized and lower-cased. The first match wins: the two
    ''' report detectors run before the keyword lists, and the lists run in a fixed order. For
    ''' example, text containing both "فاتورة" and "قيد" is classified as "invoice".
    ''' </summary>
    Private Shared Function DetectRawPermissionGroup(normalizedText As String) As String
        Dim text As String = If(normalizedText, "")

        If SilaTrialBalanceReportService.LooksLikeTrialBalanceRequest(text) Then Return "trial_balance"
        If SilaFinalReportService.LooksLikeFinalReportRequest(text) Then Return "final_report"
        If ContainsAny(text, {"فاتورة", "فواتير", "مبيعات", "مشتريات", "مردود"}) Then Return "invoice"
        If ContainsAny(text, {"ايصال", "إيصال", "قبض", "صرف", "دفع"}) Then Return "receipt"
        If ContainsAny(text, {"قيد", "قيود", "مدين", "دائن", "داين"}) Then Return "journal"
        If ContainsAny(text, {"حساب", "حسابات", "كشف حساب", "حركة حساب"}) Then Return "account"
        If ContainsAny(text, {"صنف", "اصناف", "أصناف", "مخزون", "مخزن"}) Then Return "inventory"

        Return ""
    End Function

    ''' <summary>
    ''' Tests groups in a fixed precedence. A group matches on an English substring in Domain or
    ''' Measure, or on raw-text detection of the normalized UserText. Substring matching means that,
    ''' for example, Domain "accounts" matches "account" and a Measure containing "stock" matches
    ''' "inventory". DetectRawPermissionGroup is recomputed for each branch it reaches.
    ''' </summary>
    Private Shared Function DetectPlanPermissionGroup(plan As SilaQueryPlan) As String
        If plan Is Nothing Then Return ""

        Dim domain As String = If(plan.Domain, "").Trim().ToLowerInvariant()
        Dim measure As String = If(plan.Measure, "").Trim().ToLowerInvariant()
        Dim userText As String = VelratoCanonicalTerms.NormalizeArabic(If(plan.UserText, "")).ToLowerInvariant()

        If domain.Contains("trial") OrElse measure.Contains("trial") OrElse DetectRawPermissionGroup(userText) = "trial_balance" Then
            Return "trial_balance"
        End If
        If domain.Contains("final") OrElse measure.Contains("final") OrElse DetectRawPermissionGroup(userText) = "final_report" Then
            Return "final_report"
        End If
        If domain.Contains("invoice") OrElse measure.Contains("invoice") OrElse DetectRawPermissionGroup(userText) = "invoice" Then
            Return "invoice"
        End If
        If domain.Contains("receipt") OrElse measure.Contains("receipt") OrElse DetectRawPermissionGroup(userText) = "receipt" Then
            Return "receipt"
        End If
        If domain.Contains("journal") OrElse measure.Contains("journal") OrElse DetectRawPermissionGroup(userText) = "journal" Then
            Return "journal"
        End If
        If domain.Contains("account") OrElse measure.Contains("account") OrElse DetectRawPermissionGroup(userText) = "account" Then
            Return "account"
        End If
        If domain.Contains("inventory") OrElse domain.Contains("item") OrElse measure.Contains("item") OrElse measure.Contains("stock") OrElse DetectRawPermissionGroup(userText) = "inventory" Then
            Return "inventory"
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Adds the session and UserNo &gt; 0 check that IsFeatureAllowed itself does not make. It is
    ''' exposed to the rest of the assembly.
    ''' </summary>
    Friend Shared Function IsFeatureAllowedForSession(session As SilaTelegramAuthSession, featureGroup As String) As Boolean
        If session Is Nothing OrElse session.UserNo <= 0 Then Return False
        Return IsFeatureAllowed(session, featureGroup)
    End Function

    ''' <summary>
    ''' A blank or unknown group returns True. Each known group grants access when any single
    ''' permission in its list is nonzero. "BarFatoraHaraka" appears in both the invoice and
    ''' inventory lists.
    ''' </summary>
    Private Shared Function IsFeatureAllowed(session As SilaTelegramAuthSession, featureGroup As String) As Boolean
        Select Case (If(featureGroup, "")).Trim().ToLowerInvariant()
            Case "invoice"
                Return HasAnyPermission(session, {"BarFatoraPay", "BarFatoraShra", "BarFatoraReturnPay", "BarFatoraReturnShra", "BarFatoraTempPay", "BarFatoraFirst", "BarFatoraStore", "BarFatoraTempShra", "BarFatoraEntaj", "BarFatoraSarf", "BarFatoraEstelam", "BarFatoraGarmetraPayNo", "BarFatoraGarmetraShraNo", "BarFatoraHaraka", "AllowPrintFatora"})
            Case "receipt"
                Return HasAnyPermission(session, {"BarEsalQabd", "BarEsalSarf", "BarEsalTahweel", "BarQaidTaswya", "BarEsalHaraka"})
            Case "journal"
                Return HasAnyPermission(session, {"BarQaidMaly"})
            Case "final_report"
                Return HasAnyPermission(session, {"BarFinalReport"})
            Case "trial_balance"
                Return HasAnyPermission(session, {"BarMezanAlmoraja"})
            Case "account"
                Return HasAnyPermission(session, {"BarTreeHaraka", "BarTreeMelsavel", "BarTree", "BarTreeTaqreer"})
            Case "inventory"
                Return HasAnyPermission(session, {"BarItem", "BarItemJard", "BarItemHaraka", "BarMakhzonHaraka", "BarStore", "BarFatoraHaraka"})
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' A null list returns True and an empty list returns False. A blank name inside the list
    ''' grants access, because HasPermission treats blank as no requirement.
    ''' </summary>
    Private Shared Function HasAnyPermission(session As SilaTelegramAuthSession, names As IEnumerable(Of String)) As Boolean
        If names Is Nothing Then Return True
        For Each name1 In names
            If HasPermission(session, name1) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' When TblNoName contains "Esal" or "Qaid" (case-insensitive), document types 8, 9, 11 and 12
    ''' map first, then name substrings are tried in order. A name with "Esal" but none of the later
    ''' substrings falls through to the numeric table. Example: "TblEsal" with type 9 gives
    ''' "BarEsalSarf", while "TblEsal" with type 1 falls through to "BarFatoraPay".
    ''' </summary>
    Private Shared Function GetSheetPermissionName(documentType As Integer, tblNoName As String) As String
        Dim noName As String = If(tblNoName, "")
        If noName.IndexOf("Esal", StringComparison.OrdinalIgnoreCase) >= 0 OrElse noName.IndexOf("Qaid", StringComparison.OrdinalIgnoreCase) >= 0 Then
            Select Case documentType
                Case 8 : Return "BarEsalQabd"
                Case 9 : Return "BarEsalSarf"
                Case 11 : Return "BarQaidMaly"
                Case 12 : Return "BarEsalTahweel"
            End Select
            If noName.IndexOf("Qabd", StringComparison.OrdinalIgnoreCase) >= 0 Then Return "BarEsalQabd"
            If noName.IndexOf("Sarf", StringComparison.OrdinalIgnoreCase) >= 0 Then Return "BarEsalSarf"
            If noName.IndexOf("Tahweel", StringComparison.OrdinalIgnoreCase) >= 0 Then Return "BarEsalTahweel"
            If noName.IndexOf("Qaid", StringComparison.OrdinalIgnoreCase) >= 0 Then Return "BarQaidTaswya"
        End If

        ' Select Case matches by value, so the position of case 24 does not matter. Unmapped types
        ' return "", which callers treat as no permission required.
        Select Case documentType
            Case 1 : Return "BarFatoraPay"
            Case 2 : Return "BarFatoraShra"
            Case 3 : Return "BarFatoraReturnPay"
            Case 4 : Return "BarFatoraReturnShra"
            Case 5 : Return "BarFatoraTempPay"
            Case 6 : Return "BarFatoraFirst"
            Case 7 : Return "BarItemJard"
            Case 24 : Return "BarItemJardMemo"
            Case 10 : Return "BarFatoraStore"
            Case 13 : Return "BarFatoraTempShra"
            Case 14 : Return "BarFatoraEntaj"
            Case 15 : Return "BarFatoraSarf"
            Case 16 : Return "BarFatoraEstelam"
            Case 17 : Return "BarFatoraGarmetraPayNo"
            Case 18 : Return "BarFatoraGarmetraShraNo"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' NumberStyles.Any accepts surrounding whitespace, signs and group separators. It also accepts
    ''' a decimal point only when the fraction is zero: "8.0" parses to 8, but "8.5" fails and gives
    ''' 0. Negative results are skipped by callers, which only act on values &gt; 0.
    ''' </summary>
    Private Shared Function ExtractDocumentTypeFilter(plan As SilaQueryPlan) As Integer
        Dim value As String = SilaSqlFilterBuilder.GetFilterValue(plan, "document_type")
        Dim parsed As Integer = 0
        Return If(Integer.TryParse(value, NumberStyles.Any, CultureInfo.InvariantCulture, parsed), parsed, 0)
    End Function

    ''' <summary>
    ''' Parses the same way as ExtractDocumentTypeFilter, so an absent or unparsable filter returns
    ''' 0 and skips the invoice check.
    ''' </summary>
    Private Shared Function ExtractInvoiceFormTypeNumberFilter(plan As SilaQueryPlan) As Integer
        Dim value As String = SilaSqlFilterBuilder.GetFilterValue(plan, "invoice_form_type_number")
        Dim parsed As Integer = 0
        Return If(Integer.TryParse(value, NumberStyles.Any, CultureInfo.InvariantCulture, parsed), parsed, 0)
    End Function

    ''' <summary>
    ''' Non-positive ids are denied. ChangeStore (default 1) nonzero, or a session with no default
    ''' store, allows any store; otherwise only the session's store is allowed. Example: ChangeStore
    ''' = 0 and StoreID = 3 allows store 3 and denies store 5.
    ''' </summary>
    Private Shared Function CanUseStore(session As SilaTelegramAuthSession, storeId As Integer) As Boolean
        If session Is Nothing OrElse storeId <= 0 Then Return False
        If GetSecurityValue(session, "ChangeStore", 1) <> 0 Then Return True
        If session.StoreID <= 0 Then Return True
        Return storeId = session.StoreID
    End Function

    ''' <summary>
    ''' Same rule as CanUseStore, using ChangeTreeCost and the session's TreeCostID.
    ''' </summary>
    Private Shared Function CanUseCostCenter(session As SilaTelegramAuthSession, costCenterId As Integer) As Boolean
        If session Is Nothing OrElse costCenterId <= 0 Then Return False
        If GetSecurityValue(session, "ChangeTreeCost", 1) <> 0 Then Return True
        If session.TreeCostID <= 0 Then Return True
        Return costCenterId = session.TreeCostID
    End Function

    ''' <summary>
    ''' Sheets with Del = 1 count as missing, while a NULL Del counts as not deleted. There is no
    ''' Try here, so query errors reach the callers of CanUseSheet, unlike the group queries below.
    ''' </summary>
    Private Shared Function LoadSheetInfo(sheetId As Integer, logContext As SilaAiLogContext) As DataRow
        Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 1 SheetID, SheetName, DocumentType, TblNoName" & vbCrLf &
            "FROM TblSheet" & vbCrLf &
            "WHERE ISNULL(Del, 0) <> 1" & vbCrLf &
            "  AND SheetID = @sheet_id",
            New SqlParameter() {
                New SqlParameter("@sheet_id", SqlDbType.Int) With {.Value = sheetId}
            },
            logContext
        )

        If dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)
    End Function

    ''' <summary>
    ''' Returns False for groupNo &lt;= 0 or when the query fails. Either way CanUseSheet treats the
    ''' group as having no assignments.
    ''' </summary>
    Private Shared Function HasGroupSheetRows(groupNo As Integer, logContext As SilaAiLogContext) As Boolean
        If groupNo <= 0 Then Return False
        Try
            Return SilaSqlExecutor.ExecuteLookup(
                "SELECT TOP 1 1 AS HasRows FROM TblGroupAndSheet WHERE GroupNo = @group_no",
                New SqlParameter() {
                    New SqlParameter("@group_no", SqlDbType.Int) With {.Value = groupNo}
                },
                logContext
            ).Rows.Count > 0
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' DISTINCT plus the Contains check keep each id once, and ORDER BY keeps the generated IN list
    ''' stable. A query error is swallowed, leaving whatever ids were collected, usually none.
    ''' </summary>
    Private Shared Function LoadAssignedSheetIds(groupNo As Integer, logContext As SilaAiLogContext) As List(Of Integer)
        Dim ids As New List(Of Integer)()
        If groupNo <= 0 Then Return ids

        Try
            Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(
                "SELECT DISTINCT SheetID" & vbCrLf &
                "FROM TblGroupAndSheet" & vbCrLf &
                "WHERE GroupNo = @group_no" & vbCrLf &
                "  AND ISNULL(SheetID, 0) > 0" & vbCrLf &
                "ORDER BY SheetID",
                New SqlParameter() {
                    New SqlParameter("@group_no", SqlDbType.Int) With {.Value = groupNo}
                },
                logContext
            )

            For Each row As DataRow In dt.Rows
                Dim sheetId As Integer = SafeToInt(row, "SheetID")
                If sheetId > 0 AndAlso Not ids.Contains(sheetId) Then ids.Add(sheetId)
            Next
        Catch
        End Try

        Return ids
    End Function

    ''' <summary>
    ''' Requires the exact group and sheet pair. Invalid ids or a failed query return False, which
    ''' denies the sheet.
    ''' </summary>
    Private Shared Function IsSheetAssignedToGroup(groupNo As Integer, sheetId As Integer, logContext As SilaAiLogContext) As Boolean
        If groupNo <= 0 OrElse sheetId <= 0 Then Return False
        Try
            Return SilaSqlExecutor.ExecuteLookup(
                "SELECT TOP 1 1 AS IsAllowed" & vbCrLf &
                "FROM TblGroupAndSheet" & vbCrLf &
                "WHERE GroupNo = @group_no" & vbCrLf &
                "  AND SheetID = @sheet_id",
                New SqlParameter() {
                    New SqlParameter("@group_no", SqlDbType.Int) With {.Value = groupNo},
                    New SqlParameter("@sheet_id", SqlDbType.Int) With {.Value = sheetId}
                },
                logContext
            ).Rows.Count > 0
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The caller-chosen default decides what an absent setting means. Restriction-lifting settings
    ''' such as ShowAllDocument and ChangeStore pass 1; grant permissions pass 0.
    ''' </summary>
    Private Shared Function GetSecurityValue(session As SilaTelegramAuthSession, permissionName As String, defaultValue As Integer) As Integer
        Return SilaTelegramAuthService.GetSecurityValue(session, permissionName, defaultValue)
    End Function

    ''' <summary>
    ''' Each token is normalized the same way as the text on every call. Empty and Nothing tokens
    ''' are skipped (VB's "=" treats Nothing as ""), since Contains("") would match any text.
    ''' </summary>
    Private Shared Function ContainsAny(text As String, tokens As IEnumerable(Of String)) As Boolean
        If tokens Is Nothing Then Return False

        Dim nText As String = If(text, "")
        For Each token In tokens
            If token = "" Then Continue For
            If nText.Contains(VelratoCanonicalTerms.NormalizeArabic(token).ToLowerInvariant()) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' A null row, a missing column, DBNull or a conversion error all yield "". Other values are
    ''' converted with the invariant culture and trimmed.
    ''' </summary>
    Private Shared Function SafeToString(row As DataRow, columnName As String) As String
        Try
            If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return ""
            If row(columnName) Is DBNull.Value Then Return ""
            Return Convert.ToString(row(columnName), CultureInfo.InvariantCulture).Trim()
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Parses through a string so that decimal column values with a zero fraction, such as 5.00,
    ''' still give 5. Anything unparsable, missing or DBNull gives 0, which the callers treat as an
    ''' invalid id.
    ''' </summary>
    Private Shared Function SafeToInt(row As DataRow, columnName As String) As Integer
        Try
            If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return 0
            If row(columnName) Is DBNull.Value Then Return 0
            Dim parsed As Integer = 0
            If Integer.TryParse(Convert.ToString(row(columnName), CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, parsed) Then
                Return parsed
            End If
        Catch
        End Try
        Return 0
    End Function
End Class
