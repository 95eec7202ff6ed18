''' <summary>
''' Names the background job kinds by fixed string keys and holds the stateless rules a scheduler
''' applies to them. These cover Arabic captions, recognising known kinds, hour windows, interval
''' due checks, a date-range payload parser and backup recency. Callers pass the current time or
''' hour in, so each result depends only on its arguments.
''' </summary>
Public NotInheritable Class VelratoServiceJobKinds
Public Const StockRebuildAll As String = "stock.rebuild.all"
Public Const StockRebuildItem As String = "stock.rebuild.item"
Public Const ItemCostRefresh As String = "item.cost.refresh"
Public Const RemindersSync As String = "reminders.sync"
Public Const AiDailyBriefing As String = "ai.daily_briefing"
Public Const AiSchedules As String = "ai.schedules"
Public Const WebServerUpdate As String = "webserver.update"
Public Const BackdatedCostReplay As String = "stock.cost.backdated"

Private Sub New()
End Sub

Public Shared Function ArabicCaption(kind As String) As String
Select Case kind
Case StockRebuildAll
Return "إعادة ترصيد كل الأصناف"
Case StockRebuildItem
Return "إعادة ترصيد صنف"
Case ItemCostRefresh
Return "تحديث تكلفة صنف"
Case RemindersSync
Return "مزامنة التذكيرات"
Case AiDailyBriefing
Return "موجز الصباح من سيلا AI"
Case AiSchedules
Return "تقارير سيلا AI المجدولة"
Case WebServerUpdate
Return "تحديث خادم سيلا ويب المحلي"
Case BackdatedCostReplay
Return "إعادة تكلفة مستند بتاريخ سابق"
Case Else
' An unknown kind is shown as its own key, and Nothing becomes "".
Return If(kind Is Nothing, "", kind)
End Select
End Function

Public Shared Function IsKnown(kind As String) As Boolean
Return kind = StockRebuildAll OrElse kind = StockRebuildItem OrElse kind = ItemCostRefresh OrElse
kind = RemindersSync OrElse kind = AiDailyBriefing OrElse kind = AiSchedules OrElse kind = WebServerUpdate OrElse kind = BackdatedCostReplay
End Function

Public Shared Function InAllowedWindow(hourFrom As Integer?, hourTo As Integer?, localHour As Integer) As Boolean
' A missing bound on either side means no hour restriction.
If Not hourFrom.HasValue OrElse Not hourTo.HasValue Then Return True
Dim [from] = hourFrom.Value
Dim [until] = hourTo.Value
If [from] <= [until] Then
' A same-day window includes both ends, for example 8 to 17 allows hours 8 and 17.
Return localHour >= [from] AndAlso localHour <= [until]
End If
' When from is greater than to, the window wraps midnight, for example 22 to 5 allows 23 and 3 but
' not 12.
Return localHour >= [from] OrElse localHour <= [until]
End Function

Public Shared Function IsScheduledDue(intervalMinutes As Integer?, lastRunUtc As Date?, nowUtc As Date) As Boolean
' A missing or non-positive interval means the kind is never due by schedule.
If Not intervalMinutes.HasValue OrElse intervalMinutes.Value <= 0 Then Return False
' A kind that has never run is due at once.
If Not lastRunUtc.HasValue Then Return True
' The boundary is inclusive, for example with 60 minutes a run at 10:00 is due again at exactly
' 11:00.
Return nowUtc - lastRunUtc.Value >= TimeSpan.FromMinutes(CDbl(intervalMinutes.Value))
End Function


Public Shared Function TryParseDateRangePayload(payload As String,
                                                ByRef fromDate As Date?,
                                                ByRef toDate As Date?) As Boolean
    fromDate = Nothing
    toDate = Nothing
    ' An empty payload succeeds with both bounds Nothing, meaning an open range.
    If String.IsNullOrEmpty(payload) Then Return True
    ' Parts may be separated by ";", "," or "&". Unrecognised parts are ignored, and a repeated
    ' key overwrites the earlier value.
    Dim parts = payload.Split(New Char() {";"c, ","c, "&"c}, StringSplitOptions.RemoveEmptyEntries)
    For Each p As String In parts
        Dim t = p.Trim()
        If t.StartsWith("from=", StringComparison.OrdinalIgnoreCase) Then
            Dim v = t.Substring(5).Trim()
            ' A value of "-" or empty leaves that bound open.
            If v <> "-" AndAlso v <> "" Then
                Dim d As Date
                ' Any malformed date fails the whole parse, though a bound set earlier stays in
                ' its ByRef output.
                If Not Date.TryParseExact(v, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture,
                                           Globalization.DateTimeStyles.None, d) Then Return False
                fromDate = d.Date
            End If
        ElseIf t.StartsWith("to=", StringComparison.OrdinalIgnoreCase) Then
            Dim v = t.Substring(3).Trim()
            If v <> "-" AndAlso v <> "" Then
                Dim d As Date
                If Not Date.TryParseExact(v, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture,
                                           Globalization.DateTimeStyles.None, d) Then Return False
                toDate = d.Date
            End If
        End If
    Next
    Return True
End Function

Public Shared Function IsRecentBackup(lastBackupUtc As Date?, intervalHours As Integer, nowUtc As Date) As Boolean
    If Not lastBackupUtc.HasValue Then Return False
    ' A non-positive interval falls back to 24 hours. The check is inclusive, so a backup exactly
    ' 24 hours old still counts as recent.
    Dim interval = If(intervalHours <= 0, 24, intervalHours)
    Return nowUtc - lastBackupUtc.Value <= TimeSpan.FromHours(CDbl(interval))
End Function

End Class
