''' <summary>State for the scheduled refresh of a company's local data.</summary>
Public NotInheritable Class VelratoBranchRefreshState
    Public Property LastSuccessUtc As Date?
    Public Property LastAttemptUtc As Date?
    Public Property LastDuration As TimeSpan
    Public Property WasOffline As Boolean
    Public Property ReturnPending As Boolean
    Public Property NextTryUtc As Date?
End Class

Public NotInheritable Class VelratoBranchRefreshSchedule
    Public Const NightStartHour As Integer = 1
    Public Const NightEndHour As Integer = 5
    Public Shared ReadOnly PeriodicEvery As TimeSpan = TimeSpan.FromHours(3)
    Public Shared ReadOnly FastRefresh As TimeSpan = TimeSpan.FromMinutes(5)
    Public Shared ReadOnly FailedBackoff As TimeSpan = TimeSpan.FromMinutes(15)
    Public Shared ReadOnly WaitingBackoff As TimeSpan = TimeSpan.FromMinutes(10)

    Private Sub New()
    End Sub

    ''' <summary>Records one company reachability observation so a return online is
    ''' known. A branch refreshes after coming back online.</summary>
    Public Shared Sub NoteCompany(state As VelratoBranchRefreshState, reachable As Boolean)
        ' Only a reachable observation after an unreachable one sets ReturnPending; a first
        ' reachable observation does not.
        If reachable Then
            If state.WasOffline Then
                state.WasOffline = False
                state.ReturnPending = True
            End If
        Else
            state.WasOffline = True
        End If
    End Sub

    ''' <summary>Decides whether a refresh is due:
    ''' - a demand always refreshes right now;
    ''' - otherwise a refresh requires a settled outbox and a reachable company,
    '''   and waits for any pending retry time;
    ''' - then: on return from offline, in the nightly window (local time) at most
    '''   once per day, or every few hours when the last refresh was fast.</summary>
    Public Shared Function Decide(state As VelratoBranchRefreshState, nowUtc As Date, nowLocal As Date, outboxSettled As Boolean, companyReachable As Boolean, demand As Boolean) As SilaBranchRefreshTrigger
        ' Demand skips the reachability, outbox and retry-time checks below.
        If demand Then Return SilaBranchRefreshTrigger.OnDemand
        If Not companyReachable OrElse Not outboxSettled Then Return SilaBranchRefreshTrigger.None
        If state.NextTryUtc IsNot Nothing AndAlso nowUtc < state.NextTryUtc Then Return SilaBranchRefreshTrigger.None
        ' ReturnPending survives failures and waiting; only done or no_right clear it.
        If state.ReturnPending Then Return SilaBranchRefreshTrigger.Returned
        Dim hour = nowLocal.Hour
        If hour >= NightStartHour AndAlso hour < NightEndHour Then
            ' Example: at 03:20 local the slot is 01:00 today. A success at 23:00 yesterday is
            ' older, so Nightly fires, and the next success after 01:00 stops it.
            Dim slotLocal As Date = nowLocal.Date.AddHours(NightStartHour)
            Dim successLocal As Date = If(state.LastSuccessUtc.HasValue, state.LastSuccessUtc.Value.ToLocalTime(), Date.MinValue)
            If state.LastSuccessUtc Is Nothing OrElse successLocal < slotLocal Then Return SilaBranchRefreshTrigger.Nightly
        End If
        ' Only a last refresh shorter than five minutes repeats every three hours. After a slower
        ' one, only the night window or a return triggers a refresh.
        If state.LastSuccessUtc IsNot Nothing AndAlso state.LastDuration < FastRefresh AndAlso nowUtc - state.LastSuccessUtc >= PeriodicEvery Then
            Return SilaBranchRefreshTrigger.Periodic
        End If
        Return SilaBranchRefreshTrigger.None
    End Function

    ''' <summary>Lands one refresh attempt on the state. done records the success;
    ''' waiting and failure back off; no_right clears the pending return and
    ''' waits twelve hours.</summary>
    Public Shared Sub NoteAttempt(state As VelratoBranchRefreshState, status As String, nowUtc As Date, took As TimeSpan)
        state.LastAttemptUtc = nowUtc
        ' Status strings match case-sensitively, and any unknown status backs off as a failure.
        Select Case status
            Case "done"
                state.LastSuccessUtc = nowUtc
                state.LastDuration = took
                state.ReturnPending = False
                state.NextTryUtc = Nothing
            Case "waiting"
                state.NextTryUtc = nowUtc + WaitingBackoff
            Case "no_right"
                state.ReturnPending = False
                state.NextTryUtc = nowUtc.AddHours(12)
            Case Else
                state.NextTryUtc = nowUtc + FailedBackoff
        End Select
    End Sub
End Class
